' Prints one SQL Server table, read through SMO, into the shared printer document g_vsPrinter. The
' output is a column grid, with a description table and an extended-property table under each
' column where they exist, followed by optional sections for keys, triggers, indexes, checks,
' dependencies, permissions, properties and table-level extended properties. OutputTable is the
' entry point and calls the private section writers in a fixed order, each gated by the per-type
' object options. Each section builds its own clsGrid, prints a heading, adds cells row by row and
' flushes them with OutputBody. Every section checks g_OperationCancelled and calls DoEvents so a
' cancel takes effect between rows or sections, and exceptions go to ShowError instead of
' propagating. Option Compare Text makes every string comparison here case-insensitive, including
' the property-name tests.
Option Compare Text

Imports VSPrinter7Lib
Imports SQLServerPrint2005.basOutputCommon
Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.clsColors
Imports SQLServerPrint2005.basGeneral
Imports SQLServerPrint2005.clsEandD
Imports System.Globalization
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Server
Imports Microsoft.SqlServer.Management.Smo


Namespace OutputDatabaseObjects
Friend Module DatabaseObjectTable

#Region "Definitions"
    ''' <summary>
    ''' Passed to g_objTrace.SetContext at the start of each routine, together with the routine's
    ''' name, so traces identify this module.
    ''' </summary>
    Const COMPONENT_NAME As String = "DatabaseObjectTable"
    Const EOT = Chr(&H3)
    ''' <summary>
    ''' Applied to every grid built in this module, so all printed tables share the same border
    ''' setting.
    ''' </summary>
    Const TableBorder = VSPrinter7Lib.TableBorderSettings.tbAll

