' Stand-in for VSPrinter7's page store: the laid-out pages as positioned items (twips), shared by the
' preview, printing, HTML/RTF export, SaveDoc and VSPDF, plus units, fonts, measuring and GDI+ drawing.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Holds laid-out pages as lists of positioned items measured in twips, and supplies the helpers
''' that build and use them. ToTwips turns lengths with units into twips, FromColorRef turns RGB()
''' values into ARGB, and GetFont returns point-sized fonts. TextWidth, LineHeight and Ascent
''' measure in twips from font metrics, with TextWidth scaling a cached 1000-pixel font down to the
''' point size. RenderPage draws a page's fills, lines and text through GDI+ at a given twip scale.
''' SaveDoc and LoadDoc write and read pages as tab-separated text, where each P line must come
''' before its items. The fonts, the measuring Graphics and the StringFormat are created on first
''' use and shared at module level.
''' </summary>
Friend Class PageItem
    ''' <summary>T text, F fill, L line (X,Y to X+W,Y+H), R table row (for RTF), X raw export text.</summary>
    Public Kind As Char
    Public X, Y, W, H, B As Double
    Public Font As String = ""
    Public Size As Single
    Public Style As Integer
    Public Color As Integer
    ''' <summary>Text line id; -1 page header/footer, -2 table cell text.</summary>
    Public Line As Integer
    Public Text As String = ""
End Class

Friend Class DocPage
    Public Width, Height, MarginLeft, MarginTop, MarginRight, MarginBottom As Double
    Public Items As New List(Of PageItem)
End Class

