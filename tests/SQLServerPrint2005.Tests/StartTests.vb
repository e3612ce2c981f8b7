' Opens frmMain with the connect dialog and trial reminder closed by WhenShown answers, then
' checks captions, window width, text font and connection state against g_objOptions.
Imports SQLServerPrint2005

Public Class StartTests
    <Fact>
    Public Sub Start_LoadsShippedConfigAndShowsEnglishCaptions()
        Dim shown As Boolean
        WhenShown(Of frmConnect)(Sub(f) f.Close())
        WhenShown(Of frmRegisterNag)(Sub(f) f.Close())
        Using main As New frmMain
            AddHandler main.Shown, Sub() shown = True
            main.Show()
            ' Waiting until frmConnect is gone, not just until Shown, ensures that the dialog was
            ' closed before the state is read.
            WaitFor(Function() shown AndAlso Not Application.OpenForms.OfType(Of frmConnect).Any)

            Assert.Equal("&File", main.mnuFile.Text)
            Assert.Equal(g_objOptions.MainWindow.Width, main.Width)
            Assert.NotNull(g_objOptions.Fonts.Font(enFONTS.FONT_TEXT))
            Assert.Equal(enApplicationStates.STATE_DISCONNECTED, g_objOptions.Connection.State)
            Assert.Empty(Errors)
        End Using
    End Sub
End Class
