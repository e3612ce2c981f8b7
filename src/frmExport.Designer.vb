Partial Class frmExport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblExportFileName As System.Windows.Forms.Label
    Friend WithEvents btnSelectExportFile As System.Windows.Forms.Button
    Friend WithEvents grpExportFormat As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnRtf As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPDF As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnHTMLPlain As System.Windows.Forms.RadioButton
    Friend WithEvents chkOpenExportedFile As System.Windows.Forms.CheckBox
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtFilename As System.Windows.Forms.TextBox
    Friend WithEvents rbtnHTMLPaged As System.Windows.Forms.RadioButton
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents picTop As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExport))
        Me.txtFilename = New System.Windows.Forms.TextBox
        Me.lblExportFileName = New System.Windows.Forms.Label
        Me.btnSelectExportFile = New System.Windows.Forms.Button
        Me.grpExportFormat = New System.Windows.Forms.GroupBox
        Me.rbtnHTMLPaged = New System.Windows.Forms.RadioButton
        Me.rbtnHTMLPlain = New System.Windows.Forms.RadioButton
        Me.rbtnPDF = New System.Windows.Forms.RadioButton
        Me.rbtnRtf = New System.Windows.Forms.RadioButton
        Me.chkOpenExportedFile = New System.Windows.Forms.CheckBox
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.picTop = New System.Windows.Forms.PictureBox
        Me.grpExportFormat.SuspendLayout()
        CType(Me.picTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtFilename
        '
        Me.txtFilename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilename.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFilename.Location = New System.Drawing.Point(12, 28)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(306, 21)
        Me.txtFilename.TabIndex = 1
        '
        'lblExportFileName
        '
        Me.lblExportFileName.Location = New System.Drawing.Point(12, 12)
        Me.lblExportFileName.Name = "lblExportFileName"
        Me.lblExportFileName.Size = New System.Drawing.Size(156, 16)
        Me.lblExportFileName.TabIndex = 0
        Me.lblExportFileName.Text = "Export Filename"
        '
        'btnSelectExportFile
        '
        Me.btnSelectExportFile.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnSelectExportFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnSelectExportFile.Location = New System.Drawing.Point(324, 28)
        Me.btnSelectExportFile.Name = "btnSelectExportFile"
        Me.btnSelectExportFile.Size = New System.Drawing.Size(24, 24)
        Me.btnSelectExportFile.TabIndex = 2
        Me.btnSelectExportFile.Text = "..."
        Me.btnSelectExportFile.UseVisualStyleBackColor = False
        '
        'grpExportFormat
        '
        Me.grpExportFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpExportFormat.Controls.Add(Me.rbtnHTMLPaged)
        Me.grpExportFormat.Controls.Add(Me.rbtnHTMLPlain)
        Me.grpExportFormat.Controls.Add(Me.rbtnPDF)
        Me.grpExportFormat.Controls.Add(Me.rbtnRtf)
        Me.grpExportFormat.Location = New System.Drawing.Point(11, 60)
        Me.grpExportFormat.Name = "grpExportFormat"
        Me.grpExportFormat.Size = New System.Drawing.Size(337, 124)
        Me.grpExportFormat.TabIndex = 3
        Me.grpExportFormat.TabStop = False
        Me.grpExportFormat.Text = "Export Format"
        '
        'rbtnHTMLPaged
        '
        Me.rbtnHTMLPaged.Location = New System.Drawing.Point(12, 95)
        Me.rbtnHTMLPaged.Name = "rbtnHTMLPaged"
        Me.rbtnHTMLPaged.Size = New System.Drawing.Size(256, 16)
        Me.rbtnHTMLPaged.TabIndex = 0
        Me.rbtnHTMLPaged.Text = "HTML - Paged"
        '
        'rbtnHTMLPlain
        '
        Me.rbtnHTMLPlain.Location = New System.Drawing.Point(12, 72)
        Me.rbtnHTMLPlain.Name = "rbtnHTMLPlain"
        Me.rbtnHTMLPlain.Size = New System.Drawing.Size(256, 16)
        Me.rbtnHTMLPlain.TabIndex = 1
        Me.rbtnHTMLPlain.Text = "HTML - Plain"
        '
        'rbtnPDF
        '
        Me.rbtnPDF.Checked = True
        Me.rbtnPDF.Location = New System.Drawing.Point(12, 47)
        Me.rbtnPDF.Name = "rbtnPDF"
        Me.rbtnPDF.Size = New System.Drawing.Size(256, 16)
        Me.rbtnPDF.TabIndex = 2
        Me.rbtnPDF.TabStop = True
        Me.rbtnPDF.Text = "PDF - Portable Document Format"
        '
        'rbtnRtf
        '
        Me.rbtnRtf.Location = New System.Drawing.Point(12, 24)
        Me.rbtnRtf.Name = "rbtnRtf"
        Me.rbtnRtf.Size = New System.Drawing.Size(256, 16)
        Me.rbtnRtf.TabIndex = 3
        Me.rbtnRtf.Text = "RTF - Rich Text Format"
        '
        'chkOpenExportedFile
        '
        Me.chkOpenExportedFile.Location = New System.Drawing.Point(23, 200)
        Me.chkOpenExportedFile.Name = "chkOpenExportedFile"
        Me.chkOpenExportedFile.Size = New System.Drawing.Size(280, 16)
        Me.chkOpenExportedFile.TabIndex = 4
        Me.chkOpenExportedFile.Text = "Open Exported file"
        '
        'btnExport
        '
        Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExport.Location = New System.Drawing.Point(23, 240)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(76, 24)
        Me.btnExport.TabIndex = 5
        Me.btnExport.Text = "&Export"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(276, 240)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        '
        'picTop
        '
        Me.picTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.picTop.Location = New System.Drawing.Point(0, 232)
        Me.picTop.Name = "picTop"
        Me.picTop.Size = New System.Drawing.Size(359, 2)
        Me.picTop.TabIndex = 56
        Me.picTop.TabStop = False
        '
        'frmExport
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(360, 272)
        Me.Controls.Add(Me.picTop)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.chkOpenExportedFile)
        Me.Controls.Add(Me.grpExportFormat)
        Me.Controls.Add(Me.btnSelectExportFile)
        Me.Controls.Add(Me.lblExportFileName)
        Me.Controls.Add(Me.txtFilename)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VS.NetcodePrint - Export"
        Me.TopMost = True
        Me.grpExportFormat.ResumeLayout(False)
        CType(Me.picTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
