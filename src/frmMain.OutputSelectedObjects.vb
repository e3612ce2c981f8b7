' Outputs the objects the user picked in the server tree by walking the selection twice. The first
' pass only counts how many objects will be output, so the preview form's overall progress can be
' sized before any work starts. The second pass hands each object to OutputNode with the running
' count: a selected leaf node is output as it stands, while a node whose first child is the '*'
' entry stands for a whole category, such as all tables of a database or all logins of the server,
' and is expanded from the matching SMO collection into temporary tree nodes. Between the passes
' the SMO helper classes are initialised and the server is told which properties to load for each
' object type. Both passes must classify nodes the same way, or the total given to the progress
' bar and the progress actually reported will disagree. Option Compare Text makes the NodeKind
' cases and the '*' test ignore letter case.
Option Compare Text

Imports Microsoft.SqlServer.Management.Smo
Imports SQLServerPrint2005.OutputDatabaseObjects

Partial Public Class frmMain
        Inherits System.Windows.Forms.Form




#Region "Privates"
    ''' <summary>
    ''' Reads m_SelectedNodes and the global g_objServer, sets the global printing mode and drives
    ''' g_frmPreview's overall progress. It returns nothing to its caller; a failure anywhere in
    ''' either pass is reported through basMain.ShowError instead of being thrown.
    ''' </summary>
    Private Sub OutputSelectedObjects(ByVal OutputType As basMain.enOutputType)

        Dim strCurrentMethod As String = ""

        ' One Try covers both passes, so an exception in either stops the whole run at that point;
        ' objects already handed to OutputNode before the failure stay output.
        Try

            ' Working variables shared by both passes. objSelectedServerTag starts as the tag of
            ' the selected node and, once a category is recognised, is replaced by the tag of the
            ' Database or Server node above it.
            Dim objNode As TreeNode
            Dim intNodeCount As Integer
            Dim objSelectedServerTag As basMain.stTreeNodeTag

            ' One typed variable per SMO object kind. Used as For Each control variables in the
            ' output pass, they make each collection item be converted to that SMO type as it is
            ' read.
            Dim objSelectedDatabase As Database
            Dim objSelectedTable As Table
            Dim objSelectedView As View
            Dim objSelectedStoredProcedure As StoredProcedure
            Dim objSelectedUserDefinedFunction As UserDefinedFunction
            Dim objSelectedTrigger As DatabaseDdlTrigger
            Dim objSelectedAssembly As SqlAssembly
            Dim objSelectedUserDefinedDataType As UserDefinedDataType
            Dim objSelectedRule As Rule
            Dim objSelectedDefault As [Default]
            Dim objSelectedFullTextCatalog As FullTextCatalog
            Dim objSelectedPartitionScheme As PartitionScheme
            Dim objSelectedPartitionFunction As PartitionFunction
            Dim objSelectedUser As User

            Dim objSelectedApplicationRole As ApplicationRole
            Dim objSelectedDatabaseRole As DatabaseRole
            Dim objSelectedSchema As Schema
            Dim objSelectedSymmetricKey As SymmetricKey
            Dim objSelectedLogin As Login
            Dim objSelectedServerRole As ServerRole
            Dim objSelectedLinkedServer As LinkedServer
            Dim objSelectedCredential As Credential
            Dim objSelectedServerBackupDevice As BackupDevice
            Dim objSelectedServerTrigger As Trigger


            ' Attributes trace output from here on to this component and method.
            basMain.g_objTrace.SetContext(COMPONENT_NAME, "OutputSelectedObjects", "")

            ' The counting pass totals the objects that will be output, so the total starts at
            ' zero before the selection is walked.
            intNodeCount = 0

            ' Set before any output starts, so code that reads g_CurrentPrintingMode during this
            ' run sees that object details are being printed.
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            ' Counting pass. Each selected node falls into one of three cases, the same three the
            ' output pass uses: a leaf, an unexpanded category, or a node with real children.
            ' Example: a selected Tables node whose database holds 12 tables, plus one selected
            ' leaf view, gives 12 + 1 = 13.
            For Each objNode In Me.m_SelectedNodes

                ' The node's own tag supplies NodeKind, which picks the category case below.
                objSelectedServerTag = objNode.Tag

                ' A node with no children is a single object and counts as one.
                If objNode.FirstNode Is Nothing Then

                    intNodeCount = intNodeCount + 1

                ElseIf objNode.FirstNode.Text = "*" Then

                    ' Reached only when the first child is the '*' entry, so the category's
                    ' objects are counted straight from the SMO collection rather than from tree
                    ' children. A node whose first child is anything else matches neither branch
                    ' and adds nothing, here or in the output pass.
                    Select Case objSelectedServerTag.NodeKind

                        ' Database-level categories climb to the nearest Database node with
                        ' getParentTreeNode and read the Database object from that node's tag; the
                        ' category contributes the collection's Count.
                        Case "Tables"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            ' When the collection reference is Nothing the category adds nothing
                            ' to the total.
                            If objSelectedDatabase.Tables Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Tables.Count
                            End If

                        Case "Views"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Views Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Views.Count
                            End If

                        Case "StoredProcedures"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject
                            intNodeCount = intNodeCount + objSelectedDatabase.StoredProcedures.Count


                        Case "Functions"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.UserDefinedFunctions Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.UserDefinedFunctions.Count
                            End If


                        ' Counts Database.Triggers, the database-scoped DDL triggers, not the
                        ' triggers attached to individual tables.
                        Case "DatabaseTriggers"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Triggers Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Triggers.Count
                            End If

                        Case "Assemblies"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Assemblies Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Assemblies.Count
                            End If


                        ' The UserDefinedTypes node is counted from UserDefinedDataTypes, the same
                        ' collection the output pass walks for this kind.
                        Case "UserDefinedTypes"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.UserDefinedDataTypes Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.UserDefinedDataTypes.Count
                            End If



                        Case "Rules"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Rules Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Rules.Count
                            End If


                        Case "Defaults"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Defaults Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Defaults.Count
                            End If

                        Case "FullTextCatalogs"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject
                            intNodeCount = intNodeCount + objSelectedDatabase.FullTextCatalogs.Count

                        Case "PartitionSchemes"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.PartitionSchemes Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.PartitionSchemes.Count
                            End If

                        Case "PartitionFunctions"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.PartitionFunctions Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.PartitionFunctions.Count
                            End If


                        Case "Users"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Users Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Users.Count
                            End If

                        Case "ApplicationRoles"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.ApplicationRoles Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.ApplicationRoles.Count
                            End If


                        ' The DatabaseRoles node is counted from the database's Roles collection.
                        Case "DatabaseRoles"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Roles Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Roles.Count
                            End If


                        Case "Schemas"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.Schemas Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.Schemas.Count
                            End If


                        Case "SymmetricKeys"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag

                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            If objSelectedDatabase.SymmetricKeys Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + objSelectedDatabase.SymmetricKeys.Count
                            End If


                        ' Server-level categories read their collections from the global
                        ' g_objServer directly, with no parent lookup in this pass.
                        Case "Logins"

                            If g_objServer.Logins Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + g_objServer.Logins.Count
                            End If


                        ' The ServerRoles node counts the server's own Roles collection, separate
                        ' from the database roles counted above.
                        Case "ServerRoles"

                            If g_objServer.Roles Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + g_objServer.Roles.Count
                            End If


                        Case "LinkedServers"

                            If g_objServer.LinkedServers Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + g_objServer.LinkedServers.Count
                            End If


                        Case "Credentials"

                            If g_objServer.Credentials Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + g_objServer.Credentials.Count
                            End If


                        Case "BackupDevices"

                            If g_objServer.BackupDevices Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + g_objServer.BackupDevices.Count
                            End If

                        ' Server-scoped triggers come from Server.Triggers, a separate collection
                        ' from the database triggers counted earlier.
                        Case "ServerTriggers"

                            If g_objServer.Triggers Is Nothing Then
                                'Do Nothing
                            Else
                                intNodeCount = intNodeCount + g_objServer.Triggers.Count
                            End If


                        ' Any other kind of unexpanded node counts as one, matching the Case Else
                        ' in the output pass, which advances the progress by one for it.
                        Case Else

                            intNodeCount = intNodeCount + 1

                    End Select

                End If

            Next

            ' Sizes the overall progress with the total, so it has to run before the first
            ' OutputNode call below. An empty selection gives a total of 0.
            g_frmPreview.InitOverallProgress(intNodeCount)

            ' Each helper class is initialised once per run, after counting and before the first
            ' object is output.
            DatabaseObjectApplicationRole.Initialise()
            DatabaseObjectAssembly.Initialise()
            DatabaseObjectDatabase.Initialise()
            DatabaseObjectDatabaseRole.Initialise()
            DatabaseObjectDefault.Initialise()
            DatabaseObjectFunction.Initialise()
            DatabaseObjectLogin.Initialise()
            DatabaseObjectRule.Initialise()
            DatabaseObjectSchema.Initialise()
            DatabaseObjectServer.Initialise()
            DatabaseObjectServerRole.Initialise()
            DatabaseObjectStoredProcedure.Initialise()
            DatabaseObjectTable.Initialise()
            DatabaseObjectTrigger.Initialise()
            DatabaseObjectUser.Initialise()
            DatabaseObjectUserDefinedDataType.Initialise()
            DatabaseObjectView.Initialise()

            ' SetDefaultInitFields tells SMO which properties to load in the same query when
            ' objects of a type are retrieved, so later reads of those properties do not each go
            ' back to the server. Properties left out are still fetched on demand the first time
            ' they are read.
            With g_objServer

                .SetDefaultInitFields(GetType([Default]), New String() {"Name"})

                .SetDefaultInitFields(GetType(BackupDevice), New String() {"Name"})

                ' Check constraints load their name, creation and change dates, enabled and
                ' checked state, and their Text definition together.
                .SetDefaultInitFields(GetType(Check), _
                                           New String() { _
                                           "Name", _
                                           "CreateDate", _
                                           "DateLastModified", _
                                           "IsEnabled", _
                                           "IsChecked", _
                                           "Text"})

                ' Columns load type, key, identity, computed, persisted and nullability details
                ' together with the name, so walking a table's columns does not fetch each of
                ' these one by one.
                .SetDefaultInitFields(GetType(Column), _
                                      New String() { _
                                      "Computed", _
                                      "DataType", _
                                      "DataTypeSchema", _
                                      "Default", _
                                      "ID", _
                                      "Identity", _
                                      "InPrimaryKey", _
                                      "IsForeignKey", _
                                      "IsFullTextIndexed", _
                                      "IsPersisted", _
                                      "Name", _
                                      "NotForReplication", _
                                      "Nullable", _
                                      "NumericPrecision", _
                                      "NumericScale", _
                                      "SystemType", _
                                      "XmlSchemaNamespaceSchema"})

                .SetDefaultInitFields(GetType(Credential), New String() {"Name"})

                ' Databases load only their name and whether they are system objects.
                .SetDefaultInitFields(GetType(Database), _
                                      New String() { _
                                      "Name", _
                                      "IsSystemObject"})


                .SetDefaultInitFields(GetType(DatabaseRole), New String() {"Name"})

                ' Default constraints load only their Text.
                .SetDefaultInitFields(GetType(DefaultConstraint), New String() {"Text"})

                ' Extended properties load name and value together.
                .SetDefaultInitFields(GetType(ExtendedProperty), New String() {"Name", "Value"})


                ' Foreign keys load name, checked state and the not-for-replication flag.
                .SetDefaultInitFields(GetType(ForeignKey), _
                                      New String() { _
                                      "Name", _
                                      "IsChecked", _
                                      "NotForReplication"})

                .SetDefaultInitFields(GetType(ForeignKeyColumn), New String() {"Name"})


                .SetDefaultInitFields(GetType(FullTextCatalog), New String() {"Name"})


                ' Indexes load name, clustered flag, key type (primary key, unique key or plain
                ' index) and fill factor.
                .SetDefaultInitFields(GetType(Index), _
                                      New String() { _
                                      "Name", _
                                      "IsClustered", _
                                      "IndexKeyType", _
                                      "FillFactor"})


                .SetDefaultInitFields(GetType(IndexedColumn), New String() {"Name"})


                .SetDefaultInitFields(GetType(Login), New String() {"Name"})

                ' Views, stored procedures, tables and user-defined functions share one field
                ' list: Name, CreateDate, IsSystemObject and Schema. Schema and Name are what the
                ' output pass joins into the node text for these kinds.
                .SetDefaultInitFields(GetType(View), _
                                      New String() { _
                                      "Name", _
                                      "CreateDate", _
                                      "IsSystemObject", _
                                      "Schema"})


                ' PartitionFunction and the other single-field types that follow load just Name,
                ' so any other property read later is fetched per object.
                .SetDefaultInitFields(GetType(PartitionFunction), New String() {"Name"})

                .SetDefaultInitFields(GetType(PartitionScheme), New String() {"Name"})

                .SetDefaultInitFields(GetType(Rule), New String() {"Name"})

                .SetDefaultInitFields(GetType(Schema), New String() {"Name"})

                .SetDefaultInitFields(GetType(ServerRole), New String() {"Name"})

                .SetDefaultInitFields(GetType(SqlAssembly), New String() {"Name"})

                .SetDefaultInitFields( _
                    GetType(StoredProcedure), _
                    New String() { _
                    "Name", _
                    "CreateDate", _
                    "IsSystemObject", _
                    "Schema"})

                .SetDefaultInitFields(GetType(SymmetricKey), New String() {"Name"})

                .SetDefaultInitFields( _
                    GetType(Table), _
                    New String() { _
                    "Name", _
                    "CreateDate", _
                    "IsSystemObject", _
                    "Schema"})

                .SetDefaultInitFields(GetType(Trigger), New String() {"Name"})

                .SetDefaultInitFields(GetType(User), New String() {"Name"})

                .SetDefaultInitFields(GetType(UserDefinedDataType), New String() {"Name"})

                .SetDefaultInitFields( _
                    GetType(UserDefinedFunction), _
                    New String() { _
                    "Name", _
                    "CreateDate", _
                    "IsSystemObject", _
                    "Schema"})

            End With
            ' Output pass: the running count restarts at zero and is passed to OutputNode with
            ' each object; the Case Else below advances it itself.
            intNodeCount = 0

            ' Walks the same selection with the same three-way classification as the counting
            ' pass.
            For Each objNode In Me.m_SelectedNodes

                objSelectedServerTag = objNode.Tag

                ' A leaf node is output as it is, carrying its own tag.
                If objNode.FirstNode Is Nothing Then

                    OutputNode(objNode, intNodeCount)

                ElseIf objNode.FirstNode.Text = "*" Then

                    ' For an unexpanded category, each object in the SMO collection is output
                    ' through a temporary TreeNode built here and not added to the tree.
                    Select Case objSelectedServerTag.NodeKind

                        Case "Tables"

                            ' Tag of the enclosing Database node. This tag is then reused for
                            ' every table: its DatabaseObject is switched from the Database to the
                            ' current table.
                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedTable In objSelectedDatabase.Tables

                                ' The tag is pointed at the current table and marked not to
                                ' populate on expand before it is attached, so the node handed to
                                ' OutputNode carries this one table.
                                objSelectedServerTag.DatabaseObject = objSelectedTable
                                objSelectedServerTag.PopulateOnExpand = False

                                If objSelectedTable.IsSystemObject Then
                                    ' Node text is 'schema.name'; for example schema dbo and table
                                    ' Orders give 'dbo.Orders'.
                                    objNode = New TreeNode(objSelectedTable.Schema.ToString & "." & objSelectedTable.Name)

                                Else
                                    objNode = New TreeNode(objSelectedTable.Schema.ToString & "." & objSelectedTable.Name)

                                End If

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                ' The temporary node is dropped right after output. objNode is
                                ' also the outer loop variable, but reassigning it does not change
                                ' which selected node comes next, because For Each advances
                                ' through the collection's enumerator.
                                objNode = Nothing
                                ' DoEvents lets the form handle pending messages, such as a cancel
                                ' request, between objects. On cancel only this inner loop is left
                                ' here; the check at the end of the outer loop then ends the run.
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Views follow the same steps as tables: parent Database tag, tag reused
                        ' per object, 'schema.name' text, output, then a yield and a cancel check.
                        Case "Views"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedView In objSelectedDatabase.Views

                                objSelectedServerTag.DatabaseObject = objSelectedView
                                objSelectedServerTag.PopulateOnExpand = False

                                If objSelectedView.IsSystemObject Then
                                    objNode = New TreeNode(objSelectedView.Schema.ToString & "." & objSelectedView.Name)

                                Else
                                    objNode = New TreeNode(objSelectedView.Schema.ToString & "." & objSelectedView.Name)

                                End If

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Stored procedures are named 'schema.name' as well, built in a single
                        ' statement.
                        Case "StoredProcedures"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedStoredProcedure In objSelectedDatabase.StoredProcedures

                                objSelectedServerTag.DatabaseObject = objSelectedStoredProcedure
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedStoredProcedure.Schema.ToString & "." & objSelectedStoredProcedure.Name)
                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Functions are read from UserDefinedFunctions and named 'schema.name'.
                        Case "Functions"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedUserDefinedFunction In objSelectedDatabase.UserDefinedFunctions

                                objSelectedServerTag.DatabaseObject = objSelectedUserDefinedFunction
                                objSelectedServerTag.PopulateOnExpand = False

                                If objSelectedUserDefinedFunction.IsSystemObject Then
                                    objNode = New TreeNode(objSelectedUserDefinedFunction.Schema.ToString & "." & objSelectedUserDefinedFunction.Name)

                                Else
                                    objNode = New TreeNode(objSelectedUserDefinedFunction.Schema.ToString & "." & objSelectedUserDefinedFunction.Name)

                                End If

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Database DDL triggers have no schema, so the node text is the bare
                        ' trigger name.
                        Case "DatabaseTriggers"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedTrigger In objSelectedDatabase.Triggers

                                objSelectedServerTag.DatabaseObject = objSelectedTrigger
                                objSelectedServerTag.PopulateOnExpand = False

                                If objSelectedTrigger.IsSystemObject Then
                                    objNode = New TreeNode(objSelectedTrigger.Name)

                                Else
                                    objNode = New TreeNode(objSelectedTrigger.Name)

                                End If

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Assemblies and the remaining database-level kinds below use just Name as
                        ' the node text.
                        Case "Assemblies"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedAssembly In objSelectedDatabase.Assemblies

                                objSelectedServerTag.DatabaseObject = objSelectedAssembly
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedAssembly.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        Case "UserDefinedTypes"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedUserDefinedDataType In objSelectedDatabase.UserDefinedDataTypes

                                objSelectedServerTag.DatabaseObject = objSelectedUserDefinedDataType
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedUserDefinedDataType.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Rules from the database, one temporary node each, named by Name.
                        Case "Rules"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedRule In objSelectedDatabase.Rules

                                objSelectedServerTag.DatabaseObject = objSelectedRule
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedRule.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next


                        ' Defaults from the database, handled the same way as rules.
                        Case "Defaults"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedDefault In objSelectedDatabase.Defaults

                                objSelectedServerTag.DatabaseObject = objSelectedDefault
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedDefault.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Full-text catalogs from the database, one temporary node per catalog.
                        Case "FullTextCatalogs"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedFullTextCatalog In objSelectedDatabase.FullTextCatalogs

                                objSelectedServerTag.DatabaseObject = objSelectedFullTextCatalog
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedFullTextCatalog.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Partition schemes from the database, named by Name.
                        Case "PartitionSchemes"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedPartitionScheme In objSelectedDatabase.PartitionSchemes

                                objSelectedServerTag.DatabaseObject = objSelectedPartitionScheme
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedPartitionScheme.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Partition functions from the database, named by Name.
                        Case "PartitionFunctions"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedPartitionFunction In objSelectedDatabase.PartitionFunctions

                                objSelectedServerTag.DatabaseObject = objSelectedPartitionFunction
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedPartitionFunction.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next


                        ' Database users, one temporary node per user.
                        Case "Users"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedUser In objSelectedDatabase.Users

                                objSelectedServerTag.DatabaseObject = objSelectedUser
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedUser.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Application roles of the database, one temporary node each.
                        Case "ApplicationRoles"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedApplicationRole In objSelectedDatabase.ApplicationRoles

                                objSelectedServerTag.DatabaseObject = objSelectedApplicationRole
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedApplicationRole.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Database roles come from Database.Roles, matching the collection counted
                        ' in the first pass.
                        Case "DatabaseRoles"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedDatabaseRole In objSelectedDatabase.Roles

                                objSelectedServerTag.DatabaseObject = objSelectedDatabaseRole
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedDatabaseRole.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next


                        ' Schemas of the database, named by Name.
                        Case "Schemas"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedSchema In objSelectedDatabase.Schemas

                                objSelectedServerTag.DatabaseObject = objSelectedSchema
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedSchema.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Symmetric keys of the database, named by Name.
                        Case "SymmetricKeys"

                            objSelectedServerTag = getParentTreeNode(objNode, "Database").Tag
                            objSelectedDatabase = objSelectedServerTag.DatabaseObject

                            For Each objSelectedSymmetricKey In objSelectedDatabase.SymmetricKeys

                                objSelectedServerTag.DatabaseObject = objSelectedSymmetricKey
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedSymmetricKey.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Server-level kinds take their tag from the nearest Server node, but the
                        ' objects themselves come from g_objServer, as in the counting pass.
                        Case "Logins"

                            objSelectedServerTag = getParentTreeNode(objNode, "Server").Tag

                            For Each objSelectedLogin In g_objServer.Logins

                                objSelectedServerTag.DatabaseObject = objSelectedLogin
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedLogin.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Server roles come from the server's Roles collection, one temporary node
                        ' each.
                        Case "ServerRoles"

                            objSelectedServerTag = getParentTreeNode(objNode, "Server").Tag

                            For Each objSelectedServerRole In g_objServer.Roles

                                objSelectedServerTag.DatabaseObject = objSelectedServerRole
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedServerRole.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Linked servers from g_objServer, named by Name.
                        Case "LinkedServers"

                            objSelectedServerTag = getParentTreeNode(objNode, "Server").Tag

                            For Each objSelectedLinkedServer In g_objServer.LinkedServers

                                objSelectedServerTag.DatabaseObject = objSelectedLinkedServer
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedLinkedServer.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Credentials from g_objServer, named by Name.
                        Case "Credentials"

                            objSelectedServerTag = getParentTreeNode(objNode, "Server").Tag

                            For Each objSelectedCredential In g_objServer.Credentials

                                objSelectedServerTag.DatabaseObject = objSelectedCredential
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedCredential.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Backup devices from g_objServer, named by Name.
                        Case "BackupDevices"

                            objSelectedServerTag = getParentTreeNode(objNode, "Server").Tag

                            For Each objSelectedServerBackupDevice In g_objServer.BackupDevices

                                objSelectedServerTag.DatabaseObject = objSelectedServerBackupDevice
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedServerBackupDevice.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Server triggers from g_objServer.Triggers, named by Name.
                        Case "ServerTriggers"

                            objSelectedServerTag = getParentTreeNode(objNode, "Server").Tag

                            For Each objSelectedServerTrigger In g_objServer.Triggers

                                objSelectedServerTag.DatabaseObject = objSelectedServerTrigger
                                objSelectedServerTag.PopulateOnExpand = False

                                objNode = New TreeNode(objSelectedServerTrigger.Name)

                                objNode.Tag = objSelectedServerTag
                                OutputNode(objNode, intNodeCount)

                                objNode = Nothing
                                DoEvents()
                                If g_OperationCancelled Then Exit For

                            Next

                        ' Any other kind was counted as one object in the first pass. It has
                        ' nothing to output, but the progress still moves on by one.
                        Case Else

                            intNodeCount = intNodeCount + 1
                            g_frmPreview.UpdateOverallProgress(intNodeCount)

                    End Select

                End If

                ' Checked once per selected node as well, so a cancel that arrives during a leaf
                ' output, or one that broke an inner loop, also stops the walk over the remaining
                ' selected nodes.
                DoEvents()
                If g_OperationCancelled Then Exit For

            Next

        Catch ex As Exception
            ' The exception is shown to the user through ShowError rather than rethrown, so
            ' callers see this method return normally after a failure.
            basMain.ShowError(ex, strCurrentMethod)

        Finally

        End Try

    End Sub
#End Region

End Class
