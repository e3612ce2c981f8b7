' Runs the program's preview, print and export paths through frmMain.OutputObjects against the
' example server Session provides. It checks the results by reading the preview control's saved
' document, the exported files, and the printed PDF through pdftotext. A polling timer answers
' message boxes with OK, recording their text, and presses the print dialog's OK or Cancel
' according to m_PrintAnswer. The constructor clears the shared Errors list, forces one column and
' keeps the option groups. Dispose assigns those groups back, restores the options file bytes and
' deletes the temp folder. Tick, PreviewItems, Pages and Look turn tree choices and preview
' records into values the tests compare.
Imports SQLServerPrint2005

''' <summary>
''' Preview, print and export through frmMain.OutputObjects on the example DEVSERVER (Session), read back
''' from the preview's saved pages, the exported files and the PDF the cups-pdf printer writes. Message
''' boxes are answered with OK and kept, the print dialog with m_PrintAnswer; one text column is set,
''' and the options are put back.
''' </summary>
Public Class OutputTests
    Implements IDisposable

    Private Shared ReadOnly OptionsFile As String = Path.Combine(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "config", "options.xml")
    Private ReadOnly m_Shipped() As Byte = File.ReadAllBytes(OptionsFile)
    Private ReadOnly m_Watch As New Timer With {.Interval = 50}
    Private ReadOnly m_Boxes As New List(Of String)
    Private ReadOnly m_Main As frmMain = Session.Main
    ''' <summary>
    ''' The option groups the tests change, held so Dispose can assign them back to g_objOptions.
    ''' </summary>
    Private ReadOnly m_Options() As Object = {g_objOptions.General, g_objOptions.Export, g_objOptions.LineNumbers, g_objOptions.Preview, g_objOptions.PageLayout}
    ''' <summary>
    ''' A fresh folder per test instance, named by a GUID, for exports and saved previews; Dispose
    ''' deletes it with its contents.
    ''' </summary>
    Private ReadOnly m_Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
    Private m_PrintAnswer As DialogResult

    Public Sub New()
        ' Errors is shared across tests, so it is emptied before this test asserts on it.
        Errors.Clear()
        ' One column, so each page's text runs in a single sequence for Pages.
        g_objOptions.PageLayout.Columns = 1
        AddHandler m_Watch.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                         If Not f.Visible Then Continue For
                                         If f.GetType.Name = "MessageBoxForm" Then
                                             ' The box's text is read from its hidden msgbox_text
                                             ' field and kept for the assertions.
                                             m_Boxes.Add(CStr(Hidden(f, "msgbox_text")))
                                             f.DialogResult = DialogResult.OK
                                         ElseIf f.GetType.Name = "DialogForm" AndAlso f.Text.Contains("Print") Then
                                             ' The print dialog is matched by type name and a
                                             ' title containing Print, then closed through its own
                                             ' accept or cancel button.
                                             CType(If(m_PrintAnswer = DialogResult.OK, f.AcceptButton, f.CancelButton), Button).PerformClick()
                                         End If
                                     Next
                                 End Sub
        m_Watch.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Watch.Stop()
        ' The preview is closed and cleared so a later test that expects no preview does not find
        ' this one.
        If g_frmPreview IsNot Nothing Then g_frmPreview.Close() : g_frmPreview = Nothing
        g_objOptions.General = m_Options(0) : g_objOptions.Export = m_Options(1) : g_objOptions.LineNumbers = m_Options(2) : g_objOptions.Preview = m_Options(3) : g_objOptions.PageLayout = m_Options(4)
        File.WriteAllBytes(OptionsFile, m_Shipped)
        Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>Unticks all (as the menu does) and ticks the nodes at the given caption paths below the server.</summary>
    Private Sub Tick(ByVal ParamArray paths() As String)
        ' Everything is unticked first, so only the named nodes are output; with no paths, nothing
        ' is ticked.
        m_Main.mnuUncheckAllNodes.PerformClick()
        For Each p As String In paths
            ' Paths start below the server, which is the tree's first root node.
            Dim node As TreeNode = m_Main.objectTreeView.Nodes(0)
            For Each caption As String In p.Split("/"c)
                ' Each level is expanded before its children are searched; First throws if no
                ' child has the caption.
                node.Expand()
                node = node.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = caption)
            Next
            node.Checked = True
        Next
    End Sub

    ''' <summary>The preview's text items as saved by the control, split into fields: 6 font, 7 size, 8 style, 9 colour, 10 line (-1 header/footer), 11 text; a page starts with "P".</summary>
    Private Function PreviewItems() As List(Of String())
        Dim file As String = Path.Combine(m_Folder, "preview.doc")
        g_frmPreview.vsPrinter.SaveDoc(file)
        ' Only page (P) and text (T) records are kept; other record kinds in the file are dropped.
        Return IO.File.ReadAllLines(file).Select(Function(l) l.Split(ControlChars.Tab)).Where(Function(f) f(0) = "P" Or f(0) = "T").ToList
    End Function

    ''' <summary>The text of each page, runs joined by spaces.</summary>
    Private Function Pages(ByVal items As List(Of String())) As List(Of String)
        Dim result As New List(Of String)
        For Each f As String() In items
            ' Each P starts an empty page and each T appends a space and its text, so every page
            ' string begins with a space; a T before any P would index -1 and throw.
            If f(0) = "P" Then result.Add("") Else result(result.Count - 1) &= " " & f(11)
        Next
        Return result
    End Function

    ''' <summary>Font, size, style and colour of an option font as the control records them.</summary>
    Private Function Look(ByVal font As enFONTS) As String
        With g_objOptions.Fonts.Font(font)
            ' Style packs the flags as bits 1, 2 and 4: CInt(True) is -1, so bold with underline
            ' gives 1 Or 0 Or 4 = 5. Colour is the ARGB integer.
            Return String.Join("|", .Name, .Size, -CInt(.Bold) Or -2 * CInt(.Italic) Or -4 * CInt(.Underline), .Foreground.ToArgb)
        End With
    End Function

    Private Function Look(ByVal items As List(Of String()), ByVal text As String) As String
        ' Fields 6 to 9 of the first text run equal to text, joined like the other overload so the
        ' two compare. First throws if no run has exactly that text.
        Return String.Join("|", items.First(Function(f) f(0) = "T" AndAlso f(11) = text).Skip(6).Take(4))
    End Function

    Private Shared Function Run(ByVal program As String, ByVal args As String) As String
        ' ReadToEnd blocks until the program closes its output, so the whole result is returned.
        Using p As Process = Process.Start(New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd
        End Using
    End Function

    ''' <summary>Exports the ticked objects through frmExport in the given format and returns the file name.</summary>
    Private Function Export(ByVal format As String, ByVal name As String, Optional ByVal open As Boolean = False) As String
        Dim file As String = Path.Combine(m_Folder, name)
        WhenShown(Of frmExport)(Sub(f)
                                    ' The format picks the radio button named rbtn plus the
                                    ' format, e.g. rbtnRtf.
                                    CType(f.Controls.Find("rbtn" & format, True)(0), RadioButton).Checked = True
                                    f.chkOpenExportedFile.Checked = open
                                    f.txtFilename.Text = file
                                    f.btnExport.PerformClick()
                                End Sub)
        ' The handler fills the dialog once OutputObjects shows it, so the returned path is the
        ' one exported to.
        m_Main.OutputObjects(enOutputType.Export)
        Return file
    End Function

    <Fact>
    Public Sub PreviewClipboard_ShowsSqlInOptionFontsWithLineNumbers()
        g_objOptions.LineNumbers.Print = True
        ' One line holding a keyword, a string and a comment, ending in CR LF.
        Clipboard.SetText("SELECT 'abc' -- note" & vbCrLf)
        m_Main.OutputObjects(enOutputType.PREVIEW, True)

        Assert.True(g_frmPreview.Visible)
        Dim items As List(Of String()) = PreviewItems()
        Assert.Equal(Look(enFONTS.FONT_KEYWORD), Look(items, "SELECT"))
        ' At least one run is the quote alone, and it must carry the string font.
        Assert.Equal(Look(enFONTS.FONT_STRING), Look(items, "'"))
        ' The comment is matched by a run of just "n", which must carry the comment font.
        Assert.Equal(Look(enFONTS.FONT_COMMENT), Look(items, "n"))
        ' Line numbers are drawn as five digits, zero padded.
        Assert.Equal(Look(enFONTS.FONT_LINE_NUMBER), Look(items, "00001"))
        g_frmPreview.cmdClose.PerformClick()
        Assert.True(g_frmPreview.IsDisposed)

        Clipboard.SetText("SELECT 1" & vbLf & "/* over three years */" & vbLf)
        m_Main.OutputObjects(enOutputType.PREVIEW, True)
        ' Runs are grouped by their line field and joined without spaces; text separated by LF
        ' alone must still become two numbered lines.
        Dim lines = PreviewItems().Where(Function(f) f(0) = "T").GroupBy(Function(f) f(10)).Select(Function(line) String.Concat(line.Select(Function(f) f(11))))
        Assert.Equal({"00001 SELECT 1", "00002 /* over three years */"}, lines)
        g_frmPreview.cmdClose.PerformClick()

        Clipboard.Clear()
        m_Main.OutputObjects(enOutputType.PREVIEW, True)
        ' An empty clipboard still gives one page, holding only the first line number.
        Assert.Equal("00001", Pages(PreviewItems()).Single.Trim)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub PreviewTicked_CoverSheetThenContentsThenObjects()
        Dim cover As String = Path.Combine(m_Folder, "cover.rtf")
        ' An RTF cover with <Long Date> and <HOME> placeholders, which must come out as the long
        ' date and the HOME variable.
        File.WriteAllText(cover, "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Cover <Long Date> for <HOME>\par}")
        g_objOptions.General.PrintTOC = True
        g_objOptions.General.CoverSheetFileName = cover
        Tick("Databases/Sales/Tables/Sales.Customers")
        m_Main.OutputObjects(enOutputType.PREVIEW)

        Dim text As List(Of String) = Pages(PreviewItems())
        ' The leading space comes from how Pages joins runs.
        Assert.Equal(" Cover " & FormatDateTime(Now, DateFormat.LongDate) & " for " & Environ("HOME"), text(0))
        Assert.StartsWith(" Table of Contents DEVSERVER", text(1))
        Assert.Contains("Customers", text(1))
        Assert.Contains("Customers who place orders.", text(2))
        Assert.Contains("CustomerID", text(2))
        ' The name is searched for only after " Page 1 ", which must be present or Substring
        ' throws.
        Assert.Contains("[Sales].[Customers]", text(2).Substring(text(2).IndexOf(" Page 1 ")))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub PreviewTicked_CloseButtonCancelsTheRunThenClosesTheWindow()
        Tick("Databases/Sales/Tables")
        ' A second preview asked for while this one runs is refused, and this run goes on.
        WhenShown(Of frmPreview)(Sub(f)
                                     m_Main.OutputObjects(enOutputType.PREVIEW)
                                     ' Closing while the run goes on cancels it rather than
                                     ' closing the window.
                                     f.cmdClose.PerformClick()
                                 End Sub)
        m_Main.OutputObjects(enOutputType.PREVIEW)
        ' The refused second request showed exactly one box, starting with Previewing.
        Assert.StartsWith("Previewing", m_Boxes.Single)

        Dim text As String = String.Join(" ", Pages(PreviewItems()))
        ' Cancelled early, so at most three of the tables reach the preview.
        Assert.InRange(Split(text, "in database Sales").Length - 1, 0, 3)
        Assert.DoesNotContain("Table of Contents", text)
        ' After the cancel the button reads &Close again, and a second press disposes the window.
        Assert.Equal("&Close", g_frmPreview.cmdClose.Text)
        g_frmPreview.cmdClose.PerformClick()
        Assert.True(g_frmPreview.IsDisposed)
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Print_TrialUserGetsPagesOneToThreeAndCancelPrintsNothing()
        ' The PDF printer writes into HOME/PDF; files already there are left out of the search.
        Dim folder As String = Path.Combine(Environ("HOME"), "PDF")
        Dim before() As String = If(Directory.Exists(folder), Directory.GetFiles(folder), {})
        Assert.False(g_objOptions.Registration.Registered)
        g_objOptions.General.PrintTOC = True
        Tick("Databases/Sales/Tables")

        m_PrintAnswer = DialogResult.Cancel
        ' Cancel in the print dialog must neither print nor leave a preview open.
        m_Main.OutputObjects(enOutputType.Print)
        Assert.Null(g_frmPreview)
        m_PrintAnswer = DialogResult.OK
        m_Main.OutputObjects(enOutputType.Print)
        Assert.Null(g_frmPreview)

        Dim printed As String = Nothing
        ' Polls until a new file exists and lpstat -o lists no queued job, so the PDF is finished.
        WaitFor(Function()
                    printed = If(Directory.Exists(folder), Directory.GetFiles(folder).Except(before).FirstOrDefault, Nothing)
                    Return printed IsNot Nothing AndAlso Run("lpstat", "-o").Trim = ""
                End Function)
        Assert.Single(Directory.GetFiles(folder).Except(before))
        Dim text() As String = Run("pdftotext", "-layout """ & printed & """ -").Split(ControlChars.FormFeed)
        ' pdftotext ends each page with a form feed, so three pages split into four parts, the
        ' last one empty.
        Assert.Equal(4, text.Length)
        Assert.Contains("Table of Contents", text(0))
        Assert.Contains("Customers", text(0))
        Assert.Contains("[Table] in database Sales", text(1))
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub Export_HtmlPagedHtmlRtfAndPdfHoldTheDocumentation()
        Tick("Databases/Sales/Tables/Sales.Customers")

        Assert.Contains("Customers who place orders.", File.ReadAllText(Export("HTMLPlain", "plain.html")))
        Export("HTMLPaged", "paged.html")
        ' Paged HTML writes paged1.html and so on next to the given name.
        Assert.Contains("Page 1 of", File.ReadAllText(Path.Combine(m_Folder, "paged1.html")))
        Assert.Contains("Customers who place orders.", String.Concat(Directory.GetFiles(m_Folder, "paged*.html").Select(AddressOf File.ReadAllText)))
        Dim rtf As String = File.ReadAllText(Export("Rtf", "doc.rtf"))
        Assert.Contains("Customers who place orders.", rtf)
        ' The two-line extended property Retention stays in its one value cell.
        Assert.Contains("Seven years.\line Then archived.}\cell", rtf)
        Dim pdf As String = Run("pdftotext", """" & Export("PDF", "doc.pdf") & """ -")
        Assert.Contains("Customers who place orders.", pdf)
        ' The shipped footer is "Page {Page Number}|{Object Name}|{Datetime}": the pages the table runs
        ' onto are numbered one after another, and the RTF export holds each page's footer, and
        ' the shipped header "{Server Name}|{Database Name}" once on each page.
        Dim numbers As List(Of String) = Regex.Matches(pdf, "Page \d+").Cast(Of Match).Select(Function(m) m.Value).ToList
        Assert.True(numbers.Count > 1)
        ' The page numbers must run 1, 2, 3 in order with no gap or repeat.
        Assert.Equal(Enumerable.Range(1, numbers.Count).Select(Function(n) "Page " & n), numbers)
        ' A page numbered with a lower-case i must also appear.
        Assert.Matches("Page i\s", pdf)
        For Each number As String In numbers
            ' In the RTF the footer's parts are separated by \tab.
            Assert.Contains(number & " \tab [Sales].[Customers] \tab ", rtf)
        Next
        For Each page As String In rtf.Split({"\page"}, StringSplitOptions.None)
            ' Splitting on \page gives each page's text, and each must hold the header exactly
            ' once.
            Assert.Equal(1, Regex.Matches(page, Regex.Escape(" \tab DEVSERVER \tab Sales\par ")).Count)
        Next
        Assert.Null(g_frmPreview)
        Assert.Empty(Errors)

        Export("Rtf", "open.rtf", True)
        Assert.True(File.Exists(Path.Combine(m_Folder, "open.rtf")))
        ' Opening the file afterwards leaves exactly one error mentioning shell32; the file is
        ' still written and no box is shown.
        Assert.Contains("shell32", Errors.Single)
        Assert.Null(g_frmPreview)
        Assert.Empty(m_Boxes)

        ' A file in a missing folder ends the run with an error; the preview's button then closes it.
        Errors.Clear()
        Export("Rtf", Path.Combine("missing", "x.rtf"))
        ' Errors was cleared just before, so Single sees only this run's error.
        Assert.Contains("missing", Errors.Single)
        g_frmPreview.cmdClose.PerformClick()
        Assert.True(g_frmPreview.IsDisposed)
    End Sub

    <Fact>
    Public Sub Export_WithoutFileNameSaysSo_NothingTickedGivesM106()
        Dim offered As String = Nothing
        ' No paths, so nothing is ticked.
        Tick()
        WhenShown(Of frmExport)(Sub(f)
                                    offered = f.txtFilename.Text
                                    f.txtFilename.Text = ""
                                    f.btnExport.PerformClick()
                                    ' Cancel after the refused empty name, so the dialog closes
                                    ' without exporting.
                                    f.btnCancel.PerformClick()
                                End Sub)
        m_Main.OutputObjects(enOutputType.Export)
        Assert.Equal({"Please specify a valid export filename"}, m_Boxes)
        ' With no saved export folder, the server's file in Documents is offered.
        Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "devserver.html"), offered)

        m_Main.OutputObjects(enOutputType.PREVIEW)
        ' The box must be the common M106 message built with the Preview caption.
        Assert.Equal(getCommonMessageText("M106", getCommonMessageText("Preview")), m_Boxes.Last)
        Assert.Null(g_frmPreview)
        Assert.Empty(Errors)
    End Sub
End Class
