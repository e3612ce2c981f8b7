''' <summary>
''' Help › Register: the user name and registration code are saved to the options file, then
''' checked as at start; a code that does not check out leaves the copy a trial copy.
''' </summary>
Friend Class frmRegister
    Inherits System.Windows.Forms.Form

    Friend lblUserName As New Label With {.Name = "lblUserName", .Location = New Point(12, 15), .AutoSize = True}
    Friend txtUserName As New TextBox With {.Name = "txtUserName", .Location = New Point(140, 12), .Width = 260}
    Friend lblRegistrationCode As New Label With {.Name = "lblRegistrationCode", .Location = New Point(12, 47), .AutoSize = True}
    Friend txtRegistrationCode As New TextBox With {.Name = "txtRegistrationCode", .Location = New Point(140, 44), .Width = 260}
    Friend WithEvents cmdOK As New Button With {.Name = "cmdOK", .Location = New Point(244, 80)}
    ''' <summary>
    ''' Its DialogResult closes the dialog with no Click handler.
    ''' </summary>
    Friend cmdCancel As New Button With {.Name = "cmdCancel", .Location = New Point(325, 80), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmRegister"
        Me.Controls.AddRange(New Control() {lblUserName, txtUserName, lblRegistrationCode, txtRegistrationCode, cmdOK, cmdCancel})
        g_objMessages.LoadFormControls(Me.Name, Me)
        Me.Text = getControlMessageText(Me.Name, "FormCaption", g_ProductName)
        ' Starts from the saved registration, so reopening the dialog shows what was entered last.
        txtUserName.Text = g_objOptions.Registration.UserName
        txtRegistrationCode.Text = g_objOptions.Registration.RegistrationCode
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(414, 116)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim iRegistrationResult As Integer

        Try
            g_objTrace.SetContext(Me.Name, "cmdOK_Click", "")
            ' Trimmed values are both saved and checked, so stray spaces never reach getChabi.
            g_objOptions.Registration.UserName = txtUserName.Text.Trim
            g_objOptions.Registration.RegistrationCode = txtRegistrationCode.Text.Trim
            ' Saved before the check, so a code that fails is still written to the options file.
            g_objOptions.SaveOptions()

            ' Runs the check on the first open frmMain; First throws when none is open, and that
            ' exception reaches the handler below.
            iRegistrationResult = Application.OpenForms.OfType(Of frmMain).First.getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            ' Only the results 7000, 7001 and 7002 set Registered; 0, the result for a blocked
            ' name or a malformed code, clears it.
            g_objOptions.Registration.Registered = (iRegistrationResult = 7000 Or iRegistrationResult = 7001 Or iRegistrationResult = 7002)
            If g_objOptions.Registration.Registered Then
                MsgBox(getControlMessageText(Me.Name, "M_Registered", g_ProductName, g_objOptions.Registration.UserName), MsgBoxStyle.Information, Me.Text)
                ' Closes only on success; after a failure the dialog stays open so the entry can
                ' be corrected.
                Me.Close()
            Else
                MsgBox(getControlMessageText(Me.Name, "M_InvalidCode", g_ProductName), MsgBoxStyle.Exclamation, Me.Text)
            End If
        Catch ex As Exception
            ' Also receives the format error from getChabi's hex parse; because the assignment
            ' above is skipped, Registered keeps its earlier value.
            ShowError(ex, "")
        End Try
    End Sub
End Class
