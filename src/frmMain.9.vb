Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' PLACEHOLDER until the registration work lands: getChabi, doAbout, doHelp.
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
        Return 0
    End Function

    Private Sub doAbout()
    End Sub

    Private Sub doHelp()
    End Sub
End Class
