Option Explicit On 

''' <summary>
''' Builds tab- and CR-delimited format, header and body strings and passes them to the VSPrinter
''' AddTable call. Initialise must run first. A format must be set before AddColumns, because the
''' format decides where each row ends.
''' </summary>
Class clsGrid
    Private Const COMPONENT_NAME As String = "clsGrid"

    Private m_data As String = ""
    Private m_fmt As String = ""
    Private m_hdr As String = ""

    ''' <summary>
    ''' This holds the upper bound of the last width list, which is one less than the column count.
    ''' A three-width format stores 2.
    ''' </summary>
    Private m_Columns As Integer
    Private m_vsprinter As AxVSPrinter7Lib.AxVSPrinter
    ''' <summary>
    ''' Zero-based position of the next value in the current row. It is reset whenever a format,
    ''' header or output starts a fresh row.
    ''' </summary>
    Private m_CurrentColumn As Integer
    Private m_indent As Object

    Private m_TableSeparator As String
    Private m_ColumnSeparator As String
    Private m_RowSeparator As String
    Private m_HeaderShade As Integer
    Private m_TableBorder As VSPrinter7Lib.TableBorderSettings
    Private m_BorderColor As Color

    Public Sub Initialise(ByVal vsPrinter As AxVSPrinter7Lib.AxVSPrinter)
        '---------------------------------------------------------
        ' Purpose: Initialise the grid class with the VisualStudio Printer object.
        '---------------------------------------------------------

        Dim szProcName As String = ""
        Dim objFont As clsFont

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadOptions", "")

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Load the key values from the options object

            objFont = g_objOptions.Fonts.Font(enFONTS.FONT_SUBTITLE)

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            m_RowSeparator = vbCr
            ' These two separators must match TableSep below. Every format, header and body string
            ' is built with them, and the control splits on TableSep.
            m_ColumnSeparator = vbTab
            With objFont
                ' RGB packs red into the low byte, so a background of 255,0,0 gives 255. This
                ' integer is what HeaderShade later hands to AddTable.
                m_HeaderShade = RGB(.Background.R, .Background.G, .Background.B)
            End With

            m_data = ""

            m_vsprinter = vsPrinter

            With m_vsprinter
                .PenWidth = 0
                .PenColor = Color.Silver
                ' TABS and CRs in the String are Table Columns and Row separators
                .TableSep = vbTab & vbCr
                .TextAlign = VSPrinter7Lib.TextAlignSettings.taCenterMiddle

            End With

            m_CurrentColumn = 0

            m_TableBorder = VSPrinter7Lib.TableBorderSettings.tbAll

        Catch excep As Exception
        Finally
        End Try

    End Sub

    Public Property TableSeparator() As String
        Get
            TableSeparator = m_ColumnSeparator & m_RowSeparator
        End Get
        Set(ByVal Value As String)
            m_TableSeparator = Value
        End Set
    End Property

    Public Property ColumnSeparator() As String
        Get
            ColumnSeparator = m_ColumnSeparator
        End Get
        Set(ByVal Value As String)
            m_ColumnSeparator = Value
        End Set
    End Property

    Public Property RowSeparator() As String
        Get
            RowSeparator = m_RowSeparator
        End Get
        Set(ByVal Value As String)
            m_RowSeparator = Value
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            BorderColor = m_vsprinter.PenColor
        End Get
        Set(ByVal Value As Color)
            m_vsprinter.PenColor = Value
        End Set
    End Property

    Public Property HeaderShade() As Double
        Get
            ' In monochrome mode the header is shaded white, whatever the subtitle font background
            ' is.
            If g_objOptions.Printer.ColorMode Then
                HeaderShade = m_HeaderShade
            Else
                HeaderShade = RGB(255, 255, 255)
            End If

        End Get
        Set(ByVal Value As Double)
            ' Stored as an Integer, so any fractional part is rounded away.
            m_HeaderShade = CInt(Value)
        End Set
    End Property

    Public Sub OutputRow(ByVal RowData As String, _
                            ByVal FontsFor As enFONTS, _
                            Optional ByVal Append As Boolean = False, _
                            Optional ByVal BodyShade As Integer = -1)
        Dim szProcName As String = ""
        Dim dblIndent As Double
        Dim objFont As clsFont

        Dim szHDR As String
        Dim szFMT As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadOptions", "")
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Load the key values from the options object

            szFMT = m_fmt
            szHDR = m_hdr

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            With m_vsprinter
                ' The border held by this class is applied before each AddTable, so changing
                ' TableBorder affects only rows added later.
                .TableBorder = TableBorder
                .SpaceAfter = 20

                ' The left indent is cleared while the table is added and then restored. CurrentX
                ' is moved back to it so text that follows starts at the caller's indent.
                dblIndent = .IndentLeft
                .IndentLeft = 0

                objFont = g_objOptions.Fonts.Font(FontsFor)
                SetFont(objFont.Name, objFont.Size, objFont.Foreground, objFont.Bold, objFont.Italic, objFont.Underline)

                ' -1 means no body shading, so Nothing is passed instead of a colour.
                If BodyShade = -1 Then
                    .AddTable(szFMT, szHDR, RowData, Nothing, Nothing, Append)
                Else
                    .AddTable(szFMT, szHDR, RowData, Nothing, BodyShade, Append)
                End If

                .SpaceAfter = 10

                .IndentLeft = dblIndent
                .CurrentX = .IndentLeft
            End With

            ' The buffer is cleared after each row, so OutputBody must read Body before its first
            ' OutputRow call.
            m_data = ""
            m_CurrentColumn = 0

        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' The header row is added with no body text. A size of 8 or less (the default, or the
    ''' alignment value some callers pass) keeps the control's font size; a larger one stays set.
    ''' </summary>
    Public Sub OutputHeader(Optional ByVal FontSize As Integer = 8)
        '---------------------------------------------------------
        ' Purpose: Output the table header
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputHeader", "")
            With m_vsprinter
                .TableBorder = TableBorder
                If FontSize > 8 Then .FontSize = FontSize
                .AddTable(m_fmt, m_hdr, "", HeaderShade, Nothing, False)

            End With

        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
        Finally
        End Try

    End Sub

    Public Property TableBorder() As VSPrinter7Lib.TableBorderSettings
        Get
            TableBorder = m_TableBorder
        End Get
        Set(ByVal Value As VSPrinter7Lib.TableBorderSettings)
            m_TableBorder = Value
        End Set
    End Property

    Public Property Alignment() As VSPrinter7Lib.TextAlignSettings
        Get
            Alignment = m_vsprinter.TextAlign
        End Get
        Set(ByVal Value As VSPrinter7Lib.TextAlignSettings)
            m_vsprinter.TextAlign = Value
        End Set
    End Property

    Public Sub StartTable()
        m_vsprinter.StartTable()
    End Sub

    Public Sub EndTable()
        m_vsprinter.EndTable()
    End Sub

    Public Sub SetTableCells()
        '---------------------------------------------------------
        ' Purpose: Set the indent and colours of the table cells
        '---------------------------------------------------------
        With m_vsprinter
            .TableCell(VSPrinter7Lib.TableCellSettings.tcIndent) = Indent
            .TableCell(VSPrinter7Lib.TableCellSettings.tcBackColor) = HeaderShade
            .TableCell(VSPrinter7Lib.TableCellSettings.tcForeColor) = 0
        End With

    End Sub

    Public Sub OutputBody(Optional ByVal FontsFor As enFONTS = enFONTS.FONT_TEXT, Optional ByVal BodyShade As Integer = -1)
        '---------------------------------------------------------
        ' Purpose:
        ' Start by splitting the string by Row
        '---------------------------------------------------------
        Dim tmp() As String
        Dim i As Integer

        ' Body is split once up front because each OutputRow call clears m_data. A body that ends
        ' in a row separator gives an empty last element: "a", tab, "b", CR splits into "a", tab,
        ' "b" and "". Both are passed on.
        tmp = Split(Me.Body, Me.RowSeparator)

        For i = 0 To tmp.Length - 1
            ' Append is True so each row joins the current table instead of starting a new one.
            OutputRow(tmp(i), FontsFor, True, BodyShade)
        Next

    End Sub

    Public ReadOnly Property Format() As String
        Get
            Format = m_fmt
        End Get
    End Property

    Public Property Indent() As Object
        Get
            Indent = m_indent
        End Get
        Set(ByVal Value As Object)
            m_indent = Value
        End Set
    End Property

    ''' <summary>
    ''' Each entry is either a width, or an alignment token, a space and a width. With Justify, the
    ''' widths become shares of the space between the margins less Indent. Widths 2, 3 and 5 over
    ''' 6000 units give 1200, 1800 and 3000. Without Justify they are used as given.
    ''' </summary>
    Public Sub SetFormat(ByVal Justify As Boolean, ByVal ParamArray szFmts() As Object)
        '---------------------------------------------------------
        ' Purpose: Set the columns in the table by suppling a list
        '          of column sizes
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Dim cmBorderBox As Double
        Dim alignment() As String
        Dim cmTableTotal As Double
        Dim szFmt As String
        Dim fmt() As String
        Dim i As Long
        Dim szFormat As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetFormat", "")

            szFmt = ""
            szFormat = ""

            ' Fmt holds the column widths, alignment the alignment characters.
            ReDim fmt(0 To UBound(szFmts))
            ReDim alignment(0 To UBound(szFmts))

            ' Number of columns in table.
            m_Columns = UBound(szFmts)

            For i = LBound(szFmts) To UBound(szFmts) Step 1
                szFmt = CStr(szFmts(i))
                ' Bare numbers default to left alignment. Other entries are split into alignment
                ' and width with Before and After on a space.
                If IsNumeric(Trim(szFmt)) Then
                    ' Default to left alignment when none is supplied
                    alignment(i) = "<"
                    fmt(i) = szFmt
                Else
                    alignment(i) = Trim(Before(szFmt, " "))
                    fmt(i) = Trim(After(szFmt, " "))
                End If

            Next

            With m_vsprinter
                ' cmTableTotal = Sum of the widths defined in the parameters
                For i = LBound(fmt) To UBound(fmt) Step 1
                    cmTableTotal = cmTableTotal + CDbl(fmt(i))
                Next

                .GetMargins()

                ' Full width between the margins and take off the indent.
                cmBorderBox = (.X2 - .X1) - Indent

            End With

            ' Convert the width to either ratios (where we can justify the column) or fixed.
            For i = LBound(fmt) To UBound(fmt) Step 1
                szFormat = szFormat & alignment(i)
                If Justify Then
                    ' Justified: set all columns width to ratio
                    szFormat = szFormat & CStr(cmBorderBox * CDbl(fmt(i)) / cmTableTotal) & ColumnSeparator
                Else
                    ' Fixed width columns
                    szFormat = szFormat & CDbl(fmt(i)) & ColumnSeparator
                End If
            Next

            ' Remove the trailing column separator after the last entry
            szFormat = Mid(szFormat, 1, Len(szFormat) - 1) & RowSeparator

            ' The trailing separator was removed above by dropping one character, which assumes
            ' ColumnSeparator is one character long.
            m_fmt = szFormat
            ' Any buffered body data is discarded when the format changes, so rows never mix two
            ' layouts.
            m_data = ""

            m_CurrentColumn = 0


        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Works like SetFormat, but takes one string split on "|". A non-numeric entry uses its first
    ''' character as the alignment, as in "&lt;2|&gt;3|5". An empty entry makes Substring fail. The
    ''' error is reported through ShowError and m_fmt keeps its previous value.
    ''' </summary>
    Friend Sub SetFormatUsingString(ByVal Justify As Boolean, ByVal Formats As String)
        '---------------------------------------------------------
        ' Purpose: Set the columns in the table by suppling a list
        '          of column sizes
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Dim cmBorderBox As Double
        Dim alignment() As String
        Dim cmTableTotal As Double
        Dim szFMT As String
        Dim tmpFmt() As String
        Dim i As Integer
        Dim szFormat As String
        Dim szFormatPart() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetFormatUsingString", "")

            szFMT = ""
            szFormat = ""

            ' Break the formats on the | character
            tmpFmt = Formats.Split(CChar("|"))

            ' szFormatPart holds the column widths, alignment the alignment characters.
            ReDim szFormatPart(0 To UBound(tmpFmt))
            ReDim alignment(0 To UBound(tmpFmt))

            ' Number of columns in table.
            m_Columns = UBound(tmpFmt)

            For i = 0 To tmpFmt.Length - 1
                szFMT = tmpFmt(i).Trim
                If IsNumeric(Trim(szFMT)) Then
                    ' Default to left alignment when none is supplied
                    alignment(i) = "<"
                    szFormatPart(i) = szFMT
                Else
                    alignment(i) = Trim(szFMT.Substring(0, 1))
                    szFormatPart(i) = Trim(szFMT.Substring(1))
                End If

            Next

            With m_vsprinter
                ' cmTableTotal = Sum of the widths defined in the parameters
                For i = 0 To tmpFmt.Length - 1
                    cmTableTotal += Val(szFormatPart(i))
                Next

                .GetMargins()

                ' Full width between the margins and take off the indent.
                cmBorderBox = (.X2 - .X1) - Indent

            End With

            ' Convert the width to either ratios (where we can justify the column) or fixed.
            For i = 0 To tmpFmt.Length - 1
                szFormat = szFormat & alignment(i)
                If Justify Then
                    ' Justified: set all columns width to ratio
                    szFormat = szFormat & CStr(cmBorderBox * CDbl(szFormatPart(i)) / cmTableTotal) & ColumnSeparator
                Else
                    ' Fixed width columns
                    szFormat = szFormat & CDbl(szFormatPart(i)) & ColumnSeparator
                End If
            Next

            ' Remove the trailing column separator after the last entry
            szFormat = Mid(szFormat, 1, Len(szFormat) - 1) & RowSeparator

            m_fmt = szFormat
            m_data = ""

            m_CurrentColumn = 0


        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
        Finally
        End Try

    End Sub

    Public ReadOnly Property Header() As String
        Get
            Header = m_hdr
        End Get
    End Property

    ''' <summary>
    ''' "A|B" stores "A", tab, "B", CR as the header. The return value is "A", tab, "B", tab, which
    ''' is the buffer before finalising.
    ''' </summary>
    Friend Function SetHeaderUsingString(ByVal hdr As String) As String
        '---------------------------------------------------------
        ' Purpose: Sets the headers on the printout. E.g. "Field Name|data type|Description"
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Dim Col As Integer
        Dim Buffer As String
        Dim ColData() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetHeaderUsingString", "")
            Buffer = ""
            ColData = hdr.Split(CChar("|"))

            For Col = 0 To ColData.Length - 1
                Buffer = Buffer & ColData(Col) & ColumnSeparator
            Next

            m_hdr = FinaliseRow(Buffer)

            m_CurrentColumn = 0
            SetHeaderUsingString = Buffer

        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
            SetHeaderUsingString = ""
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Works like SetHeaderUsingString but takes separate arguments. It also returns the
    ''' unfinalised buffer.
    ''' </summary>
    Friend Function SetHeader(ByVal ParamArray colHeaders() As Object) As String
        '---------------------------------------------------------
        ' Purpose: Sets the headers on the printout. E.g. "Field Name",datatype","Description"
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Dim tmp As Object
        Dim Buffer As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetHeader", "")
            Buffer = ""

            For Each tmp In colHeaders
                Buffer = Buffer & tmp & ColumnSeparator
            Next

            m_hdr = FinaliseRow(Buffer)

            m_CurrentColumn = 0
            SetHeader = Buffer

        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
            SetHeader = ""
        Finally
        End Try

    End Function

    Public ReadOnly Property Body() As String
        Get
            Body = m_data
        End Get
    End Property

    ''' <summary>
    ''' Values flow across rows: a row closes after m_Columns + 1 values. With three columns,
    ''' AddColumns("a","b","c","d") leaves one finished row and "d" starting the next. Nothing
    ''' becomes an empty cell so later values keep their columns. Column and row separators are
    ''' removed from each value so it cannot shift cells.
    ''' </summary>
    Public Sub AddColumns(ByVal ParamArray Columns() As Object)
        '---------------------------------------------------------
        ' Purpose: Adds the column values to the table data
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Dim Col As Object
        Dim Buffer As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AddColumns", "")
            Buffer = ""

            ' Fix column text - it might contain the reserved column separator
            ' And add to the string of all the table data.
            For Each Col In Columns
                If Col Is Nothing Then
                    Buffer = ""
                Else
                    Buffer = Col.ToString.Replace(ColumnSeparator, "").Replace(RowSeparator, "")
                End If

                If m_CurrentColumn = 0 Then
                    ' First in the row....do not leave an extra space in front of the text in the first column
                    m_data = m_data & Buffer
                Else
                    m_data = m_data & ColumnSeparator & Buffer
                End If

                m_CurrentColumn = m_CurrentColumn + 1
                If m_CurrentColumn > m_Columns Then
                    m_data = m_data & RowSeparator
                    m_CurrentColumn = 0
                End If
            Next

        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Works like AddColumns, but the values come from one string split on "|", so a value cannot
    ''' itself hold "|". An empty string adds one empty cell.
    ''' </summary>
    Public Sub AddColumnUsingString(ByVal Data As String)
        '---------------------------------------------------------
        ' Purpose: Adds the row data to the Row Buffer, but checks for data contamination. e.g. Data with the Reserved separators in it
        '---------------------------------------------------------
        Dim szProcName As String = ""
        Dim Col As Object
        Dim tmp() As String
        Dim Buffer As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AddColumnUsingString", "")
            Buffer = ""

            tmp = Data.Split(CChar("|"))

            ' And add to the string of all the table data.
            For Each Col In tmp
                Buffer = Col.ToString.Replace(ColumnSeparator, "").Replace(RowSeparator, "")

                If m_CurrentColumn = 0 Then
                    ' First in the row....do not leave an extra space in front of the text in the first column
                    m_data = m_data & Buffer
                Else
                    m_data = m_data & ColumnSeparator & Buffer
                End If

                m_CurrentColumn = m_CurrentColumn + 1
                If m_CurrentColumn > m_Columns Then
                    m_data = m_data & RowSeparator
                    m_CurrentColumn = 0
                End If
            Next

        Catch excep As Exception
            basMain.ShowError(excep, szProcName)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Drops the last character, taken to be the trailing column separator, and appends
    ''' RowSeparator. A buffer of one character or none, such as a lone tab, becomes just
    ''' RowSeparator.
    ''' </summary>
    Private Function FinaliseRow(ByVal szBuffer As String) As String
        '---------------------------------------------------------
        ' Purpose: Remove the final Column Separator and replace with the RowSeparator
        '---------------------------------------------------------
        Dim tmp As String

        tmp = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "FinaliseRow", "")

            If Len(szBuffer) > 1 Then
                tmp = Mid(szBuffer, 1, Len(szBuffer) - 1) & RowSeparator
            Else
                tmp = RowSeparator
            End If

            FinaliseRow = tmp

        Catch excep As Exception
            FinaliseRow = vbCr
        Finally
        End Try

    End Function

End Class
