' Stand-in for VSPrinter7's layout (AxVSPrinter7Lib.AxVSPrinter): cursor, fonts, paragraphs and text runs,
' columns, page breaks, tables, header/footer and page border, laid out as PageItems on the pages.
Imports System.Text.RegularExpressions
Imports VSPrinter7Lib

Namespace AxVSPrinter7Lib

    Partial Public Class AxVSPrinter

        Private Const GUTTER As Double = 360, PADX As Double = 60, PADY As Double = 30, FIT As Double = 30

        Private m_Page As DocPage
        Private m_X, m_Y, m_LineTop, m_LineH, m_TextHei, m_TextWid As Double
        Private m_Column As Integer = 1, m_Line As Integer = 1, m_LineId As Integer, m_Columns As Integer = 1
        Private m_LineItems As New List(Of PageItem)
        Private m_Margin() As Double = {1440, 1440, 1440, 1440}
        Private m_Table As TableState
        Private m_Deferred As Boolean
        Private m_Styles As New Collection

        Private Class TableColumn
            Public Width As Double
            ''' <summary>0 left, 1 right, 2 centre, 3 justified, -1 from TextAlign.</summary>
            Public Align As Integer
        End Class

        Private Class TableRow
            Public Cells() As String
            Public Columns As List(Of TableColumn)
            Public FontName As String
            Public FontSize As Single
            Public Style, Fore, Back As Integer
            Public IsHeader As Boolean
        End Class

        Private Class TableState
            Public Rows As New List(Of TableRow)
            Public Header As TableRow
            Public Border, Pen, Drawn, RowsOnPage As Integer
            Public PenWidth, Indent, EndY, Space As Double
            Public Bottom As PageItem
            Public Page As DocPage
        End Class

#Region "Cursor and geometry"
        Public Property CurrentX() As Double
            Get
                Return m_X
            End Get
            Set(ByVal value As Double)
                m_X = value
            End Set
        End Property
        Public Property CurrentY() As Double
            Get
                Return m_Y
            End Get
            Set(ByVal value As Double)
                m_Y = value
            End Set
        End Property
        Public Property X1() As Double
        Public Property X2() As Double
        Public Property Y1() As Double
        Public Property Y2() As Double

        ''' <summary>Loads X1/X2 with the current column's edges and Y1/Y2 with the top and bottom margins.</summary>
        Public Sub GetMargins()
            X1 = ColumnLeft(m_Column)
            X2 = ColumnRight(m_Column)
            Y1 = m_Margin(1)
            Y2 = PageHeight - m_Margin(3)
        End Sub

        Public Property MarginLeft() As Object
            Get
                Return m_Margin(0)
            End Get
            Set(ByVal value As Object)
                m_Margin(0) = ToTwips(value)
            End Set
        End Property
        Public Property MarginTop() As Object
            Get
                Return m_Margin(1)
            End Get
            Set(ByVal value As Object)
                m_Margin(1) = ToTwips(value)
            End Set
        End Property
        Public Property MarginRight() As Object
            Get
                Return m_Margin(2)
            End Get
            Set(ByVal value As Object)
                m_Margin(2) = ToTwips(value)
            End Set
        End Property
        Public Property MarginBottom() As Object
            Get
                Return m_Margin(3)
            End Get
            Set(ByVal value As Object)
                m_Margin(3) = ToTwips(value)
            End Set
        End Property
        ''' <summary>
        ''' MarginHeader and MarginFooter are only stored in this stub: ClosePage centres the header
        ''' and footer in the top and bottom margins whatever these hold, while VSPrinter places
        ''' them at these distances from the page edges.
        ''' </summary>
        Public Property MarginHeader() As Object = 0
        Public Property MarginFooter() As Object = 0
        Public Property IndentLeft() As Double
        Public Property SpaceAfter() As Double
        Public Property LineSpacing() As Integer = 100

        Public Property Columns() As Integer
            Get
                Return m_Columns
            End Get
            Set(ByVal value As Integer)
                m_Columns = Math.Max(value, 1)
                m_Column = Math.Min(m_Column, m_Columns)
            End Set
        End Property
        Public ReadOnly Property CurrentColumn() As Integer
            Get
                Return m_Column
            End Get
        End Property
        ''' <summary>Line on the page (or column), from 1; a line holding text counts as written.</summary>
        Public ReadOnly Property CurrentLine() As Integer
            Get
                Return m_Line + If(m_LineItems.Count > 0, 1, 0)
            End Get
        End Property

        Private Function ColumnLeft(ByVal column As Integer) As Double
            Return m_Margin(0) + (column - 1) * (ColumnWidth() + GUTTER)
        End Function
        Private Function ColumnRight(ByVal column As Integer) As Double
            Return ColumnLeft(column) + ColumnWidth()
        End Function
        Private Function ColumnWidth() As Double
            Return (PageWidth - m_Margin(0) - m_Margin(2) - GUTTER * (m_Columns - 1)) / m_Columns
        End Function
