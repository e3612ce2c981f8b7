#Region " frmOptions Comments "

'**********************************************************************
'This is the main code for the Printing options dialog.
'**********************************************************************

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The controls below are Friend WithEvents fields, so code in the same assembly can reach them
    ''' and handler methods can attach to their events with Handles clauses; each field stays
    ''' Nothing until something assigns it.
    ''' </summary>
    Friend WithEvents optPrintQualityDraft As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Header/footer tab page: each of its two group boxes holds a left, centre and right combo
    ''' box, each with a matching label.
    ''' </summary>
    Friend WithEvents tbMain_HeaderFooter As System.Windows.Forms.TabPage
    Friend WithEvents fraFooter As System.Windows.Forms.GroupBox
    Friend WithEvents cmbFooterCentre As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFooterLeft As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFooterRight As System.Windows.Forms.ComboBox
    Friend WithEvents lblCenterFooter As System.Windows.Forms.Label
    Friend WithEvents lblLeftFooter As System.Windows.Forms.Label
    Friend WithEvents lblRightFotter As System.Windows.Forms.Label
    Friend WithEvents fraHeader As System.Windows.Forms.GroupBox
    Friend WithEvents cmbHeaderCentre As System.Windows.Forms.ComboBox
    Friend WithEvents cmbHeaderRight As System.Windows.Forms.ComboBox
    Friend WithEvents cmbHeaderLeft As System.Windows.Forms.ComboBox
    Friend WithEvents lblRightHeader As System.Windows.Forms.Label
    Friend WithEvents lblCenterHeader As System.Windows.Forms.Label
    Friend WithEvents lblLeftHeader As System.Windows.Forms.Label
    ''' <summary>
    ''' Fonts tab page; its group box holds the font name and size combo boxes, a list box, two
    ''' colour pickers, a bold/italic/underline toolbar and the preview labels.
    ''' </summary>
    Friend WithEvents tbMain_Fonts As System.Windows.Forms.TabPage
    Friend WithEvents fraFonts As System.Windows.Forms.GroupBox
    Friend WithEvents lblSamplePreview As System.Windows.Forms.Label
    Friend WithEvents lblPreview As System.Windows.Forms.Label
    ''' <summary>
    ''' clrFill and clrFonts use the ColorPicker type from the referenced Belvenex.ColorPicker
    ''' namespace rather than a standard Windows Forms control.
    ''' </summary>
    Friend WithEvents clrFill As Belvenex.ColorPicker.ColorPicker
    Friend WithEvents lbFillColor As System.Windows.Forms.Label
    Friend WithEvents tbFontAttributes As System.Windows.Forms.ToolBar
    Friend WithEvents tbrBold As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbrItalic As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbrUnderline As System.Windows.Forms.ToolBarButton
    Friend WithEvents clrFonts As Belvenex.ColorPicker.ColorPicker
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents chkMonochromePrinting As System.Windows.Forms.CheckBox
    Friend WithEvents cboFontName As System.Windows.Forms.ComboBox
    Friend WithEvents cboFontSize As System.Windows.Forms.ComboBox
    Friend WithEvents lstFontFor As System.Windows.Forms.ListBox
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblFontsfor As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    ''' <summary>
    ''' General tab page, with group boxes for line numbering, watermark and coversheet settings;
    ''' each file name text box sits beside a button.
    ''' </summary>
    Friend WithEvents tbMain_General As System.Windows.Forms.TabPage
    Friend WithEvents grpGeneral As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' txtLineNumberStep is of type ctrlDecimal from the ctrlDecimal namespace, not a standard
    ''' TextBox.
    ''' </summary>
    Friend WithEvents txtLineNumberStep As ctrlDecimal.ctrlDecimal
    Friend WithEvents lblLineInterval As System.Windows.Forms.Label
    Friend WithEvents chkPrintLineNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents grpWatermarks As System.Windows.Forms.GroupBox
    Friend WithEvents txtWatermarkBitmapFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdWatermarkBitmapFile As System.Windows.Forms.Button
    Friend WithEvents grpCoversheet As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCoversheetFileName As System.Windows.Forms.Button
    Friend WithEvents txtCoversheetFileName As System.Windows.Forms.TextBox
    Friend WithEvents chkOutputTOC As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Objects output options tab page: two list views, each inside a group box, plus a split
    ''' container.
    ''' </summary>
    Friend WithEvents tbMain_ObjectsOutputOptions As System.Windows.Forms.TabPage
    Friend WithEvents grpObjects As System.Windows.Forms.GroupBox
    Friend WithEvents lvwObjects As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents grpObjectOptions As System.Windows.Forms.GroupBox
    Friend WithEvents lvwObjectOptions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeading2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents spltObjectOptions As System.Windows.Forms.SplitContainer

#Region " frmOptions Member Variables "

    ''' <summary>
    ''' Holds the class name as a fixed string.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "frmOptions"

    ''' <summary>
    ''' Holds a tree node reference and is Nothing until assigned.
    ''' </summary>
    Private LastSelectedNode As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' These Boolean fields start as False and hold flags for this form instance.
    ''' </summary>
    Private m_loadingObjectOptions As Boolean
    Private m_FormLoading As Boolean
    Private m_LastFontName As String
    Private m_LoadingDivider As Boolean
    Private m_LoadingFont As Boolean
    Private m_UpdatePreview As Boolean

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call; on the finalizer path managed
        ' objects may already be collected, so the container is touched only when disposing is
        ' set, and the Nothing check covers a form whose designer code created no container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths, so the form still releases its window handle and child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

End Class
