Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.imgToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.dlgBrowseFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.imgOptions = New System.Windows.Forms.ImageList(Me.components)
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.stMain = New System.Windows.Forms.StatusBar
        Me.progress = New System.Windows.Forms.StatusBarPanel
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdResetDefaults = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.DirectoryEntry1 = New System.DirectoryServices.DirectoryEntry
        Me.tbOptions = New System.Windows.Forms.TabControl
        Me.tbOptions_Options = New System.Windows.Forms.TabPage
        Me.tbMain = New System.Windows.Forms.TabControl
        Me.tbMain_Fonts = New System.Windows.Forms.TabPage
        Me.fraFonts = New System.Windows.Forms.GroupBox
        Me.lblSamplePreview = New System.Windows.Forms.Label
        Me.lblPreview = New System.Windows.Forms.Label
        Me.clrFill = New Belvenex.ColorPicker.ColorPicker
        Me.lbFillColor = New System.Windows.Forms.Label
        Me.tbFontAttributes = New System.Windows.Forms.ToolBar
        Me.tbrBold = New System.Windows.Forms.ToolBarButton
        Me.tbrItalic = New System.Windows.Forms.ToolBarButton
        Me.tbrUnderline = New System.Windows.Forms.ToolBarButton
        Me.clrFonts = New Belvenex.ColorPicker.ColorPicker
        Me.lblColor = New System.Windows.Forms.Label
        Me.chkMonochromePrinting = New System.Windows.Forms.CheckBox
        Me.cboFontName = New System.Windows.Forms.ComboBox
        Me.cboFontSize = New System.Windows.Forms.ComboBox
        Me.lstFontFor = New System.Windows.Forms.ListBox
        Me.lblSize = New System.Windows.Forms.Label
        Me.lblFontsfor = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.tbMain_PageSetup = New System.Windows.Forms.TabPage
        Me.lblPageBorders = New System.Windows.Forms.Label
        Me.cboPageBorders = New System.Windows.Forms.ComboBox
        Me.lblColumns = New System.Windows.Forms.Label
        Me.txtColumns = New System.Windows.Forms.NumericUpDown
        Me.grpPageSizes = New System.Windows.Forms.GroupBox
        Me.lblPageHeight = New System.Windows.Forms.Label
        Me.lblPageWidth = New System.Windows.Forms.Label
        Me.txtPaperHeight = New System.Windows.Forms.NumericUpDown
        Me.txtPaperWidth = New System.Windows.Forms.NumericUpDown
        Me.cboPaperSizes = New System.Windows.Forms.ComboBox
        Me.tbMain_Margins = New System.Windows.Forms.TabPage
        Me.grpMargins = New System.Windows.Forms.GroupBox
        Me.lblMeasureIn = New System.Windows.Forms.Label
        Me.cboMeasuringSystem = New System.Windows.Forms.ComboBox
        Me.txtTopMargin = New System.Windows.Forms.NumericUpDown
        Me.lblRightMargin = New System.Windows.Forms.Label
        Me.lblTopMargin = New System.Windows.Forms.Label
        Me.txtRightMargin = New System.Windows.Forms.NumericUpDown
        Me.txtLeftMargin = New System.Windows.Forms.NumericUpDown
        Me.txtBottomMargin = New System.Windows.Forms.NumericUpDown
        Me.lblLeftMargin = New System.Windows.Forms.Label
        Me.lblBottomMargin = New System.Windows.Forms.Label
        Me.tbMain_Orientation = New System.Windows.Forms.TabPage
        Me.grpPageOrientation = New System.Windows.Forms.GroupBox
        Me.imgPortraitOrientation = New System.Windows.Forms.PictureBox
        Me.optPortraitOrientation = New System.Windows.Forms.RadioButton
        Me.optLandscapeOrientation = New System.Windows.Forms.RadioButton
        Me.imgLandscapeOrientation = New System.Windows.Forms.PictureBox
        Me.tbMain_Advanced = New System.Windows.Forms.TabPage
        Me.lblPercent = New System.Windows.Forms.Label
        Me.lblPaperSource = New System.Windows.Forms.Label
        Me.cboPaperSources = New System.Windows.Forms.ComboBox
        Me.lblScaleOutput = New System.Windows.Forms.Label
        Me.grpLineSpacing = New System.Windows.Forms.GroupBox
        Me.optLineSpacingPoint5 = New System.Windows.Forms.RadioButton
        Me.optLineSpacingDouble = New System.Windows.Forms.RadioButton
        Me.optLineSpacing1Point5 = New System.Windows.Forms.RadioButton
        Me.optLineSpacingSingle = New System.Windows.Forms.RadioButton
        Me.txtScaleOutput = New System.Windows.Forms.NumericUpDown
        Me.grpDuplex = New System.Windows.Forms.GroupBox
        Me.optDuplexVertical = New System.Windows.Forms.RadioButton
        Me.optDuplexHorizontal = New System.Windows.Forms.RadioButton
        Me.optDuplexSimplex = New System.Windows.Forms.RadioButton
        Me.grpPrintQuality = New System.Windows.Forms.GroupBox
        Me.optPrintQualityHigh = New System.Windows.Forms.RadioButton
        Me.optPrintQualityMedium = New System.Windows.Forms.RadioButton
        Me.optPrintQualityLow = New System.Windows.Forms.RadioButton
        Me.optPrintQualityDraft = New System.Windows.Forms.RadioButton
        Me.tbMain_HeaderFooter = New System.Windows.Forms.TabPage
        Me.fraFooter = New System.Windows.Forms.GroupBox
        Me.cmbFooterCentre = New System.Windows.Forms.ComboBox
        Me.cmbFooterLeft = New System.Windows.Forms.ComboBox
        Me.cmbFooterRight = New System.Windows.Forms.ComboBox
        Me.lblCenterFooter = New System.Windows.Forms.Label
        Me.lblLeftFooter = New System.Windows.Forms.Label
        Me.lblRightFotter = New System.Windows.Forms.Label
        Me.fraHeader = New System.Windows.Forms.GroupBox
        Me.cmbHeaderCentre = New System.Windows.Forms.ComboBox
        Me.cmbHeaderRight = New System.Windows.Forms.ComboBox
        Me.cmbHeaderLeft = New System.Windows.Forms.ComboBox
        Me.lblRightHeader = New System.Windows.Forms.Label
        Me.lblCenterHeader = New System.Windows.Forms.Label
        Me.lblLeftHeader = New System.Windows.Forms.Label
        Me.tbMain_General = New System.Windows.Forms.TabPage
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.grpGeneral = New System.Windows.Forms.GroupBox
        Me.txtLineNumberStep = New ctrlDecimal.ctrlDecimal
        Me.lblLineInterval = New System.Windows.Forms.Label
        Me.chkPrintLineNumbers = New System.Windows.Forms.CheckBox
        Me.grpWatermarks = New System.Windows.Forms.GroupBox
        Me.txtWatermarkBitmapFile = New System.Windows.Forms.TextBox
        Me.cmdWatermarkBitmapFile = New System.Windows.Forms.Button
        Me.grpCoversheet = New System.Windows.Forms.GroupBox
        Me.cmdCoversheetFileName = New System.Windows.Forms.Button
        Me.txtCoversheetFileName = New System.Windows.Forms.TextBox
        Me.chkOutputTOC = New System.Windows.Forms.CheckBox
        Me.tbMain_ObjectsOutputOptions = New System.Windows.Forms.TabPage
        Me.spltObjectOptions = New System.Windows.Forms.SplitContainer
        Me.grpObjects = New System.Windows.Forms.GroupBox
        Me.lvwObjects = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.grpObjectOptions = New System.Windows.Forms.GroupBox
        Me.lvwObjectOptions = New System.Windows.Forms.ListView
        Me.ColumnHeading2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.grpPrinter = New System.Windows.Forms.GroupBox
        Me.cmbDevice = New System.Windows.Forms.ComboBox
        Me.tbOptions_Preview = New System.Windows.Forms.TabPage
        Me.grpPreview = New System.Windows.Forms.GroupBox
        Me.vsPrinter = New AxVSPrinter7Lib.AxVSPrinter
        Me.spltMain = New System.Windows.Forms.SplitContainer
        Me.trwOptions = New System.Windows.Forms.TreeView
        CType(Me.progress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbOptions.SuspendLayout()
        Me.tbOptions_Options.SuspendLayout()
        Me.tbMain.SuspendLayout()
        Me.tbMain_Fonts.SuspendLayout()
        Me.fraFonts.SuspendLayout()
        Me.tbMain_PageSetup.SuspendLayout()
        CType(Me.txtColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPageSizes.SuspendLayout()
        CType(Me.txtPaperHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPaperWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbMain_Margins.SuspendLayout()
        Me.grpMargins.SuspendLayout()
        CType(Me.txtTopMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRightMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLeftMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBottomMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbMain_Orientation.SuspendLayout()
        Me.grpPageOrientation.SuspendLayout()
        CType(Me.imgPortraitOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLandscapeOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbMain_Advanced.SuspendLayout()
        Me.grpLineSpacing.SuspendLayout()
        CType(Me.txtScaleOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDuplex.SuspendLayout()
        Me.grpPrintQuality.SuspendLayout()
        Me.tbMain_HeaderFooter.SuspendLayout()
        Me.fraFooter.SuspendLayout()
        Me.fraHeader.SuspendLayout()
        Me.tbMain_General.SuspendLayout()
        Me.grpGeneral.SuspendLayout()
        Me.grpWatermarks.SuspendLayout()
        Me.grpCoversheet.SuspendLayout()
        Me.tbMain_ObjectsOutputOptions.SuspendLayout()
        Me.spltObjectOptions.Panel1.SuspendLayout()
        Me.spltObjectOptions.Panel2.SuspendLayout()
        Me.spltObjectOptions.SuspendLayout()
        Me.grpObjects.SuspendLayout()
        Me.grpObjectOptions.SuspendLayout()
        Me.grpPrinter.SuspendLayout()
        Me.tbOptions_Preview.SuspendLayout()
        Me.grpPreview.SuspendLayout()
        CType(Me.vsPrinter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltMain.Panel1.SuspendLayout()
        Me.spltMain.Panel2.SuspendLayout()
        Me.spltMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgToolbar
        '
        Me.imgToolbar.ImageStream = CType(resources.GetObject("imgToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imgToolbar.Images.SetKeyName(0, "")
        Me.imgToolbar.Images.SetKeyName(1, "")
        Me.imgToolbar.Images.SetKeyName(2, "")
        Me.imgToolbar.Images.SetKeyName(3, "")
        Me.imgToolbar.Images.SetKeyName(4, "")
        Me.imgToolbar.Images.SetKeyName(5, "")
        Me.imgToolbar.Images.SetKeyName(6, "")
        Me.imgToolbar.Images.SetKeyName(7, "")
        Me.imgToolbar.Images.SetKeyName(8, "")
        Me.imgToolbar.Images.SetKeyName(9, "")
        Me.imgToolbar.Images.SetKeyName(10, "")
        Me.imgToolbar.Images.SetKeyName(11, "")
        Me.imgToolbar.Images.SetKeyName(12, "")
        Me.imgToolbar.Images.SetKeyName(13, "")
        Me.imgToolbar.Images.SetKeyName(14, "")
        Me.imgToolbar.Images.SetKeyName(15, "")
        '
        'ToolTips
        '
        Me.ToolTips.AutomaticDelay = 5000
        Me.ToolTips.ShowAlways = True
        '
        'imgOptions
        '
        Me.imgOptions.ImageStream = CType(resources.GetObject("imgOptions.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgOptions.TransparentColor = System.Drawing.Color.Transparent
        Me.imgOptions.Images.SetKeyName(0, "")
        Me.imgOptions.Images.SetKeyName(1, "")
        Me.imgOptions.Images.SetKeyName(2, "")
        Me.imgOptions.Images.SetKeyName(3, "")
        '
        'stMain
        '
        Me.stMain.Location = New System.Drawing.Point(0, 491)
        Me.stMain.Name = "stMain"
        Me.stMain.Padding = New System.Windows.Forms.Padding(3)
        Me.stMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.progress})
        Me.stMain.Size = New System.Drawing.Size(506, 36)
        Me.stMain.TabIndex = 1
        '
        'progress
        '
        Me.progress.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.progress.Name = "progress"
        Me.progress.Width = 10
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(348, 499)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 22)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        '
        'cmdResetDefaults
        '
        Me.cmdResetDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdResetDefaults.Location = New System.Drawing.Point(12, 498)
        Me.cmdResetDefaults.Name = "cmdResetDefaults"
        Me.cmdResetDefaults.Size = New System.Drawing.Size(102, 23)
        Me.cmdResetDefaults.TabIndex = 2
        Me.cmdResetDefaults.Text = "Reset Options"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(427, 498)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 22)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'tbOptions
        '
        Me.tbOptions.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tbOptions.Controls.Add(Me.tbOptions_Options)
        Me.tbOptions.Controls.Add(Me.tbOptions_Preview)
        Me.tbOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbOptions.Location = New System.Drawing.Point(0, 0)
        Me.tbOptions.Multiline = True
        Me.tbOptions.Name = "tbOptions"
        Me.tbOptions.SelectedIndex = 0
        Me.tbOptions.Size = New System.Drawing.Size(324, 491)
        Me.tbOptions.TabIndex = 0
        '
        'tbOptions_Options
        '
        Me.tbOptions_Options.Controls.Add(Me.tbMain)
        Me.tbOptions_Options.Controls.Add(Me.grpPrinter)
        Me.tbOptions_Options.Location = New System.Drawing.Point(4, 4)
        Me.tbOptions_Options.Name = "tbOptions_Options"
        Me.tbOptions_Options.Padding = New System.Windows.Forms.Padding(3)
        Me.tbOptions_Options.Size = New System.Drawing.Size(316, 465)
        Me.tbOptions_Options.TabIndex = 0
        Me.tbOptions_Options.Text = "Options"
        Me.tbOptions_Options.UseVisualStyleBackColor = True
        '
        'tbMain
        '
        Me.tbMain.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tbMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbMain.Controls.Add(Me.tbMain_Fonts)
        Me.tbMain.Controls.Add(Me.tbMain_PageSetup)
        Me.tbMain.Controls.Add(Me.tbMain_Margins)
        Me.tbMain.Controls.Add(Me.tbMain_Orientation)
        Me.tbMain.Controls.Add(Me.tbMain_Advanced)
        Me.tbMain.Controls.Add(Me.tbMain_HeaderFooter)
        Me.tbMain.Controls.Add(Me.tbMain_General)
        Me.tbMain.Controls.Add(Me.tbMain_ObjectsOutputOptions)
        Me.tbMain.ItemSize = New System.Drawing.Size(64, 20)
        Me.tbMain.Location = New System.Drawing.Point(-3, 56)
        Me.tbMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.SelectedIndex = 1
        Me.tbMain.Size = New System.Drawing.Size(323, 436)
        Me.tbMain.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.tbMain.TabIndex = 0
        '
        'tbMain_Fonts
        '
        Me.tbMain_Fonts.Controls.Add(Me.fraFonts)
        Me.tbMain_Fonts.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_Fonts.Name = "tbMain_Fonts"
        Me.tbMain_Fonts.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_Fonts.TabIndex = 5
        Me.tbMain_Fonts.Text = "Fonts"
        Me.tbMain_Fonts.UseVisualStyleBackColor = True
        '
        'fraFonts
        '
        Me.fraFonts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFonts.BackColor = System.Drawing.Color.Transparent
        Me.fraFonts.Controls.Add(Me.lblSamplePreview)
        Me.fraFonts.Controls.Add(Me.lblPreview)
        Me.fraFonts.Controls.Add(Me.clrFill)
        Me.fraFonts.Controls.Add(Me.lbFillColor)
        Me.fraFonts.Controls.Add(Me.tbFontAttributes)
        Me.fraFonts.Controls.Add(Me.clrFonts)
        Me.fraFonts.Controls.Add(Me.lblColor)
        Me.fraFonts.Controls.Add(Me.chkMonochromePrinting)
        Me.fraFonts.Controls.Add(Me.cboFontName)
        Me.fraFonts.Controls.Add(Me.cboFontSize)
        Me.fraFonts.Controls.Add(Me.lstFontFor)
        Me.fraFonts.Controls.Add(Me.lblSize)
        Me.fraFonts.Controls.Add(Me.lblFontsfor)
        Me.fraFonts.Controls.Add(Me.lblName)
        Me.fraFonts.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.fraFonts.Location = New System.Drawing.Point(5, 5)
        Me.fraFonts.Name = "fraFonts"
        Me.fraFonts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFonts.Size = New System.Drawing.Size(296, 357)
        Me.fraFonts.TabIndex = 0
        Me.fraFonts.TabStop = False
        Me.fraFonts.Text = "Fonts:"
        '
        'lblSamplePreview
        '
        Me.lblSamplePreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSamplePreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSamplePreview.Location = New System.Drawing.Point(185, 222)
        Me.lblSamplePreview.Name = "lblSamplePreview"
        Me.lblSamplePreview.Size = New System.Drawing.Size(100, 61)
        Me.lblSamplePreview.TabIndex = 0
        Me.lblSamplePreview.Text = "Sample"
        Me.lblSamplePreview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPreview
        '
        Me.lblPreview.AutoSize = True
        Me.lblPreview.BackColor = System.Drawing.Color.Transparent
        Me.lblPreview.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPreview.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPreview.Location = New System.Drawing.Point(182, 206)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPreview.Size = New System.Drawing.Size(82, 13)
        Me.lblPreview.TabIndex = 1
        Me.lblPreview.Text = "Sample preview"
        Me.lblPreview.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'clrFill
        '
        Me.clrFill.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clrFill.Location = New System.Drawing.Point(185, 302)
        Me.clrFill.Name = "clrFill"
        Me.clrFill.Size = New System.Drawing.Size(100, 23)
        Me.clrFill.TabIndex = 2
        '
        'lbFillColor
        '
        Me.lbFillColor.AutoSize = True
        Me.lbFillColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbFillColor.Location = New System.Drawing.Point(182, 286)
        Me.lbFillColor.Margin = New System.Windows.Forms.Padding(0)
        Me.lbFillColor.Name = "lbFillColor"
        Me.lbFillColor.Size = New System.Drawing.Size(46, 13)
        Me.lbFillColor.TabIndex = 3
        Me.lbFillColor.Text = "Fill Color"
        Me.lbFillColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbFontAttributes
        '
        Me.tbFontAttributes.AutoSize = False
        Me.tbFontAttributes.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbrBold, Me.tbrItalic, Me.tbrUnderline})
        Me.tbFontAttributes.ButtonSize = New System.Drawing.Size(23, 22)
        Me.tbFontAttributes.Divider = False
        Me.tbFontAttributes.Dock = System.Windows.Forms.DockStyle.None
        Me.tbFontAttributes.DropDownArrows = True
        Me.tbFontAttributes.ImageList = Me.imgToolbar
        Me.tbFontAttributes.Location = New System.Drawing.Point(93, 262)
        Me.tbFontAttributes.Name = "tbFontAttributes"
        Me.tbFontAttributes.ShowToolTips = True
        Me.tbFontAttributes.Size = New System.Drawing.Size(80, 24)
        Me.tbFontAttributes.TabIndex = 4
        Me.tbFontAttributes.Wrappable = False
        '
        'tbrBold
        '
        Me.tbrBold.ImageIndex = 0
        Me.tbrBold.Name = "tbrBold"
        Me.tbrBold.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbrBold.Tag = "Bold"
        '
        'tbrItalic
        '
        Me.tbrItalic.ImageIndex = 4
        Me.tbrItalic.Name = "tbrItalic"
        Me.tbrItalic.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbrItalic.Tag = "Italic"
        '
        'tbrUnderline
        '
        Me.tbrUnderline.ImageIndex = 14
        Me.tbrUnderline.Name = "tbrUnderline"
        Me.tbrUnderline.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbrUnderline.Tag = "Underline"
        '
        'clrFonts
        '
        Me.clrFonts.Location = New System.Drawing.Point(17, 302)
        Me.clrFonts.Name = "clrFonts"
        Me.clrFonts.Size = New System.Drawing.Size(156, 23)
        Me.clrFonts.TabIndex = 5
        '
        'lblColor
        '
        Me.lblColor.AutoSize = True
        Me.lblColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColor.Location = New System.Drawing.Point(14, 286)
        Me.lblColor.Margin = New System.Windows.Forms.Padding(0)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(31, 13)
        Me.lblColor.TabIndex = 6
        Me.lblColor.Text = "Color"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkMonochromePrinting
        '
        Me.chkMonochromePrinting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMonochromePrinting.BackColor = System.Drawing.Color.Transparent
        Me.chkMonochromePrinting.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMonochromePrinting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMonochromePrinting.Location = New System.Drawing.Point(17, 331)
        Me.chkMonochromePrinting.Name = "chkMonochromePrinting"
        Me.chkMonochromePrinting.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMonochromePrinting.Size = New System.Drawing.Size(105, 18)
        Me.chkMonochromePrinting.TabIndex = 7
        Me.chkMonochromePrinting.Text = "Monochrome Printing"
        Me.chkMonochromePrinting.UseVisualStyleBackColor = False
        '
        'cboFontName
        '
        Me.cboFontName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFontName.BackColor = System.Drawing.SystemColors.Window
        Me.cboFontName.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFontName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboFontName.FormattingEnabled = True
        Me.cboFontName.Location = New System.Drawing.Point(17, 222)
        Me.cboFontName.Name = "cboFontName"
        Me.cboFontName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboFontName.Size = New System.Drawing.Size(88, 21)
        Me.cboFontName.Sorted = True
        Me.cboFontName.TabIndex = 8
        '
        'cboFontSize
        '
        Me.cboFontSize.BackColor = System.Drawing.SystemColors.Window
        Me.cboFontSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFontSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboFontSize.FormattingEnabled = True
        Me.cboFontSize.Location = New System.Drawing.Point(17, 262)
        Me.cboFontSize.Name = "cboFontSize"
        Me.cboFontSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboFontSize.Size = New System.Drawing.Size(60, 21)
        Me.cboFontSize.TabIndex = 9
        '
        'lstFontFor
        '
        Me.lstFontFor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFontFor.BackColor = System.Drawing.SystemColors.Window
        Me.lstFontFor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstFontFor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstFontFor.FormattingEnabled = True
        Me.lstFontFor.Location = New System.Drawing.Point(17, 36)
        Me.lstFontFor.Name = "lstFontFor"
        Me.lstFontFor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstFontFor.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstFontFor.Size = New System.Drawing.Size(265, 160)
        Me.lstFontFor.TabIndex = 10
        '
        'lblSize
        '
        Me.lblSize.AutoSize = True
        Me.lblSize.BackColor = System.Drawing.Color.Transparent
        Me.lblSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSize.Location = New System.Drawing.Point(14, 246)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSize.Size = New System.Drawing.Size(27, 13)
        Me.lblSize.TabIndex = 11
        Me.lblSize.Text = "Size"
        Me.lblSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFontsfor
        '
        Me.lblFontsfor.AutoSize = True
        Me.lblFontsfor.BackColor = System.Drawing.Color.Transparent
        Me.lblFontsfor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFontsfor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFontsfor.Location = New System.Drawing.Point(14, 20)
        Me.lblFontsfor.Name = "lblFontsfor"
        Me.lblFontsfor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFontsfor.Size = New System.Drawing.Size(22, 13)
        Me.lblFontsfor.TabIndex = 12
        Me.lblFontsfor.Text = "For"
        Me.lblFontsfor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(14, 206)
        Me.lblName.Name = "lblName"
        Me.lblName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblName.Size = New System.Drawing.Size(35, 13)
        Me.lblName.TabIndex = 13
        Me.lblName.Text = "Name"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbMain_PageSetup
        '
        Me.tbMain_PageSetup.Controls.Add(Me.lblPageBorders)
        Me.tbMain_PageSetup.Controls.Add(Me.cboPageBorders)
        Me.tbMain_PageSetup.Controls.Add(Me.lblColumns)
        Me.tbMain_PageSetup.Controls.Add(Me.txtColumns)
        Me.tbMain_PageSetup.Controls.Add(Me.grpPageSizes)
        Me.tbMain_PageSetup.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_PageSetup.Name = "tbMain_PageSetup"
        Me.tbMain_PageSetup.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_PageSetup.TabIndex = 0
        Me.tbMain_PageSetup.Text = "Page_Setup"
        Me.tbMain_PageSetup.UseVisualStyleBackColor = True
        '
        'lblPageBorders
        '
        Me.lblPageBorders.AutoSize = True
        Me.lblPageBorders.Location = New System.Drawing.Point(18, 97)
        Me.lblPageBorders.Name = "lblPageBorders"
        Me.lblPageBorders.Size = New System.Drawing.Size(70, 13)
        Me.lblPageBorders.TabIndex = 0
        Me.lblPageBorders.Text = "Page borders"
        Me.lblPageBorders.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPageBorders
        '
        Me.cboPageBorders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPageBorders.BackColor = System.Drawing.SystemColors.Window
        Me.cboPageBorders.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPageBorders.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPageBorders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPageBorders.FormattingEnabled = True
        Me.cboPageBorders.ItemHeight = 13
        Me.cboPageBorders.Location = New System.Drawing.Point(109, 94)
        Me.cboPageBorders.Name = "cboPageBorders"
        Me.cboPageBorders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPageBorders.Size = New System.Drawing.Size(181, 21)
        Me.cboPageBorders.TabIndex = 1
        '
        'lblColumns
        '
        Me.lblColumns.AutoSize = True
        Me.lblColumns.Location = New System.Drawing.Point(18, 68)
        Me.lblColumns.Name = "lblColumns"
        Me.lblColumns.Size = New System.Drawing.Size(47, 13)
        Me.lblColumns.TabIndex = 2
        Me.lblColumns.Text = "Columns"
        Me.lblColumns.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtColumns
        '
        Me.txtColumns.Location = New System.Drawing.Point(109, 68)
        Me.txtColumns.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtColumns.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtColumns.Name = "txtColumns"
        Me.txtColumns.Size = New System.Drawing.Size(38, 20)
        Me.txtColumns.TabIndex = 3
        Me.txtColumns.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtColumns.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'grpPageSizes
        '
        Me.grpPageSizes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpPageSizes.Controls.Add(Me.lblPageHeight)
        Me.grpPageSizes.Controls.Add(Me.lblPageWidth)
        Me.grpPageSizes.Controls.Add(Me.txtPaperHeight)
        Me.grpPageSizes.Controls.Add(Me.txtPaperWidth)
        Me.grpPageSizes.Controls.Add(Me.cboPaperSizes)
        Me.grpPageSizes.Location = New System.Drawing.Point(5, 5)
        Me.grpPageSizes.Name = "grpPageSizes"
        Me.grpPageSizes.Size = New System.Drawing.Size(296, 51)
        Me.grpPageSizes.TabIndex = 4
        Me.grpPageSizes.TabStop = False
        Me.grpPageSizes.Text = "Paper size:"
        '
        'lblPageHeight
        '
        Me.lblPageHeight.Location = New System.Drawing.Point(13, 69)
        Me.lblPageHeight.Name = "lblPageHeight"
        Me.lblPageHeight.Size = New System.Drawing.Size(47, 18)
        Me.lblPageHeight.TabIndex = 0
        Me.lblPageHeight.Text = "Height"
        Me.lblPageHeight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPageHeight.Visible = False
        '
        'lblPageWidth
        '
        Me.lblPageWidth.AutoSize = True
        Me.lblPageWidth.Location = New System.Drawing.Point(13, 54)
        Me.lblPageWidth.Name = "lblPageWidth"
        Me.lblPageWidth.Size = New System.Drawing.Size(35, 13)
        Me.lblPageWidth.TabIndex = 1
        Me.lblPageWidth.Text = "Width"
        Me.lblPageWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPageWidth.Visible = False
        '
        'txtPaperHeight
        '
        Me.txtPaperHeight.Location = New System.Drawing.Point(104, 80)
        Me.txtPaperHeight.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtPaperHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtPaperHeight.Name = "txtPaperHeight"
        Me.txtPaperHeight.Size = New System.Drawing.Size(55, 20)
        Me.txtPaperHeight.TabIndex = 2
        Me.txtPaperHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPaperHeight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtPaperHeight.Visible = False
        '
        'txtPaperWidth
        '
        Me.txtPaperWidth.Location = New System.Drawing.Point(104, 54)
        Me.txtPaperWidth.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtPaperWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtPaperWidth.Name = "txtPaperWidth"
        Me.txtPaperWidth.Size = New System.Drawing.Size(55, 20)
        Me.txtPaperWidth.TabIndex = 3
        Me.txtPaperWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPaperWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtPaperWidth.Visible = False
        '
        'cboPaperSizes
        '
        Me.cboPaperSizes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPaperSizes.BackColor = System.Drawing.SystemColors.Window
        Me.cboPaperSizes.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPaperSizes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaperSizes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPaperSizes.FormattingEnabled = True
        Me.cboPaperSizes.ItemHeight = 13
        Me.cboPaperSizes.Location = New System.Drawing.Point(14, 19)
        Me.cboPaperSizes.Name = "cboPaperSizes"
        Me.cboPaperSizes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPaperSizes.Size = New System.Drawing.Size(271, 21)
        Me.cboPaperSizes.TabIndex = 4
        '
        'tbMain_Margins
        '
        Me.tbMain_Margins.Controls.Add(Me.grpMargins)
        Me.tbMain_Margins.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_Margins.Name = "tbMain_Margins"
        Me.tbMain_Margins.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_Margins.TabIndex = 1
        Me.tbMain_Margins.Text = "Margins"
        Me.tbMain_Margins.UseVisualStyleBackColor = True
        '
        'grpMargins
        '
        Me.grpMargins.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpMargins.Controls.Add(Me.lblMeasureIn)
        Me.grpMargins.Controls.Add(Me.cboMeasuringSystem)
        Me.grpMargins.Controls.Add(Me.txtTopMargin)
        Me.grpMargins.Controls.Add(Me.lblRightMargin)
        Me.grpMargins.Controls.Add(Me.lblTopMargin)
        Me.grpMargins.Controls.Add(Me.txtRightMargin)
        Me.grpMargins.Controls.Add(Me.txtLeftMargin)
        Me.grpMargins.Controls.Add(Me.txtBottomMargin)
        Me.grpMargins.Controls.Add(Me.lblLeftMargin)
        Me.grpMargins.Controls.Add(Me.lblBottomMargin)
        Me.grpMargins.Location = New System.Drawing.Point(5, 3)
        Me.grpMargins.Name = "grpMargins"
        Me.grpMargins.Size = New System.Drawing.Size(296, 161)
        Me.grpMargins.TabIndex = 0
        Me.grpMargins.TabStop = False
        Me.grpMargins.Text = "Margins"
        '
        'lblMeasureIn
        '
        Me.lblMeasureIn.AutoSize = True
        Me.lblMeasureIn.Location = New System.Drawing.Point(14, 20)
        Me.lblMeasureIn.Name = "lblMeasureIn"
        Me.lblMeasureIn.Size = New System.Drawing.Size(59, 13)
        Me.lblMeasureIn.TabIndex = 0
        Me.lblMeasureIn.Text = "Measure in"
        '
        'cboMeasuringSystem
        '
        Me.cboMeasuringSystem.FormattingEnabled = True
        Me.cboMeasuringSystem.Location = New System.Drawing.Point(83, 17)
        Me.cboMeasuringSystem.Name = "cboMeasuringSystem"
        Me.cboMeasuringSystem.Size = New System.Drawing.Size(202, 21)
        Me.cboMeasuringSystem.TabIndex = 1
        '
        'txtTopMargin
        '
        Me.txtTopMargin.DecimalPlaces = 2
        Me.txtTopMargin.Location = New System.Drawing.Point(83, 44)
        Me.txtTopMargin.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtTopMargin.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtTopMargin.Name = "txtTopMargin"
        Me.txtTopMargin.Size = New System.Drawing.Size(57, 20)
        Me.txtTopMargin.TabIndex = 2
        Me.txtTopMargin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTopMargin.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblRightMargin
        '
        Me.lblRightMargin.AutoSize = True
        Me.lblRightMargin.Location = New System.Drawing.Point(14, 122)
        Me.lblRightMargin.Name = "lblRightMargin"
        Me.lblRightMargin.Size = New System.Drawing.Size(32, 13)
        Me.lblRightMargin.TabIndex = 3
        Me.lblRightMargin.Text = "Right"
        '
        'lblTopMargin
        '
        Me.lblTopMargin.AutoSize = True
        Me.lblTopMargin.Location = New System.Drawing.Point(14, 44)
        Me.lblTopMargin.Name = "lblTopMargin"
        Me.lblTopMargin.Size = New System.Drawing.Size(26, 13)
        Me.lblTopMargin.TabIndex = 4
        Me.lblTopMargin.Text = "Top"
        '
        'txtRightMargin
        '
        Me.txtRightMargin.DecimalPlaces = 2
        Me.txtRightMargin.Location = New System.Drawing.Point(83, 122)
        Me.txtRightMargin.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtRightMargin.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtRightMargin.Name = "txtRightMargin"
        Me.txtRightMargin.Size = New System.Drawing.Size(57, 20)
        Me.txtRightMargin.TabIndex = 4
        Me.txtRightMargin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtRightMargin.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtLeftMargin
        '
        Me.txtLeftMargin.DecimalPlaces = 2
        Me.txtLeftMargin.Location = New System.Drawing.Point(83, 70)
        Me.txtLeftMargin.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtLeftMargin.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtLeftMargin.Name = "txtLeftMargin"
        Me.txtLeftMargin.Size = New System.Drawing.Size(57, 20)
        Me.txtLeftMargin.TabIndex = 2
        Me.txtLeftMargin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtLeftMargin.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtBottomMargin
        '
        Me.txtBottomMargin.DecimalPlaces = 2
        Me.txtBottomMargin.Location = New System.Drawing.Point(83, 96)
        Me.txtBottomMargin.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.txtBottomMargin.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtBottomMargin.Name = "txtBottomMargin"
        Me.txtBottomMargin.Size = New System.Drawing.Size(57, 20)
        Me.txtBottomMargin.TabIndex = 3
        Me.txtBottomMargin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBottomMargin.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblLeftMargin
        '
        Me.lblLeftMargin.AutoSize = True
        Me.lblLeftMargin.Location = New System.Drawing.Point(14, 70)
        Me.lblLeftMargin.Name = "lblLeftMargin"
        Me.lblLeftMargin.Size = New System.Drawing.Size(25, 13)
        Me.lblLeftMargin.TabIndex = 8
        Me.lblLeftMargin.Text = "Left"
        '
        'lblBottomMargin
        '
        Me.lblBottomMargin.AutoSize = True
        Me.lblBottomMargin.Location = New System.Drawing.Point(14, 96)
        Me.lblBottomMargin.Name = "lblBottomMargin"
        Me.lblBottomMargin.Size = New System.Drawing.Size(38, 13)
        Me.lblBottomMargin.TabIndex = 9
        Me.lblBottomMargin.Text = "Botton"
        '
        'tbMain_Orientation
        '
        Me.tbMain_Orientation.Controls.Add(Me.grpPageOrientation)
        Me.tbMain_Orientation.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_Orientation.Name = "tbMain_Orientation"
        Me.tbMain_Orientation.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_Orientation.TabIndex = 2
        Me.tbMain_Orientation.Text = "Orientation"
        Me.tbMain_Orientation.UseVisualStyleBackColor = True
        '
        'grpPageOrientation
        '
        Me.grpPageOrientation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpPageOrientation.Controls.Add(Me.imgPortraitOrientation)
        Me.grpPageOrientation.Controls.Add(Me.optPortraitOrientation)
        Me.grpPageOrientation.Controls.Add(Me.optLandscapeOrientation)
        Me.grpPageOrientation.Controls.Add(Me.imgLandscapeOrientation)
        Me.grpPageOrientation.Location = New System.Drawing.Point(5, 5)
        Me.grpPageOrientation.Name = "grpPageOrientation"
        Me.grpPageOrientation.Size = New System.Drawing.Size(296, 71)
        Me.grpPageOrientation.TabIndex = 0
        Me.grpPageOrientation.TabStop = False
        Me.grpPageOrientation.Text = "Page Orientation:"
        '
        'imgPortraitOrientation
        '
        Me.imgPortraitOrientation.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgPortraitOrientation.Image = CType(resources.GetObject("imgPortraitOrientation.Image"), System.Drawing.Image)
        Me.imgPortraitOrientation.Location = New System.Drawing.Point(155, 19)
        Me.imgPortraitOrientation.Name = "imgPortraitOrientation"
        Me.imgPortraitOrientation.Size = New System.Drawing.Size(32, 36)
        Me.imgPortraitOrientation.TabIndex = 191
        Me.imgPortraitOrientation.TabStop = False
        '
        'optPortraitOrientation
        '
        Me.optPortraitOrientation.AutoSize = True
        Me.optPortraitOrientation.Location = New System.Drawing.Point(14, 19)
        Me.optPortraitOrientation.Name = "optPortraitOrientation"
        Me.optPortraitOrientation.Size = New System.Drawing.Size(58, 17)
        Me.optPortraitOrientation.TabIndex = 0
        Me.optPortraitOrientation.Text = "Portrait"
        '
        'optLandscapeOrientation
        '
        Me.optLandscapeOrientation.AutoSize = True
        Me.optLandscapeOrientation.Location = New System.Drawing.Point(14, 42)
        Me.optLandscapeOrientation.Name = "optLandscapeOrientation"
        Me.optLandscapeOrientation.Size = New System.Drawing.Size(78, 17)
        Me.optLandscapeOrientation.TabIndex = 1
        Me.optLandscapeOrientation.Text = "Landscape"
        '
        'imgLandscapeOrientation
        '
        Me.imgLandscapeOrientation.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgLandscapeOrientation.Image = CType(resources.GetObject("imgLandscapeOrientation.Image"), System.Drawing.Image)
        Me.imgLandscapeOrientation.Location = New System.Drawing.Point(155, 23)
        Me.imgLandscapeOrientation.Name = "imgLandscapeOrientation"
        Me.imgLandscapeOrientation.Size = New System.Drawing.Size(32, 32)
        Me.imgLandscapeOrientation.TabIndex = 133
        Me.imgLandscapeOrientation.TabStop = False
        Me.imgLandscapeOrientation.Visible = False
        '
        'tbMain_Advanced
        '
        Me.tbMain_Advanced.Controls.Add(Me.lblPercent)
        Me.tbMain_Advanced.Controls.Add(Me.lblPaperSource)
        Me.tbMain_Advanced.Controls.Add(Me.cboPaperSources)
        Me.tbMain_Advanced.Controls.Add(Me.lblScaleOutput)
        Me.tbMain_Advanced.Controls.Add(Me.grpLineSpacing)
        Me.tbMain_Advanced.Controls.Add(Me.txtScaleOutput)
        Me.tbMain_Advanced.Controls.Add(Me.grpDuplex)
        Me.tbMain_Advanced.Controls.Add(Me.grpPrintQuality)
        Me.tbMain_Advanced.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_Advanced.Name = "tbMain_Advanced"
        Me.tbMain_Advanced.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_Advanced.TabIndex = 3
        Me.tbMain_Advanced.Text = "Advanced"
        Me.tbMain_Advanced.UseVisualStyleBackColor = True
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(177, 7)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(181, 14)
        Me.lblPercent.TabIndex = 0
        '
        'lblPaperSource
        '
        Me.lblPaperSource.Location = New System.Drawing.Point(32, 34)
        Me.lblPaperSource.Name = "lblPaperSource"
        Me.lblPaperSource.Size = New System.Drawing.Size(73, 18)
        Me.lblPaperSource.TabIndex = 1
        Me.lblPaperSource.Text = "Paper source"
        Me.lblPaperSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPaperSources
        '
        Me.cboPaperSources.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPaperSources.BackColor = System.Drawing.SystemColors.Window
        Me.cboPaperSources.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPaperSources.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaperSources.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPaperSources.FormattingEnabled = True
        Me.cboPaperSources.ItemHeight = 13
        Me.cboPaperSources.Location = New System.Drawing.Point(128, 31)
        Me.cboPaperSources.Name = "cboPaperSources"
        Me.cboPaperSources.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPaperSources.Size = New System.Drawing.Size(173, 21)
        Me.cboPaperSources.TabIndex = 2
        '
        'lblScaleOutput
        '
        Me.lblScaleOutput.AutoSize = True
        Me.lblScaleOutput.Location = New System.Drawing.Point(32, 7)
        Me.lblScaleOutput.Name = "lblScaleOutput"
        Me.lblScaleOutput.Size = New System.Drawing.Size(67, 13)
        Me.lblScaleOutput.TabIndex = 3
        Me.lblScaleOutput.Text = "Scale output"
        '
        'grpLineSpacing
        '
        Me.grpLineSpacing.Controls.Add(Me.optLineSpacingPoint5)
        Me.grpLineSpacing.Controls.Add(Me.optLineSpacingDouble)
        Me.grpLineSpacing.Controls.Add(Me.optLineSpacing1Point5)
        Me.grpLineSpacing.Controls.Add(Me.optLineSpacingSingle)
        Me.grpLineSpacing.Location = New System.Drawing.Point(21, 69)
        Me.grpLineSpacing.Name = "grpLineSpacing"
        Me.grpLineSpacing.Size = New System.Drawing.Size(168, 110)
        Me.grpLineSpacing.TabIndex = 4
        Me.grpLineSpacing.TabStop = False
        Me.grpLineSpacing.Text = "Line Spacing:"
        '
        'optLineSpacingPoint5
        '
        Me.optLineSpacingPoint5.AutoSize = True
        Me.optLineSpacingPoint5.BackColor = System.Drawing.Color.Transparent
        Me.optLineSpacingPoint5.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLineSpacingPoint5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLineSpacingPoint5.Location = New System.Drawing.Point(16, 19)
        Me.optLineSpacingPoint5.Name = "optLineSpacingPoint5"
        Me.optLineSpacingPoint5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLineSpacingPoint5.Size = New System.Drawing.Size(56, 17)
        Me.optLineSpacingPoint5.TabIndex = 0
        Me.optLineSpacingPoint5.Text = ".5 line "
        Me.optLineSpacingPoint5.UseVisualStyleBackColor = False
        '
        'optLineSpacingDouble
        '
        Me.optLineSpacingDouble.AutoSize = True
        Me.optLineSpacingDouble.BackColor = System.Drawing.Color.Transparent
        Me.optLineSpacingDouble.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLineSpacingDouble.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLineSpacingDouble.Location = New System.Drawing.Point(16, 82)
        Me.optLineSpacingDouble.Name = "optLineSpacingDouble"
        Me.optLineSpacingDouble.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLineSpacingDouble.Size = New System.Drawing.Size(78, 17)
        Me.optLineSpacingDouble.TabIndex = 1
        Me.optLineSpacingDouble.Text = "Double line"
        Me.optLineSpacingDouble.UseVisualStyleBackColor = False
        '
        'optLineSpacing1Point5
        '
        Me.optLineSpacing1Point5.AutoSize = True
        Me.optLineSpacing1Point5.BackColor = System.Drawing.Color.Transparent
        Me.optLineSpacing1Point5.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLineSpacing1Point5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLineSpacing1Point5.Location = New System.Drawing.Point(16, 61)
        Me.optLineSpacing1Point5.Name = "optLineSpacing1Point5"
        Me.optLineSpacing1Point5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLineSpacing1Point5.Size = New System.Drawing.Size(59, 17)
        Me.optLineSpacing1Point5.TabIndex = 2
        Me.optLineSpacing1Point5.Text = "1.5 line"
        Me.optLineSpacing1Point5.UseVisualStyleBackColor = False
        '
        'optLineSpacingSingle
        '
        Me.optLineSpacingSingle.AutoSize = True
        Me.optLineSpacingSingle.BackColor = System.Drawing.Color.Transparent
        Me.optLineSpacingSingle.Checked = True
        Me.optLineSpacingSingle.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLineSpacingSingle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLineSpacingSingle.Location = New System.Drawing.Point(16, 40)
        Me.optLineSpacingSingle.Name = "optLineSpacingSingle"
        Me.optLineSpacingSingle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLineSpacingSingle.Size = New System.Drawing.Size(73, 17)
        Me.optLineSpacingSingle.TabIndex = 3
        Me.optLineSpacingSingle.TabStop = True
        Me.optLineSpacingSingle.Text = "Single line"
        Me.optLineSpacingSingle.UseVisualStyleBackColor = False
        '
        'txtScaleOutput
        '
        Me.txtScaleOutput.Location = New System.Drawing.Point(128, 5)
        Me.txtScaleOutput.Minimum = New Decimal(New Integer() {25, 0, 0, 0})
        Me.txtScaleOutput.Name = "txtScaleOutput"
        Me.txtScaleOutput.Size = New System.Drawing.Size(43, 20)
        Me.txtScaleOutput.TabIndex = 5
        Me.txtScaleOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtScaleOutput.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'grpDuplex
        '
        Me.grpDuplex.Controls.Add(Me.optDuplexVertical)
        Me.grpDuplex.Controls.Add(Me.optDuplexHorizontal)
        Me.grpDuplex.Controls.Add(Me.optDuplexSimplex)
        Me.grpDuplex.Location = New System.Drawing.Point(21, 185)
        Me.grpDuplex.Name = "grpDuplex"
        Me.grpDuplex.Size = New System.Drawing.Size(168, 93)
        Me.grpDuplex.TabIndex = 6
        Me.grpDuplex.TabStop = False
        Me.grpDuplex.Text = "Duplex"
        '
        'optDuplexVertical
        '
        Me.optDuplexVertical.AutoSize = True
        Me.optDuplexVertical.Location = New System.Drawing.Point(14, 42)
        Me.optDuplexVertical.Name = "optDuplexVertical"
        Me.optDuplexVertical.Size = New System.Drawing.Size(60, 17)
        Me.optDuplexVertical.TabIndex = 0
        Me.optDuplexVertical.Text = "Vertical"
        '
        'optDuplexHorizontal
        '
        Me.optDuplexHorizontal.AutoSize = True
        Me.optDuplexHorizontal.Location = New System.Drawing.Point(14, 66)
        Me.optDuplexHorizontal.Name = "optDuplexHorizontal"
        Me.optDuplexHorizontal.Size = New System.Drawing.Size(72, 17)
        Me.optDuplexHorizontal.TabIndex = 1
        Me.optDuplexHorizontal.Text = "Horizantal"
        '
        'optDuplexSimplex
        '
        Me.optDuplexSimplex.AutoSize = True
        Me.optDuplexSimplex.Location = New System.Drawing.Point(14, 19)
        Me.optDuplexSimplex.Name = "optDuplexSimplex"
        Me.optDuplexSimplex.Size = New System.Drawing.Size(61, 17)
        Me.optDuplexSimplex.TabIndex = 2
        Me.optDuplexSimplex.Text = "Simplex"
        '
        'grpPrintQuality
        '
        Me.grpPrintQuality.Controls.Add(Me.optPrintQualityHigh)
        Me.grpPrintQuality.Controls.Add(Me.optPrintQualityMedium)
        Me.grpPrintQuality.Controls.Add(Me.optPrintQualityLow)
        Me.grpPrintQuality.Controls.Add(Me.optPrintQualityDraft)
        Me.grpPrintQuality.Location = New System.Drawing.Point(23, 284)
        Me.grpPrintQuality.Name = "grpPrintQuality"
        Me.grpPrintQuality.Size = New System.Drawing.Size(168, 112)
        Me.grpPrintQuality.TabIndex = 7
        Me.grpPrintQuality.TabStop = False
        Me.grpPrintQuality.Text = "Print Quality:"
        '
        'optPrintQualityHigh
        '
        Me.optPrintQualityHigh.AutoSize = True
        Me.optPrintQualityHigh.Location = New System.Drawing.Point(15, 82)
        Me.optPrintQualityHigh.Name = "optPrintQualityHigh"
        Me.optPrintQualityHigh.Size = New System.Drawing.Size(47, 17)
        Me.optPrintQualityHigh.TabIndex = 0
        Me.optPrintQualityHigh.Text = "High"
        '
        'optPrintQualityMedium
        '
        Me.optPrintQualityMedium.AutoSize = True
        Me.optPrintQualityMedium.Location = New System.Drawing.Point(15, 61)
        Me.optPrintQualityMedium.Name = "optPrintQualityMedium"
        Me.optPrintQualityMedium.Size = New System.Drawing.Size(62, 17)
        Me.optPrintQualityMedium.TabIndex = 1
        Me.optPrintQualityMedium.Text = "Medium"
        '
        'optPrintQualityLow
        '
        Me.optPrintQualityLow.AutoSize = True
        Me.optPrintQualityLow.Location = New System.Drawing.Point(15, 40)
        Me.optPrintQualityLow.Name = "optPrintQualityLow"
        Me.optPrintQualityLow.Size = New System.Drawing.Size(45, 17)
        Me.optPrintQualityLow.TabIndex = 2
        Me.optPrintQualityLow.Text = "Low"
        '
        'optPrintQualityDraft
        '
        Me.optPrintQualityDraft.AutoSize = True
        Me.optPrintQualityDraft.Location = New System.Drawing.Point(15, 19)
        Me.optPrintQualityDraft.Name = "optPrintQualityDraft"
        Me.optPrintQualityDraft.Size = New System.Drawing.Size(48, 17)
        Me.optPrintQualityDraft.TabIndex = 3
        Me.optPrintQualityDraft.Text = "Draft"
        '
        'tbMain_HeaderFooter
        '
        Me.tbMain_HeaderFooter.Controls.Add(Me.fraFooter)
        Me.tbMain_HeaderFooter.Controls.Add(Me.fraHeader)
        Me.tbMain_HeaderFooter.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_HeaderFooter.Name = "tbMain_HeaderFooter"
        Me.tbMain_HeaderFooter.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_HeaderFooter.TabIndex = 4
        Me.tbMain_HeaderFooter.Text = "Header Footer"
        Me.tbMain_HeaderFooter.UseVisualStyleBackColor = True
        '
        'fraFooter
        '
        Me.fraFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFooter.BackColor = System.Drawing.Color.Transparent
        Me.fraFooter.Controls.Add(Me.cmbFooterCentre)
        Me.fraFooter.Controls.Add(Me.cmbFooterLeft)
        Me.fraFooter.Controls.Add(Me.cmbFooterRight)
        Me.fraFooter.Controls.Add(Me.lblCenterFooter)
        Me.fraFooter.Controls.Add(Me.lblLeftFooter)
        Me.fraFooter.Controls.Add(Me.lblRightFotter)
        Me.fraFooter.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.fraFooter.Location = New System.Drawing.Point(5, 110)
        Me.fraFooter.Name = "fraFooter"
        Me.fraFooter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFooter.Size = New System.Drawing.Size(296, 98)
        Me.fraFooter.TabIndex = 0
        Me.fraFooter.TabStop = False
        Me.fraFooter.Text = "Page Footer:"
        '
        'cmbFooterCentre
        '
        Me.cmbFooterCentre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFooterCentre.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFooterCentre.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFooterCentre.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFooterCentre.FormattingEnabled = True
        Me.cmbFooterCentre.Location = New System.Drawing.Point(63, 44)
        Me.cmbFooterCentre.Name = "cmbFooterCentre"
        Me.cmbFooterCentre.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFooterCentre.Size = New System.Drawing.Size(222, 21)
        Me.cmbFooterCentre.Sorted = True
        Me.cmbFooterCentre.TabIndex = 0
        Me.cmbFooterCentre.Text = "cmbFooterCentre"
        '
        'cmbFooterLeft
        '
        Me.cmbFooterLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFooterLeft.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFooterLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFooterLeft.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFooterLeft.FormattingEnabled = True
        Me.cmbFooterLeft.Location = New System.Drawing.Point(63, 20)
        Me.cmbFooterLeft.Name = "cmbFooterLeft"
        Me.cmbFooterLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFooterLeft.Size = New System.Drawing.Size(222, 21)
        Me.cmbFooterLeft.Sorted = True
        Me.cmbFooterLeft.TabIndex = 1
        Me.cmbFooterLeft.Text = "cmbFooterLeft"
        '
        'cmbFooterRight
        '
        Me.cmbFooterRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFooterRight.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFooterRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFooterRight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFooterRight.FormattingEnabled = True
        Me.cmbFooterRight.Location = New System.Drawing.Point(63, 68)
        Me.cmbFooterRight.Name = "cmbFooterRight"
        Me.cmbFooterRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFooterRight.Size = New System.Drawing.Size(222, 21)
        Me.cmbFooterRight.Sorted = True
        Me.cmbFooterRight.TabIndex = 2
        Me.cmbFooterRight.Text = "cmbFooterRight"
        '
        'lblCenterFooter
        '
        Me.lblCenterFooter.AutoSize = True
        Me.lblCenterFooter.BackColor = System.Drawing.Color.Transparent
        Me.lblCenterFooter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCenterFooter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCenterFooter.Location = New System.Drawing.Point(14, 47)
        Me.lblCenterFooter.Name = "lblCenterFooter"
        Me.lblCenterFooter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCenterFooter.Size = New System.Drawing.Size(38, 13)
        Me.lblCenterFooter.TabIndex = 3
        Me.lblCenterFooter.Text = "Center"
        Me.lblCenterFooter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLeftFooter
        '
        Me.lblLeftFooter.AutoSize = True
        Me.lblLeftFooter.BackColor = System.Drawing.Color.Transparent
        Me.lblLeftFooter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLeftFooter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLeftFooter.Location = New System.Drawing.Point(14, 24)
        Me.lblLeftFooter.Name = "lblLeftFooter"
        Me.lblLeftFooter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLeftFooter.Size = New System.Drawing.Size(25, 13)
        Me.lblLeftFooter.TabIndex = 4
        Me.lblLeftFooter.Text = "Left"
        Me.lblLeftFooter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRightFotter
        '
        Me.lblRightFotter.AutoSize = True
        Me.lblRightFotter.BackColor = System.Drawing.Color.Transparent
        Me.lblRightFotter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRightFotter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRightFotter.Location = New System.Drawing.Point(14, 71)
        Me.lblRightFotter.Name = "lblRightFotter"
        Me.lblRightFotter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRightFotter.Size = New System.Drawing.Size(32, 13)
        Me.lblRightFotter.TabIndex = 5
        Me.lblRightFotter.Text = "Right"
        Me.lblRightFotter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraHeader
        '
        Me.fraHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraHeader.BackColor = System.Drawing.Color.Transparent
        Me.fraHeader.Controls.Add(Me.cmbHeaderCentre)
        Me.fraHeader.Controls.Add(Me.cmbHeaderRight)
        Me.fraHeader.Controls.Add(Me.cmbHeaderLeft)
        Me.fraHeader.Controls.Add(Me.lblRightHeader)
        Me.fraHeader.Controls.Add(Me.lblCenterHeader)
        Me.fraHeader.Controls.Add(Me.lblLeftHeader)
        Me.fraHeader.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.fraHeader.Location = New System.Drawing.Point(5, 5)
        Me.fraHeader.Name = "fraHeader"
        Me.fraHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraHeader.Size = New System.Drawing.Size(296, 99)
        Me.fraHeader.TabIndex = 1
        Me.fraHeader.TabStop = False
        Me.fraHeader.Text = "Page Header:"
        '
        'cmbHeaderCentre
        '
        Me.cmbHeaderCentre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbHeaderCentre.BackColor = System.Drawing.SystemColors.Window
        Me.cmbHeaderCentre.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbHeaderCentre.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbHeaderCentre.FormattingEnabled = True
        Me.cmbHeaderCentre.Location = New System.Drawing.Point(63, 44)
        Me.cmbHeaderCentre.Name = "cmbHeaderCentre"
        Me.cmbHeaderCentre.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbHeaderCentre.Size = New System.Drawing.Size(222, 21)
        Me.cmbHeaderCentre.TabIndex = 0
        Me.cmbHeaderCentre.Text = "cmbHeaderCentre"
        '
        'cmbHeaderRight
        '
        Me.cmbHeaderRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbHeaderRight.BackColor = System.Drawing.SystemColors.Window
        Me.cmbHeaderRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbHeaderRight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbHeaderRight.FormattingEnabled = True
        Me.cmbHeaderRight.Location = New System.Drawing.Point(63, 68)
        Me.cmbHeaderRight.Name = "cmbHeaderRight"
        Me.cmbHeaderRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbHeaderRight.Size = New System.Drawing.Size(222, 21)
        Me.cmbHeaderRight.Sorted = True
        Me.cmbHeaderRight.TabIndex = 1
        Me.cmbHeaderRight.Text = "cmbHeaderRight"
        '
        'cmbHeaderLeft
        '
        Me.cmbHeaderLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbHeaderLeft.BackColor = System.Drawing.SystemColors.Window
        Me.cmbHeaderLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbHeaderLeft.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbHeaderLeft.FormattingEnabled = True
        Me.cmbHeaderLeft.Location = New System.Drawing.Point(63, 20)
        Me.cmbHeaderLeft.Name = "cmbHeaderLeft"
        Me.cmbHeaderLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbHeaderLeft.Size = New System.Drawing.Size(222, 21)
        Me.cmbHeaderLeft.Sorted = True
        Me.cmbHeaderLeft.TabIndex = 2
        '
        'lblRightHeader
        '
        Me.lblRightHeader.AutoSize = True
        Me.lblRightHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblRightHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRightHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRightHeader.Location = New System.Drawing.Point(14, 70)
        Me.lblRightHeader.Name = "lblRightHeader"
        Me.lblRightHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRightHeader.Size = New System.Drawing.Size(32, 13)
        Me.lblRightHeader.TabIndex = 3
        Me.lblRightHeader.Text = "Right"
        Me.lblRightHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCenterHeader
        '
        Me.lblCenterHeader.AutoSize = True
        Me.lblCenterHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblCenterHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCenterHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCenterHeader.Location = New System.Drawing.Point(14, 46)
        Me.lblCenterHeader.Name = "lblCenterHeader"
        Me.lblCenterHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCenterHeader.Size = New System.Drawing.Size(38, 13)
        Me.lblCenterHeader.TabIndex = 4
        Me.lblCenterHeader.Text = "Center"
        Me.lblCenterHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLeftHeader
        '
        Me.lblLeftHeader.AutoSize = True
        Me.lblLeftHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblLeftHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLeftHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLeftHeader.Location = New System.Drawing.Point(14, 24)
        Me.lblLeftHeader.Name = "lblLeftHeader"
        Me.lblLeftHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLeftHeader.Size = New System.Drawing.Size(25, 13)
        Me.lblLeftHeader.TabIndex = 5
        Me.lblLeftHeader.Text = "Left"
        Me.lblLeftHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbMain_General
        '
        Me.tbMain_General.Controls.Add(Me.CheckBox1)
        Me.tbMain_General.Controls.Add(Me.grpGeneral)
        Me.tbMain_General.Controls.Add(Me.grpWatermarks)
        Me.tbMain_General.Controls.Add(Me.grpCoversheet)
        Me.tbMain_General.Controls.Add(Me.chkOutputTOC)
        Me.tbMain_General.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_General.Name = "tbMain_General"
        Me.tbMain_General.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_General.TabIndex = 6
        Me.tbMain_General.Text = "General"
        Me.tbMain_General.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(18, 234)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(87, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "Output Index"
        Me.CheckBox1.Visible = False
        '
        'grpGeneral
        '
        Me.grpGeneral.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpGeneral.Controls.Add(Me.txtLineNumberStep)
        Me.grpGeneral.Controls.Add(Me.lblLineInterval)
        Me.grpGeneral.Controls.Add(Me.chkPrintLineNumbers)
        Me.grpGeneral.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.grpGeneral.Location = New System.Drawing.Point(5, 121)
        Me.grpGeneral.Name = "grpGeneral"
        Me.grpGeneral.Size = New System.Drawing.Size(296, 71)
        Me.grpGeneral.TabIndex = 1
        Me.grpGeneral.TabStop = False
        Me.grpGeneral.Text = "Line Numbers:"
        '
        'txtLineNumberStep
        '
        Me.txtLineNumberStep.DecimalPlaces = 0
        Me.txtLineNumberStep.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.txtLineNumberStep.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtLineNumberStep.Location = New System.Drawing.Point(140, 41)
        Me.txtLineNumberStep.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.txtLineNumberStep.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtLineNumberStep.Name = "txtLineNumberStep"
        Me.txtLineNumberStep.Size = New System.Drawing.Size(60, 24)
        Me.txtLineNumberStep.TabIndex = 0
        Me.txtLineNumberStep.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblLineInterval
        '
        Me.lblLineInterval.AutoSize = True
        Me.lblLineInterval.Location = New System.Drawing.Point(33, 44)
        Me.lblLineInterval.Name = "lblLineInterval"
        Me.lblLineInterval.Size = New System.Drawing.Size(105, 13)
        Me.lblLineInterval.TabIndex = 1
        Me.lblLineInterval.Text = "Line number  interval"
        '
        'chkPrintLineNumbers
        '
        Me.chkPrintLineNumbers.BackColor = System.Drawing.Color.Transparent
        Me.chkPrintLineNumbers.Checked = True
        Me.chkPrintLineNumbers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPrintLineNumbers.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPrintLineNumbers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPrintLineNumbers.Location = New System.Drawing.Point(14, 23)
        Me.chkPrintLineNumbers.Name = "chkPrintLineNumbers"
        Me.chkPrintLineNumbers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPrintLineNumbers.Size = New System.Drawing.Size(212, 17)
        Me.chkPrintLineNumbers.TabIndex = 2
        Me.chkPrintLineNumbers.Text = "Output line numbers"
        Me.chkPrintLineNumbers.UseVisualStyleBackColor = False
        '
        'grpWatermarks
        '
        Me.grpWatermarks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpWatermarks.Controls.Add(Me.txtWatermarkBitmapFile)
        Me.grpWatermarks.Controls.Add(Me.cmdWatermarkBitmapFile)
        Me.grpWatermarks.Location = New System.Drawing.Point(5, 62)
        Me.grpWatermarks.Name = "grpWatermarks"
        Me.grpWatermarks.Size = New System.Drawing.Size(296, 53)
        Me.grpWatermarks.TabIndex = 2
        Me.grpWatermarks.TabStop = False
        Me.grpWatermarks.Text = "Watermark Filename:"
        '
        'txtWatermarkBitmapFile
        '
        Me.txtWatermarkBitmapFile.AcceptsReturn = True
        Me.txtWatermarkBitmapFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWatermarkBitmapFile.BackColor = System.Drawing.SystemColors.Window
        Me.txtWatermarkBitmapFile.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWatermarkBitmapFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWatermarkBitmapFile.Location = New System.Drawing.Point(13, 19)
        Me.txtWatermarkBitmapFile.MaxLength = 0
        Me.txtWatermarkBitmapFile.Name = "txtWatermarkBitmapFile"
        Me.txtWatermarkBitmapFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWatermarkBitmapFile.Size = New System.Drawing.Size(247, 20)
        Me.txtWatermarkBitmapFile.TabIndex = 0
        '
        'cmdWatermarkBitmapFile
        '
        Me.cmdWatermarkBitmapFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdWatermarkBitmapFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdWatermarkBitmapFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdWatermarkBitmapFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdWatermarkBitmapFile.Location = New System.Drawing.Point(266, 19)
        Me.cmdWatermarkBitmapFile.Name = "cmdWatermarkBitmapFile"
        Me.cmdWatermarkBitmapFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdWatermarkBitmapFile.Size = New System.Drawing.Size(24, 21)
        Me.cmdWatermarkBitmapFile.TabIndex = 1
        Me.cmdWatermarkBitmapFile.Text = "..."
        Me.cmdWatermarkBitmapFile.UseVisualStyleBackColor = False
        '
        'grpCoversheet
        '
        Me.grpCoversheet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCoversheet.Controls.Add(Me.cmdCoversheetFileName)
        Me.grpCoversheet.Controls.Add(Me.txtCoversheetFileName)
        Me.grpCoversheet.Location = New System.Drawing.Point(5, 5)
        Me.grpCoversheet.Name = "grpCoversheet"
        Me.grpCoversheet.Size = New System.Drawing.Size(296, 51)
        Me.grpCoversheet.TabIndex = 3
        Me.grpCoversheet.TabStop = False
        Me.grpCoversheet.Text = "Coversheet Filename:"
        '
        'cmdCoversheetFileName
        '
        Me.cmdCoversheetFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCoversheetFileName.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCoversheetFileName.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCoversheetFileName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCoversheetFileName.Location = New System.Drawing.Point(266, 19)
        Me.cmdCoversheetFileName.Name = "cmdCoversheetFileName"
        Me.cmdCoversheetFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCoversheetFileName.Size = New System.Drawing.Size(24, 21)
        Me.cmdCoversheetFileName.TabIndex = 0
        Me.cmdCoversheetFileName.Text = "..."
        Me.cmdCoversheetFileName.UseVisualStyleBackColor = False
        '
        'txtCoversheetFileName
        '
        Me.txtCoversheetFileName.AcceptsReturn = True
        Me.txtCoversheetFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCoversheetFileName.BackColor = System.Drawing.SystemColors.Window
        Me.txtCoversheetFileName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCoversheetFileName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCoversheetFileName.Location = New System.Drawing.Point(14, 19)
        Me.txtCoversheetFileName.MaxLength = 0
        Me.txtCoversheetFileName.Name = "txtCoversheetFileName"
        Me.txtCoversheetFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCoversheetFileName.Size = New System.Drawing.Size(246, 20)
        Me.txtCoversheetFileName.TabIndex = 1
        '
        'chkOutputTOC
        '
        Me.chkOutputTOC.AutoSize = True
        Me.chkOutputTOC.Location = New System.Drawing.Point(19, 211)
        Me.chkOutputTOC.Name = "chkOutputTOC"
        Me.chkOutputTOC.Size = New System.Drawing.Size(145, 17)
        Me.chkOutputTOC.TabIndex = 4
        Me.chkOutputTOC.Text = "Output Table of Contents"
        '
        'tbMain_ObjectsOutputOptions
        '
        Me.tbMain_ObjectsOutputOptions.Controls.Add(Me.spltObjectOptions)
        Me.tbMain_ObjectsOutputOptions.Location = New System.Drawing.Point(4, 4)
        Me.tbMain_ObjectsOutputOptions.Name = "tbMain_ObjectsOutputOptions"
        Me.tbMain_ObjectsOutputOptions.Size = New System.Drawing.Size(315, 408)
        Me.tbMain_ObjectsOutputOptions.TabIndex = 7
        Me.tbMain_ObjectsOutputOptions.Text = "ObjectOutputOptions"
        Me.tbMain_ObjectsOutputOptions.UseVisualStyleBackColor = True
        '
        'spltObjectOptions
        '
        Me.spltObjectOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltObjectOptions.Location = New System.Drawing.Point(0, 0)
        Me.spltObjectOptions.Name = "spltObjectOptions"
        Me.spltObjectOptions.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltObjectOptions.Panel1
        '
        Me.spltObjectOptions.Panel1.Controls.Add(Me.grpObjects)
        '
        'spltObjectOptions.Panel2
        '
        Me.spltObjectOptions.Panel2.Controls.Add(Me.grpObjectOptions)
        Me.spltObjectOptions.Size = New System.Drawing.Size(315, 408)
        Me.spltObjectOptions.SplitterDistance = 186
        Me.spltObjectOptions.TabIndex = 2
        '
        'grpObjects
        '
        Me.grpObjects.Controls.Add(Me.lvwObjects)
        Me.grpObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpObjects.Location = New System.Drawing.Point(0, 0)
        Me.grpObjects.Name = "grpObjects"
        Me.grpObjects.Size = New System.Drawing.Size(315, 186)
        Me.grpObjects.TabIndex = 0
        Me.grpObjects.TabStop = False
        Me.grpObjects.Text = "Database Object types:"
        '
        'lvwObjects
        '
        Me.lvwObjects.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvwObjects.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwObjects.FullRowSelect = True
        Me.lvwObjects.GridLines = True
        Me.lvwObjects.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwObjects.HideSelection = False
        Me.lvwObjects.Location = New System.Drawing.Point(3, 16)
        Me.lvwObjects.MultiSelect = False
        Me.lvwObjects.Name = "lvwObjects"
        Me.lvwObjects.Size = New System.Drawing.Size(309, 167)
        Me.lvwObjects.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwObjects.TabIndex = 0
        Me.lvwObjects.UseCompatibleStateImageBehavior = False
        Me.lvwObjects.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 216
        '
        'grpObjectOptions
        '
        Me.grpObjectOptions.Controls.Add(Me.lvwObjectOptions)
        Me.grpObjectOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpObjectOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpObjectOptions.Location = New System.Drawing.Point(0, 0)
        Me.grpObjectOptions.Name = "grpObjectOptions"
        Me.grpObjectOptions.Size = New System.Drawing.Size(315, 218)
        Me.grpObjectOptions.TabIndex = 1
        Me.grpObjectOptions.TabStop = False
        Me.grpObjectOptions.Text = "Level of detail:"
        '
        'lvwObjectOptions
        '
        Me.lvwObjectOptions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvwObjectOptions.CheckBoxes = True
        Me.lvwObjectOptions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeading2})
        Me.lvwObjectOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwObjectOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwObjectOptions.GridLines = True
        Me.lvwObjectOptions.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwObjectOptions.HideSelection = False
        Me.lvwObjectOptions.Location = New System.Drawing.Point(3, 16)
        Me.lvwObjectOptions.MultiSelect = False
        Me.lvwObjectOptions.Name = "lvwObjectOptions"
        Me.lvwObjectOptions.Size = New System.Drawing.Size(309, 199)
        Me.lvwObjectOptions.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwObjectOptions.TabIndex = 0
        Me.lvwObjectOptions.UseCompatibleStateImageBehavior = False
        Me.lvwObjectOptions.View = System.Windows.Forms.View.Details
        '
        'grpPrinter
        '
        Me.grpPrinter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpPrinter.Controls.Add(Me.cmbDevice)
        Me.grpPrinter.Location = New System.Drawing.Point(6, 3)
        Me.grpPrinter.Name = "grpPrinter"
        Me.grpPrinter.Size = New System.Drawing.Size(296, 47)
        Me.grpPrinter.TabIndex = 1
        Me.grpPrinter.TabStop = False
        Me.grpPrinter.Text = "Printer:"
        '
        'cmbDevice
        '
        Me.cmbDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDevice.FormattingEnabled = True
        Me.cmbDevice.Location = New System.Drawing.Point(17, 16)
        Me.cmbDevice.Name = "cmbDevice"
        Me.cmbDevice.Size = New System.Drawing.Size(268, 21)
        Me.cmbDevice.TabIndex = 0
        '
        'tbOptions_Preview
        '
        Me.tbOptions_Preview.Controls.Add(Me.grpPreview)
        Me.tbOptions_Preview.Location = New System.Drawing.Point(4, 4)
        Me.tbOptions_Preview.Name = "tbOptions_Preview"
        Me.tbOptions_Preview.Padding = New System.Windows.Forms.Padding(3)
        Me.tbOptions_Preview.Size = New System.Drawing.Size(316, 465)
        Me.tbOptions_Preview.TabIndex = 1
        Me.tbOptions_Preview.Text = "Preview"
        Me.tbOptions_Preview.UseVisualStyleBackColor = True
        '
        'grpPreview
        '
        Me.grpPreview.BackColor = System.Drawing.Color.Transparent
        Me.grpPreview.Controls.Add(Me.vsPrinter)
        Me.grpPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPreview.Location = New System.Drawing.Point(3, 3)
        Me.grpPreview.Name = "grpPreview"
        Me.grpPreview.Size = New System.Drawing.Size(310, 459)
        Me.grpPreview.TabIndex = 0
        Me.grpPreview.TabStop = False
        Me.grpPreview.Text = "Preview:"
        '
        'vsPrinter
        '
        Me.vsPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.vsPrinter.Location = New System.Drawing.Point(3, 16)
        Me.vsPrinter.Name = "vsPrinter"
        Me.vsPrinter.OcxState = CType(resources.GetObject("vsPrinter.OcxState"), System.Windows.Forms.AxHost.State)
        Me.vsPrinter.Size = New System.Drawing.Size(304, 440)
        Me.vsPrinter.TabIndex = 0
        '
        'spltMain
        '
        Me.spltMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltMain.Location = New System.Drawing.Point(0, 0)
        Me.spltMain.Name = "spltMain"
        '
        'spltMain.Panel1
        '
        Me.spltMain.Panel1.Controls.Add(Me.trwOptions)
        '
        'spltMain.Panel2
        '
        Me.spltMain.Panel2.Controls.Add(Me.tbOptions)
        Me.spltMain.Size = New System.Drawing.Size(506, 491)
        Me.spltMain.SplitterDistance = 178
        Me.spltMain.TabIndex = 0
        Me.spltMain.Text = "SplitContainer1"
        '
        'trwOptions
        '
        Me.trwOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trwOptions.Location = New System.Drawing.Point(0, 0)
        Me.trwOptions.Name = "trwOptions"
        Me.trwOptions.Size = New System.Drawing.Size(178, 491)
        Me.trwOptions.TabIndex = 0
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(506, 527)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdResetDefaults)
        Me.Controls.Add(Me.spltMain)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.stMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = COMPONENT_NAME
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = COMPONENT_NAME
        CType(Me.progress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbOptions.ResumeLayout(False)
        Me.tbOptions_Options.ResumeLayout(False)
        Me.tbMain.ResumeLayout(False)
        Me.tbMain_Fonts.ResumeLayout(False)
        Me.fraFonts.ResumeLayout(False)
        Me.fraFonts.PerformLayout()
        Me.tbMain_PageSetup.ResumeLayout(False)
        Me.tbMain_PageSetup.PerformLayout()
        CType(Me.txtColumns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPageSizes.ResumeLayout(False)
        Me.grpPageSizes.PerformLayout()
        CType(Me.txtPaperHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPaperWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbMain_Margins.ResumeLayout(False)
        Me.grpMargins.ResumeLayout(False)
        Me.grpMargins.PerformLayout()
        CType(Me.txtTopMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRightMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLeftMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBottomMargin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbMain_Orientation.ResumeLayout(False)
        Me.grpPageOrientation.ResumeLayout(False)
        Me.grpPageOrientation.PerformLayout()
        CType(Me.imgPortraitOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLandscapeOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbMain_Advanced.ResumeLayout(False)
        Me.tbMain_Advanced.PerformLayout()
        Me.grpLineSpacing.ResumeLayout(False)
        Me.grpLineSpacing.PerformLayout()
        CType(Me.txtScaleOutput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDuplex.ResumeLayout(False)
        Me.grpDuplex.PerformLayout()
        Me.grpPrintQuality.ResumeLayout(False)
        Me.grpPrintQuality.PerformLayout()
        Me.tbMain_HeaderFooter.ResumeLayout(False)
        Me.fraFooter.ResumeLayout(False)
        Me.fraFooter.PerformLayout()
        Me.fraHeader.ResumeLayout(False)
        Me.fraHeader.PerformLayout()
        Me.tbMain_General.ResumeLayout(False)
        Me.tbMain_General.PerformLayout()
        Me.grpGeneral.ResumeLayout(False)
        Me.grpGeneral.PerformLayout()
        Me.grpWatermarks.ResumeLayout(False)
        Me.grpWatermarks.PerformLayout()
        Me.grpCoversheet.ResumeLayout(False)
        Me.grpCoversheet.PerformLayout()
        Me.tbMain_ObjectsOutputOptions.ResumeLayout(False)
        Me.spltObjectOptions.Panel1.ResumeLayout(False)
        Me.spltObjectOptions.Panel2.ResumeLayout(False)
        Me.spltObjectOptions.ResumeLayout(False)
        Me.grpObjects.ResumeLayout(False)
        Me.grpObjectOptions.ResumeLayout(False)
        Me.grpPrinter.ResumeLayout(False)
        Me.tbOptions_Preview.ResumeLayout(False)
        Me.grpPreview.ResumeLayout(False)
        CType(Me.vsPrinter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltMain.Panel1.ResumeLayout(False)
        Me.spltMain.Panel2.ResumeLayout(False)
        Me.spltMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
