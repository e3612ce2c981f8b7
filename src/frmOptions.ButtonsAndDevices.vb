' These handlers for the options dialog's buttons, device and paper lists, duplex buttons, header
' and footer combos and font colour picker write each choice straight into the shared g_objOptions
' object. Most of them check g_LoadingOptions first, so filling the controls from stored options
' does not write those values back. m_LoadingFonts is set in Load and cleared in Shown and on
' closing; while it is set, font colour changes skip the preview redraw. Options reach disk only
' when OK calls SaveOptions, and Cancel closes without saving even though edits already sit in
' g_objOptions.
Option Explicit On 

Imports System.IO
Imports VSPrinter7Lib
Imports System.Xml


Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies the picked colour to every font selected in lstFontFor. Each font is fetched by its
    ''' ID, given the new foreground and written back through Replace. The preview is redrawn once
    ''' after the loop, not once per font.
    ''' </summary>
    Private Sub clrFontsColorChanged(ByVal sender As Object, ByVal e As Belvenex.ColorPicker.ColorEventArgs)

        ' strBeforeState is never set here, so any error reaches ShowError with an empty step
        ' description.
        Dim strBeforeState As String

        strBeforeState = ""

        Try
            ' never set options if loading options
            If Not g_LoadingOptions Then
                Dim obj As clsMultipleValues
                Dim objFont As clsFont

                For Each obj In lstFontFor.SelectedItems
                    objFont = g_objOptions.Fonts.Font(obj.getID)
                    objFont.Foreground = e.color
                    g_objOptions.Fonts.Replace(objFont)
                Next obj
                If Not m_LoadingFonts Then
                    DrawPreview()
                End If
            End If

        Catch ex As Exception
            ShowError(ex, strBeforeState)
        End Try

    End Sub

    Private Sub cmbDeviceSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not g_LoadingOptions Then
            ' Stores the chosen device name, rebuilds the paper size and paper source lists
            ' through DeviceChanged, then redraws the preview.
            g_objOptions.Printer.Device = cmbDevice.SelectedItem.ToString
            DeviceChanged()
            DrawPreview()
        End If

    End Sub

    Private Sub cmdCancelClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub

    Private Sub cmdCoversheetFileNameClick(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Option and text box change only when the user confirms with OK. Cancelling the dialog
        ' leaves both as they were.
        With dlgOpenFile
            .ReadOnlyChecked = True
            .Filter = "Coversheet Files (*.rtf, *.txt)|*.rtf;*.txt"
            .Title = "Please select a file to use for the coversheet"
            .FilterIndex = 2
            .RestoreDirectory = True
            .FileName = ""
            If .ShowDialog = DialogResult.OK Then
                g_objOptions.General.CoverSheetFileName = .FileName
                Me.txtCoversheetFileName.Text = .FileName
            End If

        End With

    End Sub

    Private Sub cmdOKClick(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The trace context names the handler, and strBeforeState is set before saving. If
        ' SaveOptions throws, Close is skipped, so the dialog stays open and the error is reported
        ' as "Save options".
        Const THIS_METHOD As String = "cmdOK_Click"
        Dim strBeforeState As String

        strBeforeState = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_METHOD, "")
            strBeforeState = "Save options"

            g_objOptions.SaveOptions()
            Me.Close()

        Catch ex As Exception
            ShowError(ex, strBeforeState)
        End Try

    End Sub

    Private Sub cmdResetDefaultsClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim lngAnswer As Long

        lngAnswer = MsgBox("Would you like to reset ALL the options on every tab to their defaults values?", _
                            MsgBoxStyle.Question Or MsgBoxStyle.YesNo)

        If lngAnswer = MsgBoxResult.Yes Then

            Dim strPath As String

            ' The defaults come from config\OptionsReleased.xml under the application's directory.
            ' The controls are refreshed through ShowOptions only when LoadOptions returns True.
            strPath = My.Application.Info.DirectoryPath & "\config\OptionsReleased.xml"
            If g_objOptions.LoadOptions(strPath, False) Then
                Me.ShowOptions()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works the same way as the coversheet picker, but stores an image path as the watermark
    ''' bitmap.
    ''' </summary>
    Private Sub cmdWatermarkBitmapFileClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdWatermarkBitmapFile.Click

        With dlgOpenFile
            .ReadOnlyChecked = True
            .Filter = "Image Files (*.bmp, *.gif, *.jpg, *.jpeg)|*.bmp;*.gif;*.jpg;*.jpeg"
            .FilterIndex = 2
            .Title = "Please select a bitmap file to use for the watermark"
            .FileName = ""
            .RestoreDirectory = True
            If .ShowDialog = DialogResult.OK Then
                g_objOptions.General.WatermarkBitmapFile = .FileName
                Me.txtWatermarkBitmapFile.Text = .FileName
            End If

        End With

    End Sub

    ''' <summary>
    ''' Fills the device combo on the first call only, then rebuilds the paper size and paper source
    ''' combos from what vsPrinter reports as supported. It then selects the printer's current size
    ''' and bin.
    ''' </summary>
    Private Sub DeviceChanged()

        Const THIS_METHOD As String = "DeviceChanged"
        Dim strBeforeState As String

        strBeforeState = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_METHOD, "")

            'Fill devices list
            Dim lngIndex As Integer
            Dim obj As clsMultipleValues

            With vsPrinter
                ' The device list is filled only when it is empty. "Display" is placed at index 0,
                ' followed by the NDevices names reported by vsPrinter.
                If cmbDevice.Items.Count = 0 Then
                    ' Add the display device
                    cmbDevice.Items.Add("Display")
                    For lngIndex = 0 To .NDevices - 1
                        cmbDevice.Items.Add(.Devices(lngIndex))
                    Next lngIndex
                End If

                ' Paper lists are rebuilt only when at least one real device follows "Display".
                ' Otherwise both paper lists keep their old contents.
                If cmbDevice.Items.Count > 1 Then
                    cboPaperSizes.Items.Clear()
                    'Fill paper sizes list
                    For lngIndex = 1 To 68
                        ' A size ID from 1 to 68 is listed only if it has a name in m_PaperNames
                        ' and the printer reports it as supported. And evaluates both conditions,
                        ' not just the first.
                        If m_PaperNames(lngIndex) <> "" And .PaperSizes(lngIndex) Then
                            cboPaperSizes.Items.Add(New clsMultipleValues(m_PaperNames(lngIndex), lngIndex))
                        End If
                    Next lngIndex
                    'Custom
                    If .PaperSizes(PaperSizeSettings.pprUser) Then
                        cboPaperSizes.Items.Add(New clsMultipleValues("Custom", PaperSizeSettings.pprUser))
                    End If

                    'Select paper size
                    For lngIndex = 0 To cboPaperSizes.Items.Count - 1
                        obj = cboPaperSizes.Items(lngIndex)
                        ' Selects the entry whose ID equals the printer's current PaperSize. If no
                        ' entry matches, nothing is selected, because the list was just cleared.
                        If .PaperSize = obj.getID Then
                            cboPaperSizes.SelectedIndex = lngIndex
                            Exit For
                        End If
                    Next lngIndex

                    'Fill paper Bins list
                    cboPaperSources.Items.Clear()
                    For lngIndex = 1 To 12
                        If .PaperBins(lngIndex) Then
                            cboPaperSources.Items.Add(New clsMultipleValues(m_PaperBins(lngIndex), lngIndex))
                        End If
                    Next lngIndex

                    'Select paper Bin
                    cboPaperSources.Text = "(None)"
                    cboPaperSources.Enabled = False
                    For lngIndex = 0 To cboPaperSources.Items.Count - 1
                        obj = cboPaperSources.Items(lngIndex)
                        If .PaperBin = obj.getID Then
                            cboPaperSources.SelectedIndex = lngIndex
                            cboPaperSources.Enabled = True
                            Exit For
                        End If
                    Next lngIndex
                End If
            End With

        Catch ex As Exception
            ShowError(ex, strBeforeState)
        End Try

    End Sub

    ''' <summary>
    ''' A radio button raises this event both when it is checked and when it is unchecked. Only the
    ''' button that becomes checked writes its Duplex value.
    ''' </summary>
    Private Sub DuplexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not g_LoadingOptions Then
            If sender Is optDuplexSimplex Then
                If optDuplexSimplex.Checked Then g_objOptions.Printer.Duplex = DuplexSettings.vbPRDPSimplex
            ElseIf sender Is optDuplexVertical Then
                If optDuplexVertical.Checked Then g_objOptions.Printer.Duplex = DuplexSettings.vbPRDPVertical
            ElseIf sender Is optDuplexHorizontal Then
                If optDuplexHorizontal.Checked Then g_objOptions.Printer.Duplex = DuplexSettings.vbPRDPHorizontal
            End If
        End If

    End Sub

    Private Sub FooterTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmbBox As ComboBox

        If Not g_LoadingOptions Then
            ' The sender is treated as a ComboBox and routed by identity to the left, centre or
            ' right footer code, so free typed text is stored as entered.
            cmbBox = sender
            If cmbBox Is cmbFooterLeft Then
                g_objOptions.PageLayout.FooterCodes.Left = cmbBox.Text
            ElseIf cmbBox Is cmbFooterCentre Then
                g_objOptions.PageLayout.FooterCodes.Center = cmbBox.Text
            ElseIf cmbBox Is cmbFooterRight Then
                g_objOptions.PageLayout.FooterCodes.Right = cmbBox.Text
            End If
        End If

    End Sub

    Private Sub frmOptions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The dialog is hidden rather than disposed, so the same instance and its filled lists are
        ' reused on the next show. A modal dialog is only hidden by its close, so it is left to close:
        ' hiding it here or cancelling its close would leave its owner disabled.
        If Not Me.Modal Then Me.Hide()
        ' The flag is cleared so the next show of this reused, hidden instance does not suppress
        ' preview redraws.
        m_LoadingFonts = False
        ' The close is cancelled only for the non-modal case, matching the Hide above.
        e.Cancel = Not Me.Modal

    End Sub

    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Stays set until Shown, so font colour events raised while the form is set up skip
        ' DrawPreview.
        m_LoadingFonts = True

        ' The caption comes from the message catalogue entry for this form, filled in with the
        ' product name and version.
        Me.Text = FormatMyMessage(g_objMessages.getMessageForControl(Me.Name, "FormCaption"), _
                My.Application.Info.ProductName, _
                My.Application.Info.Version.ToString)


    End Sub

    Private Sub frmOptions_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize


    End Sub

    Private Sub frmOptions_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        m_LoadingFonts = False

    End Sub

    Private Sub HeaderSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not g_LoadingOptions Then
            If sender Is cmbHeaderLeft Then
                ' SelectedItem is read late-bound from sender. This handler and HeaderTextChanged
                ' both write the same HeaderCodes fields, so the last event to fire wins.
                g_objOptions.PageLayout.HeaderCodes.Left = sender.SelectedItem.ToString
            ElseIf sender Is cmbHeaderCentre Then
                g_objOptions.PageLayout.HeaderCodes.Center = sender.SelectedItem.ToString
            ElseIf sender Is cmbHeaderRight Then
                g_objOptions.PageLayout.HeaderCodes.Right = sender.SelectedItem.ToString
            End If
        End If

    End Sub

    Private Sub HeaderTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmbBox As ComboBox

        If Not g_LoadingOptions Then
            ' Handles typed header text the same way FooterTextChanged handles footers, storing
            ' the combo's Text rather than its selected item.
            cmbBox = sender
            If cmbBox Is cmbHeaderLeft Then
                g_objOptions.PageLayout.HeaderCodes.Left = cmbBox.Text
            ElseIf cmbBox Is cmbHeaderCentre Then
                g_objOptions.PageLayout.HeaderCodes.Center = cmbBox.Text
            ElseIf cmbBox Is cmbHeaderRight Then
                g_objOptions.PageLayout.HeaderCodes.Right = cmbBox.Text
            End If
        End If

    End Sub

End Class
