' Stand-in for VSPrinter7's export (ExportFile/ExportFormat): HTML, paged HTML and RTF written from the pages.
Imports System.Net
Imports System.Text.RegularExpressions

Friend Module Exporter

    Private Function Pt(ByVal twips As Double) As String
        Return Num(twips / 20) & "pt"
    End Function

    Private Function CssColor(ByVal argb As Integer) As String
        Return "#" & (argb And &HFFFFFF).ToString("x6")
    End Function

    ''' <summary>All pages in one file, or (Paged) one file per page named name1.ext, name2.ext... with
    ''' NavBar(0) above and NavBar(1) below each page when NavBar is given.</summary>
    Friend Sub WriteHtml(ByVal pages As List(Of DocPage), ByVal file As String, ByVal paged As Boolean, ByVal navBar() As String)
        If Not paged Then
            IO.File.WriteAllText(file, HtmlFile(String.Concat(pages.Select(AddressOf PageHtml))), New UTF8Encoding(False))
            Return
        End If
        Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(file)), name As String = Path.GetFileNameWithoutExtension(file), ext As String = Path.GetExtension(file)
        For i As Integer = 0 To pages.Count - 1
            Dim body As String = PageHtml(pages(i))
            If navBar IsNot Nothing Then body = Nav(navBar(0), i + 1, pages.Count, name, ext) & body & Nav(navBar(1), i + 1, pages.Count, name, ext)
            IO.File.WriteAllText(Path.Combine(folder, name & (i + 1) & ext), HtmlFile(body), New UTF8Encoding(False))
        Next
    End Sub

    ''' <summary>Fills a nav bar template: four %s take first/previous/next/last links, two %d the page and count.</summary>
    Private Function Nav(ByVal template As String, ByVal page As Integer, ByVal count As Integer, ByVal name As String, ByVal ext As String) As String
        If template Is Nothing Then Return ""
        Dim targets() As Integer = {1, page - 1, page + 1, count}, numbers() As Integer = {page, count}
        Dim s As Integer = 0, d As Integer = 0
        Return Regex.Replace(template, "%[sd]", Function(m As Match)
                                                     If m.Value = "%d" Then d += 1 : Return CStr(numbers(Math.Min(d - 1, 1)))
                                                     s += 1
                                                     Dim t As Integer = targets((s - 1) Mod 4)
                                                     Return If(t < 1 Or t > count Or t = page, "", " href=""" & name & t & ext & """")
                                                 End Function)
    End Function

    Private Function HtmlFile(ByVal body As String) As String
        Return "<!DOCTYPE html>" & vbCrLf & "<html><head><meta charset=""utf-8""><style>.page{position:relative;margin:12pt auto;background:#fff;border:1px solid #999;overflow:hidden}" &
            ".page div{position:absolute;white-space:pre;margin:0;line-height:1.15}</style></head><body style=""background:#ddd"">" & vbCrLf & body & "</body></html>" & vbCrLf
    End Function

    Private Function PageHtml(ByVal p As DocPage) As String
        Dim sb As New StringBuilder
        sb.AppendFormat("<div class=""page"" style=""width:{0};height:{1}"">", Pt(p.Width), Pt(p.Height)).AppendLine()
        For Each it As PageItem In p.Items
            Dim place As String = "left:" & Pt(Math.Min(it.X, it.X + it.W)) & ";top:" & Pt(Math.Min(it.Y, it.Y + it.H))
            Select Case it.Kind
                Case "T"c
                    sb.AppendFormat("<div style=""{0};font:{1}{2}{3}pt '{4}';color:{5}{6}"">{7}</div>", place, If((it.Style And 2) <> 0, "italic ", ""), If((it.Style And 1) <> 0, "bold ", ""), Num(it.Size), it.Font, CssColor(it.Color), If((it.Style And 4) <> 0, ";text-decoration:underline", ""), WebUtility.HtmlEncode(it.Text)).AppendLine()
                Case "F"c
                    sb.AppendFormat("<div style=""{0};width:{1};height:{2};background:{3}""></div>", place, Pt(it.W), Pt(it.H), CssColor(it.Color)).AppendLine()
                Case "L"c
                    sb.AppendFormat("<div style=""{0};width:{1};height:{2};border-{3}:{4} solid {5}""></div>", place, Pt(Math.Abs(it.W)), Pt(Math.Abs(it.H)), If(it.H = 0, "top", "left"), Pt(Math.Max(it.Size, 10)), CssColor(it.Color)).AppendLine()
            End Select
        Next
        Return sb.Append("</div>").AppendLine.ToString
    End Function

    ''' <summary>RTF of the text lines, table rows and raw export text; page headers/footers are left out.</summary>
    Friend Sub WriteRtf(ByVal pages As List(Of DocPage), ByVal file As String)
        Dim fonts As New List(Of String), colours As New List(Of Integer)
        Dim body As New StringBuilder
        For Each p As DocPage In pages
            If body.Length > 0 Then body.AppendLine("\page")
            Dim line As Integer = -1, bottom As Double = p.MarginTop
            For Each it As PageItem In p.Items
                If it.Kind = "T"c AndAlso it.Line >= 0 Then
                    If it.Line <> line Then
                        If line >= 0 Then body.AppendLine("\par")
                        body.Append("\pard\li" & CInt(Math.Max(it.X - p.MarginLeft, 0)) & "\sb" & CInt(Math.Max(it.Y - bottom, 0)) & " ")
                        line = it.Line
                    End If
                    bottom = Math.Max(bottom, it.Y + it.H)
                    body.Append(Run(it.Text, it.Font, it.Size, it.Style, it.Color, fonts, colours))
                ElseIf it.Kind = "R"c Or it.Kind = "X"c Then
                    If line >= 0 Then body.AppendLine("\par")
                    line = -1
                    If it.Kind = "X"c Then body.AppendLine(it.Text) : Continue For
                    ' A cell may hold line feeds, so the widths and the shade are the last two parts.
                    Dim parts() As String = it.Text.Split(ControlChars.Lf)
                    parts = {String.Join(vbLf, parts, 0, parts.Length - 2), parts(parts.Length - 2), parts(parts.Length - 1)}
                    Dim cells() As String = parts(0).Split(ControlChars.Tab)
                    Dim x As Double = it.X - p.MarginLeft, back As Integer = CInt(parts(2))
                    body.Append("\trowd\trgaph60\trleft" & CInt(x))
                    For Each w As String In parts(1).Split(ControlChars.Tab)
                        x += Double.Parse(w, CultureInfo.InvariantCulture)
                        If it.B <> 0 Then body.Append("\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10")
                        If back <> 0 Then body.Append("\clcbpat" & ColourIndex(back, colours))
                        body.Append("\cellx" & CInt(x))
                    Next
                    body.Append("\pard\intbl ")
                    For c As Integer = 0 To parts(1).Split(ControlChars.Tab).Length - 1
                        body.Append(Run(If(c < cells.Length, cells(c), ""), it.Font, it.Size, it.Style, it.Color, fonts, colours) & "\cell ")
                    Next
                    body.AppendLine("\row")
                    bottom = it.Y + it.H
                End If
            Next
            If line >= 0 Then body.AppendLine("\par")
        Next
        Dim head As New StringBuilder("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl")
        For i As Integer = 0 To fonts.Count - 1
            head.Append("{\f" & i & "\fnil " & fonts(i) & ";}")
        Next
        head.Append("}{\colortbl;")
        For Each c As Integer In colours
            head.Append("\red" & ((c >> 16) And 255) & "\green" & ((c >> 8) And 255) & "\blue" & (c And 255) & ";")
        Next
        head.Append("}")
        If pages.Count > 0 Then
            With pages(0)
                head.AppendFormat("\paperw{0}\paperh{1}\margl{2}\margr{3}\margt{4}\margb{5}{6}", CInt(.Width), CInt(.Height), CInt(.MarginLeft), CInt(.MarginRight), CInt(.MarginTop), CInt(.MarginBottom), If(.Width > .Height, "\landscape", ""))
            End With
        End If
        IO.File.WriteAllText(file, head.AppendLine().Append(body).AppendLine("}").ToString, Encoding.ASCII)
    End Sub

    Private Function ColourIndex(ByVal argb As Integer, ByVal colours As List(Of Integer)) As Integer
        If Not colours.Contains(argb) Then colours.Add(argb)
        Return colours.IndexOf(argb) + 1
    End Function

    Private Function Run(ByVal text As String, ByVal font As String, ByVal size As Single, ByVal style As Integer, ByVal colour As Integer, ByVal fonts As List(Of String), ByVal colours As List(Of Integer)) As String
        If Not fonts.Contains(font) Then fonts.Add(font)
        Dim sb As New StringBuilder("{\f" & fonts.IndexOf(font) & "\fs" & CInt(size * 2) & If((style And 1) <> 0, "\b", "") & If((style And 2) <> 0, "\i", "") & If((style And 4) <> 0, "\ul", "") & "\cf" & ColourIndex(colour, colours) & " ")
        For Each ch As Char In text
            Select Case ch
                Case "\"c, "{"c, "}"c : sb.Append("\" & ch)
                Case ControlChars.Tab : sb.Append("\tab ")
                Case ControlChars.Lf : sb.Append("\line ")
                Case ControlChars.Cr
                Case Else
                    Dim n As Integer = AscW(ch)
                    If n < 128 Then
                        sb.Append(ch)
                    ElseIf n < 256 Then
                        sb.Append("\'" & n.ToString("x2"))
                    Else
                        sb.Append("\u" & CShort(If(n > 32767, n - 65536, n)) & "?")
                    End If
            End Select
        Next
        Return sb.Append("}").ToString
    End Function

End Module
