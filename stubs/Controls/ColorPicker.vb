' Stand-in for Belvenex.ColorPicker: a button that shows the chosen colour and opens the
' framework's ColorDialog when clicked, raising ColorChanged with the picked colour.
Namespace Belvenex.ColorPicker

    Public Class ColorEventArgs
        Inherits EventArgs
        Public ReadOnly color As Color
        Public Sub New(ByVal value As Color)
            color = value
        End Sub
    End Class

    Public Class ColorPicker
        Inherits Button

        Public Event ColorChanged(ByVal sender As Object, ByVal e As ColorEventArgs)

        Private m_Color As Color = Color.Black

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
                BackColor = value
                ForeColor = If(value.GetBrightness < 0.5, Color.White, Color.Black)
                Text = If(value.IsNamedColor, value.Name, "#" & Hex(value.ToArgb And &HFFFFFF).PadLeft(6, "0"c))
            End Set
        End Property

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using dlg As New ColorDialog
                dlg.Color = m_Color
                If dlg.ShowDialog(FindForm) = DialogResult.OK Then
                    Color = dlg.Color
                    RaiseEvent ColorChanged(Me, New ColorEventArgs(dlg.Color))
                End If
            End Using
        End Sub
    End Class

End Namespace
