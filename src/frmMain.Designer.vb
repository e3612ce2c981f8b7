Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuConnect = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDisconnect = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripFileMenuSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuPreviewClipboard = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTree = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCollapseBranch = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCollapseAll = New System.Windows.Forms.ToolStripMenuItem
        Me.UncehckToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator
        Me.mnuUncheckAllNodes = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuRefresh = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuApplicationHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuRegister = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.tsMain = New System.Windows.Forms.ToolStrip
        Me.tsConnect = New System.Windows.Forms.ToolStripButton
        Me.tsDisconnect = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsOptions = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsExport = New System.Windows.Forms.ToolStripButton
        Me.tsPrint = New System.Windows.Forms.ToolStripButton
        Me.tsPreview = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tsHelp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsRegister = New System.Windows.Forms.ToolStripButton
        Me.cboFonts = New System.Windows.Forms.ToolStripComboBox
        Me.stMain = New System.Windows.Forms.StatusStrip
        Me.tsStatusConnection = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.HelpProvider = New System.Windows.Forms.HelpProvider
        Me.objectTreeView = New System.Windows.Forms.TreeView
        Me.splitContainer1 = New System.Windows.Forms.SplitContainer
        Me.tbObjects = New System.Windows.Forms.ToolStrip
        Me.tsObjectRefresh = New System.Windows.Forms.ToolStripButton
        Me.tsObjectUncheck = New System.Windows.Forms.ToolStripButton
        Me.tsObjectLoad = New System.Windows.Forms.ToolStripButton
        Me.tsObjectSave = New System.Windows.Forms.ToolStripButton
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.tlProperty = New System.Windows.Forms.TableLayoutPanel
        Me.lblNodeText = New System.Windows.Forms.Label
        Me.picIcon = New System.Windows.Forms.PictureBox
        Me.tlFullPath = New System.Windows.Forms.TableLayoutPanel
        Me.lblObjectsFullPath = New System.Windows.Forms.Label
        Me.lblObjectCount = New System.Windows.Forms.Label
        Me.pgObjectProperties = New System.Windows.Forms.PropertyGrid
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog
        Me.imgTreeview = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuMain.SuspendLayout()
        Me.tsMain.SuspendLayout()
        Me.stMain.SuspendLayout()
        Me.splitContainer1.Panel1.SuspendLayout()
        Me.splitContainer1.Panel2.SuspendLayout()
        Me.splitContainer1.SuspendLayout()
        Me.tbObjects.SuspendLayout()
        CType(Me.picSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlProperty.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlFullPath.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTree, Me.mnuHelp})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.HelpProvider.SetShowHelp(Me.mnuMain, True)
        Me.mnuMain.Size = New System.Drawing.Size(723, 24)
        Me.mnuMain.TabIndex = 0
        Me.mnuMain.Text = "mnuMain"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConnect, Me.mnuDisconnect, Me.ToolStripFileMenuSeparator1, Me.mnuExport, Me.mnuPrint, Me.mnuPreview, Me.ToolStripMenuItem3, Me.mnuPreviewClipboard, Me.ToolStripSeparator5, Me.mnuOptions, Me.ToolStripMenuItem5, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(35, 20)
        Me.mnuFile.Tag = "Connect"
        Me.mnuFile.Text = "File"
        '
        'mnuConnect
        '
        Me.mnuConnect.Name = "mnuConnect"
        Me.mnuConnect.Size = New System.Drawing.Size(193, 22)
        Me.mnuConnect.Text = "Connect"
        '
        'mnuDisconnect
        '
        Me.mnuDisconnect.Name = "mnuDisconnect"
        Me.mnuDisconnect.Size = New System.Drawing.Size(193, 22)
        Me.mnuDisconnect.Text = "Diconnect"
        '
        'ToolStripFileMenuSeparator1
        '
        Me.ToolStripFileMenuSeparator1.Name = "ToolStripFileMenuSeparator1"
        Me.ToolStripFileMenuSeparator1.Size = New System.Drawing.Size(190, 6)
        '
        'mnuExport
        '
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Size = New System.Drawing.Size(193, 22)
        Me.mnuExport.Tag = "Export"
        Me.mnuExport.Text = "Export"
        '
        'mnuPrint
        '
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.Size = New System.Drawing.Size(193, 22)
        Me.mnuPrint.Tag = "Print"
        Me.mnuPrint.Text = "Print"
        '
        'mnuPreview
        '
        Me.mnuPreview.Name = "mnuPreview"
        Me.mnuPreview.Size = New System.Drawing.Size(193, 22)
        Me.mnuPreview.Tag = "Preview"
        Me.mnuPreview.Text = "Preview"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(190, 6)
        '
        'mnuPreviewClipboard
        '
        Me.mnuPreviewClipboard.Name = "mnuPreviewClipboard"
        Me.mnuPreviewClipboard.Size = New System.Drawing.Size(193, 22)
        Me.mnuPreviewClipboard.Tag = "PreviewSQLInClipboard"
        Me.mnuPreviewClipboard.Text = "Preview SQL in Clipboard"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(190, 6)
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(193, 22)
        Me.mnuOptions.Tag = "Options"
        Me.mnuOptions.Text = "Options"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(190, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.mnuExit.Size = New System.Drawing.Size(193, 22)
        Me.mnuExit.Tag = "Exit"
        Me.mnuExit.Text = "E&xit"
        '
        'mnuTree
        '
        Me.mnuTree.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCollapseBranch, Me.mnuCollapseAll, Me.UncehckToolStripMenuItem, Me.mnuUncheckAllNodes, Me.ToolStripMenuItem7, Me.mnuRefresh})
        Me.mnuTree.Name = "mnuTree"
        Me.mnuTree.Size = New System.Drawing.Size(41, 20)
        Me.mnuTree.Text = "Tree"
        '
        'mnuCollapseBranch
        '
        Me.mnuCollapseBranch.Name = "mnuCollapseBranch"
        Me.mnuCollapseBranch.Size = New System.Drawing.Size(161, 22)
        Me.mnuCollapseBranch.Text = "Collapse Branch"
        '
        'mnuCollapseAll
        '
        Me.mnuCollapseAll.Name = "mnuCollapseAll"
        Me.mnuCollapseAll.Size = New System.Drawing.Size(161, 22)
        Me.mnuCollapseAll.Text = "Collapse All"
        '
        'UncehckToolStripMenuItem
        '
        Me.UncehckToolStripMenuItem.Name = "UncehckToolStripMenuItem"
        Me.UncehckToolStripMenuItem.Size = New System.Drawing.Size(158, 6)
        '
        'mnuUncheckAllNodes
        '
        Me.mnuUncheckAllNodes.Name = "mnuUncheckAllNodes"
        Me.mnuUncheckAllNodes.Size = New System.Drawing.Size(161, 22)
        Me.mnuUncheckAllNodes.Text = "Uncheck All Nodes"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(158, 6)
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Name = "mnuRefresh"
        Me.mnuRefresh.Size = New System.Drawing.Size(161, 22)
        Me.mnuRefresh.Text = "Refresh"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuApplicationHelp, Me.ToolStripMenuItem8, Me.mnuRegister, Me.ToolStripMenuItem9, Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(40, 20)
        Me.mnuHelp.Text = "Help"
        '
        'mnuApplicationHelp
        '
        Me.mnuApplicationHelp.Name = "mnuApplicationHelp"
        Me.mnuApplicationHelp.Size = New System.Drawing.Size(150, 22)
        Me.mnuApplicationHelp.Tag = "ApplicationHelp"
        Me.mnuApplicationHelp.Text = "Application Help"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(147, 6)
        '
        'mnuRegister
        '
        Me.mnuRegister.Name = "mnuRegister"
        Me.mnuRegister.Size = New System.Drawing.Size(150, 22)
        Me.mnuRegister.Tag = "Register"
        Me.mnuRegister.Text = "Register"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(147, 6)
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(150, 22)
        Me.mnuAbout.Tag = "About"
        Me.mnuAbout.Text = "About..."
        '
        'tsMain
        '
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsConnect, Me.tsDisconnect, Me.ToolStripSeparator1, Me.tsOptions, Me.ToolStripSeparator2, Me.tsExport, Me.tsPrint, Me.tsPreview, Me.ToolStripSeparator3, Me.tsHelp, Me.ToolStripSeparator4, Me.tsRegister, Me.cboFonts})
        Me.tsMain.Location = New System.Drawing.Point(0, 24)
        Me.tsMain.Name = "tsMain"
        Me.HelpProvider.SetShowHelp(Me.tsMain, True)
        Me.tsMain.Size = New System.Drawing.Size(723, 36)
        Me.tsMain.TabIndex = 1
        Me.tsMain.Text = "tsMain"
        '
        'tsConnect
        '
        Me.tsConnect.Image = My.Resources.Resources.Connect2
        Me.tsConnect.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsConnect.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsConnect.Name = "tsConnect"
        Me.tsConnect.Size = New System.Drawing.Size(51, 33)
        Me.tsConnect.Text = "Connect"
        Me.tsConnect.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsConnect.ToolTipText = "Connect to server"
        '
        'tsDisconnect
        '
        Me.tsDisconnect.Image = My.Resources.Resources.disconnect
        Me.tsDisconnect.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsDisconnect.Name = "tsDisconnect"
        Me.tsDisconnect.Size = New System.Drawing.Size(63, 33)
        Me.tsDisconnect.Text = "Disconnect"
        Me.tsDisconnect.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsDisconnect.ToolTipText = "Disconnect from Server"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 36)
        '
        'tsOptions
        '
        Me.tsOptions.Image = My.Resources.Resources.btnOptions
        Me.tsOptions.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsOptions.Name = "tsOptions"
        Me.tsOptions.Size = New System.Drawing.Size(48, 33)
        Me.tsOptions.Text = "Options"
        Me.tsOptions.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsOptions.ToolTipText = "Configure options"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 36)
        '
        'tsExport
        '
        Me.tsExport.Image = My.Resources.Resources.btnExport
        Me.tsExport.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsExport.Name = "tsExport"
        Me.tsExport.Size = New System.Drawing.Size(43, 33)
        Me.tsExport.Text = "Export"
        Me.tsExport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsExport.ToolTipText = "Export selected objects to RTF, HTML or PDF"
        '
        'tsPrint
        '
        Me.tsPrint.Image = My.Resources.Resources.print
        Me.tsPrint.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsPrint.Name = "tsPrint"
        Me.tsPrint.Size = New System.Drawing.Size(33, 33)
        Me.tsPrint.Text = "Print"
        Me.tsPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsPrint.ToolTipText = "Print selected objects"
        '
        'tsPreview
        '
        Me.tsPreview.Image = My.Resources.Resources.preview1
        Me.tsPreview.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsPreview.Name = "tsPreview"
        Me.tsPreview.Size = New System.Drawing.Size(49, 33)
        Me.tsPreview.Text = "Preview"
        Me.tsPreview.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsPreview.ToolTipText = "Preview selected objects"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 36)
        '
        'tsHelp
        '
        Me.tsHelp.Image = My.Resources.Resources.help
        Me.tsHelp.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsHelp.Name = "tsHelp"
        Me.tsHelp.Size = New System.Drawing.Size(32, 33)
        Me.tsHelp.Text = "Help"
        Me.tsHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 36)
        '
        'tsRegister
        '
        Me.tsRegister.Image = My.Resources.Resources.register
        Me.tsRegister.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsRegister.Name = "tsRegister"
        Me.tsRegister.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.tsRegister.Size = New System.Drawing.Size(51, 33)
        Me.tsRegister.Text = "Register"
        Me.tsRegister.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.tsRegister.ToolTipText = "Apply registration code"
        '
        'cboFonts
        '
        Me.cboFonts.DropDownWidth = 250
        Me.cboFonts.Name = "cboFonts"
        Me.cboFonts.Size = New System.Drawing.Size(121, 36)
        Me.cboFonts.Visible = False
        '
        'stMain
        '
        Me.stMain.BackColor = System.Drawing.Color.WhiteSmoke
        Me.stMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.stMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsStatusConnection, Me.tsStatus})
        Me.stMain.Location = New System.Drawing.Point(0, 504)
        Me.stMain.Name = "stMain"
        Me.HelpProvider.SetShowHelp(Me.stMain, True)
        Me.stMain.Size = New System.Drawing.Size(723, 22)
        Me.stMain.TabIndex = 3
        Me.stMain.Text = "stMain"
        '
        'tsStatusConnection
        '
        Me.tsStatusConnection.ActiveLinkColor = System.Drawing.Color.White
        Me.tsStatusConnection.BackColor = System.Drawing.Color.Transparent
        Me.tsStatusConnection.Image = My.Resources.Resources.RedLight
        Me.tsStatusConnection.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsStatusConnection.Name = "tsStatusConnection"
        Me.tsStatusConnection.Size = New System.Drawing.Size(13, 17)
        '
        'tsStatus
        '
        Me.tsStatus.Name = "tsStatus"
        Me.tsStatus.Size = New System.Drawing.Size(664, 17)
        Me.tsStatus.Spring = True
        Me.tsStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'objectTreeView
        '
        Me.objectTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.objectTreeView.CheckBoxes = True
        Me.objectTreeView.HideSelection = False
        Me.objectTreeView.Location = New System.Drawing.Point(0, 3)
        Me.objectTreeView.Name = "objectTreeView"
        Me.HelpProvider.SetShowHelp(Me.objectTreeView, True)
        Me.objectTreeView.Size = New System.Drawing.Size(232, 413)
        Me.objectTreeView.TabIndex = 1
        '
        'splitContainer1
        '
        Me.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitContainer1.Location = New System.Drawing.Point(0, 60)
        Me.splitContainer1.Name = "splitContainer1"
        '
        'splitContainer1.Panel1
        '
        Me.splitContainer1.Panel1.Controls.Add(Me.tbObjects)
        Me.splitContainer1.Panel1.Controls.Add(Me.objectTreeView)
        Me.HelpProvider.SetShowHelp(Me.splitContainer1.Panel1, True)
        '
        'splitContainer1.Panel2
        '
        Me.splitContainer1.Panel2.Controls.Add(Me.picSeparator)
        Me.splitContainer1.Panel2.Controls.Add(Me.tlProperty)
        Me.splitContainer1.Panel2.Controls.Add(Me.tlFullPath)
        Me.splitContainer1.Panel2.Controls.Add(Me.pgObjectProperties)
        Me.HelpProvider.SetShowHelp(Me.splitContainer1.Panel2, True)
        Me.HelpProvider.SetShowHelp(Me.splitContainer1, True)
        Me.splitContainer1.Size = New System.Drawing.Size(723, 444)
        Me.splitContainer1.SplitterDistance = 232
        Me.splitContainer1.TabIndex = 2
        Me.splitContainer1.Text = "splitContainer1"
        '
        'tbObjects
        '
        Me.tbObjects.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tbObjects.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsObjectRefresh, Me.tsObjectUncheck, Me.tsObjectLoad, Me.tsObjectSave})
        Me.tbObjects.Location = New System.Drawing.Point(0, 419)
        Me.tbObjects.Name = "tbObjects"
        Me.HelpProvider.SetShowHelp(Me.tbObjects, True)
        Me.tbObjects.Size = New System.Drawing.Size(232, 25)
        Me.tbObjects.TabIndex = 0
        Me.tbObjects.Text = "[Blank]"
        '
        'tsObjectRefresh
        '
        Me.tsObjectRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsObjectRefresh.Image = My.Resources.Resources.btnRefresh
        Me.tsObjectRefresh.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsObjectRefresh.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsObjectRefresh.Name = "tsObjectRefresh"
        Me.tsObjectRefresh.Size = New System.Drawing.Size(23, 22)
        Me.tsObjectRefresh.Text = "Refresh"
        Me.tsObjectRefresh.ToolTipText = "Refresh object tree"
        '
        'tsObjectUncheck
        '
        Me.tsObjectUncheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsObjectUncheck.Image = My.Resources.Resources.uncheck2
        Me.tsObjectUncheck.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsObjectUncheck.Name = "tsObjectUncheck"
        Me.tsObjectUncheck.Size = New System.Drawing.Size(23, 22)
        Me.tsObjectUncheck.Text = "Uncheck"
        Me.tsObjectUncheck.ToolTipText = "Deselect all object nodes"
        '
        'tsObjectLoad
        '
        Me.tsObjectLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsObjectLoad.Image = My.Resources.Resources.btnSave2
        Me.tsObjectLoad.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsObjectLoad.Name = "tsObjectLoad"
        Me.tsObjectLoad.Size = New System.Drawing.Size(23, 22)
        Me.tsObjectLoad.Text = "Restore"
        Me.tsObjectLoad.ToolTipText = "Save selection to a file"
        '
        'tsObjectSave
        '
        Me.tsObjectSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsObjectSave.Image = My.Resources.Resources.btnRestore3
        Me.tsObjectSave.ImageTransparentColor = System.Drawing.Color.Red
        Me.tsObjectSave.Name = "tsObjectSave"
        Me.tsObjectSave.Size = New System.Drawing.Size(23, 22)
        Me.tsObjectSave.Text = "Save"
        Me.tsObjectSave.ToolTipText = "Restore previously saved selection"
        '
        'picSeparator
        '
        Me.picSeparator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picSeparator.BackColor = System.Drawing.Color.CadetBlue
        Me.picSeparator.Location = New System.Drawing.Point(1, 48)
        Me.picSeparator.Name = "picSeparator"
        Me.picSeparator.Size = New System.Drawing.Size(485, 1)
        Me.picSeparator.TabIndex = 6
        Me.picSeparator.TabStop = False
        '
        'tlProperty
        '
        Me.tlProperty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlProperty.ColumnCount = 2
        Me.tlProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.18519!))
        Me.tlProperty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 89.81481!))
        Me.tlProperty.Controls.Add(Me.lblNodeText, 1, 0)
        Me.tlProperty.Controls.Add(Me.picIcon, 0, 0)
        Me.tlProperty.Location = New System.Drawing.Point(0, 3)
        Me.tlProperty.Name = "tlProperty"
        Me.tlProperty.RowCount = 1
        Me.tlProperty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlProperty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HelpProvider.SetShowHelp(Me.tlProperty, True)
        Me.tlProperty.Size = New System.Drawing.Size(484, 50)
        Me.tlProperty.TabIndex = 0
        '
        'lblNodeText
        '
        Me.lblNodeText.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNodeText.AutoSize = True
        Me.lblNodeText.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!)
        Me.lblNodeText.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNodeText.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNodeText.Location = New System.Drawing.Point(52, 12)
        Me.lblNodeText.Name = "lblNodeText"
        Me.HelpProvider.SetShowHelp(Me.lblNodeText, True)
        Me.lblNodeText.Size = New System.Drawing.Size(429, 25)
        Me.lblNodeText.TabIndex = 0
        Me.lblNodeText.Text = "[Blank]"
        Me.lblNodeText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picIcon
        '
        Me.picIcon.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.picIcon.BackColor = System.Drawing.Color.Transparent
        Me.picIcon.Image = My.Resources.Resources.SQLServerPrint2005
        Me.picIcon.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picIcon.Location = New System.Drawing.Point(3, 7)
        Me.picIcon.Name = "picIcon"
        Me.HelpProvider.SetShowHelp(Me.picIcon, True)
        Me.picIcon.Size = New System.Drawing.Size(36, 35)
        Me.picIcon.TabIndex = 1
        Me.picIcon.TabStop = False
        '
        'tlFullPath
        '
        Me.tlFullPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlFullPath.ColumnCount = 2
        Me.tlFullPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80.15717!))
        Me.tlFullPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.84283!))
        Me.tlFullPath.Controls.Add(Me.lblObjectsFullPath, 0, 0)
        Me.tlFullPath.Controls.Add(Me.lblObjectCount, 1, 0)
        Me.tlFullPath.Location = New System.Drawing.Point(3, 59)
        Me.tlFullPath.Name = "tlFullPath"
        Me.tlFullPath.RowCount = 1
        Me.tlFullPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HelpProvider.SetShowHelp(Me.tlFullPath, True)
        Me.tlFullPath.Size = New System.Drawing.Size(481, 17)
        Me.tlFullPath.TabIndex = 1
        '
        'lblObjectsFullPath
        '
        Me.lblObjectsFullPath.AutoSize = True
        Me.lblObjectsFullPath.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblObjectsFullPath.Location = New System.Drawing.Point(3, 0)
        Me.lblObjectsFullPath.Name = "lblObjectsFullPath"
        Me.HelpProvider.SetShowHelp(Me.lblObjectsFullPath, True)
        Me.lblObjectsFullPath.Size = New System.Drawing.Size(40, 13)
        Me.lblObjectsFullPath.TabIndex = 0
        Me.lblObjectsFullPath.Text = "[Blank]"
        '
        'lblObjectCount
        '
        Me.lblObjectCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblObjectCount.AutoSize = True
        Me.lblObjectCount.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblObjectCount.Location = New System.Drawing.Point(412, 0)
        Me.lblObjectCount.Name = "lblObjectCount"
        Me.HelpProvider.SetShowHelp(Me.lblObjectCount, True)
        Me.lblObjectCount.Size = New System.Drawing.Size(66, 13)
        Me.lblObjectCount.TabIndex = 1
        Me.lblObjectCount.Text = "%1 Object(s)"
        '
        'pgObjectProperties
        '
        Me.pgObjectProperties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pgObjectProperties.CommandsVisibleIfAvailable = False
        Me.pgObjectProperties.HelpVisible = False
        Me.pgObjectProperties.Location = New System.Drawing.Point(0, 82)
        Me.pgObjectProperties.Name = "pgObjectProperties"
        Me.HelpProvider.SetShowHelp(Me.pgObjectProperties, True)
        Me.pgObjectProperties.Size = New System.Drawing.Size(484, 359)
        Me.pgObjectProperties.TabIndex = 2
        '
        'dlgSaveFile
        '
        Me.dlgSaveFile.FileName = "doc1"
        '
        'imgTreeview
        '
        Me.imgTreeview.ImageStream = CType(resources.GetObject("imgTreeview.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTreeview.TransparentColor = System.Drawing.Color.Transparent
        Me.imgTreeview.Images.SetKeyName(0, "blank.gif")
        Me.imgTreeview.Images.SetKeyName(1, "view.gif")
        Me.imgTreeview.Images.SetKeyName(2, "ClosedFolder.gif")
        Me.imgTreeview.Images.SetKeyName(3, "database.gif")
        Me.imgTreeview.Images.SetKeyName(4, "DatabaseRoles.gif")
        Me.imgTreeview.Images.SetKeyName(5, "login.gif")
        Me.imgTreeview.Images.SetKeyName(6, "schema.gif")
        Me.imgTreeview.Images.SetKeyName(7, "StoredProcedure.gif")
        Me.imgTreeview.Images.SetKeyName(8, "SystemDataType.gif")
        Me.imgTreeview.Images.SetKeyName(9, "SystemFunction.gif")
        Me.imgTreeview.Images.SetKeyName(10, "table.gif")
        Me.imgTreeview.Images.SetKeyName(11, "user.gif")
        Me.imgTreeview.Images.SetKeyName(12, "server.gif")
        Me.imgTreeview.Images.SetKeyName(13, "role.gif")
        Me.imgTreeview.Images.SetKeyName(14, "SymmetricKey.gif")
        Me.imgTreeview.Images.SetKeyName(15, "ActivityMonitor.gif")
        Me.imgTreeview.Images.SetKeyName(16, "BackupDevice.gif")
        Me.imgTreeview.Images.SetKeyName(17, "Credential.gif")
        Me.imgTreeview.Images.SetKeyName(18, "DatabaseMail.gif")
        Me.imgTreeview.Images.SetKeyName(19, "Default.gif")
        Me.imgTreeview.Images.SetKeyName(20, "ExtendedStoredProcedure.gif")
        Me.imgTreeview.Images.SetKeyName(21, "Provider.gif")
        Me.imgTreeview.Images.SetKeyName(22, "SQLMail.gif")
        Me.imgTreeview.Images.SetKeyName(23, "SQLServerLog.gif")
        Me.imgTreeview.Images.SetKeyName(24, "rule.gif")
        Me.imgTreeview.Images.SetKeyName(25, "trigger.gif")
        Me.imgTreeview.Images.SetKeyName(26, "UserDefinedFunction.gif")
        Me.imgTreeview.Images.SetKeyName(27, "Assembly.gif")
        Me.imgTreeview.Images.SetKeyName(28, "Details.gif")
        '
        'ContextMenuStrip
        '
        Me.ContextMenuStrip.Name = "ContextMenuStrip"
        Me.ContextMenuStrip.Size = New System.Drawing.Size(61, 4)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(723, 526)
        Me.Controls.Add(Me.splitContainer1)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.stMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = COMPONENT_NAME
        Me.HelpProvider.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQLServerPrint2005"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.stMain.ResumeLayout(False)
        Me.stMain.PerformLayout()
        Me.splitContainer1.Panel1.ResumeLayout(False)
        Me.splitContainer1.Panel1.PerformLayout()
        Me.splitContainer1.Panel2.ResumeLayout(False)
        Me.splitContainer1.ResumeLayout(False)
        Me.tbObjects.ResumeLayout(False)
        Me.tbObjects.PerformLayout()
        CType(Me.picSeparator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlProperty.ResumeLayout(False)
        Me.tlProperty.PerformLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlFullPath.ResumeLayout(False)
        Me.tlFullPath.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
