' PLACEHOLDER until the registration work lands.
Friend Class frmRegisterNag
    Inherits System.Windows.Forms.Form
End Class
