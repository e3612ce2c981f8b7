Option Compare Text

#Region "Imports"

Imports System.IO
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo.Agent

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Code"

#Region "OutputObjects"

    ''' <summary>
    ''' Runs one print, preview or export of the selected objects, or of the T-SQL in the clipboard
    ''' when PreviewClipboard is set. The Finally block always resets the shared operation globals,
    ''' so every exit path leaves the next call free to start. A call refused because another is in
    ''' progress leaves before any of them is reset, so the running operation keeps its state.
    ''' </summary>
    Friend Sub OutputObjects(ByVal OutputType As enOutputType, Optional ByVal PreviewClipboard As Boolean = False)

        Dim strLastSQL As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputObjects", "")

            g_objTrace.LogTrace("g_CurrentOperation=" & g_CurrentOperation.ToString())


            '' Check that another operation is not in progress. If it is then defer and warn, otherwise
            '' continue with the new operation.
            If g_CurrentOperation <> enOperations.NO_OPERATION Then

                Dim strOperation As String = ""
                Dim strMessage2 As String = ""

                Select Case g_CurrentOperation

                    Case enOperations.EXPORT_OPERATION

                        strOperation = "Exporting "

                    Case enOperations.PREVIEW_OPERATION

                        strOperation = "Previewing "

                    Case enOperations.PRINT_OPERATION

                        strOperation = "Printing "

                End Select

                strMessage2 = strOperation & " is in progress progress"

                MsgBox(strMessage2, MsgBoxStyle.Exclamation)
                Exit Sub

            End If

            g_SomeOutputGenerated = False

            Try

                g_objTrace.SetContext(COMPONENT_NAME, "OutputObjects", "")

                Dim lSize As Integer = -1

                Dim lCoverSheetPage As Integer = -1

                Dim iPageEnd As Integer = -1

                Dim iPageFrom As Integer = -1

                '' Set the cursor to the hour glass icon to indicate the application is working
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                g_indexEntries.Clear()

                InitCommon()

                ' g_ExportFile is cleared so that the export dialog alone sets it. A blank name
                ' after the dialog closes means it was cancelled.
                g_CancelledDueToUnregisteredVersion = False
                g_ExportFile = ""

                '' Have they cancelled the operation whilst a subroutine was running?
                If g_OperationCancelled Then

                    '' Set g_CurrentOperation to NO_OPERATION
                    g_CurrentOperation = enOperations.NO_OPERATION

                    g_objTrace.LogTrace("Exiting because operation was cancelled")
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    ' The Finally block still runs here and clears g_OperationCancelled, so one
                    ' cancel affects only this call.
                    Exit Sub

                End If

                g_objTrace.LogTrace("Create frmPreview")

                '' Don't make it visible yet. We can do this once we know at least one object is to
                '' be generated. All done further on in this routine.
                g_frmPreview = New frmPreview

                '' Allow UI messages to be processed
                DoEvents()

                ' The printer set up is the control on the new preview form, so the form must
                ' exist first.
                g_objTrace.LogTrace("Initialise printer")

                '' Initialise the printer
                InitialisePrinter(g_frmPreview.vsPrinter, False)


#Region "Set the required operation"

                ' The operation is claimed only after the busy check and the cancel check. A call
                ' that is refused therefore never takes the slot.
                If OutputType = enOutputType.Export Then

                    g_CurrentOperation = enOperations.EXPORT_OPERATION

                ElseIf OutputType = enOutputType.Print Then

                    g_CurrentOperation = enOperations.PRINT_OPERATION

                ElseIf OutputType = enOutputType.Preview Then

                    g_CurrentOperation = enOperations.PREVIEW_OPERATION

                End If


                g_objTrace.LogTrace("g_CurrentOperation=" & g_CurrentOperation.ToString())

#End Region

                ' For an export, the file name and format come from frmExport. vsPrinter is set
                ' from them further on.
                If OutputType = enOutputType.Export Then

                    Dim strExtension As String = ""

                    Dim bShowAll As Boolean

                    '' Show all should only be shown if SQL Debugger is active
                    bShowAll = True

                    '' Show the frmExport form
                    Dim frmX As frmExport
                    frmX = New frmExport

