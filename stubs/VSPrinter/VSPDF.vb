' Stand-in for the VSPDF control (VSPDFLib.VSPDF): turns a document saved by SaveDoc into a PDF whose
' pages hold the text in the standard Type1 fonts (Helvetica, Times, Courier; WinAnsi), fills and lines.
Namespace VSPDFLib

    Public Class VSPDF
        Inherits System.ComponentModel.Component

        Private Shared ReadOnly BaseFonts() As String = {"Helvetica", "Helvetica-Bold", "Helvetica-Oblique", "Helvetica-BoldOblique", "Times-Roman", "Times-Bold", "Times-Italic", "Times-BoldItalic", "Courier", "Courier-Bold", "Courier-Oblique", "Courier-BoldOblique"}
        ''' <summary>WinAnsi codes 128-159 ("?" where undefined).</summary>
        Private Const WIN_ANSI As String = "€?‚ƒ„…†‡ˆ‰Š‹Œ?Ž??‘’“”•–—˜™š›œ?žŸ"

        Public Sub ConvertFile(ByVal SourceFile As String, ByVal DestFile As String)
            Dim pages As List(Of DocPage) = LoadDoc(SourceFile)
            Dim objs As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", ""}
            Dim fonts As New StringBuilder("<<")
            For i As Integer = 0 To BaseFonts.Length - 1
                objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /" & BaseFonts(i) & " /Encoding /WinAnsiEncoding >>")
                fonts.Append(" /F" & i & " " & objs.Count & " 0 R")
            Next
            fonts.Append(" >>")
            Dim kids As New List(Of String)
            For Each p As DocPage In pages
                Dim content As String = PageContent(p)
                objs.Add("<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream")
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & Num(p.Width / 20) & " " & Num(p.Height / 20) & "] /Resources << /Font " & fonts.ToString & " >> /Contents " & objs.Count & " 0 R >>")
                kids.Add(objs.Count & " 0 R")
            Next
            objs(1) = "<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & pages.Count & " >>"
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf & "%" & ChrW(226) & ChrW(227) & ChrW(207) & ChrW(211) & vbLf)
            Dim offsets As New List(Of Integer)
            For i As Integer = 0 To objs.Count - 1
                offsets.Add(pdf.Length)
                pdf.Append(i + 1 & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & objs.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
            For Each o As Integer In offsets
                pdf.Append(o.ToString("D10") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size " & objs.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            IO.File.WriteAllBytes(DestFile, Encoding.GetEncoding(28591).GetBytes(pdf.ToString))
        End Sub

        Private Shared Function Rgb(ByVal argb As Integer) As String
            Return Num(((argb >> 16) And 255) / 255) & " " & Num(((argb >> 8) And 255) / 255) & " " & Num((argb And 255) / 255)
        End Function

        Private Shared Function PageContent(ByVal p As DocPage) As String
            Dim sb As New StringBuilder, h As Double = p.Height / 20
            For Each it As PageItem In p.Items
                Dim x As Double = it.X / 20, y As Double = h - it.Y / 20
                Select Case it.Kind
                    Case "F"c
                        sb.Append(Rgb(it.Color) & " rg " & Num(x) & " " & Num(y - it.H / 20) & " " & Num(it.W / 20) & " " & Num(it.H / 20) & " re f" & vbLf)
                    Case "L"c
                        sb.Append(Num(Math.Max(it.Size / 20, 0.5)) & " w " & Rgb(it.Color) & " RG " & Num(x) & " " & Num(y) & " m " & Num(x + it.W / 20) & " " & Num(y - it.H / 20) & " l S" & vbLf)
                    Case "T"c
                        If it.Text.Trim = "" Then Continue For
                        Dim name As String = it.Font.ToLowerInvariant, family As Integer = 0
                        If name.Contains("courier") Or name.Contains("mono") Or name.Contains("consol") Then
                            family = 8
                        ElseIf name.Contains("times") Or name.Contains("roman") Or name.Contains("georgia") Or (name.Contains("serif") And Not name.Contains("sans")) Then
                            family = 4
                        End If
                        Dim baseline As Double = h - (it.Y + it.B) / 20
                        sb.Append("BT /F" & (family + (it.Style And 3)) & " " & Num(it.Size) & " Tf " & Rgb(it.Color) & " rg 1 0 0 1 " & Num(x) & " " & Num(baseline) & " Tm (" & PdfText(it.Text) & ") Tj ET" & vbLf)
                        If (it.Style And 4) <> 0 Then sb.Append(Num(it.Size / 20) & " w " & Rgb(it.Color) & " RG " & Num(x) & " " & Num(baseline - it.Size / 10) & " m " & Num(x + it.W / 20) & " " & Num(baseline - it.Size / 10) & " l S" & vbLf)
                End Select
            Next
            Return sb.ToString
        End Function

        ''' <summary>Text as a PDF string in WinAnsi codes.</summary>
        Private Shared Function PdfText(ByVal s As String) As String
            Dim sb As New StringBuilder
            For Each ch As Char In s
                Dim n As Integer = AscW(ch)
                If n >= 256 Then n = If(WIN_ANSI.IndexOf(ch) >= 0, 128 + WIN_ANSI.IndexOf(ch), 63)
                If n < 32 Then n = 32
                If ch = "("c Or ch = ")"c Or ch = "\"c Then sb.Append("\"c)
                sb.Append(ChrW(n))
            Next
            Return sb.ToString
        End Function

    End Class

End Namespace
