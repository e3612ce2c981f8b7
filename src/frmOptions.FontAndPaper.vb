' Handles the font and printing choices of the options dialog, writing each change straight into
' the shared g_objOptions and refreshing a sample label. Every handler returns at once while
' g_LoadingOptions is True, so filling the controls does not write back into the options. The font
' handlers also hold off while m_LoadingFonts is True. Font edits read a clsFont from
' g_objOptions.Fonts, change it and hand it back through Replace, after which DrawPreview renders
' the single selected font.
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keys into g_objOptions.Fonts, walked by index from 1 because a VB Collection is one-based.
    ''' </summary>
    Private m_FontKeys As New Collection
    Private m_LoadingFonts As Boolean = True
    ''' <summary>
    ''' Upper bound 15 gives 16 slots; the 68 below gives 69.
    ''' </summary>
    Private m_PaperBins(15) As String
    Private m_PaperNames(68) As String

    Public Sub New()
        MyBase.New()
        m_LoadingFonts = True
        InitializeComponent()
    End Sub

    Private Sub cboFontNameSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objFont As clsFont

        If g_LoadingOptions = True Then Exit Sub
        If m_LoadingFonts = True Then Exit Sub

        For Each objMV As clsMultipleValues In lstFontFor.SelectedItems
            objFont = g_objOptions.Fonts.Font(objMV.getID)
            objFont.Name = cboFontName.Text
            g_objOptions.Fonts.Replace(objFont)
        Next

        ' Fonts not marked IndividuallySet follow the chosen name too, even when they are not
        ' selected in lstFontFor; individually set fonts keep their own name.
        For intCounter As Integer = 1 To m_FontKeys.Count
            objFont = g_objOptions.Fonts.Font(m_FontKeys(intCounter))
            If objFont.IndividuallySet = True Then
            Else
                objFont.Name = cboFontName.Text
                g_objOptions.Fonts.Replace(objFont)
            End If
        Next

        If m_LoadingFonts = False Then
            DrawPreview()
        End If

    End Sub

    Private Sub DrawPreview()
        Dim objFont As clsFont
        Dim objItem As clsMultipleValues
        Dim Style As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular

        ' The preview needs exactly one selected item; with none or several, the label keeps what
        ' it last showed.
        If lstFontFor.SelectedItems.Count <> 1 Then Exit Sub

        objItem = CType(lstFontFor.SelectedItems(0), clsMultipleValues)
        objFont = g_objOptions.Fonts.Font(objItem.getID)
        ' Bold replaces Regular, then Italic and Underline are ORed in, so a bold italic font
        ' gives Bold Or Italic.
        If objFont.Bold = True Then
            Style = FontStyle.Bold
        End If
        If objFont.Italic = True Then Style = Style Or FontStyle.Italic
        If objFont.Underline = True Then Style = Style Or FontStyle.Underline

        With Me.lblSamplePreview
            .BackColor = objFont.Background
            .ForeColor = objFont.Foreground
            Try
                .Font = New System.Drawing.Font(objFont.Name, objFont.Size, Style, System.Drawing.GraphicsUnit.Point)
            Catch ex As Exception
                ' If the stored name cannot be built into a Font, the sample uses Arial at the
                ' same size and style, while the label text below still shows the stored name.
                .Font = New System.Drawing.Font("Arial", objFont.Size, Style, System.Drawing.GraphicsUnit.Point)
            End Try
            .Text = objFont.Name
        End With

    End Sub

    Private Sub cboFontSizeSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Const THIS_PROC As String = "cboFontSize_SelectedIndexChanged"
        Dim objFont As clsFont

        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
            If g_LoadingOptions Then Exit Sub

            If m_LoadingFonts = False Then
                For Each objMV As clsMultipleValues In lstFontFor.SelectedItems
                    objFont = g_objOptions.Fonts.Font(objMV.getID)
                    ' CInt rounds text to the nearest even whole number, so "10.5" becomes 10;
                    ' non-numeric text throws and is reported through ShowError below.
                    objFont.Size = CInt(cboFontSize.Text)
                    g_objOptions.Fonts.Replace(objFont)
                Next

            End If
            If m_LoadingFonts = False Then
                DrawPreview()
            End If
        Catch ex As Exception
            ShowError(ex, THIS_PROC)
        End Try
    End Sub

    Private Sub cboMeasuringSystemSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objMV As clsMultipleValues

        If g_LoadingOptions = True Then Exit Sub
        objMV = CType(cboMeasuringSystem.SelectedItem, clsMultipleValues)
        ' Mono raises this again, with the unit unchanged, when the list is reopened.
        If objMV.getID = g_objOptions.PageLayout.Margins.MeasuringSystem Then Exit Sub
        ' The new unit is stored before recalculating, so a repeated event with this unit stops at
        ' the check above.
        g_objOptions.PageLayout.Margins.MeasuringSystem = objMV.getID

        RecalculateMargins()

        DrawPreview()
    End Sub


    Private Sub cboPaperSourcesSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If g_LoadingOptions = True Then Exit Sub
        Dim objMV As clsMultipleValues

        objMV = CType(cboPaperSources.SelectedItem, clsMultipleValues)
        ' The item ID is converted with CInt and cast to the printer library's bin enum, so each
        ' ID must hold the numeric bin setting.
        g_objOptions.Printer.PaperBin = CType(CInt(objMV.getID), VSPrinter7Lib.PaperBinSettings)

        DrawPreview()
    End Sub

    Private Sub cboPaperSizesSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If g_LoadingOptions = True Then Exit Sub
        Dim objMV As clsMultipleValues

        objMV = CType(cboPaperSizes.SelectedItem, clsMultipleValues)
        ' Same conversion as the paper source, but into the paper size enum; no preview is redrawn
        ' here.
        g_objOptions.Printer.PaperSize = CType(CInt(objMV.getID), VSPrinter7Lib.PaperSizeSettings)

    End Sub

    Private Sub chkMonochromePrintingCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If g_LoadingOptions = True Then Exit Sub

        ' Inverted: ticking monochrome sets ColorMode to False, clearing it sets True.
        g_objOptions.Printer.ColorMode = Not chkMonochromePrinting.Checked
    End Sub

    Private Sub chkPrintLineNumbersCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If g_LoadingOptions = True Then Exit Sub

        g_objOptions.LineNumbers.Print = chkPrintLineNumbers.Checked
        ' The step box is editable only while line numbers are printed.
        Me.txtLineNumberStep.Enabled = g_objOptions.LineNumbers.Print
        DrawPreview()
    End Sub

End Class
