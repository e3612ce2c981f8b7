' Stand-in for the VSPrinter7 ActiveX control (AxVSPrinter7Lib.AxVSPrinter): document, device, printing,
' export and the preview it paints itself. The page layout is in Layout.vb.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports VSPrinter7Lib

Namespace AxVSPrinter7Lib

    Partial Public Class AxVSPrinter
        Inherits ScrollableControl
        Implements ISupportInitialize

        Private Const PAPER As String = "1=8.5x11in,2=8.5x11in,3=11x17in,4=17x11in,5=8.5x14in,6=5.5x8.5in,7=7.25x10.5in,8=297x420mm,9=210x297mm,10=210x297mm,11=148x210mm,12=250x353mm,13=182x257mm,14=8.5x13in,15=215x275mm,16=10x14in,17=11x17in,18=8.5x11in,19=3.875x8.875in,20=4.125x9.5in,27=110x220mm,28=162x229mm,34=250x353mm,256=8.5x11in"
        Private Const GAP As Integer = 12

        Private m_Pages As New List(Of DocPage)
        Private m_Open As Boolean
        Private m_Ready As ReadyStateSettings = ReadyStateSettings.vsPRNotOpen
        Private m_Device As String = ""
        Private m_Settings As PrinterSettings
        Private m_Zoom As Double = 100
        Private m_ZoomMode As ZoomModeSettings = ZoomModeSettings.zmWholePage
        Private m_NavBar(1) As String
        Private m_Cell As New Dictionary(Of Integer, Object)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.AppWorkspace
            AutoScroll = True
        End Sub

#Region "Hosting"
        Public Property OcxState() As AxHost.State
        ''' <summary>
        ''' BeginInit and EndInit are empty here, and OcxState is only stored. In a real ActiveX
        ''' wrapper, AxHost uses this initialization pair to create the underlying control from its
        ''' saved state.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
#End Region

