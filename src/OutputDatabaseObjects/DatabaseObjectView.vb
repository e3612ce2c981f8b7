' Prints the detail report for one SQL Server view through the shared VSPrinter grid helpers.
' OutputView is the entry point: it writes the column table, each column's description and
' extended properties, and then the optional script, trigger, index, dependency, permission,
' property and extended-property sections that the view's object options switch on. Each section
' builds its own clsGrid on g_vsPrinter, sets the font, loads a format and header from
' OutputLayout message text, adds cells and flushes them with OutputBody. Before printing,
' getChabi sets the registration flag. m_FirstTime, reset by Initialise, forces a new page and the
' help paragraph on the first view after each reset.
Option Compare Text
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common


Imports VSPrinter7Lib
Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.basStringBinary
Imports SQLServerPrint2005.basOutputCommon
Imports SQLServerPrint2005.clsGrid

Namespace OutputDatabaseObjects
  Friend Module DatabaseObjectView
    ''' <summary>
    ''' Passed to g_objTrace.SetContext by every procedure so trace output names this module.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "DatabaseObjectView"
    Private Const EOT As String = Chr(3)

    ''' <summary>
    ''' One border setting shared by every grid in the module, so all tables print with the same
    ''' borders.
    ''' </summary>
    Private Const TableBorder As TableBorderSettings = TableBorderSettings.tbAll

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive clsChabiWala's events; Chabi assigns and
    ''' clears this field around a single ChabiWala call.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala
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
    ''' <summary>
    ''' Filled by oChabiWala_RegisteredKey; getChabi splits it into hyphen-separated parts to check
    ''' the version.
    ''' </summary>
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    ''' <summary>
    ''' Set by oChabiWala_RegisteredProductCode and returned by getChabi once every check passes;
    ''' getChabi zeroes it first.
    ''' </summary>
    Private m_ProductCode As Integer
    ''' <summary>
    ''' While True, the next OutputView always starts a new page and prints the TableColumnHelp
    ''' paragraph, then clears the flag.
    ''' </summary>
    Private m_FirstTime As Boolean


    ''' <summary>
    ''' Call before a print run so the first view printed gets a fresh page and the help paragraph
    ''' again.
    ''' </summary>
    Friend Sub Initialise()
      '---------------------
      m_FirstTime = True
    End Sub


    ''' <summary>
    ''' Lists every extended property of the view, MS_Description included, as name/value rows;
    ''' prints nothing, not even the heading, when there are none.
    ''' </summary>
    Private Sub OutputExtendedProperties(ByVal oView As View)
      '------------------------------------------------------

      Const THIS_PROC As String = "OutputExtendedProperties"
      Dim sMessage As String = ""
      Dim GridFont As clsFont
      Dim oExtendedProperty As ExtendedProperty
      Dim Grid As New clsGrid

      Try
        g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
        If g_OperationCancelled Then
          Exit Sub
        End If
        ' The heading is written only inside this test, so a view with no extended properties
        ' leaves no empty section.
        If oView.ExtendedProperties.Count > 0 Then
          OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

          With Grid
            .Initialise(g_vsPrinter)
            .ColumnSeparator = vbTab
            .RowSeparator = vbCr
            .TableBorder = TableBorder


            GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, GridFont.Italic, False)

            .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
            .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

            .OutputHeader(8)

            ' AddColumns is called once per cell, so each name/value pair fills one two-column row
            ' in the PropertyValueColumnFormat layout.
            For Each oExtendedProperty In oView.ExtendedProperties
              .AddColumns(oExtendedProperty.Name)
              .AddColumns(oExtendedProperty.Value)
            Next
            .OutputBody(enFONTS.FONT_TEXT, -1)
          End With
        End If
        DoEvents()
      Catch ex As Exception
        ShowError(ex, sMessage)
      End Try
    End Sub


    ''' <summary>
    ''' Prints one row per index with its name, first indexed column, clustered and unique flags and
    ''' fill factor, then one continuation row for each further indexed column.
    ''' </summary>
    Private Sub OutputIndices(ByVal oView As View)
      '------------------------------------------------
      Const THIS_PROC As String = "OutputIndices"
      Dim sMessage As String = ""
      Dim GridFont As clsFont
      Dim Grid As New clsGrid
      Dim oIndex As Index
      Dim oIndexedColumn As IndexedColumn
      Dim bFirstColumn As Boolean

      Try
        g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
        If g_OperationCancelled Then
          Exit Sub
        End If
        OutputHeading(0, getControlMessageText("OutputLayout", "Indices"))
        ' With no indexes the heading still prints, followed by the OutputNone marker, and no grid
        ' is built.
        If oView.Indexes.Count = 0 Then
          OutputNone()
          Exit Sub
        End If
        With Grid
          .Initialise(g_vsPrinter)
          .ColumnSeparator = vbTab
          .RowSeparator = vbCr
          .TableBorder = TableBorder


          GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
          SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, GridFont.Italic, False)

          .SetFormatUsingString(True, getControlMessageText("OutputLayout", "IndicesCommonFormat"))
          .SetHeaderUsingString(getControlMessageText("OutputLayout", "IndicesCommonHeading"))

          .OutputHeader(8)

          For Each oIndex In oView.Indexes
            .AddColumns(oIndex.Name)
            If oIndex.IndexedColumns.Count > 0 Then
              ' Only the first indexed column goes in the main row; an index with no columns gets
              ' an empty cell so the row keeps its column count.
              oIndexedColumn = oIndex.IndexedColumns(0)
              .AddColumns(oIndexedColumn.Name)
            Else
              .AddColumns("")
            End If

            ' "X" marks a true flag and a blank marks false.
            .AddColumns(IIf(oIndex.IsClustered, "X", " "))
            .AddColumns(IIf(oIndex.IsUnique, "X", " "))
            .AddColumns(oIndex.FillFactor)

            ' The flag skips the first column, already printed above, so only the second and later
            ' columns become continuation rows with the other four cells blank. For an index on
            ' (A, B, C) the rows are: name, A, flags, fill factor; then blank, B; then blank, C.
            bFirstColumn = True
            For Each oIndexedColumn In oIndex.IndexedColumns

              If Not bFirstColumn Then

                .AddColumns("", oIndexedColumn.Name, "", "", "")
              End If
              bFirstColumn = False
            Next
            ' DoEvents runs between indexes and the cancel flag is checked afterwards, so a cancel
            ' stops the listing after the current index while the rows already added are still
            ' flushed below.
            DoEvents()
            If g_OperationCancelled Then
              Exit For
            End If
          Next
          .OutputBody(enFONTS.FONT_TEXT, -1)
        End With
      Catch ex As Exception
        ShowError(ex, sMessage)
      End Try
    End Sub

    ''' <summary>
    ''' Prints the view's SMO properties that the object options select, sorted by name, as
    ''' name/value rows.
    ''' </summary>
    Private Sub OutputProperties(ByVal oView As View)
      '-------------------------------------------------

      Const THIS_PROC As String = "OutputProperties"
      Dim sMessage As String = ""
      Dim lIndex As Integer
      Dim GridFont As clsFont
      Dim Grid As New clsGrid
      Dim oObjectOption As stObjectOption
      Dim oProperty As [Property]
      Dim SortedProperties As New SortedList
      Dim sValue As String

      Try
        g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
        If g_OperationCancelled Then
          Exit Sub
        End If
        ' The options entry is looked up by the runtime type name of the view, so the same table
        ' of per-type settings serves every object kind.
        oObjectOption = g_objOptions.ObjectOptions(TypeName(oView))
        OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))
        With Grid
          .Initialise(g_vsPrinter)
          .ColumnSeparator = vbTab
          .RowSeparator = vbCr
          .TableBorder = TableBorder


          GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
          SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, GridFont.Italic, False)

          .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
          .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

          .OutputHeader(8)

          For Each oProperty In oView.Properties
            If oObjectOption.isPropertyToOutput(oProperty.Name) Then
              ' SortedList keeps its keys in order, so properties come out alphabetically by name
              ' whatever order SMO returns; a repeated name would make Add throw, and ShowError
              ' would catch it.
              SortedProperties.Add(oProperty.Name, oProperty)
            End If
          Next
          For lIndex = 0 To SortedProperties.Count - 1
            oProperty = SortedProperties.GetByIndex(lIndex)
            sValue = CStr(oProperty.Value)
            Select Case oProperty.Name
              ' These two properties get a " KB" suffix on their string form, so a DataSpaceUsed
              ' of 128 prints as "128 KB"; every other value is added unchanged.
              Case "DataSpaceUsed", "IndexSpaceUsed"
                .AddColumns(toReadable(oProperty.Name), sValue & " KB")
              Case Else
                .AddColumns(toReadable(oProperty.Name), oProperty.Value)

            End Select

          Next
          .OutputBody(enFONTS.FONT_TEXT, -1)
        End With
      Catch ex As Exception
        ShowError(ex, sMessage)
      End Try
    End Sub

    ''' <summary>
    ''' Prints the full report for one view: page break, main heading, column grid with per-column
    ''' description and extended-property sub-tables, then each optional section in a fixed order.
    ''' Node is not read here.
    ''' </summary>
    Friend Sub OutputView(ByVal oView As View, ByVal Node As TreeNode)
      '---------------------------------------------------------------
      Const THIS_PROC As String = "OutputView"
      Dim sMessage As String = ""
      Dim oRow() As DataRow
      Dim Row As DataRow
      Dim dsInfo As DataSet
      Dim TableScript As DataTable
      Dim iLine As Integer
      Dim GridFont As clsFont
      Dim oColumn As Column
      Dim GridColumns As New clsGrid
      Dim Grid As New clsGrid
      Dim oObjectOption As stObjectOption
      Dim oSortedFieldsCollection As New ArrayList
      Dim sTopicComment As String = ""
      Dim sExtendedProperties As String = ""
      Dim lCount As Integer

      Try
        g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
        If g_OperationCancelled Then
          Exit Sub
        End If
        ' getChabi returns 0 unless every registration check passes, so only the product codes
        ' 7000, 7001 or 7002 mark the copy as registered; any other result clears the flag.
        lCount = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
        If lCount = 7000 Or lCount = 7001 Or lCount = 7002 Then
          g_objOptions.Registration.Registered = True
        Else
          g_objOptions.Registration.Registered = False
        End If

        ' These globals are set before any output so helpers such as OutputMainHeading and
        ' OutputDependencies can read the current database and object.
        g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
        g_CurrentDatabase = oView.Parent
        g_CurrentObject = oView

        oObjectOption = g_objOptions.ObjectOptions(TypeName(oView))

        ' A new page is forced for the first view after Initialise, and afterwards only when this
        ' object type asks for one.
        If m_FirstTime Then
          PrepareNewPage()
        ElseIf oObjectOption.isRequired(enDetailLevel.dlPrintOnNewPage) Then
          PrepareNewPage()
        End If

        OutputMainHeading(oView, True, TextAlignSettings.taJustMiddle, sTopicComment)

        If m_FirstTime Then
          DrawPara(getControlMessageText("OutputLayout", "TableColumnHelp"))
          m_FirstTime = False
        End If
        OutputHeading(0, getControlMessageText("OutputLayout", "Columns"))


        With GridColumns
          .Initialise(g_vsPrinter)
          .Indent = 0
          .ColumnSeparator = vbTab
          .RowSeparator = vbCr
          .TableBorder = TableBorder

          GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
          SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, GridFont.Italic, False)

          .SetFormatUsingString(True, getControlMessageText("OutputLayout", "ViewColumnFormat"))
          .SetHeaderUsingString(getControlMessageText("OutputLayout", "ViewColumnHeading"))

          .OutputHeader(8)
          ' When sorting is on, only the names are sorted; the loop below fetches each column by
          ' name from that list, so the rows print alphabetically while the ID cell still shows
          ' each column's own ID.
          If oObjectOption.isRequired(enDetailLevel.dlSortFields) Then
            For Each oColumn In oView.Columns
              oSortedFieldsCollection.Add(oColumn.Name)
            Next
            oSortedFieldsCollection.Sort()
          End If
          If g_OperationCancelled Then
            Exit Sub
          End If
          ' Each pass adds one row and flushes it at once with OutputBody, so that the description
          ' and extended-property sub-tables for that column can print directly beneath its row.
          For iLine = 0 To oView.Columns.Count - 1
            sTopicComment = ""
            If oObjectOption.isRequired(enDetailLevel.dlSortFields) Then
              oColumn = oView.Columns.Item(oSortedFieldsCollection.Item(iLine))
            Else
              oColumn = oView.Columns.Item(iLine)
            End If
            .AddColumns(oColumn.ID)
            .AddColumns(oColumn.Name)
            Select Case oColumn.DataType.SqlDataType
              ' Character, Unicode and varbinary types print with their length, as varchar(50);
              ' decimal and numeric print precision and scale, as decimal(10,2); every other type
              ' prints its bare name.
              Case SqlDataType.Char, SqlDataType.VarChar, SqlDataType.NChar, SqlDataType.NVarChar, SqlDataType.NText, SqlDataType.NVarCharMax, SqlDataType.VarCharMax
                .AddColumns(oColumn.DataType.Name & "(" & oColumn.DataType.MaximumLength & ")")
              Case SqlDataType.VarBinary, SqlDataType.VarBinaryMax
                .AddColumns(oColumn.DataType.Name & "(" & oColumn.DataType.MaximumLength & ")")
              Case SqlDataType.Decimal, SqlDataType.Numeric
                .AddColumns(oColumn.DataType.Name & "(" & oColumn.DataType.NumericPrecision.ToString & "," & oColumn.DataType.NumericScale.ToString & ")")
              Case Else
                .AddColumns(oColumn.DataType.Name)
            End Select
            ' Eight flag cells follow in the order set by ViewColumnFormat: computed, full-text
            ' indexed, foreign key, identity, not for replication, nullable, in primary key and
            ' persisted.
            .AddColumns(IIf(oColumn.Computed, "X", " "))
            .AddColumns(IIf(oColumn.IsFullTextIndexed, "X", " "))
            .AddColumns(IIf(oColumn.IsForeignKey, "X", " "))
            .AddColumns(IIf(oColumn.Identity, "X", " "))
            .AddColumns(IIf(oColumn.NotForReplication, "X", " "))
            .AddColumns(IIf(oColumn.Nullable, "X", " "))
            .AddColumns(IIf(oColumn.InPrimaryKey, "X", " "))
            .AddColumns(IIf(oColumn.IsPersisted, "X", " "))


            .OutputBody(enFONTS.FONT_TEXT, -1)


            ' fn_listextendedproperty returns the column-level extended properties of every column
            ' of this view; the schema and view names have each single quote doubled so a name
            ' containing a quote stays inside the SQL literal. The query runs again for each
            ' column.
            dsInfo = g_CurrentDatabase.ExecuteWithResults("SELECT objtype, objname, name, value " _
                                               & " FROM fn_listextendedproperty (NULL, 'schema','" & oView.Schema.Replace("'", "''") _
                                               & "', 'view', '" & oView.Name.Replace("'", "''") _
                                               & "', 'column', default)")

            TableScript = dsInfo.Tables(0)


            ' The DataTable filter narrows the rows to this column's MS_Description; the column
            ' name's quotes are doubled for the filter syntax. Row(3) is the value column, since
            ' the SELECT order is objtype, objname, name, value.
            oRow = TableScript.Select("objname='" & oColumn.Name.Replace("'", "''") & "' and Name = 'MS_Description'")
            ' A description is shown only when exactly one matching row exists; with none,
            ' sTopicComment stays empty from the reset at the top of the loop and no sub-table
            ' prints.
            If oRow.Length = 1 Then
              Row = oRow(0)
              sTopicComment = Row(3)
            End If

            If sTopicComment <> "" Then
              Grid = New clsGrid
              sExtendedProperties = ""
              With Grid
                .Initialise(g_vsPrinter)
                ' The description table is indented by getIndent for column 1 of GridColumns, so
                ' it sits under the column grid rather than at the page margin.
                .Indent = getIndent(GridColumns, 1)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_COMMENT)
                SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, False, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "SingleColumnFormat"))
                .AddColumns(sTopicComment, "")
                .StartTable()
                .OutputHeader(8)
                .SetTableCells()
                .OutputBody(enFONTS.FONT_COMMENT, -1)
                .EndTable()
                ' Adds a fixed vertical gap after the description table before the next output.
                g_vsPrinter.CurrentY = g_vsPrinter.CurrentY + 150
              End With
            End If


            If oObjectOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
              ' All of this column's extended properties except MS_Description, which was already
              ' printed above, go into a second sub-table.
              oRow = TableScript.Select("objname='" & oColumn.Name.Replace("'", "''") & "' and name <> 'MS_Description'")
              If oRow.Length > 0 Then
                Grid = New clsGrid
                With Grid
                  .Initialise(g_vsPrinter)
                  .Indent = getIndent(GridColumns, 1)
                  .ColumnSeparator = vbTab
                  .RowSeparator = vbCr
                  .TableBorder = TableBorder

                  ' The two-column format is built from GridColumns: the first width comes from
                  ' its column 1 and the second from getColumnWidthAfterColumn for column 2, so
                  ' the sub-table lines up with the column grid.
                  sExtendedProperties = "< " & getColumnWidth(GridColumns, 1).ToString & "|< " & getColumnWidthAfterColumn(GridColumns, 2)

                  GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                  SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, True, False)

                  .SetFormatUsingString(True, sExtendedProperties)
                  .SetHeaderUsingString(getControlMessageText("OutputLayout", "ExtendedPropertyValueColumnHeading"))

                  For Each Row In oRow
                    ' Row(2) is the property name and Row(3) its value, following the order of the
                    ' SELECT list.
                    .AddColumns(Row(2))
                    .AddColumns(Row(3))
                  Next
                  .StartTable()
                  .OutputHeader(8)
                  .SetTableCells()
                  .OutputBody(enFONTS.FONT_TEXT, -1)
                  .EndTable()
                  DrawPara("")
                End With
              End If
            End If

            ' A cancel ends the column loop after the current column's sub-tables; the sections
            ' below each test the flag again and are skipped.
            If g_OperationCancelled Then Exit For
            DoEvents()
          Next
        End With
        If oObjectOption.isRequired(enDetailLevel.dlPrintScript) And Not g_OperationCancelled Then
          ' The script is the view's header text followed by its body on a new line, passed to
          ' OutputSQL.
          OutputScript(oView.TextHeader & vbCrLf & oView.TextBody)
        End If

        If oObjectOption.isRequired(enDetailLevel.dlPrintTriggers) And Not g_OperationCancelled Then
          OutputTriggers(oView.Triggers)
        End If


        If oObjectOption.isRequired(enDetailLevel.dlPrintIndices) And Not g_OperationCancelled Then
          OutputIndices(oView)
        End If
        If oObjectOption.isRequired(enDetailLevel.dlPrintDependencies) And Not g_OperationCancelled Then
          OutputDependencies(oView)
        End If

        If oObjectOption.isRequired(enDetailLevel.dlPrintPermissions) And Not g_OperationCancelled Then
          OutputPermissions(oView.EnumObjectPermissions)
        End If

        ' Unlike the other sections, this call does not test the cancel flag here, but
        ' OutputProperties returns at once when the flag is set.
        If oObjectOption.isRequired(enDetailLevel.dlPrintProperties) Then
          OutputProperties(oView)
        End If
        If oView.ExtendedProperties.Count > 0 Then
          ' The section is skipped when the only extended property is MS_Description; any other
          ' set, even one that includes MS_Description, prints in full.
          If Not (oView.ExtendedProperties.Count = 1 And oView.ExtendedProperties(0).Name = "MS_Description") Then
            If oObjectOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then OutputExtendedProperties(oView)
          End If
        End If

        DisplayStatus("")
        DoEvents()

        ' The local references are cleared before the final status reset; this does not affect the
        ' caller's View object.
        oView = Nothing
        GridColumns = Nothing
        GridFont = Nothing
        DisplayStatus("")
      Catch ex As Exception
        ShowError(ex, sMessage)
      End Try
    End Sub

    ''' <summary>
    ''' Prints a Script heading and hands the SQL text to OutputSQL for formatting.
    ''' </summary>
    Private Sub OutputScript(ByVal SQL As String)
      '-----------------------------------------
      Const THIS_PROC As String = "OutputScript"
      Dim sMessage As String = ""

      Try
        g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
        If g_OperationCancelled Then
          Exit Sub
        End If
        OutputHeading(0, getControlMessageText("OutputLayout", "Script"))
        OutputSQL(SQL, True)
        DoEvents()
      Catch ex As Exception
        ShowError(ex, sMessage)
      End Try
    End Sub

    ''' <summary>
    ''' Prints each trigger in turn as a summary row, a table of its remaining properties and its
    ''' script.
    ''' </summary>
    Private Sub OutputTriggers(ByVal oTriggers As TriggerCollection)
      ' output the triggers on a table or view object
      Const THIS_PROC As String = "OutputTriggers"
      Dim sMessage As String = ""
      Dim oTrigger As Trigger
      Dim GridFont As clsFont
      Dim oProperty As [Property]
      Dim GridTrigger As New clsGrid
      Dim sTopicComment As String = ""

      Try
        g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")
        If g_OperationCancelled Then
          Exit Sub
        End If
        OutputHeading(0, getControlMessageText("OutputLayout", "Triggers"))

        ' An empty collection prints the heading and the OutputNone marker only.
        If oTriggers.Count = 0 Then
          OutputNone()
          Exit Sub
        End If
        For Each oTrigger In oTriggers
          GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
          SetFont(GridFont.Name, GridFont.Size + 1, GridFont.Foreground, True, GridFont.Italic, False)


          If oTrigger.ExtendedProperties.Count > 0 Then
            ' The description comes from getDescription only when the trigger has extended
            ' properties; sTopicComment is not reset between triggers.
            sTopicComment = getDescription(oTrigger.ExtendedProperties)
          End If
          ' The same GridTrigger object serves both tables for each trigger; Initialise runs again
          ' before the second table so it starts with fresh settings.
          With GridTrigger
            .Initialise(g_vsPrinter)
            .ColumnSeparator = vbTab
            .RowSeparator = vbCr
            .TableBorder = TableBorder


            GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, GridFont.Italic, False)

            .SetFormatUsingString(True, getControlMessageText("OutputLayout", "TriggersColumnFormat"))
            .SetHeaderUsingString(getControlMessageText("OutputLayout", "TriggersColumnHeading"))

            .StartTable()

            .OutputHeader(8)

            .AddColumns(oTrigger.Name)
            .AddColumns(sTopicComment)
            ' State prints as the name of its enum value; the enabled, delete, insert and update
            ' flags use "X" for true and a blank for false.
            .AddColumns(oTrigger.State.ToString)
            .AddColumns(IIf(oTrigger.IsEnabled, "X", " "))
            .AddColumns(IIf(oTrigger.Delete, "X", " "))
            .AddColumns(IIf(oTrigger.Insert, "X", " "))
            .AddColumns(IIf(oTrigger.Update, "X", " "))

            .OutputBody(enFONTS.FONT_TEXT, -1)
            .EndTable()
          End With

          DrawPara("")

          GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
          SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, True, GridFont.Italic, True)

          With GridTrigger
            .Initialise(g_vsPrinter)
            .ColumnSeparator = vbTab
            .RowSeparator = vbCr
            .TableBorder = TableBorder

            GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            SetFont(GridFont.Name, GridFont.Size, GridFont.Foreground, False, GridFont.Italic, False)

            .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
            .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

            .OutputHeader(8)
            For Each oProperty In oTrigger.Properties
              Select Case oProperty.Name
                ' Option Compare Text makes this Select Case ignore case, so "state" and
                ' "isEnabled" match State and IsEnabled; these properties already appear in the
                ' summary row, and Text is printed as the script below.
                Case "Name", "state", "Delete", "Insert", "Delete", "Update", "Text", "isEnabled"
                  'do nothing
                Case Else
                  .AddColumns(oProperty.Name, oProperty.Value)
              End Select
              ' A cancel stops adding properties, but the rows already added are still flushed,
              ' and the check after the script then leaves the trigger loop.
              If g_OperationCancelled Then Exit For
            Next
            .OutputBody(enFONTS.FONT_TEXT, -1)
          End With
          GridFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
          SetFont(GridFont.Name, 10, GridFont.Foreground, True, GridFont.Italic, False)
          DrawPara("")
          OutputHeading(0, getControlMessageText("OutputLayout", "Script"))

          ' The trigger script is its header and body joined by a line break, in the same way as
          ' the view script.
          OutputSQL(oTrigger.TextHeader & vbCrLf & oTrigger.TextBody, True)
          DoEvents()
          If g_OperationCancelled Then Exit For
        Next
      Catch ex As Exception
        ShowError(ex, sMessage)
      End Try
    End Sub

    ''' <summary>
    ''' Returns m_ProductCode only when the user name matches no entry of the list from getChor and
    ''' the key's version matches the running application; every failed check returns 0.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
      '------------------------------------------------------------------------------------------------
      Dim lValue As Integer
      Dim i As Integer
      Dim chor() As String
      Dim chor2() As Char
      Dim chor3() As Char
      Dim chorkey() As Byte
      Dim blnValid As Boolean
      Dim UserLen As Integer
      Dim key As String
      Dim code As Integer
      Dim strEndDate As String
      Dim x As Integer

      Dim sKey() As String
      Dim sMajor As String
      Dim sMinor As String
      Dim sVersion As String


      ' Cleared first so a product code left from an earlier call cannot be returned when no
      ' RegisteredProductCode event fires this time.
      m_ProductCode = 0

      ' The event handlers below store the registered key, user, version and product code in
      ' module fields that the checks after this call read.
      Chabi(UserName, RegistrationCode)


      chorkey = basMain.chorkey
      chor = getChor()
      chor3 = UserName.ToCharArray
      blnValid = True
      ' Each entry of getChor is decrypted with chorkey, saltValue and initVector and compared
      ' character by character with the user name; a difference in length counts as a mismatch.
      For lValue = 0 To chor.Length - 1
        blnValid = True
        chor2 = clsEandD.Decrypt(chor(lValue), chorkey, saltValue, initVector).ToCharArray
        If chor2.Length = UserName.Length Then
          For i = 0 To chor2.Length - 1
            If chor3(i) <> chor2(i) Then
              blnValid = False
              Exit For
            End If
          Next
        Else
          blnValid = False
        End If
        If blnValid Then Exit For
      Next
      ' A full match with any entry returns 0. If the list is empty, the loop never runs and
      ' blnValid keeps its initial True, so the result is also 0.
      If blnValid Then
        Return 0
      End If
      If m_RegisteredCode Is Nothing Then
        Return 0
      End If
      ' For the checks below, a key with five hyphen-separated parts whose third part is "020A"
      ' gives major 2 and minor 10. The result passes only when those values equal the running
      ' application's version.
      sKey = m_RegisteredCode.Split("-")
      'there should be 5 parts.
      If sKey.Length <> 5 Then
        Return 0
      End If
      sVersion = sKey(2)
      'there should be 2 characters for the major revision number and 2 characters for the minor revision number.
      If sVersion.Length <> 4 Then
        Return 0
      End If
      sMajor = sVersion.Substring(0, 2)
      sMinor = sVersion.Substring(2)

      'the major revision number.
      If Int32.Parse(sMajor, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
        Return 0
      End If
      If Int32.Parse(sMinor, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
        Return 0
      End If
      Return m_ProductCode
    End Function


    ''' <summary>
    ''' The WithEvents field must hold the instance while ChabiWala runs so the Handles procedures
    ''' receive its events; setting it back to Nothing detaches them again.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
      Dim oLicenseKey As clsLicenseKey

      oLicenseKey = New clsLicenseKey
      oChabiWala = New clsChabiWala()
      oChabiWala.ChabiWala(UserName, RegistrationCode)
      oChabiWala = Nothing
    End Sub


    ''' <summary>
    ''' Stores the key that getChabi splits to check the version.
    ''' </summary>
    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
      '--------------------------------------------------------------------------------------

      m_RegisteredCode = Key
    End Sub

    ''' <summary>
    ''' Stores the reported version as text in m_RegisteredVersion.
    ''' </summary>
    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
      '--------------------------------------------------------------------------------------------------

      m_RegisteredVersion = Version
    End Sub

    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
      '--------------------------------------------------------------------------------------------

      m_RegisteredUser = User
    End Sub

    ''' <summary>
    ''' Supplies the value getChabi returns once every check passes.
    ''' </summary>
    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
      '-----------------------------------------------------------------------------------------------------------------
      m_ProductCode = ProductCode
    End Sub

  End Module
End Namespace
