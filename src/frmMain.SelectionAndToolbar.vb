' Handles the main form's toolbar and menu clicks, and saves and restores which tree nodes are
' checked. Saving walks the first root's subtree depth-first and writes each checked node's
' FullPath as one line of a text file. Restoring reads those lines, expands the tree along each
' path and passes the set of lines to CheckNodes. Both routines prompt for a file when the given
' name does not exist, and do nothing if that dialog is cancelled. Most toolbar handlers set the
' trace context, call a do… routine and report any exception through ShowError. Option Compare
' Text makes = and <> on strings case-insensitive in this file.
Option Compare Text
Option Explicit On 

Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    ''' <summary>
    ''' The three delegates take their argument ByRef, so a handler can replace the key, user name
    ''' or version the caller sees.
    ''' </summary>
    Public Delegate Sub RegisteredKeyEventHandler(ByRef Key As String)
    Public Delegate Sub RegisteredUserEventHandler(ByRef User As String)
    Public Delegate Sub RegisteredVersionEventHandler(ByRef Version As Short)

    ''' <summary>
    ''' Members take consecutive values from 0 in declaration order, so inserting one shifts the
    ''' value of every member after it.
    ''' </summary>
    Friend Enum TreeviewImages
        Blank
        View
        ClosedFolder
        Database
        DatabaseRole
        Login
        Schema
        StoredProcedure
        SystemDataType
        SystemFunction
        Table
        User
        Server
        Role
        SymmetricKey

        ''' <summary>
        ''' Numbering simply continues after SymmetricKey (14), so ActivityMonitor is 15 despite the
        ''' blank line.
        ''' </summary>
        ActivityMonitor
        BackupDevice
        Credential
        DatabaseMail
        [Default]
        ExtendedStoredProcedure
        Provider
        SQLMail
        SQLServerLog
        Rule
        Trigger
        UserDefinedFunction
        Assembly
        Details

    End Enum
#End Region