#Region "Document"
        ''' <summary>Raised by StartDoc once the first page is open, before its NewPageEvent.</summary>
        Public Event StartDocEvent As EventHandler
        ''' <summary>Raised each time a page starts: at StartDoc, NewPage and automatic page breaks.</summary>
        Public Event NewPageEvent As EventHandler
        ''' <summary>Raised before a page is finished with its header, footer and border.</summary>
        Public Event EndPage As EventHandler

        Public Sub StartDoc()
            m_Pages.Clear()
            m_Open = True
            m_Ready = ReadyStateSettings.vsPRBusy
            ResetLayout()
            OpenPage()
            RaiseEvent StartDocEvent(Me, EventArgs.Empty)
            RaiseEvent NewPageEvent(Me, EventArgs.Empty)
            UpdateView()
        End Sub

        ''' <summary>Closes the document and writes ExportFile; does nothing when no document is open.</summary>
        Public Sub EndDoc()
            If Not m_Open Then Return
            If m_Deferred Then EndTable()
            ClosePage()
            m_Open = False
            m_Ready = ReadyStateSettings.vsPRReady
            WriteExport()
            UpdateView()
        End Sub

        Public Sub KillDoc()
            m_Pages.Clear()
            m_Page = Nothing
            m_Open = False
            m_Ready = ReadyStateSettings.vsPRNotOpen
            UpdateView()
        End Sub

        Public Sub NewPage()
            If Not m_Open Then StartDoc() : Return
            ClosePage()
            OpenPage()
            RaiseEvent NewPageEvent(Me, EventArgs.Empty)
            If m_Pages.Count Mod 5 = 0 Then UpdateView()
        End Sub

        Public Sub NewColumn()
            If m_Column >= Columns Then NewPage() : Return
            FinishLine()
            m_Column += 1
            m_Line = 1
            m_Y = MarginTop
            m_X = ColumnLeft(m_Column)
        End Sub

        ''' <summary>Moves pages FromPage..ToPage before page Dest (True, or 1 or less, means the front).</summary>
        Public Sub MovePages(ByVal FromPage As Integer, ByVal ToPage As Integer, ByVal Dest As Object)
            FromPage = Math.Max(FromPage, 1)
            ToPage = Math.Min(ToPage, m_Pages.Count)
            If ToPage < FromPage Then Return
            Dim moved As List(Of DocPage) = m_Pages.GetRange(FromPage - 1, ToPage - FromPage + 1)
            m_Pages.RemoveRange(FromPage - 1, moved.Count)
            Dim at As Integer = CInt(Dest)
            at = If(at <= 1, 0, Math.Min(If(at > ToPage, at - 1 - moved.Count, at - 1), m_Pages.Count))
            m_Pages.InsertRange(at, moved)
            If Not m_Open Then WriteExport()
            UpdateView()
        End Sub

        Public Sub SaveDoc(ByVal FileName As String)
            PageStore.SaveDoc(m_Pages, FileName)
        End Sub

        Public ReadOnly Property CurrentPage() As Integer
            Get
                Return If(m_Page Is Nothing, 0, m_Pages.IndexOf(m_Page) + 1)
            End Get
        End Property
        Public ReadOnly Property PageCount() As Integer
            Get
                Return m_Pages.Count
            End Get
        End Property
        Public ReadOnly Property ReadyState() As ReadyStateSettings
            Get
                Return m_Ready
            End Get
        End Property
        ''' <summary>
        ''' Stored but never read in this stub. Pages are always kept for the built-in preview, and
        ''' EndDoc never sends them to a printer. The control prints the document directly when
        ''' Preview is False.
        ''' </summary>
        Public Property Preview() As Boolean = True
        ''' <summary>
        ''' Stored but never read, like AbortTextPage. PrintDoc uses StandardPrintController, so no
        ''' progress or cancel window appears during printing. The control can show such a window
        ''' while it prints.
        ''' </summary>
        Public Property AbortWindow() As Boolean
        Public Property AbortTextPage() As String = ""
#End Region

#Region "Device and paper"
        ''' <summary>Printer name; "Display" or "" for the screen/default printer. Unknown names are kept.</summary>
        Public Property Device() As String
            Get
                Return m_Device
            End Get
            Set(ByVal value As String)
                m_Device = If(value, "")
                m_Settings = Nothing
            End Set
        End Property

        Private Function Printers() As List(Of String)
            Dim l As New List(Of String)
            Try
                For Each s As String In PrinterSettings.InstalledPrinters
                    l.Add(s)
                Next
            Catch ex As Exception
            End Try
            Return l
        End Function

        Public ReadOnly Property NDevices() As Integer
            Get
                Return Printers.Count
            End Get
        End Property
        Public ReadOnly Property Devices(ByVal Index As Integer) As String
            Get
                Dim l As List(Of String) = Printers()
                Return If(Index >= 0 And Index < l.Count, l(Index), "")
            End Get
        End Property

        ''' <summary>Settings for Device, or for the default printer when Device names no printer.</summary>
        Private Function Settings() As PrinterSettings
            If m_Settings Is Nothing Then
                m_Settings = New PrinterSettings
                If Printers.Contains(m_Device.Trim) Then m_Settings.PrinterName = m_Device.Trim
            End If
            Return m_Settings
        End Function

        Private Function IsPrinter() As Boolean
            Return Printers.Contains(m_Device.Trim)
        End Function

        Public ReadOnly Property PaperSizes(ByVal Index As Integer) As Boolean
            Get
                If Not IsPrinter() Then Return PaperTwips(Index, False) > 0
                For Each s As PaperSize In Settings.PaperSizes
                    If s.RawKind = Index Then Return True
                Next
                Return False
            End Get
        End Property
        Public ReadOnly Property PaperBins(ByVal Index As Integer) As Boolean
            Get
                If Not IsPrinter() Then Return Index = 7
                For Each s As PaperSource In Settings.PaperSources
                    If s.RawKind = Index Then Return True
                Next
                Return False
            End Get
        End Property

        Private Shared m_PaperTable As Dictionary(Of Integer, Double())

        ''' <summary>Width (or height) in twips of a Windows paper size code; 0 if unknown.</summary>
        Private Function PaperTwips(ByVal code As Integer, ByVal height As Boolean) As Double
            If m_PaperTable Is Nothing Then
                m_PaperTable = New Dictionary(Of Integer, Double())
                For Each e As String In PAPER.Split(","c)
                    Dim kv() As String = e.Split("="c), unit As String = kv(1).Substring(kv(1).Length - 2)
                    Dim wh() As String = kv(1).Substring(0, kv(1).Length - 2).Split("x"c)
                    m_PaperTable(CInt(kv(0))) = {ToTwips(wh(0) & unit), ToTwips(wh(1) & unit)}
                Next
            End If
            Return If(m_PaperTable.ContainsKey(code), m_PaperTable(code)(If(height, 1, 0)), 0)
        End Function

        Public Property PaperSize() As PaperSizeSettings = PaperSizeSettings.pprLetter
        Public Property PaperBin() As PaperBinSettings = PaperBinSettings.binAuto
        Public Property Orientation() As OrientationSettings
        Public Property Duplex() As DuplexSettings = DuplexSettings.dpSimplex
        Public Property PrintQuality() As PrintQualitySettings = PrintQualitySettings.pqHigh
        Public Property ScaleOutput() As Integer = 100
        Public Property PhysicalPage() As Boolean = True
        Public Property TrueType() As Integer = 1

        Public ReadOnly Property PageWidth() As Double
            Get
                Return PaperTwips(If(PaperTwips(PaperSize, False) > 0, PaperSize, 1), Orientation = OrientationSettings.orLandscape)
            End Get
        End Property
        Public ReadOnly Property PageHeight() As Double
            Get
                Return PaperTwips(If(PaperTwips(PaperSize, False) > 0, PaperSize, 1), Orientation <> OrientationSettings.orLandscape)
            End Get
        End Property
