''' <summary>
''' Shown while the main window starts and until the connection dialog has loaded.
''' </summary>
Friend Class frmSplash
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim lblProduct As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Microsoft Sans Serif", 14.0!, FontStyle.Bold)}

        lblProduct.Text = g_ProductDisplayName
        Me.Controls.Add(lblProduct)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Size = New Size(520, 200)
        Me.TopMost = True
    End Sub
End Class
