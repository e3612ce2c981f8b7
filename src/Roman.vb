''' <summary>
''' Roman numerals, in lower case as page numbers of the table of contents are written (i, ii, iii).
''' </summary>
Friend Class Roman
    Public Shared Function NumberToRoman(ByVal Number As Integer) As String
        Dim values() As Integer = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
        Dim numerals() As String = {"m", "cm", "d", "cd", "c", "xc", "l", "xl", "x", "ix", "v", "iv", "i"}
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
