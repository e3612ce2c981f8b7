Partial Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	Friend WithEvents imgToolbar As System.Windows.Forms.ImageList
	Friend WithEvents dlgBrowseFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents imgOptions As System.Windows.Forms.ImageList
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents stMain As System.Windows.Forms.StatusBar
    Friend WithEvents progress As System.Windows.Forms.StatusBarPanel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdResetDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents DirectoryEntry1 As System.DirectoryServices.DirectoryEntry
    Friend WithEvents tbOptions As System.Windows.Forms.TabControl
    Friend WithEvents tbOptions_Options As System.Windows.Forms.TabPage
    Friend WithEvents tbOptions_Preview As System.Windows.Forms.TabPage
    Friend WithEvents grpPreview As System.Windows.Forms.GroupBox
    Friend WithEvents vsPrinter As AxVSPrinter7Lib.AxVSPrinter
    Friend WithEvents spltMain As System.Windows.Forms.SplitContainer
    Friend WithEvents trwOptions As System.Windows.Forms.TreeView
    Friend WithEvents grpPrinter As System.Windows.Forms.GroupBox
    Friend WithEvents cmbDevice As System.Windows.Forms.ComboBox
    Friend WithEvents tbMain As System.Windows.Forms.TabControl
    Friend WithEvents tbMain_PageSetup As System.Windows.Forms.TabPage
    Friend WithEvents lblPageBorders As System.Windows.Forms.Label
    Friend WithEvents cboPageBorders As System.Windows.Forms.ComboBox
    Friend WithEvents lblColumns As System.Windows.Forms.Label
    Friend WithEvents txtColumns As System.Windows.Forms.NumericUpDown
    Friend WithEvents grpPageSizes As System.Windows.Forms.GroupBox
    Friend WithEvents lblPageHeight As System.Windows.Forms.Label
    Friend WithEvents lblPageWidth As System.Windows.Forms.Label
    Friend WithEvents txtPaperHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtPaperWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboPaperSizes As System.Windows.Forms.ComboBox
    Friend WithEvents tbMain_Margins As System.Windows.Forms.TabPage
    Friend WithEvents grpMargins As System.Windows.Forms.GroupBox
    Friend WithEvents lblMeasureIn As System.Windows.Forms.Label
    Friend WithEvents cboMeasuringSystem As System.Windows.Forms.ComboBox
    Friend WithEvents txtTopMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblRightMargin As System.Windows.Forms.Label
    Friend WithEvents lblTopMargin As System.Windows.Forms.Label
    Friend WithEvents txtRightMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtLeftMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtBottomMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblLeftMargin As System.Windows.Forms.Label
    Friend WithEvents lblBottomMargin As System.Windows.Forms.Label
    Friend WithEvents tbMain_Orientation As System.Windows.Forms.TabPage
    Friend WithEvents grpPageOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents imgPortraitOrientation As System.Windows.Forms.PictureBox
    Friend WithEvents optPortraitOrientation As System.Windows.Forms.RadioButton
    Friend WithEvents optLandscapeOrientation As System.Windows.Forms.RadioButton
    Friend WithEvents imgLandscapeOrientation As System.Windows.Forms.PictureBox
    Friend WithEvents tbMain_Advanced As System.Windows.Forms.TabPage
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents lblPaperSource As System.Windows.Forms.Label
    Friend WithEvents cboPaperSources As System.Windows.Forms.ComboBox
    Friend WithEvents lblScaleOutput As System.Windows.Forms.Label
    Friend WithEvents grpLineSpacing As System.Windows.Forms.GroupBox
    Friend WithEvents optLineSpacingPoint5 As System.Windows.Forms.RadioButton
    Friend WithEvents optLineSpacingDouble As System.Windows.Forms.RadioButton
    Friend WithEvents optLineSpacing1Point5 As System.Windows.Forms.RadioButton
    Friend WithEvents optLineSpacingSingle As System.Windows.Forms.RadioButton
    Friend WithEvents txtScaleOutput As System.Windows.Forms.NumericUpDown
    Friend WithEvents grpDuplex As System.Windows.Forms.GroupBox
    Friend WithEvents optDuplexVertical As System.Windows.Forms.RadioButton
    Friend WithEvents optDuplexHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents optDuplexSimplex As System.Windows.Forms.RadioButton
    Friend WithEvents grpPrintQuality As System.Windows.Forms.GroupBox
    Friend WithEvents optPrintQualityHigh As System.Windows.Forms.RadioButton
    Friend WithEvents optPrintQualityMedium As System.Windows.Forms.RadioButton
    Friend WithEvents optPrintQualityLow As System.Windows.Forms.RadioButton
#End Region

End Class
