''' <summary>
''' Roman numerals, used for the page numbers of the table of contents.
''' </summary>
Friend Class Roman
    Public Shared Function NumberToRoman(ByVal Number As Integer) As String
        Dim values() As Integer = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
        Dim numerals() As String = {"M", "CM", "D", "CD", "C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
        Dim result As New System.Text.StringBuilder
        For i As Integer = 0 To values.Length - 1
            While Number >= values(i)
                result.Append(numerals(i))
                Number -= values(i)
            End While
        Next
        Return result.ToString
    End Function
End Class