#End Region

#Region "Printing"
        ''' <summary>Shows the print dialog for Device; False when cancelled.</summary>
        Public Function PrintDialog(ByVal DialogType As Object) As Boolean
            Using dlg As New System.Windows.Forms.PrintDialog
                dlg.PrinterSettings = Settings()
                dlg.AllowSomePages = True
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                m_Device = dlg.PrinterSettings.PrinterName
                m_Settings = dlg.PrinterSettings
                Return True
            End Using
        End Function

        ''' <summary>Prints the pages (all, or FromPage..ToPage) to Device through a PrintDocument.</summary>
        Public Sub PrintDoc(Optional ByVal ShowDialog As Object = False, Optional ByVal FromPage As Object = Nothing, Optional ByVal ToPage As Object = Nothing)
            If CBool(ShowDialog) AndAlso Not PrintDialog(0) Then Return
            If m_Pages.Count = 0 Then Return
            Dim ps As PrinterSettings = Settings()
            Dim first As Integer = 1, last As Integer = m_Pages.Count
            If FromPage IsNot Nothing Then
                first = CInt(FromPage)
                If ToPage IsNot Nothing Then last = CInt(ToPage)
            ElseIf ps.PrintRange = PrintRange.SomePages Then
                first = ps.FromPage
                last = ps.ToPage
            End If
            first = Math.Max(first, 1)
            last = Math.Min(last, m_Pages.Count)
            If last < first Then Return
            Using pd As New PrintDocument
                pd.PrinterSettings = ps
                pd.DocumentName = If(Application.ProductName, "Document")
                pd.PrintController = New StandardPrintController
                With pd.DefaultPageSettings
                    .Landscape = Orientation = OrientationSettings.orLandscape
                    For Each s As PaperSize In ps.PaperSizes
                        If s.RawKind = PaperSize Then .PaperSize = s : Exit For
                    Next
                    For Each s As PaperSource In ps.PaperSources
                        If s.RawKind = PaperBin Then .PaperSource = s : Exit For
                    Next
                    For Each r As PrinterResolution In ps.PrinterResolutions
                        If r.Kind = PrintQuality Then .PrinterResolution = r : Exit For
                    Next
                End With
                If ps.CanDuplex Then ps.Duplex = CType([Enum].Parse(GetType(Printing.Duplex), Replace(Replace(Duplex.ToString, "vbPRDP", ""), "dp", "")), Printing.Duplex)
                Dim index As Integer = first - 1
                AddHandler pd.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                             e.Graphics.PageUnit = GraphicsUnit.Point
                                             Dim k As Double = ScaleOutput / 100 / 20
                                             RenderPage(e.Graphics, m_Pages(index), k, -e.PageSettings.HardMarginX * 0.72F, -e.PageSettings.HardMarginY * 0.72F, 0.5F)
                                             index += 1
                                             e.HasMorePages = index < last
                                         End Sub
                pd.Print()
            End Using
        End Sub
