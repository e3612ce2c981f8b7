' Fills one node of the object-explorer treeview on demand, picking what to load from the NodeKind
' in the node's stTreeNodeTag. Each case reads the matching SMO collection, either from
' g_objServer or from the Database held in an ancestor node's tag, and adds one child per object.
' Each child gets a fresh tag holding its SMO object with PopulateOnExpand False. Folders meant to
' fill later get PopulateOnExpand True plus a placeholder child, which this method removes when it
' runs for them. Database nodes also get child folders built by LoadObjectTreeNode from the XML
' template in m_xmlDocument, and the working database's node is kept in m_ndxWorkingDatabase.
' Cursor, node text and treeview redrawing are changed at the start and put back in Finally, which
' also runs after the two Exit Sub paths.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Xml
Imports System.Data
Imports Printing = System.Drawing.Printing


Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common


Partial Public Class frmMain


    ''' <summary>
    ''' Precondition: trvParentNode.Tag holds an stTreeNodeTag, and for the database-level kinds an
    ''' ancestor "Database" node's tag holds an SMO Database. LoadingBecauseChecked only decides
    ''' whether the nodes filled here are expanded afterwards. The Databases and SystemDatabases
    ''' cases expand whatever its value.
    ''' </summary>
    Private Sub PopulateTreeviewNode(ByVal trvParentNode As TreeNode, Optional ByVal LoadingBecauseChecked As Boolean = False)

        ' ==================================================================
        Const ThisMethod As String = "PopulateTreeviewNode"
        ' ==================================================================

        Dim objDatabase As Database
        ' One loop variable per SMO object kind; each from here down is the For Each variable of
        ' exactly one case below, while objDatabase is shared by several.
        Dim objStoredProcedure As StoredProcedure
        Dim objTable As Table
        Dim objView As Microsoft.SqlServer.Management.Smo.View
        Dim objUserDefinedFunction As UserDefinedFunction
        Dim objDatabaseTrigger As DatabaseDdlTrigger
        Dim objSqlAssembly As SqlAssembly
        Dim objUserDefinedType As UserDefinedDataType
        Dim objRule As Microsoft.SqlServer.Management.Smo.Rule
        Dim objDefault As [Default]
        Dim objFullTextCatalog As FullTextCatalog
        Dim objPartitionScheme As PartitionScheme
        Dim objPartitionFunction As PartitionFunction
        Dim objUser As User
        Dim objApplicationRole As ApplicationRole
        Dim objDatabaseRole As DatabaseRole
        Dim objSchema As Schema
        Dim objSymmetricKey As SymmetricKey
        Dim objLogin As Login
        Dim objServerRole As ServerRole
        Dim objLinkedServer As LinkedServer
        Dim objCredential As Credential
        Dim objBackupDevice As BackupDevice
        Dim objDdlTrigger As Trigger

        ' Saved so Finally can restore whichever cursor was showing before the wait cursor
        ' replaced it.
        Dim curCursor As Cursor
        Dim strInitialNodeText As String = ""
        Dim strInitialToolstripText As String = ""
        ' Reused throughout: first the parent's own tag, then an ancestor's tag, then the tag of
        ' each child being added.
        Dim stNodeInfo As New stTreeNodeTag
        Dim trvNewNode As TreeNode = Nothing
        ' Template node from m_xmlDocument whose Node children describe the folders placed under
        ' each database node; only the two database cases use it.
        Dim xmlDatabaseList As XmlNode
        Dim xmlObjects As XmlNodeList
        Dim xmlDatabaseObject As XmlNode

        curCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")

            ' Kept so Finally can strip the fetching message appended next. For example, "Tables"
            ' reads "Tables " plus the message while loading and goes back to "Tables" afterwards.
            strInitialNodeText = trvParentNode.Text
            trvParentNode.Text = trvParentNode.Text & " " & getControlMessageText(Me.Name, "FetchingData")
            stNodeInfo = CType(trvParentNode.Tag, stTreeNodeTag)
            ' Cleared and written back to the node before anything loads, so the tag no longer
            ' asks for population even if loading below fails partway.
            stNodeInfo.PopulateOnExpand = False
            trvParentNode.Tag = stNodeInfo
            ' Drops the first child, which is the placeholder a folder receives before its real
            ' children. The placeholder is what makes a not-yet-filled folder show an expand sign.
            If trvParentNode.Nodes.Count > 0 Then trvParentNode.Nodes.RemoveAt(0)

            ' Runs before BeginUpdate suspends redrawing, so the appended fetching message still
            ' has a chance to appear while the collections are read.
            DoEvents()

            ' Paired with EndUpdate in Finally, so redrawing resumes after an exception or an Exit
            ' Sub as well.
            objectTreeView.BeginUpdate()

            ' Because of Option Compare Text, both the Case = "X" and Case "X" forms below compare
            ' NodeKind without regard to letter case.
            Select Case stNodeInfo.NodeKind

                Case = "Databases"


                    Dim systemFolderTag As stTreeNodeTag
                    Dim systemFolderNode As TreeNode
                    Dim nodeText As String

                    systemFolderTag = New stTreeNodeTag
                    stNodeInfo = CType(trvParentNode.Parent.Tag, stTreeNodeTag)

                    ' Add in system databases node
                    systemFolderNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\SystemDatabases", "System Databases", TreeviewImages.ClosedFolder, TreeviewImages.ClosedFolder)
                    ' first, set up a fake entry to fool the treeview into
                    systemFolderTag.DatabaseObject = Nothing
                    ' PopulateOnExpand True with NodeKind SystemDatabases means a later call for
                    ' this folder goes to the SystemDatabases case. The placeholder added next
                    ' keeps the folder expandable until then.
                    systemFolderTag.PopulateOnExpand = True
                    systemFolderTag.NodeKind = "SystemDatabases"
                    systemFolderNode.Tag = systemFolderTag
                    systemFolderNode.Nodes.Add(getControlMessageText(Me.Name, "m_NodePlaceHolder"))

                    ' Lists every database on the server. System databases are skipped in this
                    ' loop because the System Databases folder shows them.
                    For Each objDatabase In g_objServer.Databases
                        nodeText = ""
                        ' Only a Version of exactly 611 keeps the plain name. Any other value gets
                        ' the DBNotHandled message appended, and that database later receives no
                        ' object folders.
                        If objDatabase.Version = 611 Then
                            nodeText = objDatabase.Name
                        Else
                            nodeText = objDatabase.Name & getControlMessageText(Me.Name, "DBNotHandled")
                        End If
                        ' Refresh rereads the database's properties from the server before
                        ' IsSystemObject and IsAccessible are tested.
                        objDatabase.Refresh()

                        If Not objDatabase.IsSystemObject Then
                            ' Looked up anew for each database. With m_xmlDocument unchanged, it
                            ' returns the same template node every time.
                            xmlDatabaseList = m_xmlDocument.SelectSingleNode("//Node[@NodeKind='Database']")

                            ' The key is the parent's full path plus the name; a parent path of
                            ' "SRV\Databases" and a database "Sales" give the key
                            ' "SRV\Databases\Sales".
                            trvNewNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objDatabase.Name, nodeText, TreeviewImages.Database, TreeviewImages.Database)
                            stNodeInfo = New stTreeNodeTag

                            g_objTrace.LogTrace("Current Database: '" & objDatabase.Name & "' Working Database: '" & g_objOptions.Connection.WorkingDatabase.Trim & "'")
                            ' Both sides are trimmed and compared ignoring case, so a working
                            ' database setting of " sales " still matches the database "Sales".
                            If objDatabase.Name.Trim.Equals(g_objOptions.Connection.WorkingDatabase.Trim, StringComparison.OrdinalIgnoreCase) = True Then
                                g_objTrace.LogTrace("Remember Working Database node")
                                m_ndxWorkingDatabase = trvNewNode
                            End If

                            stNodeInfo.DatabaseObject = objDatabase
                            stNodeInfo.PopulateOnExpand = False
                            stNodeInfo.NodeKind = "Database"

                            ' An inaccessible database is only greyed out: it receives no tag, no
                            ' Details node and no object folders.
                            If Not objDatabase.IsAccessible Then
                                trvNewNode.ForeColor = Color.DarkGray
                            Else
                                ' Ensure that the database is accessible before showing the details.
                                Dim newNode As TreeNode
                                Dim info As stTreeNodeTag

                                info = New stTreeNodeTag
                                ' The Details node's key joins the database node's path, the
                                ' server name and "__Details"; its text comes from the
                                ' OutputDetails message with the database name.
                                newNode = trvNewNode.Nodes.Add(trvNewNode.FullPath & "\" & g_objServer.Name & "__Details", getControlMessageText(Me.Name, "OutputDetails", objDatabase.Name), TreeviewImages.Details, TreeviewImages.Details)
                                newNode.ForeColor = Color.RoyalBlue
                                info.DatabaseObject = objDatabase
                                info.NodeKind = "DatabaseInfo"
                                info.PopulateOnExpand = False
                                newNode.Tag = info
                                ' The Database tag is attached only on this path. The folder cases
                                ' below read their SMO Database from the ancestor's
                                ' DatabaseObject, so they depend on it.
                                trvNewNode.Tag = stNodeInfo

                                ' Object folders are built only for the 611 version. Each Node
                                ' child of the template becomes one subtree under the database
                                ' node through LoadObjectTreeNode.
                                If objDatabase.Version = 611 Then
                                    xmlObjects = xmlDatabaseList.SelectNodes("Node")
                                    For Each xmlDatabaseObject In xmlObjects
                                        LoadObjectTreeNode(xmlDatabaseObject, trvNewNode, Nothing, True, True)
                                    Next
                                End If

                            End If
                        End If
                    Next

                    ' Expands the Databases node itself, whatever LoadingBecauseChecked says.
                    trvParentNode.Expand()

                    ' Leaves early, skipping the shared Select end. The Finally block still
                    ' restores the text, the cursor and redrawing.
                    Exit Sub

                Case = "SystemDatabases"

                    stNodeInfo = CType(trvParentNode.Parent.Parent.Tag, stTreeNodeTag)
                    For Each objDatabase In g_objServer.Databases
                        ' System databases get no version or accessibility check here, and always
                        ' receive the template's object folders.
                        If objDatabase.IsSystemObject Then
                            xmlDatabaseList = m_xmlDocument.SelectSingleNode("//Node[@NodeKind='Database']")
                            trvNewNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objDatabase.Name, objDatabase.Name, TreeviewImages.Database, TreeviewImages.Database)
                            stNodeInfo = New stTreeNodeTag
                            stNodeInfo.DatabaseObject = objDatabase
                            stNodeInfo.PopulateOnExpand = False
                            stNodeInfo.NodeKind = "Database"
                            trvNewNode.Tag = stNodeInfo

                            xmlObjects = xmlDatabaseList.SelectNodes("Node")
                            For Each xmlDatabaseObject In xmlObjects
                                LoadObjectTreeNode(xmlDatabaseObject, trvNewNode, Nothing, True, True)
                            Next
                        End If
                    Next
                    ' Expands the last database node the loop added, not the System Databases
                    ' folder.
                    trvNewNode.Expand()

                    Exit Sub

                ' Tables are split: system tables go into a "System Tables" folder created here,
                ' and user tables sit directly under the Tables node.
                Case = "Tables"
                    Dim systemFolderTag As stTreeNodeTag
                    Dim systemFolderNode As TreeNode
                    Dim trvNode As TreeNode

                    systemFolderTag = New stTreeNodeTag
                    ' The Database comes from the ancestor node returned by getParentTreeNode for
                    ' "Database". That node's DatabaseObject must hold an SMO Database, or the
                    ' CType below throws and the error goes to the Catch.
                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)

                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    systemFolderNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\SystemTables", "System Tables", TreeviewImages.ClosedFolder, TreeviewImages.ClosedFolder)
                    ' The placeholder is added before the loop fills the folder, so in insertion
                    ' order it sits at index 0. That is the child RemoveAt(0) drops if this folder
                    ' is populated later.
                    systemFolderNode.Nodes.Add(getControlMessageText(Me.Name, "m_NodePlaceHolder"))

                    ' first, set up a fake entry to fool the treeview into
                    systemFolderTag.DatabaseObject = Nothing
                    systemFolderTag.PopulateOnExpand = True
                    systemFolderTag.NodeKind = "SystemTables"
                    systemFolderNode.Tag = systemFolderTag

                    ' Each table gets its own new tag, so nodes never share one tag holding the
                    ' last table.
                    For Each objTable In objDatabase.Tables

                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objTable
                        stNodeInfo.PopulateOnExpand = False

                        ' IsSystemObject alone picks the destination node; the text is
                        ' schema-qualified, for example "dbo.Orders".
                        If objTable.IsSystemObject Then
                            trvNode = systemFolderNode.Nodes.Add(systemFolderNode.FullPath & "\" & objTable.Schema & "." & objTable.Name, objTable.Schema & "." & objTable.Name, TreeviewImages.Table, TreeviewImages.Table)
                        Else
                            ' The key for a user table also starts with the system folder's path.
                            ' With a folder path of "X\Tables\SystemTables", the table dbo.Orders
                            ' gets the key "X\Tables\SystemTables\dbo.Orders" although it sits
                            ' under Tables.
                            trvNode = trvParentNode.Nodes.Add(systemFolderNode.FullPath & "\" & objTable.Schema & "." & objTable.Name, objTable.Schema & "." & objTable.Name, TreeviewImages.Table, TreeviewImages.Table)
                        End If
                        trvNode.Tag = stNodeInfo
                    Next

                    ' Only a load triggered by checking a node expands both the system folder and
                    ' the parent.
                    If LoadingBecauseChecked Then
                        systemFolderNode.Expand()
                        trvParentNode.Expand()
                    End If

                ' Views follow the Tables pattern, with their own "System Views" folder. That
                ' folder's tag carries NodeKind "SystemTables".
                Case = "Views"
                    Dim systemFolderTag As stTreeNodeTag
                    Dim systemFolderNode As TreeNode
                    Dim trvNode As TreeNode

                    systemFolderTag = New stTreeNodeTag
                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    stNodeInfo.PopulateOnExpand = False
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    systemFolderNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\SystemViews", "System Views", TreeviewImages.ClosedFolder, TreeviewImages.ClosedFolder)
                    systemFolderNode.Nodes.Add(getControlMessageText(Me.Name, "m_NodePlaceHolder"))
                    ' first, set up a fake entry to fool the treeview into
                    systemFolderTag.DatabaseObject = Nothing
                    systemFolderTag.PopulateOnExpand = True
                    systemFolderTag.NodeKind = "SystemTables"
                    systemFolderNode.Tag = systemFolderTag

                    For Each objView In objDatabase.Views
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objView
                        stNodeInfo.PopulateOnExpand = False
                        If objView.IsSystemObject Then
                            trvNode = systemFolderNode.Nodes.Add(systemFolderNode.FullPath & "\" & objView.Schema & "." & objView.Name, objView.Schema & "." & objView.Name, TreeviewImages.View, TreeviewImages.View)
                        Else
                            trvNode = trvParentNode.Nodes.Add(systemFolderNode.FullPath & "\" & objView.Schema & "." & objView.Name, objView.Schema & "." & objView.Name, TreeviewImages.View, TreeviewImages.View)
                        End If
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        systemFolderNode.Expand()
                        trvParentNode.Expand()
                    End If

                ' Stored procedures follow the same split into a "System StoredProcedures" folder
                ' and the parent node.
                Case = "StoredProcedures"
                    Dim systemFolderTag As stTreeNodeTag
                    Dim systemFolderNode As TreeNode
                    Dim trvNode As TreeNode

                    systemFolderTag = New stTreeNodeTag
                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    stNodeInfo.PopulateOnExpand = False
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    systemFolderNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\SystemStoredProcedures", "System StoredProcedures", TreeviewImages.ClosedFolder, TreeviewImages.ClosedFolder)
                    systemFolderNode.Nodes.Add(getControlMessageText(Me.Name, "m_NodePlaceHolder"))
                    ' first, set up a fake entry to fool the treeview into
                    systemFolderTag.DatabaseObject = Nothing
                    systemFolderTag.PopulateOnExpand = True
                    systemFolderTag.NodeKind = "SystemStoredProcedures"
                    systemFolderNode.Tag = systemFolderTag

                    For Each objStoredProcedure In objDatabase.StoredProcedures
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objStoredProcedure
                        stNodeInfo.PopulateOnExpand = False
                        If objStoredProcedure.IsSystemObject Then
                            ' Keys here are only "schema.name", with no path, so they are unique
                            ' only within this collection. For example, dbo.usp_Load has the key
                            ' "dbo.usp_Load".
                            trvNode = systemFolderNode.Nodes.Add(objStoredProcedure.Schema & "." & objStoredProcedure.Name, objStoredProcedure.Schema & "." & objStoredProcedure.Name, TreeviewImages.StoredProcedure, TreeviewImages.StoredProcedure)
                        Else
                            trvNode = trvParentNode.Nodes.Add(objStoredProcedure.Schema & "." & objStoredProcedure.Name, objStoredProcedure.Schema & "." & objStoredProcedure.Name, TreeviewImages.StoredProcedure, TreeviewImages.StoredProcedure)
                        End If
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        systemFolderNode.Expand()
                        trvParentNode.Expand()
                    End If

                ' Functions are split like stored procedures, but the image also changes:
                ' SystemFunction for system functions and UserDefinedFunction for the others.
                Case "Functions"
                    Dim systemFolderTag As stTreeNodeTag
                    Dim systemFolderNode As TreeNode
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    systemFolderTag = New stTreeNodeTag
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    systemFolderNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\SystemStoredProcedures", "System Functions", TreeviewImages.ClosedFolder, TreeviewImages.ClosedFolder)
                    systemFolderNode.Nodes.Add(getControlMessageText(Me.Name, "m_NodePlaceHolder"))
                    ' first, set up a fake entry to fool the treeview into
                    systemFolderTag.DatabaseObject = Nothing
                    systemFolderTag.PopulateOnExpand = True
                    ' This folder's kind is "SystemFunction"; the Select here has no case with
                    ' that name.
                    systemFolderTag.NodeKind = "SystemFunction"
                    systemFolderNode.Tag = systemFolderTag

                    For Each objUserDefinedFunction In objDatabase.UserDefinedFunctions
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objUserDefinedFunction
                        stNodeInfo.PopulateOnExpand = False
                        If objUserDefinedFunction.IsSystemObject Then
                            trvNode = systemFolderNode.Nodes.Add(objUserDefinedFunction.Schema & "." & objUserDefinedFunction.Name, objUserDefinedFunction.Schema & "." & objUserDefinedFunction.Name, TreeviewImages.SystemFunction, TreeviewImages.SystemFunction)
                        Else
                            trvNode = trvParentNode.Nodes.Add(objUserDefinedFunction.Schema & "." & objUserDefinedFunction.Name, objUserDefinedFunction.Schema & "." & objUserDefinedFunction.Name, TreeviewImages.UserDefinedFunction, TreeviewImages.UserDefinedFunction)
                        End If
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        systemFolderNode.Expand()
                        trvParentNode.Expand()
                    End If

                ' Database DDL triggers are the only database-level list here filtered by
                ' IsSystemObject; system triggers are not shown at all, not even in a folder.
                Case "DatabaseTriggers"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objDatabaseTrigger In objDatabase.Triggers
                        If Not objDatabaseTrigger.IsSystemObject Then
                            stNodeInfo = New stTreeNodeTag
                            stNodeInfo.DatabaseObject = objDatabaseTrigger
                            stNodeInfo.PopulateOnExpand = False
                            trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objDatabaseTrigger.Name, objDatabaseTrigger.Name, TreeviewImages.Trigger, TreeviewImages.Trigger)
                            trvNode.Tag = stNodeInfo
                        End If
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Assemblies, user-defined data types, rules and defaults are listed without any
                ' system-object test, so every member of each collection appears.
                Case "Assemblies"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objSqlAssembly In objDatabase.Assemblies
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objSqlAssembly
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objSqlAssembly.Name, objSqlAssembly.Name, TreeviewImages.Assembly, TreeviewImages.Assembly)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "UserDefinedTypes"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    ' User-defined data types are shown with the SystemDataType image.
                    For Each objUserDefinedType In objDatabase.UserDefinedDataTypes
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objUserDefinedType
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objUserDefinedType.Name, objUserDefinedType.Name, TreeviewImages.SystemDataType, TreeviewImages.SystemDataType)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "Rules"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objRule In objDatabase.Rules
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objRule
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objRule.Name, objRule.Name, TreeviewImages.Rule, TreeviewImages.Rule)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "Defaults"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objDefault In objDatabase.Defaults
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objDefault
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objDefault.Name, objDefault.Name, TreeviewImages.Default, TreeviewImages.Default)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If


                ' Full-text catalogs, partition schemes and partition functions are added with
                ' text only.
                Case "FullTextCatalogs"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objFullTextCatalog In objDatabase.FullTextCatalogs
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objFullTextCatalog
                        stNodeInfo.PopulateOnExpand = False
                        ' Add with just the text gives the node no key and no explicit image, so
                        ' it shows the treeview's default image and cannot be found by key.
                        trvNode = trvParentNode.Nodes.Add(objFullTextCatalog.Name)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Same text-only pattern as full-text catalogs, over the database's partition
                ' schemes.
                Case "PartitionSchemes"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objPartitionScheme In objDatabase.PartitionSchemes
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objPartitionScheme
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(objPartitionScheme.Name)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Same text-only pattern, over the database's partition functions.
                Case "PartitionFunctions"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objPartitionFunction In objDatabase.PartitionFunctions
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objPartitionFunction
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(objPartitionFunction.Name)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Users, application roles, database roles, schemas and symmetric keys have no
                ' IsSystemObject test, so built-in members of those collections are listed
                ' alongside user-created ones.
                Case "Users"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objUser In objDatabase.Users
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objUser
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objUser.Name, objUser.Name, TreeviewImages.User, TreeviewImages.User)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Application roles share the Role image with database roles and server roles.
                Case "ApplicationRoles"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objApplicationRole In objDatabase.ApplicationRoles
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objApplicationRole
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objApplicationRole.Name, objApplicationRole.Name, TreeviewImages.Role, TreeviewImages.Role)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "DatabaseRoles"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objDatabaseRole In objDatabase.Roles
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objDatabaseRole
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objDatabaseRole.Name, objDatabaseRole.Name, TreeviewImages.Role, TreeviewImages.Role)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "Schemas"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objSchema In objDatabase.Schemas
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objSchema
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objSchema.Name, objSchema.Name, TreeviewImages.Schema, TreeviewImages.Schema)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Keys follow the usual path-plus-name form, for example "...\SymmetricKeys\MyKey"
                ' for a key named MyKey.
                Case "SymmetricKeys"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Database").Tag, stTreeNodeTag)
                    objDatabase = CType(stNodeInfo.DatabaseObject, Database)

                    For Each objSymmetricKey In objDatabase.SymmetricKeys
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objSymmetricKey
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objSymmetricKey.Name, objSymmetricKey.Name, TreeviewImages.SymmetricKey, TreeviewImages.SymmetricKey)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' The server-level cases read straight from g_objServer rather than from a tag's
                ' DatabaseObject.
                Case "Logins"
                    Dim trvNode As TreeNode

                    ' The Server ancestor's tag is read, then replaced by each login's new tag
                    ' inside the loop.
                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Server").Tag, stTreeNodeTag)

                    For Each objLogin In g_objServer.Logins
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objLogin
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objLogin.Name, objLogin.Name, TreeviewImages.Login, TreeviewImages.Login)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If


                Case "ServerRoles"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Server").Tag, stTreeNodeTag)

                    For Each objServerRole In g_objServer.Roles
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objServerRole
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objServerRole.Name, objServerRole.Name, TreeviewImages.Role, TreeviewImages.Role)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "LinkedServers"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Server").Tag, stTreeNodeTag)

                    For Each objLinkedServer In g_objServer.LinkedServers
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objLinkedServer
                        stNodeInfo.PopulateOnExpand = False
                        ' Linked servers use the text-only Add, like full-text catalogs, so they
                        ' have no key and no explicit image.
                        trvNode = trvParentNode.Nodes.Add(objLinkedServer.Name)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "Credentials"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Server").Tag, stTreeNodeTag)

                    ' Credentials use the usual path-plus-name key and the Credential image.
                    For Each objCredential In g_objServer.Credentials
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objCredential
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objCredential.Name, objCredential.Name, TreeviewImages.Credential, TreeviewImages.Credential)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "BackupDevices"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Server").Tag, stTreeNodeTag)

                    ' Backup devices use the usual path-plus-name key and the BackupDevice image.
                    For Each objBackupDevice In g_objServer.BackupDevices
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objBackupDevice
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objBackupDevice.Name, objBackupDevice.Name, TreeviewImages.BackupDevice, TreeviewImages.BackupDevice)
                        trvNode.Tag = stNodeInfo
                    Next

                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                Case "ServerTriggers"
                    Dim trvNode As TreeNode

                    stNodeInfo = CType(getParentTreeNode(trvParentNode, "Server").Tag, stTreeNodeTag)

                    ' Server-level DDL triggers are added without any system-object filter. They
                    ' reuse the image used for Defaults.
                    For Each objDdlTrigger In g_objServer.Triggers
                        stNodeInfo = New stTreeNodeTag
                        stNodeInfo.DatabaseObject = objDdlTrigger
                        stNodeInfo.PopulateOnExpand = False
                        trvNode = trvParentNode.Nodes.Add(trvParentNode.FullPath & "\" & objDdlTrigger.Name, objDdlTrigger.Name, TreeviewImages.Default, TreeviewImages.Default)
                        trvNode.Tag = stNodeInfo
                    Next

                    ' Like every case after Databases, expansion waits for a load caused by a
                    ' check.
                    If LoadingBecauseChecked Then
                        trvParentNode.Expand()
                    End If

                ' Any NodeKind not matched above, including the folder kinds SystemTables,
                ' SystemStoredProcedures and SystemFunction set in this method, only writes its
                ' kind to the status bar. The placeholder has already been removed by then.
                Case Else

                    tsStatus.Text = "Populate " & stNodeInfo.NodeKind


            End Select

        Catch ex As Exception
            ' Any failure, from SMO enumeration, the tag casts or LoadObjectTreeNode, goes to
            ' ShowError. Nodes added before the failure stay in the tree.
            ShowError(ex, strInitialToolstripText)
        Finally
            ' Removes the fetching message by restoring the captured text, then restores the
            ' cursor and resumes redrawing; this runs on success, on error and after Exit Sub.
            trvParentNode.Text = strInitialNodeText
            Me.Cursor = curCursor
            objectTreeView.EndUpdate()

        End Try

    End Sub

End Class