Friend Module PageStore

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private m_Measure As Graphics
    Private ReadOnly m_Fonts As New Dictionary(Of String, Font)
    Private m_Format As StringFormat

    Friend Function Num(ByVal v As Double) As String
        Return Math.Round(v, 2).ToString(Inv)
    End Function

    ''' <summary>Reads a length: a number in twips, or with a unit (in, cm, mm, pt, px/pix, twip).</summary>
    Friend Function ToTwips(ByVal v As Object) As Double
        If v Is Nothing OrElse IsDBNull(v) OrElse CStr(v).Trim = "" Then Return 0
        If Not TypeOf v Is String Then Return CDbl(v)
        Dim m As Match = Regex.Match(CStr(v).Trim.ToLowerInvariant.Replace(","c, "."c), "^([-+]?[0-9]*\.?[0-9]+)\s*([a-z%]*)$")
        If Not m.Success Then Throw New ArgumentException("Invalid measurement: " & CStr(v))
        Dim n As Double = Double.Parse(m.Groups(1).Value, Inv)
        Select Case m.Groups(2).Value
            Case "in" : Return n * 1440
            Case "cm" : Return n * 1440 / 2.54
            Case "mm" : Return n * 144 / 2.54
            Case "pt" : Return n * 20
            Case "px", "pix" : Return n * 15
            Case Else : Return n
        End Select
    End Function

    Friend ReadOnly Property Typographic() As StringFormat
        Get
            If m_Format Is Nothing Then
                m_Format = CType(StringFormat.GenericTypographic.Clone, StringFormat)
                m_Format.FormatFlags = m_Format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            End If
            Return m_Format
        End Get
    End Property

    ''' <summary>A font in points, cached; unknown names fall back to the system's match.</summary>
    Friend Function GetFont(ByVal Name As String, ByVal Size As Single, ByVal Style As Integer) As Font
        Dim key As String = Name & "|" & Size.ToString(Inv) & "|" & Style
        Dim f As Font = Nothing
        If Not m_Fonts.TryGetValue(key, f) Then
            f = New Font(If(Name = "", "Arial", Name), Math.Max(Size, 1), CType(Style, FontStyle), GraphicsUnit.Point)
            m_Fonts(key) = f
        End If
        Return f
    End Function

    ' Measured on a 1000-pixel font: small sizes come back rounded to whole units.
    Friend Function TextWidth(ByVal s As String, ByVal f As Font) As Double
        If s = "" Then Return 0
        If m_Measure Is Nothing Then
            m_Measure = Graphics.FromImage(New Bitmap(1, 1))
            m_Measure.PageUnit = GraphicsUnit.Pixel
            m_Measure.TextRenderingHint = TextRenderingHint.AntiAlias
        End If
        Dim key As String = "1000px|" & f.FontFamily.Name & "|" & CInt(f.Style)
        Dim big As Font = Nothing
        If Not m_Fonts.TryGetValue(key, big) Then
            big = New Font(f.FontFamily, 1000, f.Style, GraphicsUnit.Pixel)
            m_Fonts(key) = big
        End If
        Return m_Measure.MeasureString(s, big, New PointF(0, 0), Typographic).Width / 1000 * f.SizeInPoints * 20
    End Function

    Friend Function LineHeight(ByVal f As Font) As Double
        Return f.FontFamily.GetLineSpacing(f.Style) / f.FontFamily.GetEmHeight(f.Style) * f.SizeInPoints * 20
    End Function

    Friend Function Ascent(ByVal f As Font) As Double
        Return f.FontFamily.GetCellAscent(f.Style) / f.FontFamily.GetEmHeight(f.Style) * f.SizeInPoints * 20
    End Function

    ''' <summary>Draws a page with K units of G's PageUnit per twip, its corner at (OX, OY).</summary>
    Friend Sub RenderPage(ByVal g As Graphics, ByVal p As DocPage, ByVal k As Double, ByVal ox As Single, ByVal oy As Single, ByVal minPen As Single)
        If g.PageUnit = GraphicsUnit.Display Or g.PageUnit = GraphicsUnit.World Then g.PageUnit = GraphicsUnit.Pixel
        g.TextRenderingHint = TextRenderingHint.AntiAlias
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.FillRectangle(Brushes.White, ox, oy, CSng(p.Width * k), CSng(p.Height * k))
        For Each it As PageItem In p.Items
            Dim x As Single = CSng(ox + it.X * k), y As Single = CSng(oy + it.Y * k)
            Select Case it.Kind
                Case "F"c
                    Using br As New SolidBrush(Color.FromArgb(it.Color))
                        g.FillRectangle(br, x, y, CSng(it.W * k), CSng(it.H * k))
                    End Using
                Case "L"c
                    Using pen As New Pen(Color.FromArgb(it.Color), Math.Max(CSng(it.Size * k), minPen))
                        g.DrawLine(pen, x, y, CSng(x + it.W * k), CSng(y + it.H * k))
                    End Using
                Case "T"c
                    If it.Text.Trim = "" Then Continue For
                    ' Outlines made at 1000 pixels and scaled down: small hinted glyphs are wider than the layout's.
                    Dim f As Font = GetFont(it.Font, it.Size, it.Style), scale As Single = CSng(it.Size * 20 * k / 1000)
                    Using path As New GraphicsPath, br As New SolidBrush(Color.FromArgb(it.Color))
                        If g.PageUnit = GraphicsUnit.Point Then
                            ' Printing: text in a 1000-unit world font scaled down, so the printed file keeps it as text.
                            Using wf As New Font(f.FontFamily, 1000, CType(it.Style And 3, FontStyle), GraphicsUnit.World)
                                g.Transform = New Matrix(scale, 0, 0, scale, x, y)
                                g.DrawString(it.Text, wf, br, 0, 0, Typographic)
                                g.ResetTransform()
                            End Using
                        Else
                            path.AddString(it.Text, f.FontFamily, it.Style And 3, 1000, New PointF(0, 0), Typographic)
                            path.Transform(New Matrix(scale, 0, 0, scale, x, y))
                            g.FillPath(br, path)
                        End If
                        If (it.Style And 4) <> 0 Then g.FillRectangle(br, x, CSng(y + (it.B + it.Size) * k), CSng(it.W * k), CSng(Math.Max(it.Size * k, minPen)))
                    End Using
            End Select
        Next
    End Sub

    Private Function Esc(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Private Function Unesc(ByVal s As String) As String
        Return Regex.Replace(s, "\\(.)", Function(m As Match) If(m.Value = "\t", vbTab, If(m.Value = "\r", vbCr, If(m.Value = "\n", vbLf, m.Groups(1).Value))))
    End Function

    ''' <summary>Writes pages as text: one P line per page, one line per item.</summary>
    Friend Sub SaveDoc(ByVal pages As List(Of DocPage), ByVal file As String)
        Using w As New StreamWriter(file, False, New UTF8Encoding(False))
            w.WriteLine("VSPRINTERDOC 1")
            For Each p As DocPage In pages
                w.WriteLine(String.Join(vbTab, "P", Num(p.Width), Num(p.Height), Num(p.MarginLeft), Num(p.MarginTop), Num(p.MarginRight), Num(p.MarginBottom)))
                For Each it As PageItem In p.Items
                    w.WriteLine(String.Join(vbTab, it.Kind, Num(it.X), Num(it.Y), Num(it.W), Num(it.H), Num(it.B), Esc(it.Font), it.Size.ToString(Inv), it.Style, it.Color, it.Line, Esc(it.Text)))
                Next
            Next
        End Using
    End Sub

    Friend Function LoadDoc(ByVal file As String) As List(Of DocPage)
        Dim pages As New List(Of DocPage)
        Dim lines() As String = IO.File.ReadAllLines(file, Encoding.UTF8)
        If lines.Length = 0 OrElse lines(0) <> "VSPRINTERDOC 1" Then Throw New InvalidDataException("Not a saved VSPrinter document: " & file)
        For i As Integer = 1 To lines.Length - 1
            Dim f() As String = lines(i).Split(ControlChars.Tab)
            If f(0) = "P" Then
                pages.Add(New DocPage With {.Width = D(f(1)), .Height = D(f(2)), .MarginLeft = D(f(3)), .MarginTop = D(f(4)), .MarginRight = D(f(5)), .MarginBottom = D(f(6))})
            ElseIf f.Length >= 12 Then
                pages(pages.Count - 1).Items.Add(New PageItem With {.Kind = f(0)(0), .X = D(f(1)), .Y = D(f(2)), .W = D(f(3)), .H = D(f(4)), .B = D(f(5)), .Font = Unesc(f(6)), .Size = CSng(D(f(7))), .Style = CInt(f(8)), .Color = CInt(f(9)), .Line = CInt(f(10)), .Text = Unesc(f(11))})
            End If
        Next
        Return pages
    End Function

    Private Function D(ByVal s As String) As Double
        Return Double.Parse(s, Inv)
    End Function

    ''' <summary>A VB RGB() value (&amp;HBBGGRR) as ARGB; Nothing or negative gives 0, meaning none.</summary>
    Friend Function FromColorRef(ByVal v As Object) As Integer
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        If TypeOf v Is Color Then Return CType(v, Color).ToArgb
        Dim n As Long = CLng(v)
        If n < 0 Then Return 0
        Return Color.FromArgb(255, CInt(n And &HFF), CInt((n >> 8) And &HFF), CInt((n >> 16) And &HFF)).ToArgb
    End Function

End Module