#Region "Set Export mode"
                    '' Set the Export Mode
                    If bShowAll Then
                        frmX.rbtnHTMLPlain.Enabled = True
                        frmX.rbtnRtf.Enabled = True
                        frmX.rbtnPDF.Enabled = True
                        frmX.rbtnHTMLPaged.Enabled = True
                    Else
                        '' Limited version of application
                        frmX.rbtnHTMLPlain.Enabled = False
                        frmX.rbtnHTMLPaged.Enabled = False
                        frmX.rbtnRtf.Enabled = False
                        frmX.rbtnPDF.Enabled = True
                        frmX.rbtnPDF.Checked = True
                    End If
#End Region

                    '' Show the form
                    frmX.ShowDialog()
                    frmX.Dispose()

                    '' If the ExportFile is blank it must have been cancelled, so silently exit
                    If g_ExportFile = "" Then

                        g_CurrentPrintingMode = enPrinting.PRINTING_NOTHING
                        g_CurrentOperation = enOperations.NO_OPERATION
                        Exit Sub

                    End If

                ElseIf OutputType = enOutputType.Print Then

                    g_objTrace.LogTrace("Show Printer Setup dialog box")

                    '' Show the Printer Setup dialog box
                    If Not g_vsPrinter.PrintDialog(0) Then

                        g_objTrace.LogTrace("Exiting print dialog returned false")
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        Exit Sub

                    End If

                End If

                ' TOC entries and line numbering are reset before StartDoc so they count from the
                ' start of this document.
                g_tocEntries.Clear()

                g_OperationCancelled = False

                '' Reset g_LineNumber
                g_LineNumber = 1

                g_CurrentPrintingMode = enPrinting.PRINTING_NOTHING

                g_objTrace.LogTrace("g_CurrentPrintingMode=" & g_CurrentPrintingMode.ToString())

                '' Set vsPrinter for the required output type
                Select Case OutputType

                    Case enOutputType.Export

                        ' vsPrinter fills %d with the page number being exported.
                        g_vsPrinter.AbortTextPage = "Now Exporting Page %d to " & g_ExportFile
                        ' For PDF, ExportFile stays blank, so vsPrinter writes no file. The PDF is
                        ' made after EndDoc by saving to a temp file and converting it with vsPDF.
                        g_vsPrinter.ExportFile = ""

                        If g_objOptions.Export.Format <> ExportFormatSettings.vpxPDF Then

                            g_vsPrinter.ExportFormat = g_objOptions.Export.Format

                            g_vsPrinter.ExportFile = g_ExportFile

                            g_vsPrinter.NavBar = 0

                            '' Set vsPrinter navigation links
                            If g_objOptions.Export.Format = ExportFormatSettings.vpxPagedDHMTL Then
                                g_vsPrinter.NavBar = 1
                                ' In the navigation bar, each %s takes a link target and the two
                                ' %d take the current page and the page count. ExportNavBar(1) is
                                ' the same bar with two line breaks before it.
                                g_vsPrinter.ExportNavBar(0) = "<p style=""background-color:#000099"";><font face=Wingdings size=2 color=#99CCFF><b> <a%s style=""color:#99CCFF"">çç</a> <a%s style=""color:#99CCFF"">ç</a> </b></font><font face=Tahoma size=2 color=#99CCFF>|<b>&nbsp;&nbsp;&nbsp;&nbsp;Page %d of %d&nbsp;&nbsp;&nbsp;&nbsp;</b>|</font><font face=Wingdings size=2 color=#99CCFF><b> <a%s style=""color:#99CCFF"">è</a> <a%s style=""color:#99CCFF"">èè</a> </b></font></p>"
                                g_vsPrinter.ExportNavBar(1) = "<br><br>" & g_vsPrinter.ExportNavBar(0)
                            End If

                        End If

                        '' Set vsPrinter for export options selected
                        g_vsPrinter.AbortWindow = True
                        ' Export pages are also built in preview. They must exist after EndDoc so
                        ' the TOC and cover sheet can be moved and the document saved to a temp
                        ' file for PDF.
                        g_vsPrinter.Preview = True

                    Case enOutputType.Print

                        g_vsPrinter.AbortWindow = False
                        g_vsPrinter.AbortTextPage = "Now Printing Page %d"

                        g_frmPreview.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

                    Case enOutputType.PREVIEW

                        g_vsPrinter.Preview = True

                End Select

                g_objTrace.LogTrace("Start generating preview")

                '' These commands are in progress show the form and start generating ourput
                g_frmPreview.Show()

                ' The preview form is shown before StartDoc so progress is visible while pages are
                ' generated.
                g_vsPrinter.StartDoc()

                '' If the user has selected the preview T-SQL in clipboard command, then get the sql in the
                '' clipboard and output it
                If PreviewClipboard Then

                    Dim strSQL As String = ""

                    strSQL = getSQLFromClipBoard()

                    OutputSQL(strSQL, True)

                Else

                    '' Load the treeview selected nodes
                    LoadSelectedNodes()

                    '' Check that some objects have been selected
                    If m_SelectedNodes.Count = 0 Then

                        '' No nodes have been selected. Hence exit this subroutine, ans set
                        '' g_ClosePreview flag to true so that the form will be closed
                        Dim strMessage2 As String = ""

                        '' Set default message
                        Select Case OutputType

                            Case enOutputType.Export

                                strMessage2 = getCommonMessageText("Export")

                            Case enOutputType.PREVIEW : strMessage2 = getCommonMessageText("Preview")

                            Case enOutputType.Print : strMessage2 = getCommonMessageText("Print")

                        End Select

                        '' You must select at least one object to EXPORT/PREVIEW/PRINT.
                        MsgBox(getCommonMessageText("M" & CStr(enCommonMessages.COMMON_MESSAGE_NOTHING_SELECTED_TO_PROCESS), strMessage2), MsgBoxStyle.Information)

                        '' Set the ClosePreview flag to true
                        g_ClosePreview = True

                    Else

                        '' Output the required objects
                        OutputSelectedObjects(OutputType)

                        ' This is set even when the user cancels part way. The finishing block
                        ' then still ends the document instead of killing it.
                        g_SomeOutputGenerated = True

                        If Not (g_OperationCancelled) Then

                            '' Now must move the TOC to the desired page location
                            '' store the location to move the TOC to in iPageFrom

                            iPageFrom = -1
                            iPageEnd = -1

                            If g_objOptions.General.PrintTOC Then OutputTOC(iPageFrom, iPageEnd)

                        End If

                    End If

                End If

