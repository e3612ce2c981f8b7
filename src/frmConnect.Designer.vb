<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnect))
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.cmdConnect = New System.Windows.Forms.Button()
        Me.lblConnectionTimeout = New System.Windows.Forms.Label()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.txtConnectionTimeout = New System.Windows.Forms.NumericUpDown()
        Me.lblAuthentication = New System.Windows.Forms.Label()
        Me.cboAuthentication = New System.Windows.Forms.ComboBox()
        Me.lblSeconds = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.txtWorkingDatabase = New System.Windows.Forms.TextBox()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.picFormTitle = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.cboServerNames = New System.Windows.Forms.ComboBox()
        Me.lblServerType = New System.Windows.Forms.Label()
        Me.cboServerTypes = New System.Windows.Forms.ComboBox()
        Me.lblWorkingDatabase = New System.Windows.Forms.Label()
        Me.lblProductVersion = New System.Windows.Forms.Label()
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox = New System.Windows.Forms.GroupBox()
        CType(Me.txtConnectionTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblServerName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblServerName.Location = New System.Drawing.Point(3, 29)
        Me.lblServerName.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(80, 15)
        Me.lblServerName.TabIndex = 3
        Me.lblServerName.Text = "Server name:"
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblUsername.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUsername.Location = New System.Drawing.Point(3, 30)
        Me.lblUsername.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(71, 15)
        Me.lblUsername.TabIndex = 2
        Me.lblUsername.Text = "User name:"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPassword.Location = New System.Drawing.Point(3, 56)
        Me.lblPassword.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(64, 15)
        Me.lblPassword.TabIndex = 4
        Me.lblPassword.Text = "Password:"
        '
        'txtUsername
        '
        Me.txtUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUsername.Location = New System.Drawing.Point(134, 30)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(247, 20)
        Me.txtUsername.TabIndex = 3
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Location = New System.Drawing.Point(134, 56)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(247, 20)
        Me.txtPassword.TabIndex = 5
        '
        'cmdConnect
        '
        Me.cmdConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdConnect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdConnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.cmdConnect.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdConnect.Location = New System.Drawing.Point(153, 296)
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.Size = New System.Drawing.Size(77, 26)
        Me.cmdConnect.TabIndex = 4
        Me.cmdConnect.Text = "Connect"
        '
        'lblConnectionTimeout
        '
        Me.lblConnectionTimeout.AutoSize = True
        Me.lblConnectionTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblConnectionTimeout.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblConnectionTimeout.Location = New System.Drawing.Point(3, 3)
        Me.lblConnectionTimeout.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblConnectionTimeout.Name = "lblConnectionTimeout"
        Me.lblConnectionTimeout.Size = New System.Drawing.Size(116, 15)
        Me.lblConnectionTimeout.TabIndex = 2
        Me.lblConnectionTimeout.Text = "Connection timeout:"
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.cmdHelp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdHelp.Location = New System.Drawing.Point(319, 297)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(77, 26)
        Me.cmdHelp.TabIndex = 6
        Me.cmdHelp.Text = "Help"
        '
        'txtConnectionTimeout
        '
        Me.txtConnectionTimeout.Location = New System.Drawing.Point(128, 3)
        Me.txtConnectionTimeout.Name = "txtConnectionTimeout"
        Me.txtConnectionTimeout.Size = New System.Drawing.Size(37, 20)
        Me.txtConnectionTimeout.TabIndex = 3
        Me.txtConnectionTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtConnectionTimeout.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'lblAuthentication
        '
        Me.lblAuthentication.AutoSize = True
        Me.lblAuthentication.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblAuthentication.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblAuthentication.Location = New System.Drawing.Point(3, 3)
        Me.lblAuthentication.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblAuthentication.Name = "lblAuthentication"
        Me.lblAuthentication.Size = New System.Drawing.Size(87, 15)
        Me.lblAuthentication.TabIndex = 1
        Me.lblAuthentication.Text = "Authentication:"
        '
        'cboAuthentication
        '
        Me.cboAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAuthentication.FormattingEnabled = True
        Me.cboAuthentication.Location = New System.Drawing.Point(134, 3)
        Me.cboAuthentication.Name = "cboAuthentication"
        Me.cboAuthentication.Size = New System.Drawing.Size(247, 21)
        Me.cboAuthentication.TabIndex = 0
        '
        'lblSeconds
        '
        Me.lblSeconds.AutoSize = True
        Me.lblSeconds.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblSeconds.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSeconds.Location = New System.Drawing.Point(171, 3)
        Me.lblSeconds.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.Size = New System.Drawing.Size(53, 15)
        Me.lblSeconds.TabIndex = 4
        Me.lblSeconds.Text = "seconds"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.Color.Transparent
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(236, 296)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(77, 26)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'txtWorkingDatabase
        '
        Me.txtWorkingDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtWorkingDatabase, 2)
        Me.txtWorkingDatabase.Location = New System.Drawing.Point(128, 29)
        Me.txtWorkingDatabase.Name = "txtWorkingDatabase"
        Me.txtWorkingDatabase.Size = New System.Drawing.Size(248, 20)
        Me.txtWorkingDatabase.TabIndex = 1
        '
        'picFormTitle
        '
        Me.picFormTitle.ErrorImage = CType(resources.GetObject("picFormTitle.ErrorImage"), System.Drawing.Image)
        Me.picFormTitle.Image = My.Resources.Resources.FormTitle_Connect
        Me.picFormTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picFormTitle.Location = New System.Drawing.Point(-65, -1)
        Me.picFormTitle.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.picFormTitle.Name = "picFormTitle"
        Me.picFormTitle.Size = New System.Drawing.Size(600, 48)
        Me.picFormTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picFormTitle.TabIndex = 137
        Me.picFormTitle.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackColor = System.Drawing.Color.SteelBlue
        Me.PictureBox2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PictureBox2.Location = New System.Drawing.Point(-7, 289)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(419, 1)
        Me.PictureBox2.TabIndex = 72
        Me.PictureBox2.TabStop = False
        '
        'cboServerNames
        '
        Me.cboServerNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboServerNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboServerNames.FormattingEnabled = True
        Me.cboServerNames.Location = New System.Drawing.Point(134, 29)
        Me.cboServerNames.Name = "cboServerNames"
        Me.cboServerNames.Size = New System.Drawing.Size(247, 21)
        Me.cboServerNames.TabIndex = 2
        '
        'lblServerType
        '
        Me.lblServerType.AutoSize = True
        Me.lblServerType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblServerType.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblServerType.Location = New System.Drawing.Point(3, 3)
        Me.lblServerType.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblServerType.Name = "lblServerType"
        Me.lblServerType.Size = New System.Drawing.Size(80, 15)
        Me.lblServerType.TabIndex = 0
        Me.lblServerType.Text = "Server Types:"
        '
        'cboServerTypes
        '
        Me.cboServerTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboServerTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboServerTypes.FormattingEnabled = True
        Me.cboServerTypes.Location = New System.Drawing.Point(134, 3)
        Me.cboServerTypes.Name = "cboServerTypes"
        Me.cboServerTypes.Size = New System.Drawing.Size(247, 21)
        Me.cboServerTypes.TabIndex = 1
        '
        'lblWorkingDatabase
        '
        Me.lblWorkingDatabase.AutoSize = True
        Me.lblWorkingDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.lblWorkingDatabase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblWorkingDatabase.Location = New System.Drawing.Point(3, 29)
        Me.lblWorkingDatabase.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblWorkingDatabase.Name = "lblWorkingDatabase"
        Me.lblWorkingDatabase.Size = New System.Drawing.Size(109, 15)
        Me.lblWorkingDatabase.TabIndex = 0
        Me.lblWorkingDatabase.Text = "Working database:"
        '
        'lblProductVersion
        '
        Me.lblProductVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProductVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblProductVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProductVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblProductVersion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblProductVersion.Location = New System.Drawing.Point(10, 49)
        Me.lblProductVersion.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.lblProductVersion.Name = "lblProductVersion"
        Me.lblProductVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductVersion.Size = New System.Drawing.Size(386, 15)
        Me.lblProductVersion.TabIndex = 0
        Me.lblProductVersion.Text = "Version"
        Me.lblProductVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TableLayoutPanel
        '
        Me.TableLayoutPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel.ColumnCount = 2
        Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.11458!))
        Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.88541!))
        Me.TableLayoutPanel.Controls.Add(Me.cboServerNames, 1, 1)
        Me.TableLayoutPanel.Controls.Add(Me.cboServerTypes, 1, 0)
        Me.TableLayoutPanel.Controls.Add(Me.lblServerName, 0, 1)
        Me.TableLayoutPanel.Controls.Add(Me.lblServerType, 0, 0)
        Me.TableLayoutPanel.Location = New System.Drawing.Point(12, 70)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        Me.TableLayoutPanel.RowCount = 2
        Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel.Size = New System.Drawing.Size(384, 52)
        Me.TableLayoutPanel.TabIndex = 138
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.11458!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.88541!))
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassword, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtUsername, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cboAuthentication, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblAuthentication, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblUsername, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPassword, 0, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(13, 128)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(384, 83)
        Me.TableLayoutPanel1.TabIndex = 139
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.45652!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.54348!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.txtWorkingDatabase, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblWorkingDatabase, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.txtConnectionTimeout, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblConnectionTimeout, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblSeconds, 2, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(6, 10)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(379, 63)
        Me.TableLayoutPanel2.TabIndex = 140
        '
        'GroupBox
        '
        Me.GroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox.Location = New System.Drawing.Point(12, 217)
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.Size = New System.Drawing.Size(385, 66)
        Me.GroupBox.TabIndex = 141
        Me.GroupBox.TabStop = False
        '
        'frmConnect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(405, 329)
        Me.Controls.Add(Me.GroupBox)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.Controls.Add(Me.lblProductVersion)
        Me.Controls.Add(Me.picFormTitle)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdConnect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnect"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmConnect"
        Me.TopMost = True
        CType(Me.txtConnectionTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Friend WithEvents lblConnectionTimeout As System.Windows.Forms.Label
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtConnectionTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAuthentication As System.Windows.Forms.Label
    Friend WithEvents cboAuthentication As System.Windows.Forms.ComboBox
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents picFormTitle As System.Windows.Forms.PictureBox
    Friend WithEvents txtWorkingDatabase As System.Windows.Forms.TextBox
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents cboServerNames As System.Windows.Forms.ComboBox
    Friend WithEvents lblServerType As System.Windows.Forms.Label
    Friend WithEvents cboServerTypes As System.Windows.Forms.ComboBox
    Friend WithEvents lblWorkingDatabase As System.Windows.Forms.Label
    Friend WithEvents lblProductVersion As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox As System.Windows.Forms.GroupBox
End Class
