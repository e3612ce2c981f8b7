''' <summary>
''' The preview window of an output run: the document control, progress of the run, and the
''' button that cancels a running output and closes the window afterwards.
''' </summary>
Friend Class frmPreview
    Inherits System.Windows.Forms.Form

    Friend WithEvents vsPrinter As New AxVSPrinter7Lib.AxVSPrinter With {.Dock = DockStyle.Fill}
    Friend vsPDF As New VSPDFLib.VSPDF
    Friend pnlProgress As New Panel With {.Dock = DockStyle.Top, .Height = 64}
    Friend prgOverall As New ProgressBar With {.Location = New Point(8, 6), .Size = New Size(400, 16)}
    Friend txtCurrentObjectActivity As New TextBox With {.Location = New Point(8, 30), .Size = New Size(400, 20), .ReadOnly = True}
    Friend WithEvents cmdClose As New Button With {.Text = "&Cancel", .Location = New Point(420, 6)}
    Friend tvwDependencies As New TreeView With {.Visible = False}

    Public Sub New()
        pnlProgress.Controls.AddRange(New Control() {prgOverall, txtCurrentObjectActivity, cmdClose})
        Me.Controls.AddRange(New Control() {vsPrinter, pnlProgress, tvwDependencies})
        Me.Text = g_ProductDisplayName
        Me.Size = New Size(900, 700)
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
    ''' While the output runs the button cancels it; once it is done it closes the window.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        If pnlProgress.Visible Then
            g_OperationCancelled = True
        Else
            Me.Close()
        End If
    End Sub
End Class