#Region "Da da - finished processing..."

                Me.Cursor = System.Windows.Forms.Cursors.Default

                If g_SomeOutputGenerated Then

                    '' Change the close button text back to 'Close' because the print operation is complete
                    g_frmPreview.cmdClose.Text = "&Close"

                    '' Close the Preview screen if desired
                    If g_ClosePreview Then g_frmPreview.Close()

                    ' The cover sheet is written at the end of the document, after the TOC. It is
                    ' moved into place after EndDoc, and -1 in either value skips that move.
                    If Not (g_objOptions.General.CoverSheetFileName = "") Then OutputCoverSheet(lCoverSheetPage, lSize)

                    g_vsPrinter.EndDoc()

                    '' Set Processing bar to invisible
                    g_frmPreview.pnlProgress.Visible = False

                    '' Move the Table Of Contents to the appropriate page in the output document
                    If iPageFrom <> -1 AndAlso iPageEnd >= 0 Then g_vsPrinter.MovePages(iPageFrom, iPageEnd, True)

                    '' Move the Cover Sheet to the appropriate page in the output document
                    If lCoverSheetPage <> -1 AndAlso lSize >= 0 Then g_vsPrinter.MovePages(lCoverSheetPage, lSize, True)

                    '' Convert the output file to PDF, if that was the selected export format
                    If Not (g_ExportFile = "") And (g_objOptions.Export.Format = ExportFormatSettings.vpxPDF) And g_vsPrinter.PageCount > 0 Then

                        Try

                            '' Resave the output file in the temp directory and allow the vspdf file to
                            '' convert it to PDF and save it to the selected output file location. we need to do this, as
                            '' vspdf can't alter the same file, whilst attempting to convert it to PDF

                            '' Close the PDF document as it must be resaved in another file
                            g_vsPrinter.EndDoc()

                            '' Resave the output file in the temp directory which should randomly generate the temp file
                            Dim Tempfilename As String = Path.GetTempFileName

                            ' GetTempFileName creates a new empty file. SaveDoc overwrites it, so
                            ' vsPDF reads a file other than its output.
                            g_vsPrinter.SaveDoc(Tempfilename)

                            '' Constrcut the VSPDF file and convert the resaved temp file to PDF and save it to the
                            '' selected g_Exportfile
                            g_objTrace.LogTrace("Convert to PDF")
                            g_frmPreview.vsPDF.ConvertFile(Tempfilename, g_ExportFile)
                            File.Delete(Tempfilename)

                        Catch Err As Exception

                            MsgBox("Failure to convert output to PDF. " & vbCr & "Error = '" & Err.ToString & "'." & vbCr & vbCr & " File name = ' " & g_ExportFile & "'" & vbCr & vbCr & "Please make sure that the file is not currently open.", MsgBoxStyle.Critical)
                            ' Clearing the name stops the viewer from opening a file that failed
                            ' to convert.
                            g_ExportFile = ""

                        End Try

                    End If

                    '' view the exported file if required
                    If (Not (Trim(g_ExportFile) = "")) And g_objOptions.Export.ViewExportedFile Then
                        g_objTrace.LogTrace("View Exported file")
                        ViewExportedFile(g_ExportFile)
                        '' Close the preview screen, as the exported file will be opened up in its own package
                        g_frmPreview.Close()
                    End If

                    '' Process printing commands. Need to show a dialog if printing multiple copies
                    '' and also print page if user has chosen a collating option
                    If g_CurrentOperation = enOperations.PRINT_OPERATION Then

                        Dim iPageInterval As Integer = 1
                        Dim iCopies As Integer = 1
                        Dim iStartPage As Integer = 1
                        Dim bCollated As Boolean = False

                        Dim objPrint As AxVSPrinter7Lib.AxVSPrinter = g_vsPrinter

                        '' Set the printing options for the selected number of copies and if collating required
                        '' The screen option need to be false else PrintDoc method will not print objects in preview window
                        If g_objOptions.Registration.Registered Then

                            objPrint.Visible = False
                            g_vsPrinter.PrintDoc()
                            objPrint.Visible = True

                        Else

                            iCopies = 3

                            objPrint.Visible = False
                            objPrint.PrintDoc(False, 1, iCopies)
                            objPrint.Visible = True

                        End If

                        objPrint = Nothing

                    End If

                    '' Show the appropriate options after printing
                    If g_CurrentOperation <> enOperations.PREVIEW_OPERATION Then

                        '' Change the close button text back to 'Close' because the print operation is complete
                        g_frmPreview.cmdClose.Text = "&Close"
                        g_frmPreview.Close()
                        g_frmPreview.Dispose()
                        g_frmPreview = Nothing

                    End If

                Else

                    '' There has been a fatal error, which force a closedown.
                    g_vsPrinter.KillDoc()

                    '' Set the print status to false
                    g_vsPrinter.EndDoc()

                End If

                ' g_ClosePreview is set when no objects were selected. g_frmPreview may already be
                ' Nothing after a print or export.
                If g_ClosePreview Then

                    If Not (g_frmPreview Is Nothing) Then

                        '' Close the preview screen
                        g_frmPreview.Close()

                    End If

                End If

                ' Exit Sub still runs the Finally block, which resets the shared globals.
                Exit Sub

