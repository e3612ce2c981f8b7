Namespace My
    ''' <summary>
    ''' The start: the product's names for the error and export dialogs, then frmMain.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            g_ProductName = Info.ProductName
            g_ProductVersion = Info.Version.ToString
            g_ProductDisplayName = Info.Title & " v" & g_ProductVersion
            Me.MainForm = New frmMain
        End Sub
    End Class
End Namespace
