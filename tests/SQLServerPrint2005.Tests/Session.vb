Imports SQLServerPrint2005

''' <summary>
''' One frmMain for the output tests, connected to the example catalog's DEVSERVER as a user
''' would (Windows authentication, the trial reminder closed); jobs run on its tree.
''' </summary>
Friend Module Session
    Private m_Main As frmMain

    Friend Function Main() As frmMain
        If m_Main Is Nothing Then
            Dim nag As Form = Nothing
            WhenShown(Of frmConnect)(Sub(f) f.cmdConnect.PerformClick())
            WhenShown(Of frmRegisterNag)(Sub(f)
                                             nag = f
                                             f.Close()
                                         End Sub)
            m_Main = New frmMain
            m_Main.Show()
            WaitFor(Function() m_Main.objectTreeView.Nodes.Count > 0 AndAlso nag IsNot Nothing AndAlso Not nag.Visible)
            ' A modal form left to the finalizer makes Mono's Dispose lay out its owner off the UI thread.
            nag?.Dispose()
        End If
        Return m_Main
    End Function

    ''' <summary>
    ''' Ticks only the node at the given captions below the server (expanding on the way),
    ''' exports it to plain HTML in a temp file and returns the file's text; leaves nothing ticked.
    ''' </summary>
    Friend Function Export(ByVal ParamArray captions() As String) As String
        Dim node As TreeNode = Main.objectTreeView.Nodes(0)
        Dim file As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N") & ".html")
        Dim dialog As frmExport = Nothing
        Untick(Main.objectTreeView.Nodes)
        For Each caption As String In captions
            node.Expand()
            node = node.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = caption)
        Next
        node.Checked = True
        g_objOptions.Export.Format = ExportFormatSettings.vpxDHTML
        ' frmExport's Load raises its format handler, which asks for a file name: answered with OK.
        Using answer As New Timer With {.Interval = 50, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = "MessageBoxForm")
                                        dialog = If(dialog, Application.OpenForms.OfType(Of frmExport).FirstOrDefault(Function(f) f.Visible))
                                        If box IsNot Nothing Then
                                            box.Close()
                                        ElseIf dialog IsNot Nothing AndAlso dialog.Visible Then
                                            dialog.txtFilename.Text = file
                                            dialog.btnExport.PerformClick()
                                        End If
                                    End Sub
            Main.OutputObjects(enOutputType.Export)
        End Using
        dialog?.Dispose()
        Untick(Main.objectTreeView.Nodes)
        Dim html As String = IO.File.ReadAllText(file)
        IO.File.Delete(file)
        Return html
    End Function

    Private Sub Untick(ByVal nodes As TreeNodeCollection)
        For Each node As TreeNode In nodes
            node.Checked = False
            Untick(node.Nodes)
        Next
    End Sub
End Module
