' Runs the program's own frmMain and frmConnect end to end: a test queues answers, Start shows
' frmMain, and menus and buttons are pressed as a user would, after which the tree, the globals,
' saved files and the collected message box texts are checked. A WinForms timer started in the
' constructor polls Application.OpenForms every 50 ms and handles each newly visible dialog once,
' so answers must be queued before the click that opens a connection dialog. The options file
' bytes and four globals are captured when the instance is built and written back in Dispose,
' which also closes the last main form and removes the catalog file the first test adds. Errors is
' cleared at construction, so each test's closing Assert.Empty(Errors) covers only its own steps.
Imports SQLServerPrint2005

''' <summary>
''' Connecting, browsing, ticking, refresh and selection files, disconnect and exit, through frmMain and
''' frmConnect as the program joins them, on the example catalog's DEVSERVER. Modal boxes are answered
''' as a user would; options.xml and the globals other tests use are put back afterwards.
''' </summary>
Public Class ConnectionTests
    Implements IDisposable

    ''' <summary>
    ''' Resolved from the program's assembly, so config and catalog are the copies beside the built
    ''' program, and the tests read and write those same files.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
    Private Shared ReadOnly OptionsFile As String = Path.Combine(Folder, "config", "options.xml")
    ''' <summary>
    ''' Read when the instance is built, before any step of its test saves options, so Dispose can
    ''' put the file back byte for byte even after mnuExit rewrites it.
    ''' </summary>
    Private ReadOnly m_Shipped() As Byte = File.ReadAllBytes(OptionsFile)
    ''' <summary>
    ''' Holds the objects the globals referred to at construction; a disconnect sets g_objServer to
    ''' Nothing, and Dispose reassigns all four from this array.
    ''' </summary>
    Private ReadOnly m_Globals() As Object = {g_objOptions, g_xmlOptions, g_objMessages, g_objServer}
    ''' <summary>
    ''' Being a WinForms timer, its Tick runs on the UI thread whenever messages are pumped,
    ''' including inside a modal dialog's own loop, which is how a dialog opened by PerformClick is
    ''' answered before the click returns.
    ''' </summary>
    Private ReadOnly m_Watch As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Consumed first in, first out, one answer per connection dialog; a connection dialog that
    ''' appears with the queue empty is left open.
    ''' </summary>
    Private ReadOnly m_Answers As New Queue(Of Action(Of frmConnect))
    ''' <summary>
    ''' Forms already handled; without it a dialog still open on the next tick would be answered or
    ''' clicked a second time. Compared by reference, so a new dialog of the same type is still
    ''' handled.
    ''' </summary>
    Private ReadOnly m_Seen As New List(Of Form)
    ''' <summary>
    ''' Message box texts in the order the boxes appeared; the first test checks them by index.
    ''' </summary>
    Private ReadOnly m_Boxes As New List(Of String)
    ''' <summary>
    ''' The name typed into the next open or save dialog; set before pressing a selection-file
    ''' button.
    ''' </summary>
    Private m_FileName As String
    ''' <summary>
    ''' The main form from the latest Start; the tick handler needs its two file dialogs to tell
    ''' them apart, and Dispose closes it if still open.
    ''' </summary>
    Private m_Main As frmMain

    ''' <summary>
    ''' Answers each new connection dialog with the next queued answer (after the tick, as Mono runs no
    ''' timer again while its tick runs), message boxes with OK (keeping their text), a file dialog with
    ''' m_FileName, and closes the trial reminder.
    ''' </summary>
    Public Sub New()
        ' Clears entries left by earlier tests so each test's final Assert.Empty(Errors) judges
        ' only its own steps.
        Errors.Clear()
        AddHandler m_Watch.Tick, Sub()
                                     ' Copied to a list first because closing a form or setting
                                     ' its DialogResult can change OpenForms while it is being
                                     ' walked.
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                         ' Forms not yet visible are left unmarked, so they are
                                         ' handled on the first tick after they show.
                                         If Not f.Visible OrElse m_Seen.Contains(f) Then Continue For
                                         If TypeOf f Is frmConnect AndAlso m_Answers.Count > 0 Then
                                             m_Seen.Add(f)
                                             ' The dequeued answer is posted with the form as its
                                             ' argument and runs once this handler has returned;
                                             ' it presses Connect, and any message box that causes
                                             ' is handled on a later tick.
                                             f.BeginInvoke(m_Answers.Dequeue(), f)
                                         ElseIf f.GetType.Name = "MessageBoxForm" Then
                                             m_Seen.Add(f)
                                             m_Boxes.Add(CStr(Hidden(f, "msgbox_text")))
                                             ' Setting DialogResult on a form shown modally closes
                                             ' it and returns that result to the code that showed
                                             ' it.
                                             f.DialogResult = DialogResult.OK
                                         ElseIf f.GetType.Name = "DialogForm" Then
                                             m_Seen.Add(f)
                                             ' Both file dialogs show the same form type, so the
                                             ' form held in dlgOpenFile's "form" member decides
                                             ' which one is open; any other is taken as the save
                                             ' dialog.
                                             Dim dialog As FileDialog = If(Hidden(m_Main.dlgOpenFile, "form") Is f, m_Main.dlgOpenFile, m_Main.dlgSaveFile)
                                             CType(Hidden(dialog, "fileNameComboBox"), ComboBox).Text = m_FileName
                                             ' Typing m_FileName into the name box and pressing
                                             ' the accept button stands in for a user choosing
                                             ' that file.
                                             CType(Hidden(dialog, "openSaveButton"), Button).PerformClick()
                                         ElseIf TypeOf f Is frmRegisterNag Then
                                             ' The reminder is closed without being marked, so if
                                             ' it is shown again it is closed again.
                                             f.Close()
                                         End If
                                     Next
                                 End Sub
        m_Watch.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopped first so no tick acts on forms while they are being closed.
        m_Watch.Stop()
        If m_Main IsNot Nothing AndAlso Not m_Main.IsDisposed Then m_Main.Close()
        ' Undoes whatever the test's exit saved, such as the window bounds the last test changes.
        File.WriteAllBytes(OptionsFile, m_Shipped)
        ' Removes the host-name server the first test registers; File.Delete does nothing when the
        ' file is absent, so tests that never wrote it pass through.
        File.Delete(Path.Combine(Folder, "catalog", "sql.example.com.xml"))
        g_objOptions = m_Globals(0) : g_xmlOptions = m_Globals(1) : g_objMessages = m_Globals(2) : g_objServer = m_Globals(3)
    End Sub

    ''' <summary>Picks the server (listing it first if the list lacks it), the authentication and sign-in, and clicks Connect.</summary>
    Private Shared Function Connect(ByVal server As String, Optional ByVal login As String = Nothing, Optional ByVal password As String = "") As Action(Of frmConnect)
        ' Returned as a closure so the choice can be queued and run later on the dialog. With
        ' server "" nothing is added and, unless the list holds an empty entry, FindStringExact
        ' gives -1, so Connect is pressed with no server selected, which the first test expects to
        ' raise the SelectServer message. A login of Nothing picks the first authentication entry
        ' (Windows Authentication, as the first test asserts), any login the second.
        Return Sub(f)
                   ' Adding a missing name lets an unlisted server such as NOSERVER be chosen,
                   ' standing in for typing it.
                   If server <> "" AndAlso f.cboServerNames.FindStringExact(server) < 0 Then f.cboServerNames.Items.Add(server)
                   f.cboServerNames.SelectedIndex = f.cboServerNames.FindStringExact(server)
                   f.cboAuthentication.SelectedIndex = If(login Is Nothing, 0, 1)
                   f.txtUsername.Text = login
                   f.txtPassword.Text = password
                   f.cmdConnect.PerformClick()
               End Sub
    End Function

    ''' <summary>Starts the program as its entry point does and answers its connection dialogs in turn.</summary>
    Private Function Start(ByVal ParamArray answers() As Action(Of frmConnect)) As frmMain
        ' Queued before Show because the first connection dialog may open while the main form is
        ' being shown.
        Array.ForEach(answers, AddressOf m_Answers.Enqueue)
        m_Main = New frmMain
        m_Main.Show()
        ' Returns only when every queued answer is used and neither a connection dialog nor the
        ' reminder is open, so the caller gets a main form past its sign-in.
        WaitFor(Function() m_Answers.Count = 0 AndAlso Not Application.OpenForms.OfType(Of frmConnect).Any AndAlso Not Application.OpenForms.OfType(Of frmRegisterNag).Any)
        Return m_Main
    End Function

    Private Shared Function Kids(ByVal node As TreeNode) As IEnumerable(Of TreeNode)
        ' Expanding first lets a folder whose children appear on expanding list them as the tree
        ' shows them.
        node.Expand()
        Return node.Nodes.Cast(Of TreeNode)
    End Function

    Private Shared Function Child(ByVal node As TreeNode, ByVal caption As String) As TreeNode
        ' Single fails the test when no child or more than one child has the caption.
        Return Kids(node).Single(Function(n) n.Text = caption)
    End Function

    ''' <summary>
    ''' Lists the FullPath of every checked node depth first, a parent before its children and
    ''' siblings in tree order; tests compare these lists with Assert.Equal, so that order matters.
    ''' A ticked Logins folder holding one ticked login X gives DEVSERVER\Logins, then
    ''' DEVSERVER\Logins\X.
    ''' </summary>
    Private Shared Function Ticked(ByVal node As TreeNode) As List(Of String)
        Dim paths As New List(Of String)
        If node.Checked Then paths.Add(node.FullPath)
        For Each n As TreeNode In node.Nodes
            paths.AddRange(Ticked(n))
        Next
        Return paths
    End Function

    <Fact>
    Public Sub Connect_ListsServers_SignsIn_ReportsErrorsAndRetries()
        Dim lists As New List(Of String)
        ' A server registered by its host name, newer than SQL-DMO signs in to.
        File.WriteAllText(Path.Combine(Folder, "catalog", "sql.example.com.xml"), File.ReadAllText(Path.Combine(Folder, "catalog", "DEVSERVER.xml")).Replace("VersionString=""9.", "VersionString=""11."))
        ' The five answers map onto the boxes in turn: no server gives box 0, the wrong sa
        ' password box 1, NOSERVER box 2, sql.example.com box 3, and the fifth signs in, so
        ' exactly four boxes appear.
        Dim main As frmMain = Start(Sub(f)
                                        ' Before its own Connect, the first answer records the
                                        ' server list for each of the three server types.
                                        For i As Integer = 0 To 2
                                            f.cboServerTypes.SelectedIndex = i
                                            lists.Add(String.Join(",", f.cboServerNames.Items.Cast(Of String)))
                                        Next
                                        Connect("")(f)
                                    End Sub,
                                    Connect("DEVSERVER", "sa", "wrong"),
                                    Connect("NOSERVER"),
                                    Connect("sql.example.com"),
                                    Connect("DEVSERVER", "sa", "Secret1!"))

        Assert.Equal({"DEVSERVER,sql.example.com", "DEVSERVER,sql.example.com", "DEVSERVER,sql.example.com"}, lists)
        Assert.Equal(4, m_Boxes.Count)
        Assert.Equal(g_objMessages.getMessageForControl("frmConnect", "SelectServer"), m_Boxes(0))
        Assert.Contains("Login failed for user 'sa'.", m_Boxes(1))
        Assert.Contains("The server was not found", m_Boxes(2))
        Assert.Contains("SQL-DMO", m_Boxes(3))
        Assert.Equal(enApplicationStates.STATE_CONNECTED, g_objOptions.Connection.State)
        Assert.Equal("DEVSERVER", main.objectTreeView.Nodes(0).Text)

        m_Answers.Enqueue(Connect("DEVSERVER"))
        ' PerformClick returns only after the dialog, answered by the timer, has closed, so the
        ' checks below already see the Windows Authentication connection.
        main.mnuConnect.PerformClick()
        Assert.Equal("Windows Authentication", g_objOptions.Connection.Authentication)
        Assert.Equal("DEVSERVER", g_objServer.Name)
        Assert.Equal(8, main.objectTreeView.Nodes(0).Nodes.Count)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Browse_EveryFolderListsTheCatalogsObjectsWithIcons()
        Dim catalog As New XmlDocument
        Dim server As TreeNode = Start(Connect("DEVSERVER")).objectTreeView.Nodes(0)
        Dim databases As TreeNode = Child(server, "Databases")
        ' Each tuple is (folder caption, catalog path under the Sales database element, expected
        ' ImageIndex). Paths beginning ".." climb to the Server element, for folders found under
        ' the server node; -1 is TreeNode's default ImageIndex, no image set.
        Dim folders = {("Tables", "Table", 10), ("Views", "View", 1), ("Stored Procedures", "StoredProcedure", 7), ("Functions", "UserDefinedFunction", 26),
                       ("Database Triggers", "DatabaseDdlTrigger", 25), ("Assemblies", "SqlAssembly", 27), ("User Defined Types", "UserDefinedDataType", 8),
                       ("Rules", "Rule", 24), ("Defaults", "Default", 19), ("Full Text Catalogs", "FullTextCatalog", -1), ("Partition Schemes", "PartitionScheme", -1),
                       ("Partition Functions", "PartitionFunction", -1), ("Users", "User", 11), ("Application Roles", "ApplicationRole", 13),
                       ("Database Roles", "DatabaseRole", 13), ("Schemas", "Schema", 6), ("Symmetric Keys", "SymmetricKey", 14), ("Logins", "../Login", 5),
                       ("Server Roles", "../ServerRole", 13), ("Linked Servers", "../LinkedServer", -1), ("Credentials", "../Credential", 17),
                       ("Backup Devices", "../BackupDevice", 16), ("Server Triggers", "../Trigger", 19)}

        catalog.Load(Path.Combine(Folder, "catalog", "DEVSERVER.xml"))
        Assert.Equal({"System Databases", "Sales", "SalesArchive"}, databases.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"master"}, Kids(Child(databases, "System Databases")).Select(Function(n) n.Text))
        For Each kind In folders
            Dim node As TreeNode = Child(If(kind.Item2.StartsWith(".."), server, Child(databases, "Sales")), kind.Item1)
            ' Objects inside "System ..." subfolders are gathered from those subfolders (expanded
            ' through Kids) in place of the subfolders themselves, so system objects count
            ' alongside user ones.
            Dim objects = Kids(node).Where(Function(n) Not n.Text.StartsWith("System ")).Concat(
                          node.Nodes.Cast(Of TreeNode).Where(Function(n) n.Text.StartsWith("System ")).SelectMany(AddressOf Kids)).ToList
            Dim names = catalog.SelectNodes("/Server/Database[@Name='Sales']/" & kind.Item2 & "/@Name").Cast(Of XmlNode).Select(Function(a) a.Value)
            ' Only the text after the last "." is compared, dropping a schema prefix
            ' ("Sales.Orders" gives "Orders"); both sides are sorted, so order is ignored but
            ' every name and the count must match.
            Assert.Equal(names.OrderBy(Function(n) n), objects.Select(Function(n) n.Text.Substring(n.Text.LastIndexOf(".") + 1)).OrderBy(Function(n) n))
            ' Assert.Contains needs at least one listed object with the index, so every folder in
            ' the list must hold an object.
            Assert.Contains(objects, Function(n) n.ImageIndex = kind.Item3)
        Next
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Tick_CascadesDownAndUp_UncheckAll_Collapse()
        Dim main As frmMain = Start(Connect("DEVSERVER"))
        Dim server As TreeNode = main.objectTreeView.Nodes(0)
        Dim tables As TreeNode = Child(Child(Child(server, "Databases"), "Sales"), "Tables")
        Dim logins As TreeNode = Child(server, "Logins")

        ' Ticking a folder ticks each child; unticking one child unticks the folder, and ticking
        ' it again with all siblings ticked reticks the folder.
        logins.Checked = True
        Assert.All(logins.Nodes.Cast(Of TreeNode), Sub(n) Assert.True(n.Checked))
        logins.Nodes(0).Checked = False
        Assert.False(logins.Checked)
        logins.Nodes(0).Checked = True
        Assert.True(logins.Checked)

        ' From the server the tick reaches tables three levels down; unticking Sales.Orders
        ' unticks Tables, the Sales database and the server, but leaves its sibling
        ' Sales.Customers ticked.
        server.Checked = True
        Assert.True(Child(tables, "Sales.Orders").Checked)
        Child(tables, "Sales.Orders").Checked = False
        Assert.Equal({False, False, False}, {tables.Checked, tables.Parent.Checked, server.Checked})
        Assert.True(Child(tables, "Sales.Customers").Checked)

        main.mnuUncheckAllNodes.PerformClick()
        Assert.Empty(Ticked(server))

        ' Collapse Branch acts on the selected node, so Tables is selected first; Collapse All
        ' then collapses the server node too.
        main.objectTreeView.SelectedNode = tables
        main.mnuCollapseBranch.PerformClick()
        Assert.False(tables.IsExpanded)
        main.mnuCollapseAll.PerformClick()
        Assert.False(server.IsExpanded)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Refresh_KeepsTicks_SavedSelectionIsRestoredAfterRestart()
        Dim main As frmMain = Start(Connect("DEVSERVER"))
        Dim server As TreeNode = main.objectTreeView.Nodes(0)
        Dim ticks As List(Of String)

        Child(Child(Child(Child(server, "Databases"), "Sales"), "Tables"), "Sales.Orders").Checked = True
        ' The database Sales is listed before SalesArchive, and its name begins SalesArchive's.
        Child(Child(Child(Child(server, "Databases"), "SalesArchive"), "Tables"), "dbo.Orders").Checked = True
        Dim roles As TreeNode = Child(server, "Server Roles")
        ' Expanding Server Roles first means its role nodes exist when the folder is ticked, so
        ' the cascade ticks them and they are in ticks.
        roles.Expand()
        roles.Checked = True
        ticks = Ticked(server)
        ' Refresh rebuilds the tree from new node objects, yet the same paths come back ticked in
        ' the same order.
        main.mnuRefresh.PerformClick()
        Assert.NotSame(server, main.objectTreeView.Nodes(0))
        Assert.Equal(ticks, Ticked(main.objectTreeView.Nodes(0)))

        m_FileName = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N") & ".ssl")
        ' tsObjectLoad writes the ticked paths to the file typed into the dialog, one FullPath per
        ' line, as the ReadAllLines comparison shows.
        main.tsObjectLoad.PerformClick()
        Assert.Equal(ticks, File.ReadAllLines(m_FileName))
        main.mnuExit.PerformClick()

        main = Start(Connect("DEVSERVER"))
        ' After the restart, tsObjectSave reads that file back, ticking the same paths in the new
        ' tree.
        main.tsObjectSave.PerformClick()
        Assert.Equal(ticks, Ticked(main.objectTreeView.Nodes(0)))
        File.Delete(m_FileName)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Disconnect_MenuAndToolbarClearTheTree_ExitSavesOptions()
        Dim main As frmMain = Start(Connect("DEVSERVER"))
        Dim saved As New XmlDocument

        main.mnuDisconnect.PerformClick()
        Assert.Equal(0, main.objectTreeView.Nodes.Count)
        Assert.Null(g_objServer)
        Assert.Equal(enApplicationStates.STATE_DISCONNECTED, g_objOptions.Connection.State)
        ' Saving and restoring a selection with no tree report the error and leave the file closed.
        m_FileName = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N") & ".ssl")
        ' FileMode.Open fails on a missing file, so the first open also shows the button created
        ' it; FileShare.None fails while any other handle is open, so each open proves the program
        ' let go of the file.
        main.tsObjectLoad.PerformClick()
        File.Open(m_FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        main.tsObjectSave.PerformClick()
        File.Open(m_FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        File.Delete(m_FileName)
        ' One error per button press; clearing them keeps the final Assert.Empty to the steps that
        ' follow.
        Assert.Equal(2, Errors.Count)
        Errors.Clear()

        m_Answers.Enqueue(Connect("DEVSERVER"))
        main.tsConnect.PerformClick()
        Assert.Equal(1, main.objectTreeView.Nodes.Count)
        main.tsDisconnect.PerformClick()
        Assert.Equal(0, main.objectTreeView.Nodes.Count)
        Assert.Equal(enApplicationStates.STATE_DISCONNECTED, g_objOptions.Connection.State)

        ' Left 120, top 80 and width 950 are set; exit writes them to options.xml, and the next
        ' Start must put the form back at those bounds.
        main.SetBounds(120, 80, 950, main.Height)
        main.mnuExit.PerformClick()
        Assert.True(main.IsDisposed)
        saved.Load(OptionsFile)
        Assert.Equal("950", saved.SelectSingleNode("/Options/MainWindow/@Width").Value)
        main = Start(Connect("DEVSERVER"))
        Assert.Equal(New Rectangle(120, 80, 950, main.Height), main.Bounds)
        Assert.Empty(Errors)
    End Sub
End Class