#Region "Events"
    ''' <summary>
    ''' A new registration form is created on each click, and ShowDialog blocks until it closes.
    ''' </summary>
    Private Sub RegisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRegister.Click
        Dim frm As frmRegister

        frm = New frmRegister
        frm.ShowDialog()
    End Sub

#End Region


    ''' <summary>
    ''' Reads a file of saved FullPath lines and expands each saved node's ancestors, so the saved
    ''' nodes can be found in the tree. The set of lines then goes to CheckNodes starting at the
    ''' first root.
    ''' </summary>
    Private Sub RestoreSelection(ByVal Filename As String)

        Dim strWhere As String = ""
        Dim filenum As Integer
        Dim lineCount As Integer
        Dim line As String
        Dim htKeys As New Hashtable
        Dim item As String
        Dim newItem As String
        Dim ex As Exception
        Dim htEnum As IDictionaryEnumerator
        Dim thisnode As TreeNode
        Dim checkitem As TreeNode
        Dim tokens() As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "RestoreSelection")

            ' File.Exists returns False for an empty name, so callers passing "" always get the
            ' open dialog.
            If System.IO.File.Exists(Filename) = False Then
                With Me.dlgOpenFile
                    .Filter = "All Files (*.*)|*.*|Saved Selection File (*.ssl)|*.ssl"
                    .FilterIndex = 2        ' Set the dialog box to Saved Selection File by default
                    .DefaultExt = "ssl"     ' Set the default extension to Saved Selection File
                    .CheckFileExists = True
                    .FileName = My.Application.Info.AssemblyName & ".ssl"
                    ' On Cancel, Filename keeps the value passed in, which is "" from the toolbar,
                    ' and the rest is skipped.
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        Filename = .FileName
                    End If
                End With
            End If

            If Filename <> "" Then
                filenum = FreeFile()
                FileOpen(filenum, Filename, OpenMode.Input)

                lineCount = 1
                Do Until EOF(filenum)
                    line = LineInput(filenum)
                    Try
                        ' Hashtable.Add throws on a key already present, and the empty Catch drops
                        ' it, so each distinct line is kept once. Hashtable keys compare
                        ' case-sensitively, unaffected by Option Compare Text.
                        htKeys.Add(line, line)
                    Catch ex
                    End Try
                    lineCount = lineCount + 1
                Loop

                If htKeys.Count >= 0 Then
                    htEnum = htKeys.GetEnumerator

                    ' Hashtable enumeration order is not file order, so lines are processed in no
                    ' set order.
                    Do While htEnum.MoveNext

                        g_objTrace.LogTrace("Processing: " & htEnum.Value)
                        item = CStr(htEnum.Value)
                        ' The first segment is the root's text and the last is the saved node
                        ' itself; only the segments between them are expanded.
                        tokens = htKeys.Item(htEnum.Value).split("\")
                        newItem = tokens(0)

                        ' The root is looked up by key; when no root has that key the result is
                        ' Nothing and the line is skipped.
                        thisnode = Me.objectTreeView.Nodes.Item(newItem)
                        If thisnode Is Nothing = False Then
                            g_objTrace.LogTrace("Expand: " & thisnode.FullPath)
                            thisnode.Expand()
                            ' Expand the various subitems and search for the check point
                            checkitem = thisnode.FirstNode
                            ' ex. Table\Database name\dbo\AWAuthentication .. so 3 backslashes
                            For lineCount = 1 To tokens.Length - 2
                                ' For "Table\Database name\dbo\AWAuthentication" the loop runs for
                                ' 1 and 2, expanding "Table\Database name" and then
                                ' "Table\Database name\dbo"; the leaf is never expanded.
                                newItem = newItem & "\" & tokens(lineCount)
                                g_objTrace.LogTrace("Thiskey = " & newItem)

                                Do Until checkitem Is Nothing
                                    g_objTrace.LogTrace("thisnode.fullpath = " & checkitem.FullPath)

                                    ' A child whose full path and separator begin the saved line
                                    ' is expanded, and the search moves into its children. If no
                                    ' child matches, checkitem becomes Nothing and the remaining
                                    ' levels do nothing.
                                    If item.StartsWith(checkitem.FullPath & "\") Then
                                        g_objTrace.LogTrace("Expand: " & checkitem.FullPath)
                                        checkitem.Expand()

                                        ' newItem is used only in trace output from here on.
                                        newItem = checkitem.FullPath
                                        ' FirstNode is Nothing for a node without children, which
                                        ' ends the search at deeper levels.
                                        checkitem = checkitem.FirstNode

                                        Exit Do
                                    End If

                                    checkitem = checkitem.NextNode
                                Loop
                            Next
                        End If
                    Loop

                    ' Need to check all of the matching nodes
                    CheckNodes(Me.objectTreeView.Nodes.Item(0), htKeys)
                End If
            End If

        Catch ex
            ShowError(ex, strWhere)
        Finally
            ' Closed here so that an error after opening does not leave the file open; 0 would
            ' close every open file, and means none was opened.
            If filenum <> 0 Then FileClose(filenum)
        End Try
    End Sub

        ''' <summary>
        ''' Preorder walk that writes the FullPath of every checked node as one line. Children are
        ''' visited whether or not their parent is checked, so a checked node under an unchecked
        ''' parent is still saved.
        ''' </summary>
        Private Sub SaveNode(ByVal node As TreeNode, ByVal FileNumber As Integer)

            Dim strWhere As String = ""
            Dim n As TreeNode
            Dim ex As Exception
            Try
            g_objTrace.SetContext(COMPONENT_NAME, "SaveNode")

            If node.Checked = True Then
                PrintLine(FileNumber, node.FullPath)
            End If

            ' Each recursive call has its own Try, so an error in one child's subtree is shown and
            ' the loop goes on with the next sibling.
            For Each n In node.Nodes
                SaveNode(n, FileNumber)
            Next

        Catch ex
            ShowError(ex, strWhere)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the checked nodes under the first root to a selection file that RestoreSelection can
    ''' read back. An existing file name is written without prompting.
    ''' </summary>
    Private Sub SaveSelection(ByVal Filename As String)

        Dim strWhere As String = ""
        Dim filenum As Integer
            Dim ex As Exception
            Try
            g_objTrace.SetContext(COMPONENT_NAME, "SaveSelection")

            If System.IO.File.Exists(Filename) = False Then
                With Me.dlgSaveFile
                    .Filter = "All Files (*.*)|*.*|Saved Selection File (*.ssl)|*.ssl"
                    .FilterIndex = 2        ' Set the dialog box to Saved Selection File by default
                    .DefaultExt = "ssl"     ' Set the default extension to Saved Selection File
                    ' The folder must exist, but the file need not.
                    .CheckPathExists = True
                    .FileName = My.Application.Info.AssemblyName & ".ssl"
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        Filename = .FileName
                    End If
                End With
            End If

            If Filename <> "" Then

                filenum = FreeFile()
                ' Output mode replaces any existing contents of the file.
                FileOpen(filenum, Filename, OpenMode.Output)
                ' Only the first root's subtree is saved. With no nodes, Item(0) throws and the
                ' error goes to ShowError.
                SaveNode(Me.objectTreeView.Nodes.Item(0), filenum)
            End If
            Catch ex
                ShowError(ex, strWhere)
            Finally
                ' As in RestoreSelection, an empty tree still leaves the file closed.
                If filenum <> 0 Then FileClose(filenum)
            End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the form's context menu and gives the tree view the same strip. Item text comes
    ''' from getControlMessageText keyed by the form name.
    ''' </summary>
    Protected Sub SetupTreeviewContextMenu()

        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetupContextMenu")

            ' Clearing first means repeated calls do not duplicate the items.
            Me.ContextMenuStrip.Items.Clear()

            AddContextMenu("Print", getControlMessageText(Me.Name, "Print"), My.Resources.print, True)
            AddContextMenu("Preview", getControlMessageText(Me.Name, "Preview"), My.Resources.preview, True)
            AddContextMenu("Export", getControlMessageText(Me.Name, "Export"), My.Resources.Export, True)
            ' A "-" caption gives a separator line, and it carries no image.
            AddContextMenu("Separator", "-", Nothing, True)
            AddContextMenu("ConfigureObjectOptions", getControlMessageText(Me.Name, "mnuConfigureDatabaseObjectsOutputOptions"), Nothing, True)
            AddContextMenu("Separator", "-", Nothing, True)
            AddContextMenu("Options", getControlMessageText(Me.Name, "Options"), Nothing, True)
            AddContextMenu("Separator", "-", Nothing, True)
            AddContextMenu("About", getControlMessageText(Me.Name, "About"), Nothing, True)

            ' The form and the tree view now share one ContextMenuStrip instance, so later changes
            ' to it show in both.
            objectTreeView.ContextMenuStrip = Me.ContextMenuStrip
        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub

    Private Sub splitContainer1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles splitContainer1.SizeChanged

        ' Until m_Shown is True, layout changes do not overwrite the stored splitter position.
        If m_Shown = True Then
            g_objOptions.MainWindow.VSplitter = Me.splitContainer1.SplitterDistance
        End If
    End Sub
    
    Private Sub tsConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsConnect.Click
        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "tsConnect_Click")

            doConnect()

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub


    Private Sub tsDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsDisconnect.Click
        Dim strWhere As String = ""
        ' The previous cursor is restored in Finally, so an error during disconnect does not leave
        ' the wait cursor showing.
        Dim currentCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doConnect")

            doDisConnect()

        Catch ex As Exception
            ShowError(ex, strWhere)
        Finally
            Me.Cursor = currentCursor
        End Try
    End Sub

    Private Sub tsExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsExport.Click

        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "tsOptions_Click")

            doExport()

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try

    End Sub


    Private Sub tsHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsHelp.Click
        doHelp()
    End Sub

    Private Sub tsObjectRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsObjectRefresh.Click

        ' With no server object, the click does nothing.
        If g_objServer Is Nothing = False Then
            doRefresh()
        End If
    End Sub

    Private Sub tsObjectRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsObjectSave.Click
        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "", "")

            ' Passing "" makes RestoreSelection show its open dialog.
            RestoreSelection("")

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub

    Private Sub tsObjectSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsObjectLoad.Click
        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "tsObjectSave_Click")

            ' Passing "" makes SaveSelection show its save dialog.
            SaveSelection("")

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub

    Private Sub tsObjectUncheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsObjectUncheck.Click
        Dim iCount As Integer
        ' Unlike save and restore, this covers every root node, not just the first. Each root's
        ' subtree is passed to CheckChildren with False, and then the root's own check box is
        ' cleared.
        For iCount = 0 To Me.objectTreeView.Nodes().Count - 1
            CheckChildren(Me.objectTreeView.Nodes(iCount), False)
            Me.objectTreeView.Nodes(iCount).Checked = False
        Next
    End Sub

    Private Sub tsOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsOptions.Click
        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "tsOptions_Click")

            doOptions()

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub

    Private Sub tsPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsPreview.Click
        doPreview()
    End Sub

    Private Sub tsPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsPrint.Click
        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "tsPrint_Click")

            doPrint()

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub


    Private Sub tsRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRegister.Click

        Dim strWhere As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "tsOptions_Click")

            doRegister()

        Catch ex As Exception
            ShowError(ex, strWhere)
        End Try
    End Sub

    Private Sub objectTreeView_NodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles objectTreeView.NodeMouseHover
        ' The status bar shows the same backslash-separated path that the selection file stores.
        Me.tsStatus.Text = e.Node.FullPath
    End Sub
End Class
