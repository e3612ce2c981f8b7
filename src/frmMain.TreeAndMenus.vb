' Builds and drives the form's tree of SQL Server objects, and routes its menu commands to the
' form's do… routines. LoadObjectTree clears the tree and rebuilds it from an XML template under a
' server root node, recursing through LoadObjectTreeNode; expanding a node can fill it lazily
' through BeforeExpand, and AfterExpand then copies the node's check state onto the new children.
' AfterCheck spreads check changes up and down, using m_CheckValue to ignore the events that its
' own changes raise. LoadSelectedNodes gathers the checked nodes into m_SelectedNodes, and
' OutputNode sends one node to the matching output routine by the type of its database object.
' Option Compare Text makes the "=" and "<>" string tests here case-insensitive.
Option Compare Text

Imports System.Xml ' REQUIRED BY LOADOBJECTTREE - load XmlDocument with contents of 'ObjectTreeTemplate.xml'
Imports Microsoft.SqlServer.Management.Smo

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Re-entry guard for objectTreeView_AfterCheck: True while a user-started check change is
    ''' being spread, so that any AfterCheck raised during that work is skipped instead of spreading
    ''' again.
    ''' </summary>
    Private m_CheckValue As Boolean

    '/// ------------------------------------------------------
    Private Sub LoadObjectTree()
        Dim DefaultObjectTemplateFile As String
        Dim xmlTemplateNodes As XmlNodeList
        Dim xmlTemplateNode As XmlNode
        Dim trwServerNode As System.Windows.Forms.TreeNode
        Dim trwDetailsNode As System.Windows.Forms.TreeNode

        Const MeSection As String = ""

        Try

            Dim stTag As New stTreeNodeTag

            DefaultObjectTemplateFile = ""

            ' Other code reads this flag to tell a rebuild apart from user actions; it is cleared
            ' at the end of the Try block.
            m_LoadingTreeview = True

            g_objTrace.SetContext(COMPONENT_NAME, "LoadObjectTree", "")

            ' When not connected, the tree is neither cleared nor rebuilt, but the selection step
            ' after this If still runs on whatever nodes remain.
            If g_objOptions.Connection.State = enApplicationStates.STATE_CONNECTED Then

                ' Setup Template for the Object Tree //
                DefaultObjectTemplateFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "config\ObjectTreeTemplate.xml")

                g_objTrace.LogTrace("Check ObjectTree Template file '" & DefaultObjectTemplateFile & "' exists ")

                If Not System.IO.File.Exists(DefaultObjectTemplateFile) Then
                    MsgBox("File '" & DefaultObjectTemplateFile & "' does not exist")
                Else

                    ' Cleared before the rebuild so that, unless something assigns it while the
                    ' tree loads, the selection step below falls back to the root node.
                    m_ndxWorkingDatabase = Nothing

                    ' Load up the XmlDocument with the contents of 'ObjectTreeTemplate.xml' //
                    m_xmlDocument.Load(DefaultObjectTemplateFile)

                    ' Select all 'child' nodes - these will be added to the 'ROOT' node of the treeview //
                    xmlTemplateNodes = m_xmlDocument.SelectNodes("Node/Node")

                    With Me.objectTreeView
                        .ImageList = Me.imgTreeview
                        .Nodes.Clear()
                        ' BeginUpdate stops the TreeView from repainting while many nodes are
                        ' added; the matching EndUpdate comes after the template loop.
                        .BeginUpdate()
                    End With

                    ' Add the 'root' node - this is the name of the server to connect to //
                    trwServerNode = objectTreeView.Nodes.Add(g_objServer.Name, g_objServer.Name, TreeviewImages.Server, TreeviewImages.Server)

                    ' Add the node tag object //
                    stTag.DatabaseObject = g_objServer
                    stTag.NodeKind = "Server"
                    stTag.PopulateOnExpand = False

                    ' Add 'child' items for the 'ROOT' node //
                    With g_objServer

                        ' Setup defaults //
                        .SetDefaultInitFields(GetType(Microsoft.SqlServer.Management.Smo.Default), New String() {"Name"})
                        .SetDefaultInitFields(GetType(BackupDevice), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Check), New String() {"Name", "CreateDate", "DateLastModified", "IsEnabled", "IsChecked", "Text"})
                        .SetDefaultInitFields(GetType(Column), New String() {"Computed", "DataType", "DataTypeSchema", "Default", "ID", "Identity", "InPrimaryKey", "IsForeignKey", "IsFullTextIndexed", "IsPersisted", "Name", "NotForReplication", "Nullable", "NumericPrecision", "NumericScale", "SystemType", "XmlSchemaNamespaceSchema"})
                        .SetDefaultInitFields(GetType(Credential), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Database), New String() {"Name", "IsSystemObject"})
                        .SetDefaultInitFields(GetType(DatabaseRole), New String() {"Name"})
                        .SetDefaultInitFields(GetType(DefaultConstraint), New String() {"Text"})
                        .SetDefaultInitFields(GetType(ExtendedProperty), New String() {"Name", "Value"})
                        .SetDefaultInitFields(GetType(ForeignKey), New String() {"Name", "IsChecked", "NotForReplication"})
                        .SetDefaultInitFields(GetType(ForeignKeyColumn), New String() {"Name"})
                        .SetDefaultInitFields(GetType(FullTextCatalog), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Index), New String() {"Name", "IsClustered", "IndexKeyType", "FillFactor"})
                        .SetDefaultInitFields(GetType(IndexedColumn), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Login), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Microsoft.SqlServer.Management.Smo.View), New String() {"Name", "CreateDate", "IsSystemObject", "Schema"})
                        .SetDefaultInitFields(GetType(PartitionFunction), New String() {"Name"})
                        .SetDefaultInitFields(GetType(PartitionScheme), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Microsoft.SqlServer.Management.Smo.Rule), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Microsoft.SqlServer.Management.Smo.Schema), New String() {"Name"})
                        .SetDefaultInitFields(GetType(ServerRole), New String() {"Name"})
                        .SetDefaultInitFields(GetType(SqlAssembly), New String() {"Name"})
                        .SetDefaultInitFields(GetType(StoredProcedure), New String() {"Name", "CreateDate", "IsSystemObject", "Schema"})
                        .SetDefaultInitFields(GetType(SymmetricKey), New String() {"Name"})
                        .SetDefaultInitFields(GetType(Table), New String() {"Name", "CreateDate", "IsSystemObject", "Schema"})
                        .SetDefaultInitFields(GetType(Trigger), New String() {"Name"})
                        .SetDefaultInitFields(GetType(User), New String() {"Name"})
                        .SetDefaultInitFields(GetType(UserDefinedDataType), New String() {"Name"})
                        .SetDefaultInitFields(GetType(UserDefinedFunction), New String() {"Name", "CreateDate", "IsSystemObject", "Schema"})

                    End With

                    ' The tag is set only after the server's defaults are configured, and the
                    ' server's name is also used as the node key.
                    trwServerNode.Tag = stTag

                    ' Added before any template node, so the server node's FirstNode is this
                    ' Details node. Its key is the server name plus "__Details", and its caption
                    ' comes from getControlMessageText.
                    trwDetailsNode = trwServerNode.Nodes.Add(g_objServer.Name & "__Details", CStr(getControlMessageText(Me.Name, "OutputDetails", g_objServer.Name)), TreeviewImages.Details, TreeviewImages.Details)

                    trwDetailsNode.ForeColor = Color.RoyalBlue

                    ' The code reuses stTag after setting it to Nothing, so stTreeNodeTag must be
                    ' a value type. Assigning Nothing resets every field to its default, and the
                    ' server node keeps the copy that was stored in its Tag earlier.
                    stTag = Nothing

                    stTag.DatabaseObject = g_objServer
                    stTag.NodeKind = "ServerInfo"
                    stTag.PopulateOnExpand = False

                    trwDetailsNode.Tag = stTag

                    For Each xmlTemplateNode In xmlTemplateNodes
                        ' Item is Nothing for the top-level folders, and PopulateChildNodes is
                        ' True, so each template branch is copied down until the recursion reaches
                        ' a Database-kind node.
                        LoadObjectTreeNode(xmlTemplateNode, trwServerNode, Nothing, True, True)
                    Next

                    trwServerNode.Expand()

                    ' Expands the Details node added above.
                    trwServerNode.FirstNode.Expand()

                    objectTreeView.EndUpdate()

                End If

            End If

            ' Runs on every path, including when the template file is missing or the connection is
            ' down. If the tree has no nodes, nothing is selected.
            If m_ndxWorkingDatabase Is Nothing Then

                g_objTrace.LogTrace("Workingdatabase is nothing. Select the 1st node in the tree")

                If objectTreeView.Nodes.Count > 0 Then
                    objectTreeView.SelectedNode = objectTreeView.Nodes(0)
                End If

            Else

                g_objTrace.LogTrace("Expand and select Working Database node: " & m_ndxWorkingDatabase.Text.Trim)

                m_ndxWorkingDatabase.Expand()
                objectTreeView.SelectedNode = m_ndxWorkingDatabase

            End If

            m_LoadingTreeview = False

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one folder node for xmlSourceNode under trwParentNode and recurses into the template's
    ''' Node children. Item is copied onto every node that is created and passed down unchanged.
    ''' With PopulateChildNodes False, only the node itself is added and its template children are
    ''' skipped.
    ''' </summary>
    Private Sub LoadObjectTreeNode(ByVal xmlSourceNode As XmlNode, ByVal trwParentNode As System.Windows.Forms.TreeNode, ByVal Item As Object, ByVal CreateChildPlaceholderNode As Boolean, ByVal PopulateChildNodes As Boolean)
        Dim xmlChildNodes As XmlNodeList
        Dim xmlChildNode As XmlNode
        Dim trwChildNode As System.Windows.Forms.TreeNode
        Dim strChildNodeCaption As String

        Const MeSection As String = ""

        Try

            strChildNodeCaption = getAttribute(xmlSourceNode, "Caption")

            ' The key is the parent's FullPath plus "\" plus the caption. For example, a
            ' "Databases" caption under a server root named SRV gets the key "SRV\Databases".
            trwChildNode = trwParentNode.Nodes.Add(trwParentNode.FullPath & "\" & strChildNodeCaption, strChildNodeCaption, TreeviewImages.ClosedFolder, TreeviewImages.ClosedFolder)

            Dim stTag As New stTreeNodeTag

            stTag.NodeKind = getAttribute(xmlSourceNode, "NodeKind")
            ' Only an attribute value of exactly "1" turns on lazy filling. A missing attribute,
            ' or any other value, gives False, and OnBeforeExpand will then not fill the node.
            stTag.PopulateOnExpand = (getAttribute(xmlSourceNode, "PopulateOnExpand") = "1")
            stTag.DatabaseObject = Item

            trwChildNode.Tag = stTag

            If PopulateChildNodes AndAlso xmlSourceNode.HasChildNodes Then
                xmlChildNodes = xmlSourceNode.SelectNodes("Node")
                For Each xmlChildNode In xmlChildNodes
                    ' Database-kind template nodes are added without their own template children,
                    ' and the recursion stops there. Their sub-folders must come from the lazy
                    ' fill when they are expanded.
                    If getAttribute(xmlChildNode, "NodeKind") = "Database" Then
                        LoadObjectTreeNode(xmlChildNode, trwChildNode, Item, CreateChildPlaceholderNode, False)
                    Else
                        LoadObjectTreeNode(xmlChildNode, trwChildNode, Item, CreateChildPlaceholderNode, PopulateChildNodes)
                    End If
                Next
            End If

            ' String.Equals is an ordinal, case-sensitive comparison that Option Compare Text does
            ' not affect, so only the exact spelling "Databases" causes the expand. It runs after
            ' the children are added, so they are shown at once.
            If getAttribute(xmlSourceNode, "NodeKind").Equals("Databases") Then
                trwChildNode.Expand()
            End If

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first, pre-order walk, so a parent is added to m_SelectedNodes before its descendants.
    ''' Children are visited even when their parent is unchecked.
    ''' </summary>
    Private Sub LoadSelectedNode(ByVal node As TreeNode)
        Const MeSection As String = ""

        Try
            Dim trwChildNode As System.Windows.Forms.TreeNode

            g_objTrace.SetContext(COMPONENT_NAME, "LoadSelectedNode", "")

            If node.Checked Then
                ' Checked nodes whose caption is "*" are left out of the selection.
                If node.Text <> "*" Then
                    m_SelectedNodes.Add(node)
                End If
            End If


            For Each trwChildNode In node.Nodes
                LoadSelectedNode(trwChildNode)

            Next

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try
    End Sub

    Private Sub LoadSelectedNodes()
        Const MeSection As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadSelectedNodes", "")

            ' Clearing first keeps entries from an earlier walk out of the list.
            m_SelectedNodes.Clear()

            ' Only the subtree of the first root node is walked. With an empty tree, Nodes(0)
            ' throws, and ShowError reports the exception.
            LoadSelectedNode(objectTreeView.Nodes(0))

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try
    End Sub

    '/// ------------------------------------------------------
    Private Sub m_frmConnect_CloseSplash() Handles m_frmConnect.CloseSplash
        ' Raised by the connect form to close the splash form.
        m_frmSplash.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        ' Display the 'about' dialog //
        doAbout()
    End Sub

    Private Sub mnuCollapseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapseAll.Click
        Const MeSection As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "mnuCollapseAll_Click", "")

            If objectTreeView.Nodes.Count > 0 Then
                ' Acts only on the first root node, the server node added by LoadObjectTree.
                objectTreeView.Nodes(0).Collapse()
            End If

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try
    End Sub

    Private Sub mnuCollapseBranch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapseBranch.Click
        Const MeSection As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "mnuCollapseBranch_Click", "")

            If Not objectTreeView.SelectedNode Is Nothing Then
                objectTreeView.SelectedNode.Collapse()
            End If

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConnect.Click
        doConnect()
    End Sub

    Private Sub mnuDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDisconnect.Click
        doDisConnect()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Close the form (will close the app) //
        Me.Close()
    End Sub

    Private Sub mnuExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExport.Click
        ' Export the object definitions //
        doExport()
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuApplicationHelp.Click
        ' Display Application Help Content //
        doHelp()
    End Sub


    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        ' Display the Configure SERVPRINTAW dialog //
        doOptions()
    End Sub

    Private Sub mnuPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPreview.Click
        ' Preview the object definitions //
        doPreview()
    End Sub

    Private Sub mnuPreviewClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPreviewClipboard.Click
        ' Preview the Clipboard //
        doPreviewUsingClipboard()
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
        ' Print the object defintions //
        doPrint()

    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        ' Refresh the object tree //
        doRefresh()
    End Sub

    Private Sub mnuUncheckAllNodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUncheckAllNodes.Click
        Dim i As Integer

        ' Each root is cleared from its children up. Setting a root's Checked raises AfterCheck,
        ' and because the guard is clear at that point, the usual spreading runs as well.
        For i = 0 To objectTreeView.Nodes.Count - 1
            CheckChildren(objectTreeView.Nodes(i), False)
            objectTreeView.Nodes(i).Checked = False
        Next
    End Sub

    Private Sub objectTreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles objectTreeView.AfterCheck
        Dim node As System.Windows.Forms.TreeNode
        Const MeSection As String = "Entry"  'This is the message that should show in error logging


        Try
            ' Only the outermost AfterCheck passes this test. Events raised while the children and
            ' parents are updated find the flag True and do nothing.
            If m_CheckValue = False Then
                m_CheckValue = True

                ' The code only executes if the user caused the checked event.
                node = e.Node
                ' Children follow the node's new state first. Parents are then passed False,
                ' starting at node.Parent, which is Nothing for a root node.
                CheckChildren(node, node.Checked)
                CheckParents(node.Parent, False)
                ' Reset only when no exception is thrown. The Catch block leaves the flag as it
                ' is.
                m_CheckValue = False
            End If

        Catch ex As Exception
            ShowError(ex, MeSection)  'Generic error handler for error shown above
        End Try
    End Sub

    Public Sub objectTreeView_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles objectTreeView.AfterExpand
        Const MeSection As String = ""

        Try

            ' Children filled by OnBeforeExpand appear before this event, so copying the state
            ' here extends a check on a folder to children that were loaded later. The node's own
            ' state is saved and put back afterwards, so the copy cannot change it.
            Dim saveCheckState As Boolean = e.Node.Checked


            g_objTrace.SetContext(COMPONENT_NAME, "", "")
            CheckChildren(e.Node, e.Node.Checked)
            e.Node.Checked = saveCheckState


        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try
    End Sub

    Private Sub OnBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles objectTreeView.BeforeExpand
        Dim stTag As stTreeNodeTag
        Const MeSection As String = "Entry"  'This is the message that should show in error logging


        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OnBeforeExpand", "")

            ' The Tag, held as Object, is converted back to the tag type, and its PopulateOnExpand
            ' decides whether the node is filled from the server.
            stTag = e.Node.Tag

            If stTag.PopulateOnExpand Then
                g_objTrace.Context = "Populate node: " & e.Node.Text & ". NodeKind: " & stTag.NodeKind
                ' Runs on every expansion for as long as the tag's flag stays True.
                PopulateTreeviewNode(e.Node, False)
            Else
                tsStatus.Text = ""

            End If
        Catch ex As Exception
            ShowError(ex, MeSection)  'Generic error handler for error shown above
        End Try

    End Sub

    ''' <summary>
    ''' Writes one node to the preview. NodeCount is passed ByRef, so the caller's counter goes up
    ''' across calls; if it is 4 on entry, it is 5 on return and progress shows 5.
    ''' </summary>
    Friend Sub OutputNode(ByVal Node As System.Windows.Forms.TreeNode, ByRef NodeCount As Integer)
        Const MeSection As String = ""

        Try
            Dim stTag As stTreeNodeTag

            g_objTrace.SetContext(COMPONENT_NAME, "OutputNode", "")

            stTag = Node.Tag

            NodeCount += 1

            ' Update the progress indicator to let the user know where we are in the writing process...
            g_frmPreview.UpdateOverallProgress(NodeCount)


            ' Output the node in report format in the Print Preview Window //
            Select Case True
                Case TypeOf stTag.DatabaseObject Is Table
                    OutputDatabaseObjects.DatabaseObjectTable.OutputTable(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is Microsoft.SqlServer.Management.Smo.View
                    OutputDatabaseObjects.DatabaseObjectView.OutputView(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is StoredProcedure
                    OutputDatabaseObjects.DatabaseObjectStoredProcedure.OutputStoredProcedure(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is ApplicationRole
                    OutputDatabaseObjects.DatabaseObjectApplicationRole.OutputApplicationRole(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is DatabaseRole
                    OutputDatabaseObjects.DatabaseObjectDatabaseRole.OutputDatabaseRole(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is UserDefinedFunction
                    OutputDatabaseObjects.DatabaseObjectFunction.OutputFunction(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is DatabaseDdlTrigger
                    OutputDatabaseObjects.DatabaseObjectTrigger.OutputTrigger(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is SqlAssembly
                    OutputDatabaseObjects.DatabaseObjectAssembly.OutputDatabaseAssembly(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is UserDefinedDataType
                    OutputDatabaseObjects.DatabaseObjectUserDefinedDataType.OutputUserDefinedDataType(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is Microsoft.SqlServer.Management.Smo.Rule
                    OutputDatabaseObjects.DatabaseObjectRule.OutputRule(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is Microsoft.SqlServer.Management.Smo.Default
                    OutputDatabaseObjects.DatabaseObjectDefault.OutputDefault(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is User
                    OutputDatabaseObjects.DatabaseObjectUser.OutputUser(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is Microsoft.SqlServer.Management.Smo.Schema
                    OutputDatabaseObjects.DatabaseObjectSchema.OutputSchema(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is Login
                    OutputDatabaseObjects.DatabaseObjectLogin.OutputLogin(stTag.DatabaseObject, Node)

                Case TypeOf stTag.DatabaseObject Is ServerRole
                    OutputDatabaseObjects.DatabaseObjectServerRole.OutputServerRole(stTag.DatabaseObject, Node)

                ' These NodeKind tests are case-insensitive because of Option Compare Text. The
                ' ServerInfo tag's DatabaseObject is the Server object, which matches none of the
                ' type cases above, so it reaches this case.
                Case stTag.NodeKind = "DatabaseInfo"
                    OutputDatabaseObjects.DatabaseObjectDatabase.OutputDatabase(stTag.DatabaseObject, Node)

                Case stTag.NodeKind = "ServerInfo"
                    OutputDatabaseObjects.DatabaseObjectServer.OutputServer(stTag.DatabaseObject, Node)

            End Select

        Catch ex As Exception
            ShowError(ex, MeSection)
        End Try
    End Sub

End Class
