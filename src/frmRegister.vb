' PLACEHOLDER until the registration work lands.
Friend Class frmRegister
    Inherits System.Windows.Forms.Form
End Class