#End Region

#Region "Export"
        Public Property ExportFile() As String = ""
        Public Property ExportFormat() As Integer
        Public Property NavBar() As Integer
        Public Property ExportNavBar(ByVal Index As Integer) As String
            Get
                Return m_NavBar(Index)
            End Get
            Set(ByVal value As String)
                m_NavBar(Index) = value
            End Set
        End Property

        ''' <summary>Puts text into the export stream at the cursor (written by the RTF export).</summary>
        Public WriteOnly Property ExportRaw() As String
            Set(ByVal value As String)
                If m_Page IsNot Nothing Then m_Page.Items.Add(New PageItem With {.Kind = "X"c, .X = m_X, .Y = m_Y, .Text = value})
            End Set
        End Property

        Private Sub WriteExport()
            If ExportFile = "" Then Return
            If ExportFormat = 4 Then
                Exporter.WriteRtf(m_Pages, ExportFile)
            Else
                Exporter.WriteHtml(m_Pages, ExportFile, ExportFormat = 2 Or ExportFormat = 3, If(NavBar <> 0, m_NavBar, Nothing))
            End If
        End Sub
#End Region

#Region "Preview"
        Public Property Zoom() As Double
            Get
                Return m_Zoom
            End Get
            Set(ByVal value As Double)
                m_Zoom = value
                UpdateView()
            End Set
        End Property
        Public Property ZoomMode() As ZoomModeSettings
            Get
                Return m_ZoomMode
            End Get
            Set(ByVal value As ZoomModeSettings)
                m_ZoomMode = value
                UpdateView()
            End Set
        End Property
        Public Property ZoomMax() As Double = 400
        Public Property ZoomMin() As Double = 10
        Public Property Navigation() As Integer = 7
        Public Property ShowGuides() As Integer

        ''' <summary>First page shown in the preview (1-based); setting it scrolls there.</summary>
        Public Property PreviewPage() As Integer
            Get
                Dim s As SizeF = CellSize()
                Return Math.Min(CInt(Math.Floor((1 - AutoScrollPosition.Y) / s.Height)) * Across() + 1, Math.Max(m_Pages.Count, 1))
            End Get
            Set(ByVal value As Integer)
                Dim s As SizeF = CellSize()
                AutoScrollPosition = New Point(-AutoScrollPosition.X, CInt(((Math.Max(value, 1) - 1) \ Across()) * s.Height))
                Invalidate()
            End Set
        End Property

        Private Function Across() As Integer
            Return If(m_ZoomMode = ZoomModeSettings.zmTwoPages, 2, If(m_ZoomMode = ZoomModeSettings.zmThumbnail, 4, 1))
        End Function

        ''' <summary>Pixels per twip for the zoom mode, kept within ZoomMin..ZoomMax percent.</summary>
        Private Function ViewScale() As Double
            Dim baseScale As Double = ScreenDpi() / 1440
            Dim w As Double = PageWidth, h As Double = PageHeight
            If m_Pages.Count > 0 Then w = m_Pages(0).Width : h = m_Pages(0).Height
            Dim n As Integer = Across()
            Dim fitW As Double = (ClientSize.Width - GAP * (n + 1) - SystemInformation.VerticalScrollBarWidth) / (w * n)
            Dim fitH As Double = (ClientSize.Height - GAP * 2) / h
            Dim k As Double
            Select Case m_ZoomMode
                Case ZoomModeSettings.zmPercentage : k = baseScale * m_Zoom / 100
                Case ZoomModeSettings.zmPageWidth, ZoomModeSettings.zmThumbnail, ZoomModeSettings.zmStretch : k = fitW
                Case Else : k = Math.Min(fitW, fitH)
            End Select
            Return Math.Max(Math.Min(k, baseScale * ZoomMax / 100), baseScale * Math.Min(ZoomMin, 100) / 100)
        End Function

        Private Function ScreenDpi() As Double
            Using g As Graphics = Graphics.FromImage(New Bitmap(1, 1))
                Return Math.Max(g.DpiX, 96)
            End Using
        End Function

        Private Function CellSize() As SizeF
            Dim k As Double = ViewScale()
            Dim w As Double = PageWidth, h As Double = PageHeight
            For Each p As DocPage In m_Pages
                w = Math.Max(w, p.Width) : h = Math.Max(h, p.Height)
            Next
            Return New SizeF(CSng(w * k + GAP), CSng(h * k + GAP))
        End Function

        Private Sub UpdateView()
            If IsDisposed Then Return
            Dim s As SizeF = CellSize()
            AutoScrollMinSize = New Size(CInt(s.Width * Across() + GAP), CInt(s.Height * Math.Ceiling(m_Pages.Count / Across()) + GAP))
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateView()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            Dim k As Double = ViewScale()
            Dim s As SizeF = CellSize()
            Dim n As Integer = Across()
            For i As Integer = 0 To m_Pages.Count - 1
                Dim p As DocPage = m_Pages(i)
                Dim r As New RectangleF(AutoScrollPosition.X + GAP + (i Mod n) * s.Width, AutoScrollPosition.Y + GAP + (i \ n) * s.Height, CSng(p.Width * k), CSng(p.Height * k))
                If Not r.IntersectsWith(e.ClipRectangle) Then Continue For
                e.Graphics.FillRectangle(Brushes.DimGray, r.X + 3, r.Y + 3, r.Width, r.Height)
                RenderPage(e.Graphics, p, k, r.X, r.Y, 1)
                e.Graphics.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>The wheel scrolls; with Ctrl it zooms.</summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            If (ModifierKeys And Keys.Control) <> 0 Then
                ZoomBy(Math.Sign(e.Delta))
            Else
                AutoScrollPosition = New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y - e.Delta)
                Invalidate()
            End If
        End Sub

        Private Sub ZoomBy(ByVal direction As Integer)
            Dim current As Double = ViewScale() / (ScreenDpi() / 1440) * 100
            m_ZoomMode = ZoomModeSettings.zmPercentage
            Zoom = Math.Max(ZoomMin, Math.Min(ZoomMax, current * If(direction > 0, 1.25, 0.8)))
        End Sub

        ''' <summary>PageUp/PageDown/Home/End page through; + and - zoom.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.PageDown : PreviewPage = PreviewPage + Across()
                Case Keys.PageUp : PreviewPage = PreviewPage - Across()
                Case Keys.Home : PreviewPage = 1
                Case Keys.End : PreviewPage = m_Pages.Count
                Case Keys.Add, Keys.Oemplus : ZoomBy(1)
                Case Keys.Subtract, Keys.OemMinus : ZoomBy(-1)
                Case Else : MyBase.OnKeyDown(e) : Return
            End Select
            e.Handled = True
        End Sub
#End Region

    End Class

End Namespace
