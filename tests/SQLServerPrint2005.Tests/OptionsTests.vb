' Drives the options dialog the way a user would and checks both the saved config\options.xml and
' the in-memory option globals. Events are raised by calling the controls' protected On... methods
' through reflection, and a polling timer deals with the message boxes the code under test opens.
' Each test calls OpenOptions, which reloads the globals as at start-up and then builds and shows
' frmOptions. Saved reads one attribute back from disk after OK. The shipped file's bytes are kept
' when the instance is built, and Dispose writes them back and reloads, so a test that edits,
' deletes or replaces the file leaves the shipped options for the next test.
Imports System.ComponentModel
Imports System.Reflection
Imports SQLServerPrint2005
Imports AxVSPrinter7Lib
Imports VSPrinter7Lib

''' <summary>
''' The options dialog as the program makes it at start, changed the way a user changes it; each test
''' reads config\options.xml back, and the shipped file is put back afterwards.
''' </summary>
Public Class OptionsTests
    Implements IDisposable

    ''' <summary>
    ''' The folder the program's assembly loads from; the options file, language texts and cover
    ''' sheet path are all resolved under it.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(frmOptions).Assembly.Location)
    Private Shared ReadOnly OptionsFile As String = Path.Combine(Folder, "config", "options.xml")
    ''' <summary>
    ''' Read when the instance is built, before any test step changes the file, so Dispose can
    ''' restore the exact bytes.
    ''' </summary>
    Private ReadOnly m_Shipped() As Byte = File.ReadAllBytes(OptionsFile)
    ''' <summary>
    ''' A WinForms Timer ticks on the UI thread whenever messages are pumped, including inside a
    ''' modal box's own loop, so it can reach boxes that block the code under test.
    ''' </summary>
    Private ReadOnly m_Watch As New Timer With {.Interval = 50}
    Private ReadOnly m_Popups As New List(Of String)
    ''' <summary>
    ''' How the next question box is answered; Job4 sets No and then Yes before clicking the same
    ''' button.
    ''' </summary>
    Private m_Answer As DialogResult = DialogResult.Yes
    ''' <summary>
    ''' Kept only so Dispose can free the form the test opened.
    ''' </summary>
    Private m_Form As frmOptions

    ''' <summary>Answers the code's message boxes with m_Answer and closes error reports, noting both.</summary>
    Public Sub New()
        ' OpenForms is copied to a list before looping, because closing a box while enumerating
        ' would change the collection under the loop.
        AddHandler m_Watch.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                         ' Error reports are recorded with their body text and
                                         ' cancelled, so a failure shows up in m_Popups instead of
                                         ' leaving the test blocked.
                                         If f.Visible AndAlso TypeOf f Is frmError Then
                                             m_Popups.Add("error: " & CType(f, frmError).txtBody.Text)
                                             f.DialogResult = DialogResult.Cancel
                                         ElseIf f.Visible AndAlso f.GetType.Name = "MessageBoxForm" Then
                                             ' The message box is matched by type name only, and
                                             ' only the fact that a question was asked is
                                             ' recorded, not its text.
                                             m_Popups.Add("question")
                                             ' Setting DialogResult closes the modal box and
                                             ' returns m_Answer to the code that opened it.
                                             f.DialogResult = m_Answer
                                         End If
                                     Next
                                 End Sub
        m_Watch.Start()
    End Sub

    ''' <summary>
    ''' The timer stops first so it stops touching forms, then the form is freed, and the file is
    ''' restored before LoadAsProgramStarts reads it again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Watch.Stop()
        If m_Form IsNot Nothing Then m_Form.Dispose()
        ' Runs even when the test replaced the file; Job3 puts a file back itself before this
        ' point, because WriteAllBytes cannot overwrite a folder.
        File.WriteAllBytes(OptionsFile, m_Shipped)
        ' The shipped options go back in memory too, for the tests that run after this one.
        LoadAsProgramStarts()
    End Sub

    ''' <summary>frmMain_Load's steps, then frmMain_Shown's options form, opened as doOptions does.</summary>
    Private Function OpenOptions() As frmOptions
        ' Fresh globals on every opening, so values an earlier test or a Cancel left in memory do
        ' not carry over.
        LoadAsProgramStarts()
        m_Form = New frmOptions
        g_LoadingOptions = True
        m_Form.InitialiseForm()
        ' g_ColumnStart is sized to two entries, indexes 0 and 1, before the form is shown.
        ReDim g_ColumnStart(1)
        m_Form.Show()
        Return m_Form
    End Function

    ''' <summary>
    ''' Rebuilds the trace, XML, options and messages globals in start-up order, so each test starts
    ''' from what the options file holds on disk.
    ''' </summary>
    Private Shared Sub LoadAsProgramStarts()
        g_objTrace = New clsTrace
        g_xmlOptions = New XmlDocument
        g_objOptions = New clsOptions
        g_objMessages = New clsMessages
        g_CurrentCultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' English is forced so captions the tests search for, such as "Centimetres" and "Print
        ' indexes", match.
        g_objMessages.Culture = "en"
        Assert.True(g_objMessages.ProcessMessages(Path.Combine(Folder, "config\LanguageTexts.xml")))
        ' A False return from either load fails the test here, before a form is built on partly
        ' loaded options.
        Assert.True(g_objOptions.LoadOptions(Path.Combine(Folder, "config\options.xml"), True))
        ' Comes after LoadOptions because the trace flag is read from the options just loaded.
        g_objTrace.SetTrace = g_objOptions.Trace
    End Sub

    ''' <summary>Raises a control's event through its protected On... method, as the control does.</summary>
    Private Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        ' Looks up the overload whose parameter matches e's runtime type, public or not, and
        ' invokes it, so every handler the form attached runs. A misspelt method name gives
        ' Nothing and fails with a NullReferenceException.
        target.GetType.GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {e.GetType}, Nothing).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' True means a handler cancelled validation, that is, rejected the value. Job5 expects False
    ''' for values clamped to Maximum and True for a line step of 500.
    ''' </summary>
    Private Shared Function Validating(ByVal box As Control) As Boolean
        Dim e As New CancelEventArgs
        Raise(box, "OnValidating", e)
        Return e.Cancel
    End Function

    ''' <summary>
    ''' Nodes are found by a key equal to the enum member's name, and (0) throws if no node has that
    ''' key. The node is selected before the click is raised, and the test relies on the click
    ''' handler to switch tbMain to the page.
    ''' </summary>
    Private Shared Sub ClickNode(ByVal f As frmOptions, ByVal page As enOptionsTabs)
        Dim node As TreeNode = f.trwOptions.Nodes.Find(page.ToString, True)(0)
        f.trwOptions.SelectedNode = node
        Raise(f.trwOptions, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0))
    End Sub

    ''' <summary>
    ''' Clearing first leaves only the named entry selected even if the list allows several.
    ''' FindStringExact gives -1 when the name is missing, and that selects nothing.
    ''' </summary>
    Private Shared Sub SelectFontFor(ByVal f As frmOptions, ByVal displayName As String)
        f.lstFontFor.ClearSelected()
        f.lstFontFor.SelectedIndex = f.lstFontFor.FindStringExact(displayName)
    End Sub

    ''' <summary>
    ''' Reads the file each time, so it sees what OK wrote rather than memory. An xpath matching
    ''' nothing makes GetAttribute throw; a missing attribute gives an empty string.
    ''' </summary>
    Private Shared Function Saved(ByVal xpath As String, ByVal name As String) As String
        Dim x As New XmlDocument
        x.Load(OptionsFile)
        Return CType(x.SelectSingleNode(xpath), XmlElement).GetAttribute(name)
    End Function

    <Fact>
    Public Sub Job1_EveryPageOpens_AndChangesAreSavedByOK_AndUsedByTheNextPreview()
        Dim f As frmOptions = OpenOptions()
        Dim pages As New Dictionary(Of enOptionsTabs, TabPage) From {
            {enOptionsTabs.TBMAIN_PAGE_SETUP, f.tbMain_PageSetup}, {enOptionsTabs.TBMAIN_MARGINS, f.tbMain_Margins},
            {enOptionsTabs.TBMAIN_ORIENTATION, f.tbMain_Orientation}, {enOptionsTabs.TBMAIN_ADVANCED, f.tbMain_Advanced},
            {enOptionsTabs.TBMAIN_HEADER_FOOTER, f.tbMain_HeaderFooter}, {enOptionsTabs.TBMAIN_FONTS, f.tbMain_Fonts},
            {enOptionsTabs.TBMAIN_GENERAL, f.tbMain_General}, {enOptionsTabs.TBMAIN_OBJECT_OUTPUT_OPTIONS, f.tbMain_ObjectsOutputOptions}}
        ' Each page in the dictionary is clicked in turn; each click must select its own TabPage
        ' and leave a node with a caption selected.
        For Each page As enOptionsTabs In pages.Keys
            ClickNode(f, page)
            Assert.Same(pages(page), f.tbMain.SelectedTab)
            Assert.False(String.IsNullOrEmpty(f.trwOptions.SelectedNode.Text))
        Next
        Assert.Equal("Display", f.cmbDevice.Items(0))

        ClickNode(f, enOptionsTabs.TBMAIN_FONTS)
        SelectFontFor(f, "Text")
        f.cboFontName.SelectedIndex = f.cboFontName.FindStringExact("DejaVu Serif")
        f.cboFontSize.SelectedIndex = f.cboFontSize.FindStringExact("12")
        ' Pushed is set by hand because raising ButtonClick does not toggle the button; the saved
        ' Bold, Italic and Underline flags of 1 depend on it.
        For Each button As ToolBarButton In {f.tbrBold, f.tbrItalic, f.tbrUnderline}
            button.Pushed = True
            Raise(f.tbFontAttributes, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
        Next
        f.clrFonts.Color = Color.Red
        ' After Color is set, the picker's ColorChanged backing delegate is invoked directly,
        ' calling the form's handler with Red as a user's pick would.
        CType(GetType(Belvenex.ColorPicker.ColorPicker).GetField("ColorChangedEvent", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f.clrFonts), [Delegate]).DynamicInvoke(f.clrFonts, New Belvenex.ColorPicker.ColorEventArgs(Color.Red))
        Assert.Equal("DejaVu Serif", f.lblSamplePreview.Text)

        ClickNode(f, enOptionsTabs.TBMAIN_MARGINS)
        f.txtTopMargin.Value = 1.5D
        f.cboMeasuringSystem.SelectedIndex = f.cboMeasuringSystem.FindStringExact("Centimetres")
        ' Switching units converts the value on screen: 1.5 inches × 2.54 = 3.81 cm.
        Assert.Equal(3.81D, f.txtTopMargin.Value)
        ' Mono raises SelectedIndexChanged again, with the unit unchanged, when the list is reopened.
        GetType(ComboBox).GetMethod("OnSelectedIndexChanged", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.cboMeasuringSystem, {EventArgs.Empty})
        ' With the same unit raised again, nothing may convert a second time, or 3.81 would become
        ' 9.6774.
        Assert.Equal(3.81D, f.txtTopMargin.Value)
        ' Entered after the switch, so 2 is taken as centimetres and saved as 2.
        f.txtBottomMargin.Value = 2D
        ClickNode(f, enOptionsTabs.TBMAIN_PAGE_SETUP)
        f.txtColumns.Value = 2
        ' Saved as Border 4 below, which InitialisePrinter turns into pbBox.
        f.cboPageBorders.SelectedIndex = f.cboPageBorders.FindStringExact("Box")
        ClickNode(f, enOptionsTabs.TBMAIN_ORIENTATION)
        f.optLandscapeOrientation.Checked = True
        Assert.True(f.imgLandscapeOrientation.Visible)
        ClickNode(f, enOptionsTabs.TBMAIN_HEADER_FOOTER)
        f.cmbHeaderLeft.SelectedIndex = f.cmbHeaderLeft.FindStringExact("{Date}")
        f.cmbFooterRight.Text = "Page {Page}"
        ClickNode(f, enOptionsTabs.TBMAIN_GENERAL)
        f.chkPrintLineNumbers.Checked = False
        ' Unticking line numbers must disable the step box; it is ticked again so the step can be
        ' set to 5.
        Assert.False(f.txtLineNumberStep.Enabled)
        f.chkPrintLineNumbers.Checked = True
        f.txtLineNumberStep.Value = 5
        f.chkOutputTOC.Checked = False
        f.txtCoversheetFileName.Text = Path.Combine(Folder, "cover.rtf")
        ' Leave is raised by hand, as the box would raise it on losing focus, before OK reads the
        ' path.
        Raise(f.txtCoversheetFileName, "OnLeave", EventArgs.Empty)

        ' OK must save and hide the form without any pop-up; each attribute is then read back from
        ' the file.
        f.cmdOK.PerformClick()
        Assert.False(f.Visible)
        Assert.Empty(m_Popups)
        Assert.Equal("cm", Saved("Options/PageLayout/Margins", "MeasuringSystem"))
        Assert.Equal("3.81", Saved("Options/PageLayout/Margins", "Top"))
        Assert.Equal("2", Saved("Options/PageLayout/Margins", "Bottom"))
        ' Left was never edited; its 2.54 comes only from the unit switch converting it as well.
        Assert.Equal("2.54", Saved("Options/PageLayout/Margins", "Left"))
        Assert.Equal("2", Saved("Options/PageLayout", "Columns"))
        Assert.Equal("1", Saved("Options/PageLayout", "Landscape"))
        Assert.Equal("4", Saved("Options/PageLayout", "Border"))
        Assert.Equal("{Date}", Saved("Options/PageLayout/HeaderCodes", "Left"))
        Assert.Equal("Page {Page}", Saved("Options/PageLayout/FooterCodes", "Right"))
        Assert.Equal("5", Saved("Options/LineNumbers", "Step"))
        Assert.Equal("1", Saved("Options/LineNumbers", "Print"))
        Assert.Equal("0", Saved("Options/General", "PrintTOC"))
        Assert.Equal(Path.Combine(Folder, "cover.rtf"), Saved("Options/General", "CoverSheetFileName"))
        Const TEXT As String = "Options/Fonts/Font[@Name='Text']"
        Assert.Equal("DejaVu Serif", Saved(TEXT, "FontName"))
        Assert.Equal("12", Saved(TEXT, "FontSize"))
        ' Bold, Italic and Underline are stored as separate 0/1 attributes, joined here into one
        ' string.
        Assert.Equal("111", Saved(TEXT, "Bold") & Saved(TEXT, "Italic") & Saved(TEXT, "Underline"))
        ' Colours are stored as the Win32 colour number that ColorTranslator.ToWin32 gives.
        Assert.Equal(CStr(ColorTranslator.ToWin32(Color.Red)), Saved(TEXT, "Foreground"))
        ' Only the Text font was changed; the LineNumber font keeps its shipped name.
        Assert.Equal("Courier New", Saved("Options/Fonts/Font[@Name='LineNumber']", "FontName"))

        ' Reloading from disk shows that the saved file, not values left in memory, drives
        ' InitialisePrinter.
        LoadAsProgramStarts()
        Dim vp As New AxVSPrinter
        InitialisePrinter(vp)
        Assert.Equal(OrientationSettings.orLandscape, vp.Orientation)
        Assert.Equal(2, vp.Columns)
        Assert.Equal(PageBorderSettings.pbBox, vp.PageBorder)
        ' Margins reach the printer in twips: 3.81 / 2.54 × 1440 = 2160, compared to three
        ' decimals.
        Assert.Equal(3.81 * 1440 / 2.54, CDbl(vp.MarginTop), 3)
        Assert.Equal("DejaVu Serif", g_objOptions.Fonts.Font(enFONTS.FONT_TEXT).Name)
    End Sub

    <Fact>
    Public Sub Job2_SamplePageRedrawsWithTheChosenFontsAndLayout()
        Dim f As frmOptions = OpenOptions()
        ClickNode(f, enOptionsTabs.TBMAIN_FONTS)
        SelectFontFor(f, "Text")
        f.cboFontName.SelectedIndex = f.cboFontName.FindStringExact("DejaVu Serif")
        f.cboFontSize.SelectedIndex = f.cboFontSize.FindStringExact("12")
        ClickNode(f, enOptionsTabs.TBMAIN_ORIENTATION)
        f.optLandscapeOrientation.Checked = True

        ' Index 1 is the second tab of tbOptions; the sample page is read from vsPrinter after it
        ' is selected.
        f.tbOptions.SelectedIndex = 1
        Dim doc As String = Path.GetTempFileName
        f.vsPrinter.SaveDoc(doc)
        Dim lines() As String = File.ReadAllLines(doc)
        File.Delete(doc)
        ' The saved document is tab separated; its second line describes the page, with width in
        ' field 1 and height in field 2, so a wider than tall page means landscape.
        Dim page() As String = lines(1).Split(ControlChars.Tab)
        Assert.True(CDbl(page(1)) > CDbl(page(2)), "landscape page")
        ' Text records start with T and carry the font name and size as adjacent fields.
        Assert.Contains(lines, Function(l) l.StartsWith("T" & vbTab) AndAlso l.Contains(vbTab & "DejaVu Serif" & vbTab & "12" & vbTab) AndAlso l.Contains("This sample page"))
        ' The pop-ups are joined into the failure message, so an error report's body shows in the
        ' test output.
        Assert.True(m_Popups.Count = 0, String.Join(vbLf, m_Popups))
    End Sub

    <Fact>
    Public Sub Job3_UntickedSectionIsSaved_AndLeftOutOfTheNextOutput()
        Dim f As frmOptions = OpenOptions()
        ClickNode(f, enOptionsTabs.TBMAIN_OBJECT_OUTPUT_OPTIONS)
        Assert.NotEmpty(f.lvwObjectOptions.Items)
        ' The option list follows the selected object type, so Tables is selected before looking
        ' for Print indexes.
        f.lvwObjects.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Tables").Selected = True
        Dim indexes As ListViewItem = f.lvwObjectOptions.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Print indexes")
        Assert.True(indexes.Checked)
        ' Print indexes starts ticked in the shipped file; unticking it must save PrintIndices as
        ' 0.
        indexes.Checked = False
        f.cmdOK.PerformClick()

        Assert.Empty(m_Popups)
        Assert.Equal("0", Saved("Options/ObjectOptions/ObjectOption[@Name='Table']", "PrintIndices"))
        LoadAsProgramStarts()
        ' After a reload only indices are dropped; keys, on the same object type, stay required.
        Assert.False(g_objOptions.ObjectOptions.Item("Table").isRequired(enDetailLevel.dlPrintIndices))
        Assert.True(g_objOptions.ObjectOptions.Item("Table").isRequired(enDetailLevel.dlPrintKeys))

        ' An options file that cannot be written is reported, not taken as saved.
        f.Dispose()
        ' A new form over freshly loaded globals, since the first form was disposed.
        f = OpenOptions()
        ' A folder at the file's path makes the save fail with an access error.
        File.Delete(OptionsFile) : Directory.CreateDirectory(OptionsFile)
        f.cmdOK.PerformClick()
        ' A file is put back at once, so Dispose can overwrite it.
        Directory.Delete(OptionsFile) : File.WriteAllBytes(OptionsFile, m_Shipped)
        ' The report is closed by this class's watch or by the one of UI, whichever comes first.
        Assert.Contains(m_Popups.Concat(Errors), Function(p) p.Contains("Message: Access to the path") AndAlso p.Contains("options.xml"))
    End Sub

    <Fact>
    Public Sub Job4_ResetDefaultsAsksFirst_ThenReloadsReleasedOptions_KeepingTheRegistration()
        Dim f As frmOptions = OpenOptions()
        ' Set in memory only, to check that resetting keeps the registration.
        g_objOptions.Registration.UserName = "Registered User"
        ' The box writes straight to g_objOptions, which the assertion after No reads.
        f.txtColumns.Value = 3

        ' Answering No must leave the options untouched, with Columns still 3.
        m_Answer = DialogResult.No
        f.cmdResetDefaults.PerformClick()
        Assert.Equal(3, g_objOptions.PageLayout.Columns)

        m_Answer = DialogResult.Yes
        f.cmdResetDefaults.PerformClick()
        ' Yes reloads the defaults, one column, and refreshes the box to match.
        Assert.Equal(1, g_objOptions.PageLayout.Columns)
        Assert.Equal(1D, f.txtColumns.Value)
        Assert.Equal("Registered User", g_objOptions.Registration.UserName)
        ' Each click asked exactly one question.
        Assert.Equal({"question", "question"}, m_Popups)
    End Sub

    <Fact>
    Public Sub Job1_FromTheMainWindow_OKAndCancelLeaveItEnabled_ListsStayFilled_ObjectOptionsOpenOnTheirPage()
        Dim main As frmMain = Session.Main()
        Dim objects As New List(Of Integer)
        ' OK, Cancel and OK again, so the dialog is reopened after each way of closing. Each time
        ' the main window must end up enabled.
        For Each button As Func(Of frmOptions, Button) In {Function(f As frmOptions) f.cmdOK, Function(f As frmOptions) f.cmdCancel, Function(f As frmOptions) f.cmdOK}
            ' Records how many objects the dialog lists while it is open, then closes it with the
            ' chosen button.
            WhenShown(Of frmOptions)(Sub(f)
                                         objects.Add(f.lvwObjects.Items.Count)
                                         button(f).PerformClick()
                                     End Sub)
            main.mnuOptions.PerformClick()
            Assert.True(main.Enabled)
        Next
        ' A zero would mean a reopened dialog lost its object list.
        Assert.DoesNotContain(0, objects)

        Dim options As frmOptions = Nothing
        WhenShown(Of frmOptions)(Sub(f)
                                     options = f
                                     f.cmdCancel.PerformClick()
                                 End Sub)
        ' The tree's context menu entry must open the dialog on the object output page.
        main.ContextMenuStrip.Items("ConfigureObjectOptions").PerformClick()
        Assert.Same(options.tbMain_ObjectsOutputOptions, options.tbMain.SelectedTab)
        Assert.Empty(m_Popups)
    End Sub

    <Fact>
    Public Sub Job5_CancelClosesWithoutSaving()
        Dim f As frmOptions = OpenOptions()
        f.txtColumns.Value = 4
        ' Cancel hides the form without disposing it.
        f.cmdCancel.PerformClick()

        Assert.False(f.Visible)
        Assert.False(f.IsDisposed)
        ' The file must match the shipped bytes exactly.
        Assert.Equal(m_Shipped, File.ReadAllBytes(OptionsFile))
        ' Cancel does not roll back memory: the 4 typed into the box stays in g_objOptions.
        Assert.Equal(4, g_objOptions.PageLayout.Columns)
        Assert.Empty(m_Popups)
    End Sub

    <Fact>
    Public Sub Job5_MarginPastThePageIsReset_AndTheBoxesValidate()
        Dim x As New XmlDocument
        x.Load(OptionsFile)
        ' A top margin of 9, beyond the page, is written straight into the file.
        CType(x.SelectSingleNode("Options/PageLayout/Margins"), XmlElement).SetAttribute("Top", "9")
        x.Save(OptionsFile)
        Dim f As frmOptions = OpenOptions()
        ' Loading resets the out-of-range margin to 0.5, both in memory and in the box.
        Assert.Equal(0.5D, g_objOptions.PageLayout.Margins.Top)
        Assert.Equal(0.5D, f.txtTopMargin.Value)

        ' Typing 999 into each box must pass validation by clamping Value to the box's Maximum,
        ' and that clamped value reaches memory.
        For Each box As NumericUpDown In {f.txtTopMargin, f.txtBottomMargin, f.txtLeftMargin, f.txtRightMargin, f.txtColumns, f.txtScaleOutput}
            box.Text = "999"
            Assert.False(Validating(box))
            Assert.Equal(box.Maximum, box.Value)
        Next
        ' The Maximums as seen in memory: 5 for the margins and columns, and 100 for scaling.
        Assert.Equal(5D, g_objOptions.PageLayout.Margins.Left)
        Assert.Equal(5, g_objOptions.PageLayout.Columns)
        Assert.Equal(100, g_objOptions.Printer.ScaleOutput)
        ' A margin entered in centimetres must reach memory in inches after the unit is switched
        ' back.
        f.cboMeasuringSystem.SelectedIndex = f.cboMeasuringSystem.FindStringExact("Centimetres")
        f.txtTopMargin.Value = 6D
        f.cboMeasuringSystem.SelectedIndex = f.cboMeasuringSystem.FindStringExact("Inches")
        Assert.Equal(2.364D, g_objOptions.PageLayout.Margins.Top)

        f.txtLineNumberStep.Value = 50
        ' Stepping from 50 to 500 goes past what validation accepts, so it is cancelled.
        f.txtLineNumberStep.Value = 500
        Assert.True(Validating(f.txtLineNumberStep))
        ' Back at 5, validation passes and memory holds 5.
        f.txtLineNumberStep.Value = 5
        Assert.False(Validating(f.txtLineNumberStep))
        Assert.Equal(5, g_objOptions.LineNumbers.LineStep)
        Assert.Empty(m_Popups)
    End Sub
End Class
