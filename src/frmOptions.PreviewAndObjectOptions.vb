' Handles the preview and object-option parts of the options form, writing each control change
' straight into the shared g_objOptions unless g_LoadingOptions shows the form is still being
' filled. UpdatePreview draws a sample page through the VSPrinter control from message text cached
' in g_PreviewSampleData, and runs when the second tab is chosen. LoadObjectOptions fills the
' object list, and selecting an entry lists its attributes as check boxes. While that list is
' filled, m_loadingObjectOptions stops the ItemChecked handler from writing values back.
' ValidateMargins puts any margin outside its spin box range back to a unit-based default.
Option Explicit On

Imports System
Imports System.io
Imports System.Windows.Forms

Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.basOutputCommon


Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Private helper Classes"

    ''' <summary>
    ''' Pairs display text with an ID for list controls: ToString returns the name so the list shows
    ''' it, and getID gives the key that clrFillColorChanged uses to look up the selected font.
    ''' </summary>
    Private Class clsMultipleValues
        Private ID As String
        Private Name As String
        Public Sub New(ByVal Name As String, ByVal id As String)
            Me.Name = Name
            Me.ID = id
        End Sub
        Public Overrides Function ToString() As String
            Return Name
        End Function
        Friend ReadOnly Property getID() As String
            Get
                Return ID
            End Get
        End Property
    End Class

