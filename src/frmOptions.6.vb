Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ' PLACEHOLDER until the options work lands.
    Friend Sub InitialiseForm()
    End Sub
End Class
