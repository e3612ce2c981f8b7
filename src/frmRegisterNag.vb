''' <summary>
''' Shown at start to an unregistered copy: register now, or go on with the trial.
''' </summary>
Friend Class frmRegisterNag
    Inherits System.Windows.Forms.Form

    Friend lblMessage As New Label With {.Name = "lblMessage", .Location = New Point(12, 12), .Size = New Size(390, 70)}
    Friend WithEvents cmdRegister As New Button With {.Name = "cmdRegister", .Location = New Point(214, 90), .Width = 90}
    ''' <summary>
    ''' With DialogResult Cancel, this button closes the form when it is shown modally, and it needs
    ''' no Click handler to do so. Because it is also the AcceptButton and the CancelButton, both
    ''' Enter and Esc continue the trial.
    ''' </summary>
    Friend cmdContinue As New Button With {.Name = "cmdContinue", .Location = New Point(312, 90), .Width = 90, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmRegisterNag"
        Me.Controls.AddRange(New Control() {lblMessage, cmdRegister, cmdContinue})
        g_objMessages.LoadFormControls(Me.Name, Me)
        Me.Text = getControlMessageText(Me.Name, "FormCaption", g_ProductName)
        lblMessage.Text = getControlMessageText(Me.Name, "lblMessage", g_ProductName)
        Me.AcceptButton = cmdContinue
        Me.CancelButton = cmdContinue
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(414, 126)
    End Sub

    Private Sub cmdRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRegister.Click
        Dim frm As New frmRegister

        frm.ShowDialog(Me)
        ' The nag closes as soon as frmRegister returns, whatever that dialog's result was. The
        ' registration outcome is not passed back through this form.
        Me.Close()
    End Sub
End Class