#End Region

#Region "Fonts and text"
        Public Property FontName() As String = "Arial"
        Public Property FontSize() As Single = 10
        Public Property FontBold() As Boolean
        Public Property FontItalic() As Boolean
        Public Property FontUnderline() As Boolean
        Public Property TextColor() As Color = Color.Black
        Public Property TextAlign() As TextAlignSettings = TextAlignSettings.taLeftTop
        ''' <summary>
        ''' AutoRTF is only stored in this stub. Paragraph never checks it, so RTF text given to
        ''' Paragraph is laid out as its raw characters, while VSPrinter with AutoRTF set detects
        ''' RTF there and renders it.
        ''' </summary>
        Public Property AutoRTF() As Boolean
        Public ReadOnly Property Styles() As Object
            Get
                Return m_Styles
            End Get
        End Property

        Private Function FontStyleBits(ByVal bold As Boolean, ByVal italic As Boolean, ByVal underline As Boolean) As Integer
            Return If(bold, 1, 0) Or If(italic, 2, 0) Or If(underline, 4, 0)
        End Function
        Private Function CurrentFont() As Font
            Return GetFont(FontName, FontSize, FontStyleBits(FontBold, FontItalic, FontUnderline))
        End Function

        ''' <summary>Writes a paragraph: it continues the current line, wraps, aligns and ends the line.</summary>
        Public WriteOnly Property Paragraph() As String
            Set(ByVal value As String)
                If Not m_Open Then StartDoc()
                LayoutParagraph(If(value, ""), True)
            End Set
        End Property

        ''' <summary>Writes a run at CurrentX on the current line without ending the line.</summary>
        Public WriteOnly Property CtlText() As String
            Set(ByVal value As String)
                If value = "" Then Return
                If Not m_Open Then StartDoc()
                Dim f As Font = CurrentFont()
                If m_LineItems.Count > 0 AndAlso m_X + PageStore.TextWidth(value, f) > ColumnRight(m_Column) + 1 Then EndLine(0)
                If m_LineItems.Count = 0 Then
                    EnsureRoom(LineHeight(f) * LineSpacing / 100)
                    m_X = Math.Max(m_X, ColumnLeft(m_Column) + IndentLeft)
                End If
                PlaceRun(value, m_X, f)
            End Set
        End Property

        ''' <summary>Writes the plain text of an RTF document as paragraphs.</summary>
        Public WriteOnly Property TextRTF() As String
            Set(ByVal value As String)
                If Not m_Open Then StartDoc()
                ' Only the plain text that RtfText extracts is laid out, in the current font,
                ' size, colour and alignment. VSPrinter renders the RTF's own formatting, such as
                ' fonts, bold and colours, and this stub drops that formatting.
                LayoutParagraph(RtfText(If(value, "")), True)
            End Set
        End Property

        Public WriteOnly Property CalcParagraph() As String
            Set(ByVal value As String)
                m_TextHei = LayoutParagraph(If(value, ""), False)
                m_TextWid = PageStore.TextWidth(value, CurrentFont)
            End Set
        End Property
        Public WriteOnly Property CalcText() As String
            Set(ByVal value As String)
                m_TextHei = TextHeight(value)
                m_TextWid = TextWidth(value)
            End Set
        End Property
        Public ReadOnly Property TextHei() As Double
            Get
                Return m_TextHei
            End Get
        End Property
        Public ReadOnly Property TextWid() As Double
            Get
                Return m_TextWid
            End Get
        End Property
        Public Function TextWidth(ByVal Text As String) As Double
            Return PageStore.TextWidth(Text, CurrentFont)
        End Function
        Public Function TextHeight(ByVal Text As String) As Double
            Return LineHeight(CurrentFont) * (1 + Regex.Matches(If(Text, ""), "\r\n|\r|\n").Count)
        End Function

        ''' <summary>Lays a paragraph out; when Draw is False only returns its height.</summary>
        Private Function LayoutParagraph(ByVal s As String, ByVal draw As Boolean) As Double
            Dim f As Font = CurrentFont()
            Dim lh As Double = LineHeight(f), spacing As Double = LineSpacing / 100
            Dim left As Double = ColumnLeft(m_Column) + IndentLeft, right As Double = ColumnRight(m_Column)
            Dim cont As Boolean = m_LineItems.Count > 0
            Dim x0 As Double = If(cont, m_X, Math.Max(m_X, left))
            Dim ends As New List(Of Boolean)
            Dim lines As List(Of String) = Wrap(s, f, right - x0, right - left, ends)
            If Not draw Then
                Dim h As Double = 0
                For i As Integer = 0 To lines.Count - 1
                    h += If(i = 0 And cont, Math.Max(lh, m_LineH), lh) * spacing
                Next
                Return h
            End If
            For i As Integer = 0 To lines.Count - 1
                If m_LineItems.Count = 0 Then
                    EnsureRoom(lh * spacing)
                    left = ColumnLeft(m_Column) + IndentLeft
                    right = ColumnRight(m_Column)
                    x0 = If(i = 0, Math.Max(m_X, left), left)
                End If
                Dim w As Double = PageStore.TextWidth(lines(i), f), align As Integer = TextAlign Mod 4
                If align = 3 AndAlso Not ends(i) AndAlso lines(i).Trim.Contains(" ") Then
                    Dim words() As String = lines(i).Split(" "c)
                    Dim extra As Double = (right - x0 - w) / (words.Length - 1), x As Double = x0
                    For j As Integer = 0 To words.Length - 1
                        If words(j) <> "" Then PlaceRun(words(j) & If(j < words.Length - 1, " ", ""), x, f)
                        x += PageStore.TextWidth(words(j) & " ", f) + extra
                    Next
                ElseIf lines(i) <> "" Then
                    PlaceRun(lines(i), Math.Max(x0, x0 + If(align = 1, right - x0 - w, If(align = 2, (right - x0 - w) / 2, 0))), f)
                End If
                EndLine(If(i = lines.Count - 1, SpaceAfter, 0))
            Next
            Return 0
        End Function

        ''' <summary>Splits text into lines that fit Width (the first line FirstWidth); CR/LF break lines.
        ''' Ends gets True for the last line of each hard line.</summary>
        Private Function Wrap(ByVal s As String, ByVal f As Font, ByVal firstWidth As Double, ByVal width As Double, ByVal ends As List(Of Boolean)) As List(Of String)
            Dim lines As New List(Of String)
            For Each hard As String In s.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
                Dim cur As String = ""
                For Each m As Match In Regex.Matches(hard, "\s*\S+\s*|\s+")
                    Dim tok As String = m.Value
                    Do
                        Dim avail As Double = If(lines.Count = 0, firstWidth, width)
                        If PageStore.TextWidth((cur & tok).TrimEnd, f) <= avail + FIT Then cur &= tok : Exit Do
                        If cur.Trim <> "" OrElse (lines.Count = 0 AndAlso firstWidth < width) Then
                            lines.Add(cur.TrimEnd)
                            cur = ""
                            tok = tok.TrimStart
                            Continue Do
                        End If
                        Dim n As Integer = 1
                        Do While n < tok.Length AndAlso PageStore.TextWidth(cur & tok.Substring(0, n + 1), f) <= avail
                            n += 1
                        Loop
                        lines.Add(cur & tok.Substring(0, n))
                        cur = ""
                        tok = tok.Substring(n)
                    Loop While tok <> ""
                Next
                lines.Add(cur.TrimEnd)
                Do While ends.Count < lines.Count - 1
                    ends.Add(False)
                Loop
                ends.Add(True)
            Next
            Return lines
        End Function

        Private Function AddText(ByVal s As String, ByVal x As Double, ByVal y As Double, ByVal name As String, ByVal size As Single, ByVal style As Integer, ByVal colour As Color, ByVal line As Integer) As PageItem
            Dim f As Font = GetFont(name, size, style)
            Dim it As New PageItem With {.Kind = "T"c, .X = x, .Y = y, .W = PageStore.TextWidth(s, f), .H = LineHeight(f), .B = Ascent(f), .Font = name, .Size = size, .Style = style, .Color = colour.ToArgb, .Line = line, .Text = s}
            m_Page.Items.Add(it)
            Return it
        End Function

        Private Sub PlaceRun(ByVal s As String, ByVal x As Double, ByVal f As Font)
            If m_LineItems.Count = 0 Then m_LineTop = m_Y : m_LineH = 0
            Dim it As PageItem = AddText(s, x, m_LineTop, FontName, FontSize, FontStyleBits(FontBold, FontItalic, FontUnderline), TextColor, m_LineId)
            m_LineItems.Add(it)
            m_LineH = Math.Max(m_LineH, it.H)
            m_X = x + it.W
        End Sub

        ''' <summary>Ends the current line: aligns its runs on one baseline and moves down by its height.</summary>
        Private Sub EndLine(ByVal extra As Double)
            Dim advance As Double = LineHeight(CurrentFont)
            If m_LineItems.Count > 0 Then
                Dim asc As Double = 0
                For Each it As PageItem In m_LineItems
                    asc = Math.Max(asc, it.B)
                Next
                For Each it As PageItem In m_LineItems
                    it.Y = m_LineTop + asc - it.B
                Next
                advance = m_LineH
                m_Y = m_LineTop
            End If
            m_Y += advance * LineSpacing / 100 + extra
            m_LineItems.Clear()
            m_LineId += 1
            m_Line += 1
            m_X = ColumnLeft(m_Column)
        End Sub

        Private Sub FinishLine()
            If m_LineItems.Count > 0 Then EndLine(0)
        End Sub

        ''' <summary>Breaks to the next column or page when Height does not fit and the page is not empty.</summary>
        Private Sub EnsureRoom(ByVal height As Double)
            If m_Y + height > PageHeight - m_Margin(3) AndAlso CurrentLine > 1 Then
                If m_Columns > 1 AndAlso m_Column < m_Columns Then NewColumn() Else NewPage()
            End If
        End Sub

        ''' <summary>The text of RTF (paragraphs, tabs and characters), without destinations such as fonts.</summary>
        Private Function RtfText(ByVal rtf As String) As String
            If Not rtf.TrimStart.StartsWith("{\rtf") Then Return rtf
            Dim sb As New StringBuilder
            Dim skip As New Stack(Of Boolean)
            Dim skipping As Boolean, skipChars As Integer
            For Each m As Match In Regex.Matches(rtf, "\\'([0-9a-fA-F]{2})|\\([a-z]+)(-?\d+)? ?|\\(.)|([{}])|([^\\{}\r\n]+)")
                If m.Groups(5).Success Then
                    If m.Value = "{" Then skip.Push(skipping) Else If skip.Count > 0 Then skipping = skip.Pop
                    Continue For
                End If
                Dim word As String = m.Groups(2).Value, text As String = ""
                If m.Groups(1).Success Then
                    text = ChrW(Convert.ToInt32(m.Groups(1).Value, 16))
                ElseIf m.Groups(4).Success Then
                    If m.Groups(4).Value = "*" Then skipping = True
                    If "\{}".Contains(m.Groups(4).Value) Then text = m.Groups(4).Value
                ElseIf m.Groups(6).Success Then
                    text = m.Value
                ElseIf "fonttbl colortbl stylesheet info pict header footer listtable listoverridetable".Split(" "c).Contains(word) Then
                    skipping = True
                ElseIf word = "par" Or word = "line" Then
                    text = vbLf
                ElseIf word = "tab" Then
                    text = vbTab
                ElseIf word = "u" Then
                    text = ChrW(CInt(m.Groups(3).Value) And &HFFFF)
                    skipChars = 1
                    If Not skipping Then sb.Append(text)
                    Continue For
                End If
                If skipChars > 0 AndAlso text <> "" Then
                    text = text.Substring(1)
                    skipChars = 0
                End If
                If Not skipping Then sb.Append(text)
            Next
            Return sb.ToString.TrimEnd(ControlChars.Lf)
        End Function
