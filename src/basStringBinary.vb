' Splits run-together capitalised words with spaces and defines fifteen numbered font categories.
Imports System.Text

Module basStringBinary

#Region "toReadable"
    Friend Function toReadable(ByVal inString As String) As String
        Dim tmpChar As Char
        Dim testChars() As Char = inString.ToCharArray()
        Dim tmpIndex As Integer

        Dim tmpBuilder As New StringBuilder("")
        For tmpIndex = 0 To testChars.Length - 1
            tmpChar = testChars(tmpIndex)
            ' A space goes before each capital except the first character, so "FontHeader" becomes
            ' "Font Header" and consecutive capitals split too: "ABc" becomes "A Bc".
            If tmpChar.ToString() Like "[A-Z]" AndAlso tmpIndex > 0 Then
                tmpBuilder.Append(" ")
            End If
            tmpBuilder.Append(tmpChar)
        Next
        Return tmpBuilder.ToString
    End Function
#End Region

End Module

#Region "enFONTS"

''' <summary>
''' Values run from 0 to 14 with no gaps, so each one can index a 15-element array.
''' </summary>
Friend Enum enFONTS
    FONT_COMMENT = 0
    FONT_HEADER = 1
    FONT_IDENTIFIER = 2
    FONT_KEYWORD = 3
    FONT_LINE_NUMBER = 4
    FONT_NUMBER = 5
    FONT_OPERATOR = 6
    FONT_PAGE_HEADER = 7
    FONT_PROCEDURE_HEADER = 8
    FONT_STRING = 9
    FONT_SUBTITLE = 10
    FONT_TABLE_OF_CONTENTS = 11
    FONT_TEXT = 12
    FONT_TITLE = 13
    FONT_VISIBLE_WHITESPACE = 14
End Enum
#End Region
