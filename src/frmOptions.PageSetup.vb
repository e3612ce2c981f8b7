' Holds the page-setup part of the options form. Event handlers copy each control's value into the
' shared g_objOptions object, and most of them then call DrawPreview. ShowOptions runs the other
' way and fills the controls from g_objOptions. The global g_LoadingOptions flag links the two
' directions: ShowOptions holds it True while it fills the controls, and each event handler that
' writes to g_objOptions tests it first, so changes made during loading are not written back. The
' Set… helpers pick a combo box entry by its clsMultipleValues ID, and the tree-view handlers move
' the selection to a leaf node and switch the tab pages through OptionsNodeSelected.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps the checked line-spacing radio button to a stored percentage: single is 100, one and a
    ''' half is 150, double is 200 and half is 50. ShowOptions uses the same four numbers to check
    ''' the buttons again.
    ''' </summary>
    Private Sub LineSpacingChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            If sender Is optLineSpacingSingle Then
                ' The handler can run for a button that has just been cleared as well as for the
                ' one just checked. This test makes only the newly checked button write its value
                ' and redraw the preview.
                If optLineSpacingSingle.Checked Then
                    g_objOptions.Printer.LineSpacing = 100
                    DrawPreview()
                End If
            ElseIf sender Is optLineSpacing1Point5 Then
                If optLineSpacing1Point5.Checked Then
                    g_objOptions.Printer.LineSpacing = 150
                    DrawPreview()
                End If
            ElseIf sender Is optLineSpacingDouble Then
                If optLineSpacingDouble.Checked Then
                    g_objOptions.Printer.LineSpacing = 200
                    DrawPreview()
                End If
            ElseIf sender Is optLineSpacingPoint5 Then
                If optLineSpacingPoint5.Checked Then
                    g_objOptions.Printer.LineSpacing = 50
                    DrawPreview()
                End If
            End If
        End If
    End Sub

    Private Sub lstFontForSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            ' Runs only when exactly one font entry is selected. With several entries selected,
            ' the font controls keep their current contents.
            If lstFontFor.SelectedItems.Count = 1 Then
                Dim o As clsMultipleValues = CType(lstFontFor.SelectedItem, clsMultipleValues)
                ShowFontsFor(o.getID, False)
            End If
        End If
    End Sub

    Friend Sub OptionsNodeSelected(ByVal thisNode As System.Windows.Forms.TreeNode)
        ' The node's Tag holds an enOptionsTabs value, and that value decides which inner page of
        ' tbMain is shown.
        Dim TabNumber As enOptionsTabs = CType(thisNode.Tag, enOptionsTabs)

        ' Switches the outer tab control to its first page before the inner tbMain page is chosen.
        tbOptions.SelectedIndex = 0

        Select Case TabNumber
            Case enOptionsTabs.TBMAIN_PAGE_SETUP
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_PageSetup)
            Case enOptionsTabs.TBMAIN_ADVANCED
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Advanced)
            Case enOptionsTabs.TBMAIN_ORIENTATION
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Orientation)
            Case enOptionsTabs.TBMAIN_MARGINS
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Margins)
            Case enOptionsTabs.TBMAIN_FONTS
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Fonts)
                ' Opening the Fonts page reloads the font controls from the currently selected
                ' font entry. That way the page shows stored values and not whatever it last
                ' displayed.
                If lstFontFor.SelectedItems.Count >= 1 Then
                    Dim o As clsMultipleValues = CType(lstFontFor.SelectedItem, clsMultipleValues)
                    ShowFontsFor(o.getID)
                End If
            Case enOptionsTabs.TBMAIN_HEADER_FOOTER
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_HeaderFooter)
            Case enOptionsTabs.TBMAIN_GENERAL
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_General)
            Case enOptionsTabs.TBMAIN_OBJECT_OUTPUT_OPTIONS
                tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_ObjectsOutputOptions)
                ' Selects the first entry in lvwObjects each time the object output page is
                ' opened.
                lvwObjects.Items(0).Selected = True
        End Select
    End Sub

    ''' <summary>
    ''' Walks from the given node up to the root by recursion, setting image 0 on each ancestor. The
    ''' recursion stops when Parent is Nothing.
    ''' </summary>
    Private Sub OpenParent(ByVal node As System.Windows.Forms.TreeNode)
        If node Is Nothing Then Exit Sub

        node.ImageIndex = 0
        OpenParent(node.Parent)
    End Sub

    Private Sub OrientationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            ' Besides storing the orientation, the handler swaps the two orientation images so
            ' that only the one matching the checked button is visible.
            If sender Is optPortraitOrientation Then
                If optPortraitOrientation.Checked Then
                    g_objOptions.PageLayout.Landscape = False
                    imgLandscapeOrientation.Visible = False
                    imgPortraitOrientation.Visible = True
                    DrawPreview()
                End If
            ElseIf sender Is optLandscapeOrientation Then
                If optLandscapeOrientation.Checked Then
                    g_objOptions.PageLayout.Landscape = True
                    imgLandscapeOrientation.Visible = True
                    imgPortraitOrientation.Visible = False
                    DrawPreview()
                End If
            End If
        End If
    End Sub

    Private Sub PageBorderChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim objMultiVal As clsMultipleValues = CType(cboPageBorders.SelectedItem, clsMultipleValues)
            ' The selected entry's ID is cast directly to a PageBorderSettings value, so each
            ' entry in cboPageBorders must carry a valid border setting as its ID.
            g_objOptions.PageLayout.Border = CType(objMultiVal.getID(), VSPrinter7Lib.PageBorderSettings)
            DrawPreview()
        End If
    End Sub

    Private Sub PrintQualityChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            ' Stores the chosen print quality. Unlike the other page-setup handlers, it does not
            ' redraw the preview.
            If sender Is optPrintQualityDraft Then
                If optPrintQualityDraft.Checked Then
                    g_objOptions.Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqDraft
                End If
            ElseIf sender Is optPrintQualityLow Then
                If optPrintQualityLow.Checked Then
                    g_objOptions.Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqLow
                End If
            ElseIf sender Is optPrintQualityMedium Then
                If optPrintQualityMedium.Checked Then
                    g_objOptions.Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqMedium
                End If
            ElseIf sender Is optPrintQualityHigh Then
                If optPrintQualityHigh.Checked Then
                    g_objOptions.Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqHigh
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the four margin boxes into the measuring system that g_objOptions now holds, then
    ''' writes the converted values back to g_objOptions and traces them. It expects the boxes to
    ''' still hold values in the other system, so calling it twice in a row would convert twice.
    ''' </summary>
    Private Sub RecalculateMargins()
        Dim NewMeasuringSystem As String
        NewMeasuringSystem = g_objOptions.PageLayout.Margins.MeasuringSystem

        Select Case NewMeasuringSystem
            Case "in"
                Try
                    ' Converts centimetres to inches with the factor 0.394; for example, 3 cm
                    ' becomes 1.182 in. If setting Value throws, for instance because the result
                    ' is outside the control's range, the box falls back to its Minimum.
                    txtTopMargin.Value = CDec(CDbl(txtTopMargin.Value) * 0.394)
                Catch ex As Exception
                    txtTopMargin.Value = txtTopMargin.Minimum
                End Try

                Try
                    txtBottomMargin.Value = CDec(CDbl(txtBottomMargin.Value) * 0.394)
                Catch ex As Exception
                    txtBottomMargin.Value = txtBottomMargin.Minimum
                End Try


                Try
                    txtLeftMargin.Value = CDec(CDbl(txtLeftMargin.Value) * 0.394)
                Catch ex As Exception
                    txtLeftMargin.Value = txtLeftMargin.Minimum
                End Try


                Try
                    txtRightMargin.Value = CDec(CDbl(txtRightMargin.Value) * 0.394)
                Catch ex As Exception
                    txtRightMargin.Value = txtRightMargin.Minimum
                End Try

                ' Maximum is lowered only after the conversion, so a centimetre value above 5 is
                ' not clamped before it is converted. 5 in and 12.7 cm are the same limit, since
                ' 5 × 2.54 = 12.7.
                txtTopMargin.Maximum = 5D
                txtBottomMargin.Maximum = 5D
                txtLeftMargin.Maximum = 5D
                txtRightMargin.Maximum = 5D
            Case "cm"
                ' The Maximum is raised to 12.7 before converting. Without this, a result above
                ' the old inch limit, such as 2 in × 2.54 = 5.08 cm, would fall outside the range,
                ' throw, and be reset to Minimum.
                txtTopMargin.Maximum = 12.7D
                txtBottomMargin.Maximum = 12.7D
                txtLeftMargin.Maximum = 12.7D
                txtRightMargin.Maximum = 12.7D

                Try
                    txtTopMargin.Value = CDec(CDbl(txtTopMargin.Value) * 2.54)
                Catch ex As Exception
                    txtTopMargin.Value = txtTopMargin.Minimum
                End Try

                Try
                    txtBottomMargin.Value = CDec(CDbl(txtBottomMargin.Value) * 2.54)
                Catch ex As Exception
                    txtBottomMargin.Value = txtBottomMargin.Minimum
                End Try

                Try
                    txtLeftMargin.Value = CDec(CDbl(txtLeftMargin.Value) * 2.54)
                Catch ex As Exception
                    txtLeftMargin.Value = txtLeftMargin.Minimum
                End Try

                Try
                    txtRightMargin.Value = CDec(CDbl(txtRightMargin.Value) * 2.54)
                Catch ex As Exception
                    txtRightMargin.Value = txtRightMargin.Minimum
                End Try

        End Select

        With g_objOptions
            ' After conversion, the box values are copied into g_objOptions, so the stored margins
            ' end up in the new unit.
            .PageLayout.Margins.Top = txtTopMargin.Value
            .PageLayout.Margins.Bottom = txtBottomMargin.Value
            .PageLayout.Margins.Left = txtLeftMargin.Value
            .PageLayout.Margins.Right = txtRightMargin.Value
        End With

        g_objTrace.LogTrace("RecalculateMargins: Top    Margin=" & g_objOptions.PageLayout.Margins.Top & g_objOptions.PageLayout.Margins.MeasuringSystem)
        g_objTrace.LogTrace("RecalculateMargins: Bottom Margin=" & g_objOptions.PageLayout.Margins.Bottom & g_objOptions.PageLayout.Margins.MeasuringSystem)
        g_objTrace.LogTrace("RecalculateMargins: Left   Margin=" & g_objOptions.PageLayout.Margins.Left & g_objOptions.PageLayout.Margins.MeasuringSystem)
        g_objTrace.LogTrace("RecalculateMargins: Right  Margin=" & g_objOptions.PageLayout.Margins.Right & g_objOptions.PageLayout.Margins.MeasuringSystem)

    End Sub

    ''' <summary>
    ''' Selects the combo entry whose ID equals v. When no entry matches, the For loop ends with
    ''' iIndex equal to Items.Count, and the check below turns that into 0, the first entry.
    ''' </summary>
    Private Sub SelectPageBorder(ByVal v As VSPrinter7Lib.PageBorderSettings)
        Dim iIndex As Integer

        For iIndex = 0 To (cboPageBorders.Items.Count - 1)
            Dim vItem As clsMultipleValues = CType(cboPageBorders.Items(iIndex), clsMultipleValues)

            If vItem.getID = v Then Exit For
        Next

        If iIndex = cboPageBorders.Items.Count Then iIndex = 0


        ' With an empty list, the loop does not run and iIndex stays 0. This guard then keeps
        ' SelectedIndex from being set on an empty combo box.
        If cboPageBorders.Items.Count > 0 Then
            cboPageBorders.SelectedIndex = iIndex
        End If

    End Sub

    Private Sub SetDevice(ByVal v As String)

        ' A blank device name falls back to the device currently reported by vsPrinter.
        If v = "" Then v = vsPrinter.Device

        cmbDevice.SelectedItem = v

    End Sub

    ''' <summary>
    ''' Uses the same match-or-first-entry search as SelectPageBorder, but compares each entry's ID
    ''' to a measuring-system string.
    ''' </summary>
    Private Sub SetMeasuringSystem(ByVal v As String)
        Dim iIndex As Integer

        For iIndex = 0 To (cboMeasuringSystem.Items.Count - 1)
            Dim vItem As clsMultipleValues = CType(cboMeasuringSystem.Items(iIndex), clsMultipleValues)

            If vItem.getID = v Then Exit For
        Next

        If iIndex = cboMeasuringSystem.Items.Count Then iIndex = 0


        If cboMeasuringSystem.Items.Count > 0 Then
            cboMeasuringSystem.SelectedIndex = iIndex
        End If

    End Sub

    ''' <summary>
    ''' Uses the same match-or-first-entry search, applied to the paper source combo box.
    ''' </summary>
    Private Sub SetPaperBin(ByVal v As VSPrinter7Lib.PaperBinSettings)
        Dim iIndex As Integer

        For iIndex = 0 To (cboPaperSources.Items.Count - 1)
            Dim vItem As clsMultipleValues = CType(cboPaperSources.Items(iIndex), clsMultipleValues)

            If vItem.getID = v Then Exit For
        Next

        If iIndex = cboPaperSources.Items.Count Then iIndex = 0


        If cboPaperSources.Items.Count > 0 Then
            cboPaperSources.SelectedIndex = iIndex
        End If
    End Sub

    ''' <summary>
    ''' Uses the same match-or-first-entry search, applied to the paper size combo box.
    ''' </summary>
    Private Sub SetPaperSize(ByVal v As VSPrinter7Lib.PaperSizeSettings)
        Dim iIndex As Integer

        For iIndex = 0 To (cboPaperSizes.Items.Count - 1)
            Dim vItem As clsMultipleValues = CType(cboPaperSizes.Items(iIndex), clsMultipleValues)

            If vItem.getID = v Then Exit For
        Next

        If iIndex = cboPaperSizes.Items.Count Then iIndex = 0


        If cboPaperSizes.Items.Count > 0 Then
            cboPaperSizes.SelectedIndex = iIndex
        End If
    End Sub

    ''' <summary>
    ''' Loads the name, size, colours and attribute buttons for the font named by FontFor from
    ''' g_objOptions.Fonts into the font controls, then redraws the preview. While g_LoadingOptions
    ''' is True it does nothing.
    ''' </summary>
    Private Sub ShowFontsFor(ByVal FontFor As String, Optional ByVal RefreshPreview As Boolean = True)
        Dim iRelIndex As Integer
        Dim sContext As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ShowFontsFor", "")

            If Not g_LoadingOptions Then
                ' m_LoadingFonts is True only while the controls below are being filled from the
                ' stored font. It is cleared before DrawPreview runs.
                m_LoadingFonts = True

                ' The fill-colour controls are hidden first and shown again only for the Title and
                ' SubTitle fonts. This keeps them from staying visible after switching to another
                ' font.
                clrFill.Visible = False
                lbFillColor.Visible = False

                With g_objOptions.Fonts.Font(FontFor)
                    Dim sFontName As String = Trim(.Name)
                    ' FindString returns -1 when no entry starts with the stored name or size.
                    ' Setting SelectedIndex to -1 then leaves the combo box with nothing selected.
                    iRelIndex = cboFontName.FindString(sFontName)
                    cboFontName.SelectedIndex = iRelIndex

                    iRelIndex = cboFontSize.FindString(.Size)
                    cboFontSize.SelectedIndex = iRelIndex
                    lblColor.Visible = clrFonts.Visible

                    clrFonts.Color = .Foreground

                    ' Matches Title and SubTitle ignoring case. These are the only fonts whose
                    ' background colour is shown.
                    If FontFor.Equals("Title", StringComparison.CurrentCultureIgnoreCase) Or _
                       FontFor.Equals("SubTitle", StringComparison.CurrentCultureIgnoreCase) Then
                        clrFill.Visible = True
                        lbFillColor.Visible = True
                        clrFill.Color = .Background
                    End If

                    ' Button positions 0, 1 and 2 stand for bold, italic and underline. These are
                    ' the same attributes that tbFontAttributesButtonClick sets through the button
                    ' tags.
                    tbFontAttributes.Buttons.Item(0).Pushed = .Bold
                    tbFontAttributes.Buttons.Item(1).Pushed = .Italic
                    tbFontAttributes.Buttons.Item(2).Pushed = .Underline
                    clrFonts.Enabled = True
                    cboFontSize.Enabled = True
                    cboFontName.Enabled = True
                    tbFontAttributes.Buttons.Item(0).Enabled = True
                    tbFontAttributes.Buttons.Item(1).Enabled = True
                    tbFontAttributes.Buttons.Item(2).Enabled = True

                    Select Case g_objOptions.Fonts.toFontEnum(FontFor)
                        Case enFONTS.FONT_PROCEDURE_HEADER
                            tbFontAttributes.Buttons.Item(0).Enabled = True
                            tbFontAttributes.Buttons.Item(1).Enabled = True
                            tbFontAttributes.Buttons.Item(2).Enabled = True
                        Case enFONTS.FONT_PAGE_HEADER, enFONTS.FONT_TABLE_OF_CONTENTS

                            clrFonts.Enabled = True
                            cboFontName.Enabled = True
                            cboFontSize.Enabled = True
                            tbFontAttributes.Buttons.Item(0).Enabled = True
                            tbFontAttributes.Buttons.Item(1).Enabled = True
                            tbFontAttributes.Buttons.Item(2).Enabled = True
                    End Select


                    lblColor.Visible = clrFonts.Visible
                End With

                m_LoadingFonts = False

                DrawPreview()
            End If
        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every page-setup value from g_objOptions into the controls. g_LoadingOptions stays
    ''' True throughout, so the handlers fired by these assignments neither store values nor redraw.
    ''' </summary>
    Private Sub ShowOptions()
        Dim sContext As String = ""

        Try
            g_LoadingOptions = True

            With g_objOptions
                SetPaperBin(g_objOptions.Printer.PaperBin)

                txtColumns.Value = CDec(g_objOptions.PageLayout.Columns)

                SelectPageBorder(g_objOptions.PageLayout.Border)

                SetMeasuringSystem(.PageLayout.Margins.MeasuringSystem)

                ' Each margin value is assigned straight into its NumericUpDown. A value outside
                ' that control's Minimum to Maximum range throws, which jumps to ShowError and
                ' leaves the rest of the controls unset.
                txtTopMargin.Value = .PageLayout.Margins.Top
                txtBottomMargin.Value = .PageLayout.Margins.Bottom
                txtLeftMargin.Value = .PageLayout.Margins.Left
                txtRightMargin.Value = .PageLayout.Margins.Right

                g_objTrace.LogTrace("ShowOptions: Top    Margin=" & g_objOptions.PageLayout.Margins.Top & g_objOptions.PageLayout.Margins.MeasuringSystem)
                g_objTrace.LogTrace("ShowOptions: Bottom Margin=" & g_objOptions.PageLayout.Margins.Bottom & g_objOptions.PageLayout.Margins.MeasuringSystem)
                g_objTrace.LogTrace("ShowOptions: Left   Margin=" & g_objOptions.PageLayout.Margins.Left & g_objOptions.PageLayout.Margins.MeasuringSystem)
                g_objTrace.LogTrace("ShowOptions: Right  Margin=" & g_objOptions.PageLayout.Margins.Right & g_objOptions.PageLayout.Margins.MeasuringSystem)

                ' Checking one radio button in a group clears the others, so one assignment sets
                ' the whole orientation pair.
                If .PageLayout.Landscape Then
                    optLandscapeOrientation.Checked = True
                Else
                    optPortraitOrientation.Checked = True
                End If

                ' Each radio button is checked only if the stored value equals its setting. A
                ' stored value matching none of the four leaves every quality button unchecked.
                ' The same holds for line spacing and duplex below.
                optPrintQualityDraft.Checked = .Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqDraft
                optPrintQualityLow.Checked = .Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqLow
                optPrintQualityMedium.Checked = .Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqMedium
                optPrintQualityHigh.Checked = .Printer.PrintQuality = VSPrinter7Lib.PrintQualitySettings.pqHigh

                optLineSpacingSingle.Checked = .Printer.LineSpacing = 100
                optLineSpacing1Point5.Checked = .Printer.LineSpacing = 150
                optLineSpacingDouble.Checked = .Printer.LineSpacing = 200
                optLineSpacingPoint5.Checked = .Printer.LineSpacing = 50

                optDuplexSimplex.Checked = .Printer.Duplex = VSPrinter7Lib.DuplexSettings.dpSimplex
                optDuplexVertical.Checked = .Printer.Duplex = VSPrinter7Lib.DuplexSettings.dpVertical
                optDuplexHorizontal.Checked = .Printer.Duplex = VSPrinter7Lib.DuplexSettings.dpHorizontal

                txtScaleOutput.Value = CDec(.Printer.ScaleOutput)

                SetPaperSize(g_objOptions.Printer.PaperSize)

                Dim oHeader As stHeaderCodes = .PageLayout.HeaderCodes

                cmbHeaderLeft.Text = oHeader.Left
                cmbHeaderCentre.Text = oHeader.Center
                cmbHeaderRight.Text = oHeader.Right

                Dim oFooter As stFooterCodes = .PageLayout.FooterCodes

                cmbFooterLeft.Text = oFooter.Left
                cmbFooterCentre.Text = oFooter.Center
                cmbFooterRight.Text = oFooter.Right

                chkPrintLineNumbers.Checked = .LineNumbers.Print
                txtLineNumberStep.Value = CDec(.LineNumbers.LineStep)
                ' The line-number step box is enabled only when line numbers are to be printed.
                txtLineNumberStep.Enabled = chkPrintLineNumbers.Checked

                txtWatermarkBitmapFile.Text = g_objOptions.General.WatermarkBitmapFile

                txtCoversheetFileName.Text = g_objOptions.General.CoverSheetFileName
                chkOutputTOC.Checked = .General.PrintTOC

                If lstFontFor.Items.Count > 0 Then
                    Dim obj As clsMultipleValues = CType(lstFontFor.Items(0), clsMultipleValues)
                    ShowFontsFor(obj.getID)
                End If

                ' The check box shows monochrome printing, so it holds the inverse of the stored
                ' ColorMode flag.
                chkMonochromePrinting.Checked = Not g_objOptions.Printer.ColorMode

                SetDevice(Trim(g_objOptions.Printer.Device))

            End With

            ' LoadObjectOptions runs after the page-setup controls are filled, and still while
            ' g_LoadingOptions is True.
            LoadObjectOptions()

        Catch ex As Exception
            ShowError(ex, sContext)
        Finally
            ' The flag is cleared in Finally. If it were left True after an error, every handler
            ' in the form would stop saving changes.
            g_LoadingOptions = False
        End Try
    End Sub

    ''' <summary>
    ''' Applies the clicked attribute button to every selected font entry, not just the first one.
    ''' The button's Tag ("Bold", "Italic" or "Underline") picks the property, and its Pushed state
    ''' after the click becomes the new value.
    ''' </summary>
    Private Sub tbFontAttributesButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim sContext As String = ""

        Try
            If Not g_LoadingOptions Then
                For Each o As clsMultipleValues In lstFontFor.SelectedItems
                    Dim OneFont As clsFont = g_objOptions.Fonts(o.getID)

                    If e.Button.Tag = "Bold" Then
                        OneFont.Bold = e.Button.Pushed
                    ElseIf e.Button.Tag = "Italic" Then
                        OneFont.Italic = e.Button.Pushed
                    ElseIf e.Button.Tag = "Underline" Then
                        OneFont.Underline = e.Button.Pushed
                    End If

                    ' Each changed font is passed back through Replace before the loop moves to
                    ' the next entry.
                    g_objOptions.Fonts.Replace(OneFont)
                Next
                DrawPreview()
            End If
        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub

    Private Sub trwOptionsAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' If we have expanded a node and it has sub-nodes, then select the first sub-node
        Dim node As System.Windows.Forms.TreeNode

        node = e.Node

        ' Descends through FirstNode until it reaches a node with no descendants.
        ' GetNodeCount(True) counts the whole subtree. For example, expanding a folder whose first
        ' child is a leaf stops at that child, while a node that is already a leaf stops at once.
        While True
            If node.GetNodeCount(True) = 0 Then
                If LastSelectedNode Is Nothing Then
                    trwOptions.SelectedNode = node
                Else

                    ' If the last selected node has the same parent, then do not select a child node (i.e. test the last
                    ' selected node to see if the parents are different.  If they are not, then we just mouse clicked to  
                    ' open a parent node and we don't want to select a child node  
                    If node.Parent Is LastSelectedNode.Parent Then
                        trwOptions.SelectedNode = LastSelectedNode
                    Else
                        trwOptions.SelectedNode = node
                    End If
                End If
                Exit While
            End If
            node = node.FirstNode
        End While
    End Sub

    ''' <summary>
    ''' Selecting a node expands it, updates its folder image, records it in LastSelectedNode and
    ''' marks its ancestors as open.
    ''' </summary>
    Private Sub trwOptionsAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim node As System.Windows.Forms.TreeNode

        node = e.Node


        If Not node.IsExpanded Then
            ' Open the folder node
            node.Expand()
        End If

        ' Images 0 and 1 are the two folder states: 0 when the node is expanded and 1 when it is
        ' not. Nodes that use any other image keep it.
        Select Case node.ImageIndex
            Case 0, 1
                If node.IsExpanded Then
                    node.ImageIndex = 0

                Else
                    node.ImageIndex = 1
                End If
        End Select

        ' Select the new node
        LastSelectedNode = node

        If Not node.Parent Is Nothing Then
            OpenParent(node.Parent)
        End If
    End Sub

    Private Sub txtBottomMarginValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        With txtBottomMargin
            ' Cancels validation when the value lies outside the control's range, which keeps
            ' focus on the box. The same check is repeated for the other numeric boxes below.
            If (.Value < .Minimum) Or (.Value > .Maximum) Then
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub txtBottomMarginValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim v As Decimal = txtBottomMargin.Value
            ' Stores the margin exactly as shown, in whatever measuring system is current. No unit
            ' conversion happens here; conversion only happens in RecalculateMargins.
            g_objOptions.PageLayout.Margins.Bottom = v

            g_objTrace.LogTrace("txtBottomMarginValueChanged: Bottom Margin =" & v)
        End If
    End Sub

    Private Sub txtColumnsValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        If (Me.txtColumns.Value < Me.txtColumns.Minimum) Or (Me.txtColumns.Value > Me.txtColumns.Maximum) Then
            e.Cancel = True
        End If
    End Sub

    Private Sub txtColumnsValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim l As Decimal = txtColumns.Value
            ' CInt rounds to the nearest integer, taking halves to the even number, so 2.5 becomes
            ' 2.
            g_objOptions.PageLayout.Columns = CInt(l)
            ' ReDim gives g_ColumnStart an upper bound equal to the column count, so 3 columns
            ' gives indices 0 to 3. It also discards any start positions the array held before.
            ReDim g_ColumnStart(CInt(l))
        End If
    End Sub

    Private Sub txtCoversheetFileNameLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            ' The cover sheet path is stored only when the box loses focus, not on each keystroke.
            g_objOptions.General.CoverSheetFileName = txtCoversheetFileName.Text
        End If
    End Sub

    Private Sub txtLeftMarginValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        With txtLeftMargin
            If (.Value < .Minimum) Or (.Value > .Maximum) Then
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub txtLeftMarginValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim v As Decimal = txtLeftMargin.Value
            g_objOptions.PageLayout.Margins.Left = v

            g_objTrace.LogTrace("txtLeftMarginValueChanged: Left Margin =" & v)
        End If
    End Sub

    Private Sub txtLineNumberStepValueChanged(ByVal value As Decimal)
        If Not g_LoadingOptions Then
            ' Receives the new value directly instead of reading the control. CInt rounds the
            ' Decimal the same way as for the column count.
            g_objOptions.LineNumbers.LineStep = CInt(value)
        End If
    End Sub

    Private Sub txtLineNumberStepValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        With txtLineNumberStep
            If (.Value < .Minimum) Or (.Value > .Maximum) Then
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub txtRightMarginValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        With txtRightMargin
            If (.Value < .Minimum) Or (.Value > .Maximum) Then
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub txtRightMarginValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim v As Decimal = txtRightMargin.Value
            g_objOptions.PageLayout.Margins.Right = v
            g_objTrace.LogTrace("txtRightMarginValueChanged: Right Margin =" & v)
        End If
    End Sub

    Private Sub txtScaleOutputValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        With txtScaleOutput
            If (.Value < .Minimum) Or (.Value > .Maximum) Then
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub txtScaleOutputValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim v As Decimal = txtScaleOutput.Value
            ' The scale is stored as a rounded integer and, like print quality, does not trigger a
            ' preview redraw.
            g_objOptions.Printer.ScaleOutput = CInt(v)

        End If
    End Sub

    Private Sub txtTopMarginValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        With txtTopMargin
            If (.Value < .Minimum) Or (.Value > .Maximum) Then
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub txtTopMarginValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim v As Decimal = txtTopMargin.Value
            ' Stores the top margin in the current measuring system and traces the new value, in
            ' the same way as the other three margin handlers.
            g_objOptions.PageLayout.Margins.Top = v

            g_objTrace.LogTrace("txtTopMarginValueChanged: Top Margin =" & v)
        End If
    End Sub

End Class
