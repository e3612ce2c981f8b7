''' <summary>
''' The preview window of an output run: the document control, progress of the run, and the
''' button that cancels a running output and closes the window afterwards. Its place and size are
''' kept in the Preview options.
''' </summary>
Friend Class frmPreview
    Inherits System.Windows.Forms.Form

    Friend WithEvents vsPrinter As New AxVSPrinter7Lib.AxVSPrinter With {.Dock = DockStyle.Fill}
    Friend vsPDF As New VSPDFLib.VSPDF
    Friend pnlProgress As New Panel With {.Dock = DockStyle.Top, .Height = 52, .Padding = New Padding(6)}
    Friend prgOverall As New ProgressBar With {.Dock = DockStyle.Top, .Height = 16}
    Friend txtCurrentObjectActivity As New TextBox With {.Dock = DockStyle.Bottom, .ReadOnly = True}
    Friend pnlButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 36, .Padding = New Padding(6)}
    Friend WithEvents cmdClose As New Button With {.Text = "&Cancel", .Dock = DockStyle.Right, .Width = 90}
    Friend tvwDependencies As New TreeView With {.Visible = False}

    Public Sub New()
        pnlProgress.Controls.AddRange(New Control() {prgOverall, txtCurrentObjectActivity})
        pnlButtons.Controls.Add(cmdClose)
        Me.Controls.AddRange(New Control() {vsPrinter, pnlProgress, pnlButtons, tvwDependencies})
        Me.Text = g_ProductDisplayName
        Dim bounds() As String = g_objOptions.Preview.WindowCoordinates.Split(","c)
        Me.StartPosition = FormStartPosition.Manual
        Me.SetBounds(bounds(0), bounds(1), bounds(2), bounds(3))
        g_ClosePreview = False
    End Sub

    Friend Sub InitOverallProgress(ByVal Total As Integer)
        prgOverall.Maximum = Math.Max(Total, 1)
        prgOverall.Value = 0
        pnlProgress.Visible = True
    End Sub

    Friend Sub UpdateOverallProgress(ByVal Count As Integer)
        prgOverall.Value = Math.Min(Count, prgOverall.Maximum)
    End Sub

    Friend Sub UpdateProgress(ByVal Msg As String)
        txtCurrentObjectActivity.Text = Msg
    End Sub

    ''' <summary>
    ''' While the output runs the button cancels it; once it is done, or ended by an error, it
    ''' closes the window.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        If g_CurrentOperation <> enOperations.NO_OPERATION Then
            g_OperationCancelled = True
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Each page takes the header and footer of its own page number; a contents page counts its
    ''' Roman page number up and sets its own. Cover-sheet pages keep none.
    ''' </summary>
    Private Sub vsPrinter_NewPageEvent(ByVal sender As Object, ByVal e As EventArgs) Handles vsPrinter.NewPageEvent
        If g_CurrentPrintingMode = enPrinting.PRINTING_TOC Then
            g_TocPageNumber += 1
            OutputPageHeaderFooter(PAGE_EVENTS.PAGE_EVENT_NEW_PAGE)
        End If
        SetHeaderFooter(PAGE_EVENTS.PAGE_EVENT_NEW_PAGE)
    End Sub

    ''' <summary>
    ''' The page's footer goes into an RTF export before the page is finished.
    ''' </summary>
    Private Sub vsPrinter_EndPage(ByVal sender As Object, ByVal e As EventArgs) Handles vsPrinter.EndPage
        ExportFooter()
    End Sub

    Private Sub frmPreview_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.WindowState = FormWindowState.Normal Then g_objOptions.Preview.WindowCoordinates = String.Join(",", Left, Top, Width, Height)
    End Sub
End Class