#End Region

            Catch Err As Exception

                ShowError(Err, strLastSQL)

            Finally

                ' If no output was generated, the preview form is closed and disposed. This covers
                ' an error, a cancelled export dialog or an early exit.
                If Not g_SomeOutputGenerated Then

                    If Not (g_frmPreview Is Nothing) Then

                        g_frmPreview.Close()
                        g_frmPreview.Dispose()

                        g_frmPreview = Nothing

                    End If

                End If

                ' A print never keeps the preview form. Its pages have already gone to the
                ' printer.
                If OutputType = enOutputType.Print Then

                    If Not (g_frmPreview Is Nothing) Then

                        g_frmPreview.Close()
                        g_frmPreview.Dispose()

                        g_frmPreview = Nothing

                    End If

                End If

                Me.Cursor = System.Windows.Forms.Cursors.Default

                ' Resetting these lets the next operation pass the busy check. It also makes the
                ' next export dialog start with a blank file name.
                g_ExportFile = ""
                g_OperationCancelled = False
                g_CurrentPrintingMode = enPrinting.PRINTING_NOTHING
                g_CurrentOperation = enOperations.NO_OPERATION

            End Try

        Catch Err As Exception

            ShowError(Err, strLastSQL)

        End Try

    End Sub

#End Region


#End Region

End Class
