''' <summary>
''' One configured font of options.xml: the font kind it is for (FontFor, the Font element's
''' Name), the typeface (Name), size, colours and style.
''' </summary>
Friend Class clsFont
    Public FontFor As String
    Public ID As enFONTS
    Public DisplayName As String
    Public InternalName As String
    Public Name As String
    Public Size As Integer
    Public Foreground As Color
    Public Background As Color
    Public Bold As Boolean
    Public Italic As Boolean
    Public Underline As Boolean
    Public IndividuallySet As Boolean
End Class

''' <summary>
''' The fonts of options.xml keyed by their Name; Font finds one by that name, by its enFONTS
''' id, or by the id written as text.
''' </summary>
Friend Class clsFonts
    Private m_Fonts As New SortedList

    Public Sub Add(ByVal Name As String, ByVal ID As Integer, ByVal DisplayName As String, ByVal InternalName As String, ByVal FontName As String, ByVal Size As Integer, ByVal Foreground As Color, ByVal Background As Color, ByVal Bold As Boolean, ByVal Italic As Boolean, ByVal Underline As Boolean, ByVal IndividuallySet As Boolean)
        m_Fonts(Name) = New clsFont With {.FontFor = Name, .ID = CType(ID, enFONTS), .DisplayName = DisplayName, .InternalName = InternalName, .Name = FontName, .Size = Size, .Foreground = Foreground, .Background = Background, .Bold = Bold, .Italic = Italic, .Underline = Underline, .IndividuallySet = IndividuallySet}
    End Sub

    Default Public ReadOnly Property Item(ByVal Key As Object) As clsFont
        Get
            Return Font(Key)
        End Get
    End Property

    Public Function Font(ByVal Key As Object) As clsFont
        If TypeOf Key Is String AndAlso Not IsNumeric(Key) Then Return CType(m_Fonts(Key), clsFont)
        For Each f As clsFont In m_Fonts.Values
            If f.ID = CInt(Key) Then Return f
        Next
        Return Nothing
    End Function

    Public Function toFontEnum(ByVal Key As Object) As enFONTS
        Return Font(Key).ID
    End Function

    Public Sub Replace(ByVal Font As clsFont)
        m_Fonts(Font.FontFor) = Font
    End Sub

    Public Sub RemoveAll()
        m_Fonts.Clear()
    End Sub

    Public Function GetEnumerator() As IDictionaryEnumerator
        Return m_Fonts.GetEnumerator
    End Function
End Class