#End Region

#Region "Pages"
        Private Sub ResetLayout()
            m_Table = Nothing
            m_Deferred = False
            m_LineItems.Clear()
            m_LineId = 0
        End Sub

        Private Sub OpenPage()
            m_Page = New DocPage With {.Width = PageWidth, .Height = PageHeight, .MarginLeft = m_Margin(0), .MarginTop = m_Margin(1), .MarginRight = m_Margin(2), .MarginBottom = m_Margin(3)}
            m_Pages.Add(m_Page)
            m_Column = 1
            m_Line = 1
            m_LineItems.Clear()
            m_X = ColumnLeft(1)
            m_Y = m_Margin(1)
        End Sub

        ''' <summary>Finishes the page with the header, footer and page border as they are now.</summary>
        Private Sub ClosePage()
            If m_Page Is Nothing Then Return
            FinishLine()
            RaiseEvent EndPage(Me, EventArgs.Empty)
            Dim p As DocPage = m_Page
            Dim style As Integer = FontStyleBits(HdrFontBold, HdrFontItalic, HdrFontUnderline)
            Dim f As Font = GetFont(HdrFontName, HdrFontSize, style)
            Dim lh As Double = LineHeight(f)
            For Each hf As String() In {New String() {Header, CStr((p.MarginTop - lh) / 2)}, New String() {Footer, CStr(p.Height - (p.MarginBottom + lh) / 2)}}
                Dim parts() As String = If(hf(0), "").Replace("%d", CStr(CurrentPage)).Split("|"c)
                Dim l As Double = p.MarginLeft, r As Double = p.Width - p.MarginRight
                For i As Integer = 0 To Math.Min(parts.Length, 3) - 1
                    If parts(i) = "" Then Continue For
                    Dim w As Double = PageStore.TextWidth(parts(i), f)
                    AddText(parts(i), If(i = 0, l, If(i = 1, (l + r - w) / 2, r - w)), CDbl(hf(1)), HdrFontName, HdrFontSize, style, HdrColor, -1)
                Next
            Next
            Dim b As Integer = PageBorder
            Dim x1 As Double = p.MarginLeft - 60, xr As Double = p.Width - p.MarginRight + 60, yt As Double = p.MarginTop - 60, yb As Double = p.Height - p.MarginBottom + 60
            If HasBorder(b, "2,3,4,6,7,8,9") Then AddLine(x1, yt, xr - x1, 0, Color.Black, 0)
            If HasBorder(b, "1,3,4,6,7,8,9") Then AddLine(x1, yb, xr - x1, 0, Color.Black, 0)
            If HasBorder(b, "4,7,8,9") Then
                AddLine(x1, yt, 0, yb - yt, Color.Black, 0)
                AddLine(xr, yt, 0, yb - yt, Color.Black, 0)
            End If
            If HasBorder(b, "5,6,7,9") Then
                For c As Integer = 2 To m_Columns
                    AddLine(ColumnLeft(c) - GUTTER / 2, yt, 0, yb - yt, Color.Black, 0)
                Next
            End If
        End Sub

        Private Shared Function HasBorder(ByVal border As Integer, ByVal list As String) As Boolean
            Return Array.IndexOf(list.Split(","c), CStr(border)) >= 0
        End Function

        Private Function AddLine(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal colour As Color, ByVal width As Double) As PageItem
            Dim it As New PageItem With {.Kind = "L"c, .X = x, .Y = y, .W = w, .H = h, .Size = CSng(width), .Color = colour.ToArgb}
            m_Page.Items.Add(it)
            Return it
        End Function
#End Region

#Region "Graphics, header and footer"
        Public Property PenColor() As Color = Color.Black
        Public Property PenWidth() As Integer
        Public Property PageBorder() As PageBorderSettings
        Public Property Header() As String = ""
        Public Property Footer() As String = ""
        Public Property HdrFontName() As String = "Arial"
        Public Property HdrFontSize() As Single = 10
        Public Property HdrFontBold() As Boolean
        Public Property HdrFontItalic() As Boolean
        Public Property HdrFontUnderline() As Boolean
        Public Property HdrColor() As Color = Color.Black

        Public Sub DrawLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double)
            If Not m_Open Then StartDoc()
            AddLine(X1, Y1, X2 - X1, Y2 - Y1, PenColor, PenWidth)
        End Sub
#End Region

#Region "Tables"
        Public Property TableSep() As String = "|;"
        Public Property TableBorder() As TableBorderSettings = TableBorderSettings.tbAll

        Public Sub StartTable()
            m_Deferred = True
        End Sub

        Public Sub EndTable()
            m_Deferred = False
            If m_Table IsNot Nothing Then DrawTable()
        End Sub

        ''' <summary>Sets tcIndent (table offset), tcBackColor and tcForeColor (rows added so far).</summary>
        Public Property TableCell(ByVal Setting As TableCellSettings, Optional ByVal Row1 As Object = Nothing, Optional ByVal Col1 As Object = Nothing, Optional ByVal Row2 As Object = Nothing, Optional ByVal Col2 As Object = Nothing) As Object
            Get
                ' This stub returns the last value set for the setting whatever Row1, Col1, Row2
                ' and Col2 hold, while VSPrinter reads the value of the given cell range.
                Return If(m_Cell.ContainsKey(Setting), m_Cell(Setting), Nothing)
            End Get
            Set(ByVal value As Object)
                m_Cell(Setting) = value
                If m_Table Is Nothing Then Return
                Dim c As Integer = FromColorRef(value)
                ' The row and column arguments are ignored. The colour goes to every row already
                ' added to the current table, not only to the given cell range as in VSPrinter.
                ' Rows added later take their shading from AddTable instead.
                For Each r As TableRow In m_Table.Rows
                    If Setting = TableCellSettings.tcBackColor Then r.Back = c
                    If Setting = TableCellSettings.tcForeColor And c <> 0 Then r.Fore = c
                Next
                If Setting = TableCellSettings.tcIndent Then m_Table.Indent = ToTwips(value)
            End Set
        End Property

        ''' <summary>Adds a table (or, with Append, rows to the last one). Format holds the column specs
        ''' (alignment characters and a width); TableSep gives the column and row separators.</summary>
        Public Sub AddTable(ByVal Format As String, ByVal Header As String, ByVal Body As String, Optional ByVal HeaderShade As Object = Nothing, Optional ByVal BodyShade As Object = Nothing, Optional ByVal Append As Boolean = False)
            If Not m_Open Then StartDoc()
            Dim cs As Char = If(TableSep.Length > 0, TableSep(0), "|"c), rs As Char = If(TableSep.Length > 1, TableSep(1), ";"c)
            Dim cols As New List(Of TableColumn)
            For Each spec As String In If(Format, "").TrimEnd(rs).Split(cs)
                Dim c As New TableColumn, i As Integer
                For i = 0 To spec.Length - 1
                    Dim k As Integer = "<>^=*".IndexOf(spec(i))
                    If k > 0 Then c.Align = If(k = 4, -1, k)
                    If "<>^=*+_-~!|".IndexOf(spec(i)) < 0 Then Exit For
                Next
                c.Width = If(spec.Substring(i).Trim = "", 1440, ToTwips(spec.Substring(i).Trim))
                cols.Add(c)
            Next
            ' An indent set by TableCell belongs to its deferred table, not to rows appended after it.
            If Append AndAlso Not m_Deferred AndAlso m_Table IsNot Nothing Then m_Table.Indent = 0
            If Not Append OrElse m_Table Is Nothing Then
                m_Table = New TableState
                If If(Header, "").TrimEnd(rs) <> "" Then
                    m_Table.Header = NewRow(Header.TrimEnd(rs), cs, cols, HeaderShade, True)
                    m_Table.Rows.Add(m_Table.Header)
                End If
            End If
            m_Table.Border = TableBorder
            m_Table.Pen = PenColor.ToArgb
            m_Table.PenWidth = PenWidth
            Dim rows() As String = If(Body, "").Split(rs)
            For i As Integer = 0 To rows.Length - If(rows(rows.Length - 1) = "", 2, 1)
                m_Table.Rows.Add(NewRow(rows(i), cs, cols, BodyShade, False))
            Next
            If Not m_Deferred Then DrawTable()
        End Sub

        Private Function NewRow(ByVal text As String, ByVal cs As Char, ByVal cols As List(Of TableColumn), ByVal shade As Object, ByVal isHeader As Boolean) As TableRow
            Return New TableRow With {.Cells = text.Split(cs), .Columns = cols, .FontName = FontName, .FontSize = FontSize, .Style = FontStyleBits(FontBold, FontItalic, FontUnderline), .Fore = TextColor.ToArgb, .Back = FromColorRef(shade), .IsHeader = isHeader}
        End Function

        ''' <summary>Draws the rows not drawn yet; rows added right under the previous ones join them.</summary>
        Private Sub DrawTable()
            Dim t As TableState = m_Table
            If t.Drawn = t.Rows.Count Then Return
            FinishLine()
            If t.Drawn > 0 AndAlso t.Page Is m_Page AndAlso Math.Abs(m_Y - t.EndY - t.Space) < 0.5 Then
                m_Y = t.EndY
                If t.Bottom IsNot Nothing Then t.Page.Items.Remove(t.Bottom)
            Else
                t.RowsOnPage = 0
            End If
            For i As Integer = t.Drawn To t.Rows.Count - 1
                DrawRow(t, t.Rows(i))
            Next
            t.Drawn = t.Rows.Count
            t.EndY = m_Y
            t.Page = m_Page
            t.Space = SpaceAfter
            m_Y += SpaceAfter
            m_X = ColumnLeft(m_Column)
        End Sub

        Private Sub DrawRow(ByVal t As TableState, ByVal r As TableRow)
            Dim f As Font = GetFont(r.FontName, r.FontSize, r.Style)
            Dim lh As Double = LineHeight(f), lines As Integer = 1
            Dim cells As New List(Of List(Of String))
            For c As Integer = 0 To r.Columns.Count - 1
                cells.Add(Wrap(If(c < r.Cells.Length, r.Cells(c), ""), f, r.Columns(c).Width - 2 * PADX, r.Columns(c).Width - 2 * PADX, New List(Of Boolean)))
                lines = Math.Max(lines, cells(c).Count)
            Next
            Dim h As Double = lines * lh + 2 * PADY
            If m_Y + h > PageHeight - m_Margin(3) AndAlso CurrentLine > 1 Then
                If m_Columns > 1 AndAlso m_Column < m_Columns Then NewColumn() Else NewPage()
                t.RowsOnPage = 0
                If t.Header IsNot Nothing AndAlso Not r.IsHeader Then DrawRow(t, t.Header)
            End If
            Dim left As Double = ColumnLeft(m_Column) + IndentLeft + t.Indent, x As Double = left, widths As New List(Of String)
            For Each c As TableColumn In r.Columns
                widths.Add(Num(c.Width))
            Next
            Dim total As Double = r.Columns.Sum(Function(c) c.Width)
            If r.Back <> 0 Then m_Page.Items.Add(New PageItem With {.Kind = "F"c, .X = left, .Y = m_Y, .W = total, .H = h, .Color = r.Back})
            m_Page.Items.Add(New PageItem With {.Kind = "R"c, .X = left, .Y = m_Y, .W = total, .H = h, .B = t.Border, .Font = r.FontName, .Size = r.FontSize, .Style = r.Style, .Color = r.Fore, .Text = String.Join(vbTab, r.Cells) & vbLf & String.Join(vbTab, widths) & vbLf & r.Back})
            For c As Integer = 0 To r.Columns.Count - 1
                Dim col As TableColumn = r.Columns(c), align As Integer = If(col.Align < 0, TextAlign Mod 4, col.Align)
                For j As Integer = 0 To cells(c).Count - 1
                    Dim w As Double = PageStore.TextWidth(cells(c)(j), f)
                    If cells(c)(j) <> "" Then AddText(cells(c)(j), x + PADX + If(align = 1, col.Width - 2 * PADX - w, If(align = 2, (col.Width - 2 * PADX - w) / 2, 0)), m_Y + PADY + j * lh, r.FontName, r.FontSize, r.Style, Color.FromArgb(r.Fore), -2)
                Next
                If c > 0 AndAlso HasBorder(t.Border, "5,6,7,9") Then TableLine(t, x, m_Y, 0, h)
                x += col.Width
            Next
            Dim first As Boolean = t.RowsOnPage = 0
            If (first And HasBorder(t.Border, "2,3,4,6,7,8,9")) OrElse (Not first And HasBorder(t.Border, "7,8,11")) Then TableLine(t, left, m_Y, total, 0)
            If HasBorder(t.Border, "4,7,8,9") Then
                TableLine(t, left, m_Y, 0, h)
                TableLine(t, left + total, m_Y, 0, h)
            End If
            t.Bottom = If(HasBorder(t.Border, "1,3,4,6,7,8,9"), TableLine(t, left, m_Y + h, total, 0), Nothing)
            If r.IsHeader And t.Border = 10 Then TableLine(t, left, m_Y + h, total, 0)
            m_Y += h
            m_Line += 1
            t.RowsOnPage += 1
            t.Page = m_Page
            t.EndY = m_Y
        End Sub

        Private Function TableLine(ByVal t As TableState, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) As PageItem
            Return AddLine(x, y, w, h, Color.FromArgb(t.Pen), t.PenWidth)
        End Function
#End Region

    End Class

End Namespace
