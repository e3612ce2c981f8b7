' Builds the options dialog once and shows the loaded options. The lists are filled first: option
' pages in trwOptions, fonts, typefaces, sizes, page borders, measuring systems, paper names and
' bins, and header and footer codes. DeviceChanged runs after that. Each control is then joined to
' its handler. Because the joins come last, filling the lists and setting the first selection run
' no handler. The margin limits are set next, and ValidateMargins and ShowOptions run once the
' handlers are joined.
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Run once when the program starts: fills the dialog's lists, joins each control to its
    ''' handler and shows the loaded options.
    ''' </summary>
    Friend Sub InitialiseForm()
        ' Names the stage that was running, so ShowError can report where a failure happened.
        Dim sContext As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "InitialiseForm", "")

            ' Option pages: the pages up to header/footer sit in the page layout folder.
            sContext = "Fill lists"
            trwOptions.ImageList = imgOptions
            ' The folder is tagged with the page-setup page, so selecting the folder can stand for
            ' that page; it uses image 0, and the pages use images 2 and 3.
            Dim folder As TreeNode = trwOptions.Nodes.Add("PageLayout", getControlMessageText(Me.Name, "PageLayout"), 0, 0)
            folder.Tag = enOptionsTabs.TBMAIN_PAGE_SETUP
            ' Each page is keyed by its enum name, the key frmMain's ContextMenu_Click uses to
            ' look a page up in trwOptions.Nodes. Pages whose value is at most
            ' TBMAIN_HEADER_FOOTER go under the folder, so the placement depends on the enum's
            ' numeric order. A page placed under the folder is not a root node.
            For Each page As enOptionsTabs In [Enum].GetValues(GetType(enOptionsTabs))
                If page <> enOptionsTabs.TBMAIN_DIVIDERS Then
                    With If(page <= enOptionsTabs.TBMAIN_HEADER_FOOTER, folder.Nodes, trwOptions.Nodes).Add(page.ToString, getControlMessageText(Me.Name, page.ToString), 2, 3)
                        .Tag = page
                    End With
                End If
            Next
            trwOptions.ExpandAll()

            Dim fonts As IDictionaryEnumerator = g_objOptions.Fonts.GetEnumerator
            ' The fonts come from a SortedList, so they arrive in key order. m_FontKeys keeps each
            ' key at the same index as its lstFontFor item.
            Do While fonts.MoveNext
                lstFontFor.Items.Add(New clsMultipleValues(CType(fonts.Value, clsFont).DisplayName, fonts.Key))
                m_FontKeys.Add(fonts.Key)
            Loop
            ' No handler is joined yet, so this first selection runs no font handler.
            If lstFontFor.Items.Count > 0 Then lstFontFor.SelectedIndex = 0
            For Each family As FontFamily In New Drawing.Text.InstalledFontCollection().Families
                cboFontName.Items.Add(family.Name)
            Next
            ' Split with no delimiter breaks the text on spaces, giving the 18 size entries.
            cboFontSize.Items.AddRange(Split("6 7 8 9 10 11 12 14 16 18 20 22 24 26 28 36 48 72"))
            FillList(cboPageBorders, "PageBorders")
            FillList(cboMeasuringSystem, "MeasuringSystems")

            ' Windows paper and bin codes, as the device reports them
            For iIndex As Integer = 1 To 68
                ' Each index is used as a PaperKind value, and as a PaperSourceKind value up to
                ' 15. [Enum].GetName returns Nothing for a value the enum does not define.
                m_PaperNames(iIndex) = [Enum].GetName(GetType(Printing.PaperKind), iIndex)
                If iIndex <= 15 Then m_PaperBins(iIndex) = [Enum].GetName(GetType(Printing.PaperSourceKind), iIndex)
            Next

            ' The same code list goes to all six header and footer boxes, with the literal
            ' "{Server Name}" first and the message texts after it.
            Dim codes As New List(Of String) From {"{Server Name}"}
            For Each sKey As String In Split("DatabaseName ObjectName Date PageNumber Page Time Datetime Blank")
                codes.Add(getControlMessageText("OutputLayout", "hdr" & sKey))
            Next
            ' Header boxes also react to SelectedIndexChanged; the footer boxes below react only
            ' to TextChanged.
            For Each cmbBox As ComboBox In New ComboBox() {cmbHeaderLeft, cmbHeaderCentre, cmbHeaderRight}
                cmbBox.Items.AddRange(codes.ToArray)
                AddHandler cmbBox.SelectedIndexChanged, AddressOf HeaderSelectionChanged
                AddHandler cmbBox.TextChanged, AddressOf HeaderTextChanged
            Next
            For Each cmbBox As ComboBox In New ComboBox() {cmbFooterLeft, cmbFooterCentre, cmbFooterRight}
                cmbBox.Items.AddRange(codes.ToArray)
                AddHandler cmbBox.TextChanged, AddressOf FooterTextChanged
            Next

            ' Called before the handlers are joined, so any device control it sets runs no
            ' handler.
            DeviceChanged()

            sContext = "Join handlers"
            AddHandler cmdOK.Click, AddressOf cmdOKClick
            AddHandler cmdCancel.Click, AddressOf cmdCancelClick
            AddHandler cmdResetDefaults.Click, AddressOf cmdResetDefaultsClick
            AddHandler cmdCoversheetFileName.Click, AddressOf cmdCoversheetFileNameClick
            AddHandler txtCoversheetFileName.Leave, AddressOf txtCoversheetFileNameLeave
            AddHandler txtWatermarkBitmapFile.Leave, AddressOf txtWatermarkBitmapFileLeave
            AddHandler chkOutputTOC.CheckedChanged, AddressOf chkOutputTOCCheckedChanged
            AddHandler trwOptions.NodeMouseClick, AddressOf trwOptionsNodeMouseClick
            AddHandler trwOptions.AfterSelect, AddressOf trwOptionsAfterSelect
            AddHandler trwOptions.AfterExpand, AddressOf trwOptionsAfterExpand
            AddHandler tbOptions.SelectedIndexChanged, AddressOf tbOptionsSelectedIndexChanged
            AddHandler lvwObjects.SelectedIndexChanged, AddressOf lvwObjectsSelectedIndexChanged
            AddHandler lvwObjects.Resize, AddressOf lvwObjectsResize
            AddHandler lvwObjectOptions.ItemChecked, AddressOf lvwObjectOptionsItemChecked
            AddHandler lvwObjectOptions.Resize, AddressOf lvwObjectOptionsResize
            AddHandler vsPrinter.StartDocEvent, AddressOf VsPrinterStartDocEvent

            AddHandler lstFontFor.SelectedIndexChanged, AddressOf lstFontForSelectedIndexChanged
            AddHandler cboFontName.SelectedIndexChanged, AddressOf cboFontNameSelectedIndexChanged
            AddHandler cboFontSize.SelectedIndexChanged, AddressOf cboFontSizeSelectedIndexChanged
            AddHandler tbFontAttributes.ButtonClick, AddressOf tbFontAttributesButtonClick
            AddHandler clrFonts.ColorChanged, AddressOf clrFontsColorChanged
            AddHandler clrFill.ColorChanged, AddressOf clrFillColorChanged
            AddHandler chkMonochromePrinting.CheckedChanged, AddressOf chkMonochromePrintingCheckedChanged

            AddHandler cmbDevice.SelectedIndexChanged, AddressOf cmbDeviceSelectedIndexChanged
            AddHandler cboPaperSizes.SelectedIndexChanged, AddressOf cboPaperSizesSelectedIndexChanged
            AddHandler cboPaperSources.SelectedIndexChanged, AddressOf cboPaperSourcesSelectedIndexChanged
            AddHandler cboPageBorders.SelectedIndexChanged, AddressOf PageBorderChanged
            AddHandler cboMeasuringSystem.SelectedIndexChanged, AddressOf cboMeasuringSystemSelectedIndexChanged
            AddHandler txtColumns.ValueChanged, AddressOf txtColumnsValueChanged
            AddHandler txtColumns.Validating, AddressOf txtColumnsValidating
            AddHandler txtTopMargin.ValueChanged, AddressOf txtTopMarginValueChanged
            AddHandler txtTopMargin.Validating, AddressOf txtTopMarginValidating
            AddHandler txtBottomMargin.ValueChanged, AddressOf txtBottomMarginValueChanged
            AddHandler txtBottomMargin.Validating, AddressOf txtBottomMarginValidating
            AddHandler txtLeftMargin.ValueChanged, AddressOf txtLeftMarginValueChanged
            AddHandler txtLeftMargin.Validating, AddressOf txtLeftMarginValidating
            AddHandler txtRightMargin.ValueChanged, AddressOf txtRightMarginValueChanged
            AddHandler txtRightMargin.Validating, AddressOf txtRightMarginValidating
            AddHandler txtScaleOutput.ValueChanged, AddressOf txtScaleOutputValueChanged
            AddHandler txtScaleOutput.Validating, AddressOf txtScaleOutputValidating
            AddHandler chkPrintLineNumbers.CheckedChanged, AddressOf chkPrintLineNumbersCheckedChanged
            AddHandler txtLineNumberStep.ValueChanged, AddressOf txtLineNumberStepValueChanged
            AddHandler txtLineNumberStep.Validating, AddressOf txtLineNumberStepValidating

            ' Each group shares one handler. CheckedChanged fires on the button being cleared as
            ' well as on the one being set, so a switch runs the handler twice.
            For Each opt As RadioButton In New RadioButton() {optPortraitOrientation, optLandscapeOrientation} : AddHandler opt.CheckedChanged, AddressOf OrientationChanged : Next
            For Each opt As RadioButton In New RadioButton() {optPrintQualityDraft, optPrintQualityLow, optPrintQualityMedium, optPrintQualityHigh} : AddHandler opt.CheckedChanged, AddressOf PrintQualityChanged : Next
            For Each opt As RadioButton In New RadioButton() {optDuplexSimplex, optDuplexVertical, optDuplexHorizontal} : AddHandler opt.CheckedChanged, AddressOf DuplexChanged : Next
            For Each opt As RadioButton In New RadioButton() {optLineSpacingSingle, optLineSpacing1Point5, optLineSpacingDouble, optLineSpacingPoint5} : AddHandler opt.CheckedChanged, AddressOf LineSpacingChanged : Next

            ' The margin boxes take the stored unit's range before stored margins are checked.
            sContext = "Show options"
            For Each txtMargin As NumericUpDown In New NumericUpDown() {txtTopMargin, txtBottomMargin, txtLeftMargin, txtRightMargin}
                ' 12.7 cm equals 5 inches, so both limits cover the same length; any unit other
                ' than "cm" gets 5.
                txtMargin.Maximum = If(g_objOptions.PageLayout.Margins.MeasuringSystem = "cm", 12.7D, 5D)
            Next
            ValidateMargins()
            ' Runs after the handlers are joined, so each value it sets on a joined control raises
            ' that control's handler.
            ShowOptions()

        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the "ID=Name|ID=Name" entries of a frmOptions message to a list.
    ''' </summary>
    Private Sub FillList(ByVal cmbBox As ComboBox, ByVal sKey As String)
        ' Text after the first "=" is shown and text before it is the value: "1=Single" gives
        ' "Single" with value "1". An item with no "=" uses the whole item for both.
        For Each sItem As String In Split(getControlMessageText(Me.Name, sKey), "|")
            cmbBox.Items.Add(New clsMultipleValues(Mid(sItem, InStr(sItem, "=") + 1), Split(sItem, "=")(0)))
        Next
    End Sub
End Class
