' Stand-in for the ctrlDecimal decimal entry control: a UserControl holding a NumericUpDown,
' raising ValueChanged with the Decimal value.
Namespace ctrlDecimal

    Public Class ctrlDecimal
        Inherits UserControl

        Public Event ValueChanged(ByVal value As Decimal)

        Private WithEvents m_Box As New NumericUpDown With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(m_Box)
        End Sub

        Public Property DecimalPlaces() As Integer
            Get
                Return m_Box.DecimalPlaces
            End Get
            Set(ByVal value As Integer)
                m_Box.DecimalPlaces = value
            End Set
        End Property

        Public Property Increment() As Decimal
            Get
                Return m_Box.Increment
            End Get
            Set(ByVal value As Decimal)
                m_Box.Increment = value
            End Set
        End Property

        Public Property Maximum() As Decimal
            Get
                Return m_Box.Maximum
            End Get
            Set(ByVal value As Decimal)
                m_Box.Maximum = value
            End Set
        End Property

        Public Property Minimum() As Decimal
            Get
                Return m_Box.Minimum
            End Get
            Set(ByVal value As Decimal)
                m_Box.Minimum = value
            End Set
        End Property

        ' Holds any value, as a text entry would, so that the form's own Validating can judge it.
        Public Property Value() As Decimal
            Get
                Return m_Value
            End Get
            Set(ByVal value As Decimal)
                m_Value = value
                m_Box.Value = Math.Min(Math.Max(value, m_Box.Minimum), m_Box.Maximum)
            End Set
        End Property
        Private m_Value As Decimal

        Private Sub m_Box_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Box.ValueChanged
            m_Value = m_Box.Value
            RaiseEvent ValueChanged(m_Value)
        End Sub
    End Class

End Namespace