#End Region


    ''' <summary>
    ''' Saves the watermark path only when focus leaves the box, not on each keystroke, and only
    ''' once the form has finished loading.
    ''' </summary>
    Private Sub txtWatermarkBitmapFileLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            g_objOptions.General.WatermarkBitmapFile = txtWatermarkBitmapFile.Text
        End If
    End Sub

    ''' <summary>
    ''' Draws only when the printer is ready or not yet open, so a call made while a document is
    ''' still being produced does nothing.
    ''' </summary>
    Private Sub UpdatePreview(Optional ByVal ForceRefresh As Boolean = False)
        'Update the sample report displayed based on the message text
        Dim temp As String = ""

        Try
            Me.Cursor = Cursors.WaitCursor
            If vsPrinter.ReadyState = VSPrinter7Lib.ReadyStateSettings.vsPRReady Or _
                   vsPrinter.ReadyState = VSPrinter7Lib.ReadyStateSettings.vsPRNotOpen Then
                ' Line numbering restarts at 1 so each preview starts from the same numbering.
                g_LineNumber = 1
                InitialisePrinter(vsPrinter, True)

                With vsPrinter
                    .StartDoc()
                    ' The pipe characters split the text into left, centre and right parts, so the
                    ' header shows text on the left and the page number on the right.
                    .Header = "Sample Page Header||Page 1"
                    .Footer = "Sample Page Footer|(c) 1990-2005 BELVENEX LIMITED|"
                End With

                Dim e As System.Collections.IDictionaryEnumerator = g_objMessages.Keys.GetEnumerator
                Dim key, mainKey As String
                Dim line As String

                Dim keyParts() As String
                Dim grid As clsGrid
                grid = New clsGrid

                ' The sample data is built once and then reused on later previews. Only message
                ' keys whose first dot-separated part is OptionsPreview are used, and the second
                ' part becomes the key, so "OptionsPreview.01Heading" is stored as "01Heading".
                If g_PreviewSampleData Is Nothing Then
                    g_PreviewSampleData = New SortedList

                    Do While e.MoveNext = True
                        keyParts = e.Key.split(".")
                        If keyParts(0) = "OptionsPreview" Then
                            key = keyParts(1)
                            g_PreviewSampleData.Add(key, g_objMessages.getMessageForControl(keyParts(0), key))
                        End If
                    Loop
                End If

                With grid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = VSPrinter7Lib.TableBorderSettings.tbBox
                End With

                ' Sets the body text font before the loop so elements that do not set their own
                ' font still use the text font.
                Dim fo As clsFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                SetFont(fo.Name, fo.Size, fo.Foreground, False, fo.Italic, False)
                ' SortedList gives keys in sorted order, so the full key sets the drawing order.
                ' Substring(2) then removes the first two characters before matching, so
                ' "01Heading" is handled as "Heading".
                For Each mainKey In g_PreviewSampleData.Keys
                    key = mainKey.Substring(2)
                    line = CStr(g_PreviewSampleData.Item(mainKey))
                    Select Case key
                        Case "Heading"
                            'Output heading at 1 level lower than main
                            OutputHeading(0, line)
                        Case "MainHeading"
                            ' OutputMainHeading is given a temporary SMO Table whose Name holds
                            ' the sample line, and temp is passed in as "Skip".
                            Dim t As New Microsoft.SqlServer.Management.Smo.Table
                            t.Name = line
                            temp = "Skip"
                            OutputMainHeading(t, True, VSPrinter7Lib.TextAlignSettings.taCenterMiddle, temp)
                            t = Nothing
                        Case "Paragraph"
                            'Output simple paragraph of text
                            fo = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                            SetFont(fo.Name, fo.Size, fo.Foreground, fo.Bold, fo.Italic, fo.Underline)
                            DrawPara(line)
                        Case "ParagraphBold"
                            'Output simple paragraph of text
                            fo = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                            ' Uses the same text font but always bold, whatever the font option
                            ' says.
                            SetFont(fo.Name, fo.Size, fo.Foreground, True, fo.Italic, fo.Underline)
                            DrawPara(line)
                        Case "ParagraphCentered"
                            'Output simple paragraph of text
                            fo = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                            SetFont(fo.Name, fo.Size, fo.Foreground, fo.Bold, fo.Italic, fo.Underline)
                            ' Alignment is set to centred only for this paragraph and then set
                            ' back to left, so later grid output is not centred.
                            grid.Alignment = VSPrinter7Lib.TextAlignSettings.taCenterMiddle
                            DrawPara(line)
                            grid.Alignment = VSPrinter7Lib.TextAlignSettings.taLeftJustify
                        Case "PropertyFormat"
                            grid.SetFormatUsingString(True, line)
                        Case "PropertyHeading"
                            grid.SetHeaderUsingString(line)
                            grid.OutputHeader(8)
                        Case "PropertyRow"
                            'Use a ; delimtedstring to output a row of data...
                            grid.AddColumnUsingString(line)
                        Case "PropertyRowLast"
                            'Use a ; delimtedstring to output a row of data...
                            'and then foce output as last row
                            grid.AddColumnUsingString(line)
                            grid.OutputBody(enFONTS.FONT_TEXT, -1)
                        Case "Script"
                            'Output the sample SQL script
                            OutputSQL(line, False)
                    End Select
                Next
                vsPrinter.EndDoc()
            End If

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            ' Ends the document on failure so the printer is not left part-way through a document
            ' for the next preview, then restores the cursor before showing the error.
            vsPrinter.EndDoc()
            Me.Cursor = Cursors.Default
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one list item per entry in ObjectOptions, shown by its DisplayName attribute, and
    ''' stores the option in the item's Tag so the selection handler can read it back.
    ''' </summary>
    Private Sub LoadObjectOptions()
        Dim lvwItem As ListViewItem
        Dim sKey As String = ""
        Dim tag As Object
        Dim key As ICollection

        Dim a As clsAttribute
        Dim options As stObjectOption

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadObjectOptions", "")
            Me.grpObjects.Text = getControlMessageText(Me.Name, "grpObjects")
            Me.grpObjectOptions.Text = getControlMessageText(Me.Name, "grpObjectOptions")

            With Me.lvwObjects
                .Items.Clear()
                .Columns.Clear()
                .Columns.Add("")
                .View = View.Details
                .HeaderStyle = ColumnHeaderStyle.None
                ' With ascending sorting, items are placed in order as they are added, so Items(0)
                ' below is the first entry by display name.
                .Sorting = System.Windows.Forms.SortOrder.Ascending

                .Columns(0).Width = .Width - 10

                key = g_objOptions.ObjectOptions.Keys
                For Each tag In key

                    options = g_objOptions.ObjectOptions.Item(tag)
                    a = options.Attributes.Item(tag)

                    lvwItem = .Items.Add(options.Attributes.Item("DisplayName").value)
                    lvwItem.Tag = options
                Next tag

                ' Selecting the first entry raises SelectedIndexChanged, which fills the attribute
                ' list for that entry.
                lvwObjects.Items(0).Selected = True
            End With


        Catch ex As System.Exception
            ShowError(ex, sKey)
        End Try

    End Sub

    Private Sub lvwObjectsResize(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.lvwObjects.Columns(0).Width = Me.lvwObjects.Width - 30

    End Sub

    ''' <summary>
    ''' Rebuilds the attribute check list for the single selected object. Setting Checked raises
    ''' ItemChecked, so m_loadingObjectOptions is set for the whole fill and cleared on both the
    ''' normal and the error path.
    ''' </summary>
    Private Sub lvwObjectsSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim lvwItem As ListViewItem
        Dim sKey As String = ""

        Dim a As clsAttribute
        Dim key As String
        Dim keys As ICollection
        Dim options As stObjectOption

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "lvwObjects_SelectedIndexChanged", "")

            m_loadingObjectOptions = True

            With Me.lvwObjects
                If .SelectedItems.Count = 1 Then
                    options = .SelectedItems.Item(0).Tag
                    With Me.lvwObjectOptions
                        .Items.Clear()
                        .Columns.Item(0).Width = .Width

                        'Iterate attributes and use attribute.name, check for DisplayName and then value to display in list
                        keys = options.Attributes.Keys
                        For Each key In keys
                            a = options.Attributes.Item(key)
                            ' Name and DisplayName are identifying attributes, so they get no
                            ' check box. Every other attribute shows its message text and is
                            ' checked unless its value is exactly "0".
                            Select Case a.Name
                                Case "Name"
                                Case "DisplayName"
                                Case Else
                                    lvwItem = .Items.Add(getControlMessageText(Me.Name, a.Name))
                                    lvwItem.Tag = a
                                    lvwItem.Checked = (a.Value <> "0")
                            End Select
                        Next
                    End With
                End If
            End With

            m_loadingObjectOptions = False

        Catch ex As System.Exception
            m_loadingObjectOptions = False
            ShowError(ex, sKey)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the check state back as "1" or "0" into the attribute held in the item's Tag, which
    ''' changes the option data directly. It is skipped while the list is being filled.
    ''' </summary>
    Private Sub lvwObjectOptionsItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        Dim lvwItem As ListViewItem
        Dim attr As clsAttribute

        lvwItem = e.Item
        If Not m_loadingObjectOptions Then
            If Not lvwItem Is Nothing Then
                attr = lvwItem.Tag
                If lvwItem.Checked Then
                    attr.Value = "1"
                Else
                    attr.Value = "0"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each margin is checked against its own spin box range. An out-of-range value becomes 2 when
    ''' the measuring system is "cm" and 0.5 for any other system. For example, a top margin of -1
    ''' in inches becomes 0.5.
    ''' </summary>
    Private Sub ValidateMargins()
        '' this sub resets any margin that is outside the allowed range
        Const INCH_ALLOWANCE As Single = 0.5 '' Users increment in this value
        Const CM_ALLOWANCE As Single = 2

        If (g_objOptions.PageLayout.Margins.Top < txtTopMargin.Minimum) Or _
            (g_objOptions.PageLayout.Margins.Top > txtTopMargin.Maximum) Then
            '' reset the top margin to a default of 0.5 if incorrect
            g_objOptions.PageLayout.Margins.Top = CType(IIf((g_objOptions.PageLayout.Margins.MeasuringSystem = "cm"), CM_ALLOWANCE, INCH_ALLOWANCE), Decimal)
            g_objTrace.LogTrace("ValidateMargins: Set Top Margin=" & g_objOptions.PageLayout.Margins.Top & g_objOptions.PageLayout.Margins.MeasuringSystem)
        End If

        If (g_objOptions.PageLayout.Margins.Bottom < txtBottomMargin.Minimum) Or _
            (g_objOptions.PageLayout.Margins.Bottom > txtBottomMargin.Maximum) Then
            '' reset the bottom margin to a default of 0.5 if incorrect
            g_objOptions.PageLayout.Margins.Bottom = CType(IIf((g_objOptions.PageLayout.Margins.MeasuringSystem = "cm"), CM_ALLOWANCE, INCH_ALLOWANCE), Decimal)
            g_objTrace.LogTrace("ValidateMargins: Set Bottom Margin=" & g_objOptions.PageLayout.Margins.Bottom & g_objOptions.PageLayout.Margins.MeasuringSystem)
        End If


        If (g_objOptions.PageLayout.Margins.Left < txtLeftMargin.Minimum) Or _
           (g_objOptions.PageLayout.Margins.Left > txtLeftMargin.Maximum) Then
            '' reset the left margin to a default of 0.5 if incorrect
            g_objOptions.PageLayout.Margins.Left = CType(IIf((g_objOptions.PageLayout.Margins.MeasuringSystem = "cm"), CM_ALLOWANCE, INCH_ALLOWANCE), Decimal)
            g_objTrace.LogTrace("ValidateMargins: Set Left Margin=" & g_objOptions.PageLayout.Margins.Left & g_objOptions.PageLayout.Margins.MeasuringSystem)
        End If

        If (g_objOptions.PageLayout.Margins.Right < txtRightMargin.Minimum) Or _
            (g_objOptions.PageLayout.Margins.Right > txtRightMargin.Maximum) Then
            '' reset the right margin to a default of 0.5 if incorrect
            g_objOptions.PageLayout.Margins.Right = CType(IIf((g_objOptions.PageLayout.Margins.MeasuringSystem = "cm"), CM_ALLOWANCE, INCH_ALLOWANCE), Decimal)
            g_objTrace.LogTrace("ValidateMargins: Set Right Margin=" & g_objOptions.PageLayout.Margins.Right & g_objOptions.PageLayout.Margins.MeasuringSystem)
        End If

    End Sub

    ''' <summary>
    ''' After the margins are read, the left print edge X1 is recorded as the start of the first
    ''' column, so column output lines up with the margin of the document just started.
    ''' </summary>
    Private Sub VsPrinterStartDocEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        '' get the margins
        ''Need to save first column position after moving page to left!
        vsPrinter.GetMargins()
        g_ColumnStart(1) = vsPrinter.X1
    End Sub

    Private Sub trwOptionsNodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        OptionsNodeSelected(e.Node)
    End Sub

    Private Sub tbOptionsSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Index 1 is the preview tab, so the sample page is rebuilt every time that tab is
        ' selected.
        If tbOptions.SelectedIndex = 1 Then
            UpdatePreview()
        End If
    End Sub
    ''' <summary>
    ''' Changes the background colour of the font picked in lstFontFor, found through its ID. The
    ''' changed font goes back into the font collection with Replace, and the font sample is
    ''' redrawn.
    ''' </summary>
    Private Sub clrFillColorChanged(ByVal sender As Object, ByVal e As Belvenex.ColorPicker.ColorEventArgs)
        Dim sKey As String = ""

        Try
            If Not g_LoadingOptions Then
                Dim o As clsMultipleValues = CType(Me.lstFontFor.SelectedItem, clsMultipleValues)
                Dim fo As clsFont = g_objOptions.Fonts.Font(o.getID)
                fo.Background = e.color
                g_objOptions.Fonts.Replace(fo)
                DrawPreview()
            End If
        Catch ex As System.Exception
            ShowError(ex, sKey)
        End Try

    End Sub

    Private Sub chkOutputTOCCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            ' Stores the table-of-contents choice directly from the check box state.
            g_objOptions.General.PrintTOC = (Me.chkOutputTOC.Checked)
        End If
    End Sub

    Private Sub lvwObjectOptionsResize(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Keeps the single column 30 pixels narrower than the list as the list is resized.
        Me.lvwObjectOptions.Columns.Item(0).Width = Me.lvwObjectOptions.Width - 30
    End Sub

    Private Sub txtLineNumberStep_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLineNumberStep.Load
    End Sub


End Class