#End Region
    Private g_frmPreview As frmPreview
    Private m_CurrentIndent As Long
    Private m_CurrentIndentSpaces As Integer
    Private m_CurrentScriptingLanguage As enSupportedLanguages
    Private m_Indent As Integer
    Private m_IndentAt As Integer
    Private m_InScript As Boolean
    Private m_LastPageIndexed As Integer
    Private m_LineCountAfterScript As Integer
    Private m_LineNumberMargin As Integer
    Private m_lMax As Integer
    Private m_lValue As Integer

    Private m_OutputDivider As enDividers

    Private m_ParsingTag As Boolean
    Private m_Preview As Boolean
    Private m_PreviousToken As TokenEntry
    Private m_PrintingCodeLine As Boolean
    Private m_ProcessingStyleTag As Boolean
    Private m_Stream As System.IO.StreamReader


    'chabi variables
    Private m_ProductCode As Integer
    ''' <summary>
    ''' Filled only by the RegisteredKey event handler while Chabi runs. getChabi returns 0 when it
    ''' is still Nothing.
    ''' </summary>
    Private m_RegisteredCode As String
    Private m_RegisteredUser As String
    Private m_RegisteredVersion As String

    ''' <summary>
    ''' True after Initialise and until the first table has printed. While it is set, OutputTable
    ''' forces a new page and prints the column help paragraph once.
    ''' </summary>
    Private m_FirstTime As Boolean

    ''' <summary>
    ''' Declared WithEvents so the handlers at the end of this module receive its events. Chabi
    ''' assigns it only for the length of one call and then releases it.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala


    ''' <summary>
    ''' Call before a print run so that the next OutputTable call starts a fresh page and repeats
    ''' the column help text.
    ''' </summary>
    Friend Sub Initialise()
        m_FirstTime = True
    End Sub

#Region "Chabi"
    ''' <summary>
    ''' Returns m_ProductCode only if three tests pass: the user-name loop leaves isNotValid False,
    ''' the registered key has five dash-separated parts, and its third part is four hex digits
    ''' whose two halves equal the running assembly's major and minor version. Any other outcome
    ''' returns 0. For example, a third part of "020A" parses as major 2 and minor 10.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer


        ' Reset before Chabi runs, so a product code from an earlier call cannot be returned if no
        ' RegisteredProductCode event fires this time.
        m_ProductCode = 0
        ' Chabi drives clsChabiWala, whose event handlers set m_RegisteredCode, m_ProductCode and
        ' the user and version fields. The checks that follow read those fields.
        Chabi(UserName, RegistrationCode)

        Dim n As Integer
        Dim j As Integer

        Dim chorkey As Byte()
        chorkey = basMain.chorkey
        '-----------------------------------------------
        Dim chor As String()
        chor = getChor()

        Dim chor1 As Char()
        Dim userArray As Char()
        userArray = UserName.ToCharArray
        Dim isNotValid As Boolean
        '-----------------------------------------------

        isNotValid = True

        ' isNotValid starts True. Any decrypted entry that differs in length, or in some
        ' character, from the user name sets it to False, and nothing in the loop sets it back to
        ' True. The early exit happens only while it is still True.
        For n = 0 To chor.Length - 1
            'the user name gets decrypted
            chor1 = Decrypt(chor(n), chorkey, saltValue, initVector).ToCharArray
            ' Comparing lengths first keeps the character loop from indexing past the end of
            ' either array.
            If chor1.Length = UserName.Length Then
                For j = 0 To chor1.Length - 1
                    If userArray(j) <> chor1(j) Then
                        isNotValid = False
                        Exit For
                    End If
                Next
            Else
                isNotValid = False
            End If

            If isNotValid Then
                Exit For
            End If
        Next

        '-----------------------------------------------
        ' * if we do not get a pirated version then we validate the key.
        If isNotValid Then 'If pirated version STOP
            Return 0
        End If
        '-----------------------------------------------
        Dim registeredKey As String
        If m_RegisteredCode Is Nothing Then
            Return 0
        End If
        registeredKey = m_RegisteredCode
        Dim parts As String()
        ' Splitting a key such as "A-B-C-D-E" on '-' gives five parts. Any other count is
        ' rejected.
        parts = registeredKey.Split(New Char() {"-"c})

        'the key must have five parts
        If parts.Length <> 5 Then 'wrong key given
            Return 0
        End If

        'The third part indicates the version of the product
        Dim part As String
        Dim strMinor As String 'This shows the minor version of the product
        Dim Version As String  'Shows the version of the product

        part = parts(2)
        'Parts should be of 4 characters long always
        If part.Length <> 4 Then
            Return 0
        End If

        ' Characters 0-1 give the major version and characters 2-3 give the minor version, each
        ' parsed as hex. A non-hex character makes Int32.Parse throw. There is no handler here, so
        ' the exception reaches the Catch in OutputTable.
        Version = part.Substring(0, 2)
        strMinor = part.Substring(2)

        'convert the hex value of the version to numeric and check with the current version
        If Int32.Parse(Version, NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            Return 0
        End If

        'convert the hex value of the minor version to numeric and check with the current version
        If Int32.Parse(strMinor, NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            Return 0
        End If

        '----------------------------------------------

        Return m_ProductCode
    End Function

    ''' <summary>
    ''' Prints the Checks section. The heading is always printed, followed by "none" if there are no
    ''' checks. For each check it draws a name/description table and then a second table holding the
    ''' creation and modification dates, state, the enabled and checked marks, and the constraint
    ''' text.
    ''' </summary>
    Private Sub OutputChecks(ByVal oTable As Table)
        Dim oCheck As Check
        Dim g_objTableGrid As clsGrid
        Dim pstrProperties As String = ""


        Try

            ' The trace context is set first so that any failure below is attributed to this
            ' routine.
            g_objTrace.SetContext(COMPONENT_NAME, "OutputChecks")

            g_objTableGrid = New clsGrid
            ' Cancellation is tested before anything is printed, so a cancelled run produces no
            ' heading for this section.
            If g_OperationCancelled Then
                Exit Try
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Checks"))
            'if SMO returns nothing or the table actually has no checks defined
            If (oTable.Checks.Count = 0) Then
                OutputNone()
            Else
                With g_objTableGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    Dim oFont As clsFont
                    For Each oCheck In oTable.Checks


                        Dim headings() As String
                        'Draw column headings
                        oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                        .Indent = 0
                        .Alignment = VSPrinter7Lib.TextAlignSettings.taCenterMiddle
                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "NameValueColumnFormat"))
                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "NameValueColumnHeading"))

                        'set the indent for the tables after the first one
                        'use the length of the longest column title in the previous table
                        headings = g_objTableGrid.Format().Split(CChar(g_objTableGrid.ColumnSeparator))
                        ' The indent is one third of the value getIndent returns for column 1
                        ' under the format set just above. The result of '/' is a Double, which
                        ' the Indent property receives.
                        .Indent = getIndent(g_objTableGrid, 1) / 3

                        .OutputHeader()

                        ' getDescription is called only when the check has extended properties;
                        ' a check without them has no description.
                        If oCheck.ExtendedProperties.Count > 0 Then pstrProperties = getDescription(oCheck.ExtendedProperties) Else pstrProperties = ""

                        .AddColumns(oCheck.Name)
                        .AddColumns(pstrProperties)

                        .OutputBody(enFONTS.FONT_TEXT)
                        ' The second table for the check is bracketed by StartTable and EndTable,
                        ' and its format and header replace the name/value ones on the same grid.
                        .StartTable()
                        .Alignment = VSPrinter7Lib.TextAlignSettings.taLeftBottom
                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "ChecksColumnFormat"))
                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "ChecksColumnHeading"))

                        .OutputHeader()
                        .AddColumns(oCheck.CreateDate)
                        .AddColumns(oCheck.DateLastModified)
                        .AddColumns(oCheck.State.ToString)
                        ' IIf returns Object. True flags print as "X" and false ones as a single
                        ' space, so every row keeps the same number of cells.
                        .AddColumns(IIf(oCheck.IsEnabled, "X", " "))
                        .AddColumns(IIf(oCheck.IsChecked, "X", " "))
                        .AddColumns(oCheck.Text)

                        .OutputBody(enFONTS.FONT_TEXT)
                        .EndTable()
                        DrawPara("")
                        ' DoEvents lets a pending cancel set g_OperationCancelled, which is tested
                        ' straight after so the loop stops before the next check.
                        DoEvents()
                        If g_OperationCancelled Then
                            Exit For
                        End If
                    Next
                End With
            End If


            DoEvents()

        Catch ex As Exception

            ' Any exception ends this section only. OutputTable goes on with the sections after
            ' it.
            ShowError(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Prints the table-level extended properties as name/value rows. Unlike the other sections, it
    ''' prints nothing at all, not even a heading, when there are none.
    ''' </summary>
    Private Sub OutputExtendedProperties(ByVal oTable As Table)

        Dim oProperty As ExtendedProperty
        Dim g_objTableGrid As clsGrid


        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputExtendedProperties")

            g_objTableGrid = New clsGrid
            If g_OperationCancelled Then
                Exit Try
            End If

            If oTable.ExtendedProperties.Count > 0 Then

                OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

                With g_objTableGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    Dim oFont As clsFont

                    'Draw column headings
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                    'draw these headings

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                    .OutputHeader()

                    ' Each property makes one row of two cells, matching the two-column format set
                    ' above, and all rows are flushed together by the single OutputBody after the
                    ' loop.
                    For Each oProperty In oTable.ExtendedProperties
                        .AddColumns(oProperty.Name)
                        .AddColumns(oProperty.Value)
                    Next
                    .OutputBody(enFONTS.FONT_TEXT)

                End With


            End If

            DoEvents()

        Catch ex As Exception

            ShowError(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Prints the Foreign Keys section. Each key has a main row of five cells: name, first column,
    ''' checked, enabled and not-for-replication. Each further column of the key gets its own row,
    ''' with only the second cell filled.
    ''' </summary>
    Private Sub OutputForeignKeys(ByVal oTable As Table)

        Dim g_objTableGrid As clsGrid
        Dim bNotFirstColumn As Boolean
        Dim oForeignKey As ForeignKey
        Dim oFKColumn As ForeignKeyColumn

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputForeignKeys")

            g_objTableGrid = New clsGrid
            If g_OperationCancelled Then
                Exit Try
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "ForeignKeys"))

            ' With no keys, the heading is followed by "none", and Exit Try skips the grid
            ' entirely.
            If (oTable.ForeignKeys.Count = 0) Then
                OutputNone()
                Exit Try
            End If

            With g_objTableGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                Dim oFont As clsFont

                'Draw column headings
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "ForeignKeysColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "ForeignKeysColumnHeading"))

                .OutputHeader()

                For Each oForeignKey In oTable.ForeignKeys

                    .AddColumns(oForeignKey.Name)
                    ' A key with no columns still gets an empty second cell, so the row keeps its
                    ' five cells.
                    If oForeignKey.Columns.Count > 0 Then
                        oFKColumn = oForeignKey.Columns(0)
                        .AddColumns(oFKColumn.Name)
                    Else
                        .AddColumns("")
                    End If

                    .AddColumns(IIf(oForeignKey.IsChecked, "X", " "))
                    .AddColumns(IIf(oForeignKey.IsEnabled, "X", " "))
                    .AddColumns(IIf(oForeignKey.NotForReplication, "X", " "))

                    ' The flag starts True so the first column, already printed in the main row,
                    ' is skipped, and it becomes False after that. For a key on (A, B, C), the
                    ' main row shows A, then two rows follow with B and C in the second cell.
                    bNotFirstColumn = True
                    For Each oFKColumn In oForeignKey.Columns
                        If Not bNotFirstColumn Then
                            'display each of the other columns
                            .AddColumns("", oFKColumn.Name, "", "", "")
                        End If
                        bNotFirstColumn = False
                    Next

                    ' Exit For still reaches OutputBody below, so the rows added before the cancel
                    ' are printed.
                    DoEvents()
                    If g_OperationCancelled Then
                        Exit For
                    End If

                Next

                .OutputBody(enFONTS.FONT_TEXT)
            End With
        Catch ex As Exception

            ShowError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Prints every index of the table. The main row holds the name, first indexed column,
    ''' clustered and unique marks, and fill factor. Each further indexed column gets a row of its
    ''' own, using the same first-column skip as OutputForeignKeys.
    ''' </summary>
    Private Sub OutputIndices(ByVal oTable As Table)

        Dim g_objTableGrid As clsGrid
        Dim bNotFirstColumn As Boolean
        Dim oIndex As Index
        Dim oIndexedColumn As IndexedColumn

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputIndices")

            g_objTableGrid = New clsGrid
            If g_OperationCancelled Then
                Exit Try
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Indices"))

            ' No indexes gives the heading followed by "none", and no grid.
            If (oTable.Indexes.Count = 0) Then
                OutputNone()
                Exit Try
            End If

            With g_objTableGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                Dim oFont As clsFont

                'Draw column headings
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                'Draw first two columns of column headings

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "IndicesCommonFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "IndicesCommonHeading"))

                .OutputHeader()
                For Each oIndex In oTable.Indexes
                    'Output fixed start of row columns
                    .AddColumns(oIndex.Name)
                    If oIndex.IndexedColumns.Count > 0 Then
                        oIndexedColumn = oIndex.IndexedColumns(0)
                        .AddColumns(oIndexedColumn.Name)
                    Else
                        .AddColumns("")
                    End If

                    .AddColumns(IIf(oIndex.IsClustered, "X", " "))
                    .AddColumns(IIf(oIndex.IsUnique, "X", " "))
                    ' The fill factor is passed through as returned by SMO, without formatting.
                    .AddColumns(oIndex.FillFactor)

                    ' the index field in the constraint table is not script index.
                    bNotFirstColumn = True
                    For Each oIndexedColumn In oIndex.IndexedColumns
                        If Not bNotFirstColumn Then
                            .AddColumns("", oIndexedColumn.Name, "", "", "")
                        End If
                        bNotFirstColumn = False
                    Next

                    DoEvents()
                    If g_OperationCancelled Then
                        Exit For
                    End If
                Next

                .OutputBody(enFONTS.FONT_TEXT)
            End With

        Catch ex As Exception

            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prints only the indexes whose IndexKeyType is DriPrimaryKey, using the same row layout as
    ''' OutputIndices. It prints "none" both when the table has no indexes and when none of its
    ''' indexes is a primary key.
    ''' </summary>
    Private Sub OutputPrimaryKeys(ByVal oTable As Table)

        Dim g_objTableGrid As clsGrid
        Dim bNotFirstColumn As Boolean
        Dim oIndex As Index
        Dim oIndexedColumn As IndexedColumn

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputPrimaryKeys")

            g_objTableGrid = New clsGrid
            If g_OperationCancelled Then
                Exit Try
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "PrimaryKeys"))

            If (oTable.Indexes.Count = 0) Then
                OutputNone()
                Exit Try
            End If


            '***********************************************
            ' see if there are any primary indexes defined for this table
            Dim bPrimaryIndexExists As Boolean = False
            Dim oTableIndex As Index
            ' This pre-scan decides between "none" and a grid before any header is drawn, so an
            ' empty grid header is never printed.
            For Each oTableIndex In oTable.Indexes

                If oTableIndex.IndexKeyType = IndexKeyType.DriPrimaryKey Then
                    bPrimaryIndexExists = True
                End If
            Next

            '***********************************************

            If Not (bPrimaryIndexExists) Then
                OutputNone()
                Exit Try
            End If

            With g_objTableGrid

                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                Dim oFont As clsFont


                'Draw column headings
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PrimaryKeysColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PrimaryKeysColumnHeading"))

                .OutputHeader()

                For Each oIndex In oTable.Indexes

                    ' Non-primary indexes add no cells, but they still reach the DoEvents and
                    ' cancel test below.
                    If oIndex.IndexKeyType = IndexKeyType.DriPrimaryKey Then
                        .AddColumns(oIndex.Name)
                        If oIndex.IndexedColumns.Count > 0 Then
                            oIndexedColumn = oIndex.IndexedColumns(0)
                            .AddColumns(oIndexedColumn.Name)
                        Else
                            .AddColumns("")
                        End If

                        .AddColumns(IIf(oIndex.IsClustered, "X", " "))
                        .AddColumns(IIf(oIndex.IsUnique, "X", " "))

                        .AddColumns(oIndex.FillFactor)

                        ' the index field in the constraint table is not script index.
                        bNotFirstColumn = True
                        For Each oIndexedColumn In oIndex.IndexedColumns
                            If Not bNotFirstColumn Then
                                .AddColumns("", oIndexedColumn.Name, "", "", "")
                            End If
                            bNotFirstColumn = False
                        Next
                    End If

                    DoEvents()
                    If g_OperationCancelled Then
                        Exit For
                    End If
                Next

                .OutputBody(enFONTS.FONT_TEXT)
            End With
        Catch ex As Exception

            ShowError(ex)

        End Try


    End Sub
    ''' <summary>
    ''' Prints one table. It writes the main heading and a row per column, with optional description
    ''' and extended-property tables under each row. It then calls the section writers in the order
    ''' keys, triggers, indices, checks, dependencies, permissions, properties and extended
    ''' properties, each one gated by the object options for this type.
    ''' </summary>
    Friend Sub OutputTable(ByVal oTable As Table, ByVal Node As Windows.Forms.TreeNode)

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputTable")

            Dim g_ColumnGrid As clsGrid
            Dim objExtendedPropertyGrid As clsGrid
            Dim MyColumnCollection As ArrayList
            Dim strDefault As String
            Dim objDefault As DefaultConstraint
            Dim oFont As clsFont
            Dim sDescription As String 'stores the value of extended property
            Dim oDataSet As DataSet
            Dim oDataTable As DataTable

            g_ColumnGrid = New clsGrid
            ' This grid is replaced with a new instance each time a column needs a description or
            ' extended-property table.
            objExtendedPropertyGrid = New clsGrid

            MyColumnCollection = New ArrayList
            sDescription = ""
            strDefault = ""
            oDataTable = Nothing

            If g_OperationCancelled Then
                Exit Try
            End If

            If getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode) <> 7000 Then
            End If

            ' The shared printing mode is set before any heading is drawn.
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            Dim oOption As stObjectOption
            ' The options are looked up by the runtime type name of the SMO object.
            oOption = g_objOptions.ObjectOptions(TypeName(oTable))
            ' g_CurrentDatabase is also the connection used below by ExecuteWithResults for the
            ' extended-property query.
            g_CurrentDatabase = oTable.Parent

            g_CurrentObject = oTable

            If g_OperationCancelled Then
                Exit Try
            End If

            ' The first table of a run always starts a new page. Later tables do so only when
            ' dlPrintOnNewPage is set.
            If m_FirstTime Then
                PrepareNewPage()
            Else
                If oOption.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                    PrepareNewPage()
                End If
            End If
            ' sDescription is still empty at this point. Per-column descriptions are filled in
            ' later.
            OutputMainHeading(oTable, True, VSPrinter7Lib.TextAlignSettings.taJustMiddle, sDescription)
            If m_FirstTime Then
                DrawPara(getControlMessageText("OutputLayout", "TableColumnHelp"))
                m_FirstTime = False
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Columns"))

            With g_ColumnGrid
                .Initialise(g_vsPrinter)
                .Indent = 0
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                'Draw the column headings for the main column body and its extended properties
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "TableColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "TableColumnHeading"))
                .OutputHeader()

                'loop through the columns using the settings as in the program options
                If oOption.isRequired(enDetailLevel.dlSortFields) Then
                    Dim oTableColumn As Column
                    For Each oTableColumn In oTable.Columns
                        MyColumnCollection.Add(oTableColumn.Name)
                    Next
                    MyColumnCollection.Sort()
                End If
                If g_OperationCancelled Then
                    Exit Try
                End If


                'BOOKMARK: printing column definitions for the table
                For i As Integer = 0 To oTable.Columns.Count - 1
                    ' Reset for each column so one column's description never appears under the
                    ' next.
                    sDescription = ""
                    Dim oColumn As Column
                    If oOption.isRequired(enDetailLevel.dlSortFields) Then
                        oColumn = oTable.Columns(MyColumnCollection.Item(i))
                    Else
                        oColumn = oTable.Columns(i)
                    End If
                    DisplayStatus(oColumn.Name)

                    .AddColumns(oColumn.ID)
                    .AddColumns(oColumn.Name)

                    ' Length types show their maximum length, so a varchar of length 50 prints
                    ' "varchar(50)". Decimal and numeric show precision and scale, so precision 18
                    ' with scale 2 prints "decimal(18,2)". Every other type prints its name only.
                    Select Case oColumn.DataType.SqlDataType
                        Case SqlDataType.Char, SqlDataType.NChar, SqlDataType.NText, SqlDataType.NVarChar, SqlDataType.NVarCharMax, _
                             SqlDataType.VarBinary, SqlDataType.VarBinaryMax, SqlDataType.VarChar, SqlDataType.VarCharMax
                            .AddColumns(oColumn.DataType.Name & "(" & oColumn.DataType.MaximumLength & ")")
                        Case SqlDataType.Decimal, SqlDataType.Numeric
                            .AddColumns(oColumn.DataType.Name & "(" & oColumn.DataType.NumericPrecision.ToString & "," & oColumn.DataType.NumericScale.ToString & ")")
                        Case Else
                            .AddColumns(oColumn.DataType.Name)
                    End Select


                    .AddColumns(IIf(oColumn.Computed, "X", " "))
                    .AddColumns(IIf(oColumn.IsFullTextIndexed, "X", " "))
                    .AddColumns(IIf(oColumn.IsForeignKey, "X", " "))
                    .AddColumns(IIf(oColumn.Identity, "X", " "))
                    .AddColumns(IIf(oColumn.NotForReplication, "X", " "))
                    .AddColumns(IIf(oColumn.Nullable, "X", " "))
                    .AddColumns(IIf(oColumn.InPrimaryKey, "X", " "))
                    .AddColumns(IIf(oColumn.IsPersisted, "X", " "))
                    ' With no default constraint the cell is blank. Otherwise it holds the
                    ' constraint's text.
                    objDefault = oColumn.DefaultConstraint
                    If (objDefault Is Nothing) Then
                        strDefault = ""
                    Else
                        strDefault = objDefault.Text
                    End If
                    .AddColumns(strDefault)

                    ' Each column row is flushed immediately, so its description and
                    ' extended-property tables print directly under it.
                    .OutputBody(enFONTS.FONT_TEXT)
                    ' *****************************************************************************
                    'this is the position to insert column properties and extended properties
                    'for that column
                    '
                    'BOOKMARK: get column properties

                    oDataSet = g_CurrentDatabase.ExecuteWithResults("SELECT objtype, objname, name, value " & _
                                                        " FROM fn_listextendedproperty (NULL, 'schema','" & _
                                                        Replace(oTable.Schema, "'", "''") & "', 'table', '" & _
                                                        Replace(oTable.Name, "'", "''") & "', 'column', default)")
                    oDataTable = oDataSet.Tables(0)
                    Dim oDataRow As DataRow
                    ' The DataTable filter uses the same quote doubling for the column name.
                    Dim oRows() As DataRow = _
                        oDataTable.Select("objname='" & Replace(oColumn.Name, "'", "''") & "' and Name = 'MS_Description'")

                    ' A description is taken only when exactly one MS_Description row exists.
                    ' Item(3) is the value column of the query. With no such row, sDescription stays
                    ' empty and no description table is drawn.
                    If oRows.Length = 1 Then
                        oDataRow = oRows(0)

                        sDescription = CStr(oDataRow.Item(3))
                    End If

                    ' A non-empty description is printed as a one-column table in the comment
                    ' font, indented to the start of the main grid's column 1.
                    If Not sDescription = "" Then

                        objExtendedPropertyGrid = New clsGrid
                        Dim ColumnFormat As String = ""

                        With objExtendedPropertyGrid
                            .Initialise(g_vsPrinter)
                            .Indent = getIndent(g_ColumnGrid, 1)
                            .ColumnSeparator = vbTab
                            .RowSeparator = vbCr
                            .TableBorder = TableBorder

                            oFont = g_objOptions.Fonts.Font(enFONTS.FONT_COMMENT)
                            SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, False, False)

                            'Output the extended property column
                            .SetFormatUsingString(True, getControlMessageText("OutputLayout", "SingleColumnFormat"))
                            .AddColumns(sDescription, "")
                            .StartTable()
                            .OutputHeader()
                            .SetTableCells()
                            .OutputBody(enFONTS.FONT_COMMENT)
                            .EndTable()
                            '** for removing extra space between two tables
                            g_vsPrinter.CurrentY += 150
                        End With
                    End If


                    ' The remaining properties of the column, those other than MS_Description, are
                    ' printed only when dlPrintExtendedProperties is on.
                    If oOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                        oRows = _
                            oDataTable.Select("objname='" & Replace(oColumn.Name, "'", "''") & _
                                                "' and name <> 'MS_Description'")

                        If oRows.Length > 0 Then

                            objExtendedPropertyGrid = New clsGrid

                            With objExtendedPropertyGrid
                                .Initialise(g_vsPrinter)
                                .Indent = getIndent(g_ColumnGrid, 1)
                                .ColumnSeparator = vbTab
                                .RowSeparator = vbCr
                                .TableBorder = TableBorder

                                'Output the extended property column
                                Dim ColumnFormat As String = "< " & _
                                    getColumnWidth(g_ColumnGrid, 1).ToString & _
                                    "|< " & getColumnWidthAfterColumn(g_ColumnGrid, 2)
                                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, True, False)

                                .SetFormatUsingString(True, ColumnFormat)
                                .SetHeaderUsingString(getControlMessageText("OutputLayout", _
                                                                    "ExtendedPropertyValueColumnHeading"))

                                For Each oDataRow In oRows

                                    ' Item(2) is the property name and Item(3) the value,
                                    ' following the query's column order: objtype, objname, name,
                                    ' value.
                                    .AddColumns(oDataRow.Item(2))
                                    .AddColumns(oDataRow.Item(3))
                                Next
                                .StartTable()
                                .OutputHeader()
                                .SetTableCells()
                                .OutputBody(enFONTS.FONT_TEXT)
                                .EndTable()
                                DrawPara("")
                            End With
                        End If
                    End If

                    ' The cancel test comes before DoEvents, so a cancel raised during DoEvents
                    ' stops the loop at the next column.
                    If g_OperationCancelled Then
                        Exit For
                    End If
                    DoEvents()
                Next


                ' Both key sections depend on the same dlPrintKeys option. Primary keys always
                ' print before foreign keys.
                If oOption.isRequired(enDetailLevel.dlPrintKeys) And Not g_OperationCancelled Then
                    OutputPrimaryKeys(oTable)
                End If

                If oOption.isRequired(enDetailLevel.dlPrintKeys) And Not g_OperationCancelled Then
                    OutputForeignKeys(oTable)
                End If

                If oOption.isRequired(enDetailLevel.dlPrintTriggers) And Not g_OperationCancelled Then
                    OutputTriggers(oTable.Triggers)
                End If

                If oOption.isRequired(enDetailLevel.dlPrintIndices) And Not g_OperationCancelled Then
                    OutputIndices(oTable)
                End If

                If oOption.isRequired(enDetailLevel.dlPrintChecks) And Not g_OperationCancelled Then
                    OutputChecks(oTable)
                End If

                If oOption.isRequired(enDetailLevel.dlPrintDependencies) And Not g_OperationCancelled Then
                    OutputDependencies(oTable)
                End If
                DisplayStatus("")

                If oOption.isRequired(enDetailLevel.dlPrintPermissions) And Not g_OperationCancelled Then
                    OutputPermissions(oTable.EnumObjectPermissions())
                End If

                ' This section has no cancel test here. OutputProperties checks
                ' g_OperationCancelled itself before printing.
                If oOption.isRequired(enDetailLevel.dlPrintProperties) Then
                    OutputProperties(oTable)
                End If

                If oTable.ExtendedProperties.Count > 0 Then
                    ' A table whose only extended property is MS_Description gets no
                    ' extended-property section. Option Compare Text makes this name match
                    ' case-insensitive.
                    If oTable.ExtendedProperties.Count = 1 And _
                            oTable.ExtendedProperties(0).Name = "MS_Description" Then
                    Else
                        If oOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                            OutputExtendedProperties(oTable)
                        End If
                    End If
                End If

                DoEvents()

            End With

            oTable = Nothing
            g_ColumnGrid = Nothing
            oFont = Nothing

            DisplayStatus("")

        Catch ex As Exception

            ShowError(ex)

        End Try


    End Sub

    ''' <summary>
    ''' For each trigger, it prints a table of name, description, state and the
    ''' enabled/delete/insert/update marks. It then prints a property/value table of the trigger's
    ''' other properties and finally the trigger script.
    ''' </summary>
    Private Sub OutputTriggers(ByVal oTriggers As TriggerCollection)

        Dim oProperty As [Property]
        Dim g_objTableGrid As clsGrid
        Dim pstrProperties As String

        Dim oTrigger As Trigger
        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputTriggers")

            g_objTableGrid = New clsGrid
            pstrProperties = ""
            If g_OperationCancelled Then
                Exit Try
            End If


            OutputHeading(0, getControlMessageText("OutputLayout", "Triggers"))

            ' An empty collection gives the heading followed by "none".
            If (oTriggers.Count = 0) Then
                OutputNone()
                Exit Try
            End If

            For Each oTrigger In oTriggers


                Dim oFont As clsFont
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                ' This heading font is replaced at the SetFont inside the With block below, before
                ' any table cells are output.
                SetFont(oFont.Name, oFont.Size + 1, oFont.Foreground, True, oFont.Italic, False)

                ' As with checks, the description comes only from the trigger's own extended
                ' properties and is reset to empty for each trigger.
                If oTrigger.ExtendedProperties.Count > 0 Then pstrProperties = getDescription(oTrigger.ExtendedProperties) Else pstrProperties = ""

                With g_objTableGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    'Draw column headings
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "TriggersColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "TriggersColumnHeading"))

                    .StartTable()
                    .OutputHeader()

                    .AddColumns(oTrigger.Name)
                    .AddColumns(pstrProperties)

                    .AddColumns(oTrigger.State.ToString)

                    .AddColumns(IIf(oTrigger.IsEnabled, "X", " "))
                    .AddColumns(IIf(oTrigger.Delete, "X", " "))
                    .AddColumns(IIf(oTrigger.Insert, "X", " "))
                    .AddColumns(IIf(oTrigger.Update, "X", " "))

                    .OutputBody(enFONTS.FONT_TEXT)
                    .EndTable()
                End With

                DrawPara("")

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, True, oFont.Italic, True)

                With g_objTableGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder


                    'Draw column headings
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                    'draw these headings

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                    .OutputHeader()

                    For Each oProperty In oTrigger.Properties

                        Select Case oProperty.Name
                            ' Properties already shown in the first table or in the script are
                            ' left out of the property table. Option Compare Text lets "state"
                            ' match a property named "State".
                            Case "Name", "state", "Delete", "Insert", "Delete", "Update", "Text", "isEnabled"
                            Case Else
                                .AddColumns(oProperty.Name, oProperty.Value)
                        End Select


                        If g_OperationCancelled Then
                            Exit For
                        End If
                    Next
                    .OutputBody(enFONTS.FONT_TEXT)

                End With


                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, 10, oFont.Foreground, True, oFont.Italic, False)
                DrawPara("")
                OutputHeading(0, getControlMessageText("OutputLayout", "Script"))
                ' The script is the trigger's header and body joined by CRLF.
                OutputSQL(oTrigger.TextHeader & vbCrLf & oTrigger.TextBody, True)

                DoEvents()

                If g_OperationCancelled Then
                    Exit For
                End If
            Next
        Catch ex As Exception

            ShowError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Prints the table's SMO properties that the object options allow, in name order, as
    ''' readable-name/value rows. The two space-usage properties get a " KB" suffix.
    ''' </summary>
    Private Sub OutputProperties(ByVal oTable As Table)

        Dim lngCount As Integer
        Dim g_objTableGrid As clsGrid

        Dim strResult As String

        Dim oOption As stObjectOption
        Dim oProperty As [Property]

        Dim oSortedList As SortedList

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputProperties")

            g_objTableGrid = New clsGrid
            oSortedList = New SortedList

            If g_OperationCancelled Then
                Exit Try
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

            oOption = g_objOptions.ObjectOptions(TypeName(oTable))

            With g_objTableGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                Dim oFont As clsFont

                'Draw column headings
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, oFont.Bold, oFont.Italic, oFont.Underline)

                'draw these headings

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                .OutputHeader()

                'load the property collection into a sorted array object

                For Each oProperty In oTable.Properties
                    If oOption.isPropertyToOutput(oProperty.Name) Then
                        ' SortedList keeps its keys in order, which gives the alphabetical output.
                        ' Add throws on a duplicate name, and ShowError would then report it.
                        oSortedList.Add(oProperty.Name, oProperty)
                    End If
                Next

                'for each property, print its name and value
                For lngCount = 0 To oSortedList.Count - 1

                    oProperty = CType(oSortedList.GetByIndex(lngCount), [Property])
                    strResult = CStr(oProperty.Value)
                    Select Case oProperty.Name
                        ' These two values are printed with a unit suffix, so a value of 2048
                        ' shows as "2048 KB".
                        Case "DataSpaceUsed", "IndexSpaceUsed"
                            .AddColumns(toReadable(oProperty.Name), _
                                       strResult & " KB")
                        Case Else
                            .AddColumns(toReadable(oProperty.Name), _
                                       oProperty.Value)

                    End Select
                Next

                .OutputBody(enFONTS.FONT_TEXT)

            End With


        Catch ex As Exception

            ShowError(ex)

        End Try


    End Sub

    ''' <summary>
    ''' The clsChabiWala instance lives only for the ChabiWala call. While it is assigned, its
    ''' events reach the handlers below and fill the module fields that getChabi reads.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
        Dim oLicenseKey As New clsLicenseKey
        oChabiWala = New clsChabiWala
        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing
    End Sub

    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        ' This handler is the only place in this module that sets m_RegisteredCode.
        m_RegisteredCode = Key
    End Sub

    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        ' getChabi returns this value only when every one of its checks passes.
        m_ProductCode = ProductCode
    End Sub

    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        m_RegisteredUser = User
    End Sub

    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        ' The Short is widened to Integer and then turned into text, so 3 becomes "3".
        m_RegisteredVersion = CStr(CInt(Version))
    End Sub


#End Region


End Module

End Namespace
