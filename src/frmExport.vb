''' <summary>
''' Lets the user pick an export format (plain or paged HTML, PDF, RTF), a target file and whether
''' to open the result. Each choice is stored in the shared g_objOptions.Export settings, and the
''' chosen file goes in g_ExportFile. Load fills the controls from those settings while m_Loading is
''' set, so the change handlers do not write back during Load. The format buttons swap the
''' filename's extension through GetFileExt, the browse button fills the name from a file dialog,
''' Export stores the name and closes, and Cancel clears g_ExportFile. Closing the form by any route
''' saves the options.
''' </summary>
Friend Class frmExport
    Inherits System.Windows.Forms.Form
    Private Const COMPONENT_NAME As String = "frmExport"

    ''' <summary>
    ''' True only while Load copies settings into controls, so that setting Checked values there
    ''' does not write settings back or rewrite the filename.
    ''' </summary>
    Private m_Loading As Boolean

    Private m_Registered As Boolean
    Private m_RegisteredKey As String = ""
    Private m_RegisteredUser As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sMsg As String = ""
        Try

            basMain.g_objTrace.SetContext(COMPONENT_NAME, "frmExport_Load", "")

            Dim sPath As String = ""
            Dim sExt As String = ""


            Me.Text = g_ProductDisplayName
            m_Loading = True

            sExt = GetFileExt()

            AddHandler rbtnHTMLPlain.CheckedChanged, AddressOf Me.rbtnCheckedChanged
            AddHandler rbtnHTMLPaged.CheckedChanged, AddressOf Me.rbtnCheckedChanged
            AddHandler rbtnPDF.CheckedChanged, AddressOf Me.rbtnCheckedChanged
            AddHandler rbtnRtf.CheckedChanged, AddressOf Me.rbtnCheckedChanged


            ' The default name is the lower-cased server name plus the format's extension, in the
            ' saved export folder if it still exists or else in the user's documents folder;
            ' server "SRV01" with PDF gives "srv01.pdf" there.
            If System.IO.Directory.Exists(g_objOptions.Export.Path) Then
                sPath = g_objOptions.Export.Path
                txtFilename.Text = System.IO.Path.Combine(sPath, g_objServer.Name.ToLower & sExt)
            Else
                sPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                txtFilename.Text = System.IO.Path.Combine(sPath, g_objServer.Name.ToLower & sExt)
            End If

            ' Each button is checked only when its format matches the stored one, so an unmatched
            ' stored value leaves none checked.
            rbtnHTMLPlain.Checked = (g_objOptions.Export.Format = ExportFormatSettings.vpxDHTML)
            rbtnHTMLPaged.Checked = (g_objOptions.Export.Format = ExportFormatSettings.vpxPagedDHMTL)
            rbtnPDF.Checked = (g_objOptions.Export.Format = ExportFormatSettings.vpxPDF)
            rbtnRtf.Checked = (g_objOptions.Export.Format = ExportFormatSettings.vpxRTF)

            chkOpenExportedFile.Checked = g_objOptions.Export.ViewExportedFile

            m_Loading = False
        Catch ex As Exception
            basMain.ShowError(ex, sMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored format, not the radio buttons, so callers must set Export.Format first;
    ''' both HTML variants share ".html" and any other value falls back to ".txt".
    ''' </summary>
    Private Function GetFileExt() As String

        Dim sExt As String = ".txt"

        Select Case g_objOptions.Export.Format
            Case ExportFormatSettings.vpxDHTML
                sExt = ".html"
            Case ExportFormatSettings.vpxPagedDHMTL
                sExt = ".html"
            Case ExportFormatSettings.vpxRTF
                sExt = ".rtf"
            Case ExportFormatSettings.vpxPDF
                sExt = ".pdf"
        End Select

        Return sExt

    End Function
    Private Sub chkOpenExportedFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOpenExportedFile.CheckedChanged
        If Not m_Loading Then
            g_objOptions.Export.ViewExportedFile = chkOpenExportedFile.Checked
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' An empty g_ExportFile is what this form leaves behind when the user cancels.
        g_ExportFile = ""
        Me.Close()
    End Sub
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click

        Dim sFilename As String = ""
        Dim sDir As String = ""
        Dim sExt As String = ""

        ' Stored before validation, so the chosen format is kept in options even when the filename
        ' check below stops the export.
        g_objOptions.Export.Format = GetExportFormat()

        If txtFilename.Text = "" Then
            MsgBox("Please specify a valid export filename", MsgBoxStyle.Information)
            txtFilename.Focus()
            Exit Sub
        End If

        ' Splitting and recombining keeps the extension as typed and records the folder as the new
        ' default export path; for a bare name like "report.pdf", GetDirectoryName returns an
        ' empty string, so that is what gets stored.
        sDir = System.IO.Path.GetDirectoryName(txtFilename.Text)
        sFilename = System.IO.Path.GetFileNameWithoutExtension(txtFilename.Text)
        sExt = System.IO.Path.GetExtension(txtFilename.Text)
        g_objOptions.Export.Path = sDir

        sFilename = System.IO.Path.Combine(sDir, sFilename & sExt)
        txtFilename.Text = sFilename

        g_ExportFile = sFilename

        If g_ExportFile <> "" Then
            Me.Close()

            ' For paged HTML, files in the target folder whose names start with the base name and
            ' end in the same extension are deleted, e.g. "C:\Out\srv.html" removes "srv.html" and
            ' "srv2.html". Any failure, such as no match, is ignored. This runs after Close, so
            ' the options are already saved.
            If g_objOptions.Export.Format = ExportFormatSettings.vpxPagedDHMTL Then
                Dim sFile As String = ""

                sDir = System.IO.Path.GetDirectoryName(g_ExportFile)
                sFilename = System.IO.Path.GetFileNameWithoutExtension(g_ExportFile)
                sExt = System.IO.Path.GetExtension(g_ExportFile)
                Try
                    sFile = System.IO.Path.Combine(sDir, sFilename & "*" & sExt)
                    Kill(sFile)
                Catch ex As Exception

                End Try

            End If

        End If

    End Sub
    ''' <summary>
    ''' Checks the buttons in the order plain HTML, paged HTML, RTF, PDF; with none checked the
    ''' function returns the enum's default value.
    ''' </summary>
    Private Function GetExportFormat() As ExportFormatSettings

        If Me.rbtnHTMLPlain.Checked Then
            GetExportFormat = ExportFormatSettings.vpxDHTML
        ElseIf Me.rbtnHTMLPaged.Checked Then
            GetExportFormat = ExportFormatSettings.vpxPagedDHMTL
        ElseIf Me.rbtnRtf.Checked Then
            GetExportFormat = ExportFormatSettings.vpxRTF
        ElseIf Me.rbtnPDF.Checked Then
            GetExportFormat = ExportFormatSettings.vpxPDF
        End If

    End Function



    Private Sub btnSelectExportFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectExportFile.Click

        With dlgOpenFile

            If System.IO.Directory.Exists(g_objOptions.Export.Path) Then
                .InitialDirectory = g_objOptions.Export.Path
            Else
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If

            .ReadOnlyChecked = False
            .CheckFileExists = False
            .CheckPathExists = True
            ' FilterIndex is 1-based into this string, so 2 is RTF, 3 HTML and 4 PDF; a format
            ' matching no case keeps the dialog's current index.
            .Filter = "All Files (*.*)|*.*|RTF File(*.rtf)|*.rtf|HTML File(*.html)|*.html|PDF File(*.pdf)|*.PDF"
            .RestoreDirectory = True
            Select Case g_objOptions.Export.Format
                Case ExportFormatSettings.vpxHTML, ExportFormatSettings.vpxPagedHTML
                    .FilterIndex = 3
                Case ExportFormatSettings.vpxRTF
                    .FilterIndex = 2
                Case ExportFormatSettings.vpxPDF
                    .FilterIndex = 4
            End Select

            .DefaultExt = GetFileExt()
            .FileName = Trim(txtFilename.Text)
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ' Accepting the dialog sets g_ExportFile and the default folder at once, before
                ' Export is pressed.
                g_ExportFile = .FileName
                g_objOptions.Export.Path = System.IO.Path.GetDirectoryName(.FileName)
                txtFilename.Text = g_ExportFile
            End If
        End With


    End Sub
    Private Sub frmExport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs on every close, including Cancel and after Export, so any option changed while the
        ' form was open is persisted.
        g_objOptions.SaveOptions()
    End Sub
    ''' <summary>
    ''' Attached in Load to all four format buttons, it stores the sender's format, then changes the
    ''' filename's extension to match, e.g. "C:\Out\srv.rtf" becomes "C:\Out\srv.pdf" when PDF is
    ''' picked. The static bLoading flag, shared by all calls, blocks nested calls while one runs,
    ''' and Finally resets it.
    ''' </summary>
    Private Overloads Sub rbtnCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Static bLoading As Boolean

        If bLoading Or m_Loading Then Exit Sub

        bLoading = True

        Try

            basMain.g_objTrace.SetContext(COMPONENT_NAME, "rbtnCheckedChanged", "")

            Dim sFileName As String = ""
            Dim sPath As String = ""

            If sender Is rbtnRtf Then
                g_objOptions.Export.Format = ExportFormatSettings.vpxRTF
            ElseIf sender Is rbtnPDF Then
                g_objOptions.Export.Format = ExportFormatSettings.vpxPDF
            ElseIf sender Is rbtnHTMLPlain Then
                g_objOptions.Export.Format = ExportFormatSettings.vpxDHTML
            ElseIf sender Is rbtnHTMLPaged Then
                g_objOptions.Export.Format = ExportFormatSettings.vpxPagedDHMTL
            End If

            ' GetFullPath resolves a relative name against the current directory, so the folder
            ' check tests the real target; an invalid name throws into the empty Catch, leaving
            ' the filename and settings unchanged apart from the format.
            sPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(txtFilename.Text))
            sFileName = System.IO.Path.ChangeExtension(txtFilename.Text, GetFileExt())

            If Not System.IO.Directory.Exists(sPath) Then
                MsgBox("Path '" & sPath & "' does not exist. Please select a valid path", MsgBoxStyle.Information)
                Me.Show()
                txtFilename.Focus()
                Exit Sub
            End If

            If sFileName = "" Then
                MsgBox("Please specify export filename", MsgBoxStyle.Information)
                Me.Show()
                txtFilename.Focus()
                Exit Sub
            End If

            txtFilename.Text = sFileName
            g_ExportFile = sFileName

            ' Reached only when the folder exists and the name is non-empty, so the stored default
            ' path is always an existing folder.
            g_objOptions.Export.Path = sPath
        Catch ex As Exception

        Finally
            bLoading = False
        End Try

    End Sub

End Class
