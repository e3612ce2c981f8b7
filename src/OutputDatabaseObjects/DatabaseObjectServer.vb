' Prints the details of a SQL Server instance into the report, using shared printer, grid and font
' helpers. OutputServer is the entry point. It refreshes the registration flag through getChabi
' and starts a new page when needed. It then prints the main heading and calls the sections in a
' fixed order: properties, information, settings, user options, configuration and explicit
' permissions. Most sections check the cancel flag, print a heading and fill a clsGrid with
' name/value rows, sorted by name through a SortedList. The clsChabiWala events fill module fields
' that getChabi reads afterwards.
Option Compare Text

Imports System.IO
Imports SQLServerPrint2005.basOutputCommon
Imports SQLServerPrint2005.basSQLDMO
Imports SQLServerPrint2005.basStringBinary
Imports SQLServerPrint2005.basDataTypes
Imports SQLServerPrint2005.basObjectAttributes
Imports SQLServerPrint2005.clsOptions
Imports SQLServerPrint2005.basOutput
Imports SQLServerPrint2005.basSQL
Imports SQLServerPrint2005.basDistinct
Imports SQLServerPrint2005.basQuery
Imports System.Windows.Forms
Imports VSPrinter7Lib
Imports VSPDFLib
Imports System.Data.SqlClient
Imports SQLServerPrint2005.clsCustomMessageBox
Imports SQLServerPrint2005.clsError
Imports SQLServerPrint2005.clsTrace
Imports System.Data
Imports System.Data.Odbc

Imports Microsoft.SqlServer.Management
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization

Namespace OutputDatabaseObjects

Friend Module DatabaseObjectServer

#Region "Variable Definitions"

    ''' <summary>
    ''' Passed with each method's ME_NAME to g_objTrace.SetContext, so trace output can name both
    ''' the module and the method.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "DatabaseObjectServer"
    ''' <summary>
    ''' Holds the end-of-text control character, Chr(3).
    ''' </summary>
    Private Const EOT As String = Chr(3)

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
    ''' <summary>
    ''' Filled by the RegisteredKey event and split by getChabi. It starts as an empty string, so it
    ''' is Nothing only if the event itself passes Nothing.
    ''' </summary>
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    Private m_Stream As StreamReader

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its events while Chabi holds an
    ''' instance. Chabi sets it back to Nothing afterwards.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala
    ''' <summary>
    ''' getChabi resets this to 0 and the RegisteredProductCode event sets it. getChabi returns it
    ''' only when the version check passes.
    ''' </summary>
    Private m_ProductCode As Integer
    ''' <summary>
    ''' Set by Initialise and cleared by the first OutputServer call, so only that first call is
    ''' forced onto a new page.
    ''' </summary>
    Private m_FirstTime As Boolean

    ''' <summary>
    ''' Every grid in this module uses this one border setting.
    ''' </summary>
    Const TableBorder As TableBorderSettings = TableBorderSettings.tbAll

#End Region

    '---------------------------------------------------------------------------------------------------------------
    '   Scope       :	Friend
    '
    '   Purpose     :   Marks the next server output as the first one.
    '
    '   Inputs      : 
    '
    '   Returns     : 
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date       Reason
    '       25.08.06   Function created 
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub Initialise()
        ' Call this before a run so that the next OutputServer starts a fresh page even when the
        ' print-on-new-page option is off.
        m_FirstTime = True
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output the properties of the server.
    '
    '   Inputs      : oServer
    '
    '   Returns     : Nothing
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputProperties(ByVal oServer As Server)
        ' Passed to the trace context and to ShowError, so an error report names this method.
        Const ME_NAME As String = "OutputProperties"

        Dim iCounter As Integer
        Dim oFont As clsFont
        Dim oGrid As New clsGrid

        Dim oOptions As stObjectOption
        Dim oProperty As Smo.Property
        Dim oSortedList As New SortedList
        Dim szValue As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            ' Checked before the heading is printed, so a cancelled run adds nothing for this
            ' section.
            If g_OperationCancelled Then Exit Sub

            OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

            '
            '   Get the options for the server object.
            '
            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))
            ' The options are looked up under the server object's type name. Here they are used
            ' only to filter which properties are printed.
            With oGrid
                .Initialise(g_vsPrinter)
                ' Grid cells are separated by tabs and rows by carriage returns. These settings
                ' are repeated for every grid in the module.
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                ' The text font is made current before the header and rows are formatted, so the
                ' whole table uses it.
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                ' The column layout comes from message text, so the layout can change without
                ' touching this code.
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader()
                '
                '   Get the properties. 
                '
                For Each oProperty In oServer.Properties
                    ' Only this section filters its rows through the options. The information,
                    ' settings and user-option sections list every property.
                    If oOptions.isPropertyToOutput(oProperty.Name) Then
                        ' The SortedList is keyed by property name, so rows come out in name
                        ' order. A repeated name would make Add throw, and that would end the
                        ' section through ShowError.
                        oSortedList.Add(oProperty.Name, oProperty)
                    End If
                Next oProperty

                ' The loop walks by index because GetByIndex returns entries in key order. For
                ' example, "Collation" added before "BuildNumber" still prints after it.
                For iCounter = 0 To oSortedList.Count - 1
                    oProperty = oSortedList.GetByIndex(iCounter)
                    If oProperty.Value Is Nothing Then
                        szValue = ""
                    Else
                        szValue = oProperty.Value.ToString
                    End If
                    ' The name is passed through toReadable for display. The raw Value object goes
                    ' to the grid as the second column.
                    .AddColumns(toReadable(oProperty.Name), oProperty.Value)
                Next iCounter

                ' Nothing is printed after the header until this call emits the rows collected
                ' above.
                .OutputBody()
            End With
        Catch ex As Exception
            ' The exception is caught here, so OutputServer carries on with its next section after
            ' the error is reported.
            ShowError(ex, ME_NAME)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output the information properties of the server.
    '
    '   Inputs      : oServer
    '
    '   Returns     : Nothing
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputInformationProperties(ByVal oServer As Server)
        ' The same flow as OutputProperties, but it reads the Information property collection and
        ' applies no option filter.
        Const ME_NAME As String = "OutputInformationProperties"

        Dim szErrorText As String = ""
        Dim iCounter As Integer
        Dim oFont As clsFont
        Dim oGrid As New clsGrid

        Dim oOptions As stObjectOption
        Dim oProperty As Smo.Property
        Dim oSortedList As New SortedList
        Dim szValue As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            If g_OperationCancelled Then
                Exit Sub
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Information"))

            '
            '   Get the options for the server object.
            '
            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))
            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader()
                '
                '   Get the properties. 
                '
                For Each oProperty In oServer.Information.Properties
                    ' Every information property is added, whatever the options say. A repeated
                    ' name would throw, and the catch below would end the section.
                    oSortedList.Add(oProperty.Name, oProperty)
                Next oProperty

                For iCounter = 0 To oSortedList.Count - 1
                    oProperty = oSortedList.GetByIndex(iCounter)
                    If oProperty.Value Is Nothing Then
                        szValue = ""
                    Else
                        szValue = oProperty.Value.ToString
                    End If
                    ' Each row pairs the readable property name with its raw value, in name order.
                    .AddColumns(toReadable(oProperty.Name), oProperty.Value)
                Next iCounter

                .OutputBody()
            End With
        Catch ex As Exception
            ' Errors are reported with an empty text, not with ME_NAME.
            ShowError(ex, szErrorText)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output the configuration values of the server.
    '
    '   Inputs      : oServer
    '
    '   Returns     : Nothing
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputConfiguration(ByVal oServer As Server)
        ' Builds two grids. oGrid2 lists each configuration entry's display name and description,
        ' and oGrid prints an indented detail table under each entry.
        Const ME_NAME As String = "OutputConfiguration"

        Dim szErrorText As String = ""
        Dim iCounter As Integer
        Dim oFont As clsFont
        Dim oGrid As New clsGrid, oGrid2 As New clsGrid

        Dim oOptions As stObjectOption
        Dim oConfig As Smo.ConfigProperty
        Dim oSortedList As New SortedList
        Dim szValue As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            If g_OperationCancelled Then
                Exit Sub
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Configuration"))

            '
            '   Get the options for the server object.
            '
            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))
            ' The outer grid is set up once. Its rows are emitted one configuration entry at a
            ' time inside the loop below.
            With oGrid2
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "NameDescriptionFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "NameDescriptionHeading"))
                .OutputHeader()
                '
                '   Get the properties. 
                '
                For Each oConfig In oServer.Configuration.Properties
                    ' Keyed by DisplayName, so the entries print alphabetically by their display
                    ' name, not by any internal name.
                    oSortedList.Add(oConfig.DisplayName, oConfig)
                Next

                For iCounter = 0 To oSortedList.Count - 1
                    oConfig = oSortedList.GetByIndex(iCounter)
                    If oConfig.DisplayName Is Nothing Then
                        szValue = ""
                    Else
                        szValue = oConfig.DisplayName.ToString
                    End If
                    ' One outer row per entry: the display name and its description.
                    .AddColumns(oConfig.DisplayName, oConfig.Description)

                    ' Called for each entry, so that entry's description row prints just before
                    ' its detail table.
                    .OutputBody()

                    With oGrid
                        ' The same oGrid instance is initialised again for every entry, so each
                        ' detail table is set up from scratch.
                        .Initialise(g_vsPrinter)
                        ' The indent is derived from the outer grid at level 1, so each detail
                        ' table sits one step in from its description row.
                        .Indent = getIndent(oGrid2, 1)
                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorder

                        oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        ' Same font as the outer grid, but with italic forced on to mark the
                        ' detail rows.
                        SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, True, False)
                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "ExtendedPropertyValueColumnFormat"))
                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "ExtendedPropertyValueColumnHeading"))
                        '
                        '   Get the properties. 
                        '
                        .AddColumns("Config Value", oConfig.ConfigValue)
                        .AddColumns("Run Value", oConfig.RunValue)
                        .AddColumns("Minimum", oConfig.Minimum)
                        .AddColumns("Maximum", oConfig.Maximum)
                        .AddColumns("IsAdvanced", oConfig.IsAdvanced)
                        .AddColumns("IsDynamic", oConfig.IsDynamic)

                        ' The inner table runs StartTable, OutputHeader, SetTableCells, OutputBody
                        ' and EndTable in that order. The outer grid uses only OutputHeader and
                        ' OutputBody.
                        .StartTable()
                        .OutputHeader()
                        .SetTableCells()
                        .OutputBody()

                        .EndTable()

                        ' An empty paragraph separates one entry's detail table from the next
                        ' entry.
                        DrawPara("")
                    End With
                Next iCounter

            End With

            ' Lets the window process pending messages after this long section.
            DoEvents()
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output the settings properties of the server.
    '
    '   Inputs      : oServer
    '
    '   Returns     : Nothing
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputSettingsProperties(ByVal oServer As Server)
        ' The same flow as OutputInformationProperties, applied to the server's Settings property
        ' collection.
        Const ME_NAME As String = "OutputSettingsProperties"

        Dim szErrorText As String = ""
        Dim iCounter As Integer
        Dim oFont As clsFont
        Dim oGrid As New clsGrid

        Dim oOptions As stObjectOption
        Dim oProperty As Smo.Property
        Dim oSortedList As New SortedList
        Dim szValue As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            If g_OperationCancelled Then
                Exit Sub
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "Settings"))

            '
            '   Get the options for the server object.
            '
            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))
            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader()
                '
                '   Get the properties. 
                '
                For Each oProperty In oServer.Settings.Properties
                    ' No option filter is applied here, so every settings property is listed.
                    oSortedList.Add(oProperty.Name, oProperty)
                Next oProperty

                For iCounter = 0 To oSortedList.Count - 1
                    oProperty = oSortedList.GetByIndex(iCounter)
                    If oProperty.Value Is Nothing Then
                        szValue = ""
                    Else
                        szValue = oProperty.Value.ToString
                    End If
                    .AddColumns(toReadable(oProperty.Name), oProperty.Value)
                Next iCounter

                .OutputBody()
            End With
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub


    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output the user options of the server.
    '
    '   Inputs      : oServer
    '
    '   Returns     : Nothing
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputUserOptions(ByVal oServer As Server)
        ' The same flow as OutputSettingsProperties, applied to the server's UserOptions property
        ' collection.
        Const ME_NAME As String = "OutputUserOptions"

        Dim szErrorText As String = ""
        Dim iCounter As Integer
        Dim oFont As clsFont
        Dim oGrid As New clsGrid

        Dim oOptions As stObjectOption
        Dim oProperty As Smo.Property
        Dim oSortedList As New SortedList
        Dim szValue As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            If g_OperationCancelled Then
                Exit Sub
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "UserOptions"))

            '
            '   Get the options for the server object.
            '
            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))
            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader()
                '
                '   Get the properties. 
                '
                For Each oProperty In oServer.UserOptions.Properties
                    ' Every user-option property is listed, sorted by name in the loop below.
                    oSortedList.Add(oProperty.Name, oProperty)
                Next oProperty

                For iCounter = 0 To oSortedList.Count - 1
                    oProperty = oSortedList.GetByIndex(iCounter)
                    If oProperty.Value Is Nothing Then
                        szValue = ""
                    Else
                        szValue = oProperty.Value.ToString
                    End If
                    .AddColumns(toReadable(oProperty.Name), oProperty.Value)
                Next iCounter

                .OutputBody()
            End With
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub
    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Write the processes of the server to the console.
    '
    '   Inputs      : oServer
    '
    '   Returns     : Nothing
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputProcesses(ByVal oServer As Server)
        ' Prints a heading and then writes the process list to the console, not into the printed
        ' grid.
        Const ME_NAME As String = "OutputProcesses"

        Dim szErrorText As String = ""
        Dim oFont As clsFont

        Dim oOptions As stObjectOption
        Dim oDataRow As DataRow
        Dim oDataTable As DataTable
        Dim oDataColumn As DataColumn

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            If g_OperationCancelled Then
                Exit Sub
            End If

            ' The heading text comes from the "Processors" message key.
            OutputHeading(0, getControlMessageText("OutputLayout", "Processors"))


            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))

            ' EnumProcesses returns a DataTable, with one row per server process.
            oDataTable = oServer.EnumProcesses

            oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
            ' An empty table prints the shared "none" output under the heading instead of leaving
            ' it blank.
            If oDataTable.Rows.Count = 0 Then
                OutputNone()
            Else
                For Each oDataRow In oDataTable.Rows
                    For Each oDataColumn In oDataRow.Table.Columns
                        ' Each process is written as one "column = value" console line per column,
                        ' so a table with ten columns gives ten lines per process.
                        Console.WriteLine(oDataColumn.ColumnName + " = " + oDataRow(oDataColumn).ToString())
                    Next
                Next
            End If
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub
#Region "Server Object"
    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output server object properties.
    '
    '   Inputs      : 
    '
    '   Returns     : 
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date        Reason
    '       14.03.06    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputServer(ByVal oServer As Server, ByVal Node As TreeNode)
        ' Runs the whole server report. The section order set below decides the order of the
        ' printed output.
        Const ME_NAME As String = "OutputServer"

        Dim szErrorText As String = ""
        Dim oGrid As New clsGrid, oGrid2 As New clsGrid
        Dim oOptions As stObjectOption

        Dim nRC As Integer, mainHeading As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            mainHeading = ""

            If g_OperationCancelled Then
                Exit Sub
            End If

            ' The registration result comes from the user name and code held in the options.
            ' getChabi also sets module fields through clsChabiWala events. A non-hex version part
            ' in the code raises an exception there, which lands in this method's Catch and skips
            ' the rest of the server output.
            nRC = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)

            ' Only these three return codes set Registered to True. Any other value, including 0,
            ' sets it to False.
            If nRC = 7000 Or nRC = 7001 Or nRC = 7002 Then  'enabled full version
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            ' Sets the shared printing mode before any output, so the helpers called below format
            ' object details.
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
            '
            '   Need to create a new page before calling the output columns function if 
            '   this is the first object being output or if we're printing on a 
            '   new page every time, or it is the first object output.
            '
            '   Get the options for the server object.
            '
            oOptions = g_objOptions.ObjectOptions(TypeName(oServer))
            '
            '   Set the various 'current' variables
            '
            g_CurrentDatabase = Nothing
            ' Shared output helpers read g_CurrentObject. The current database was cleared just
            ' above because a server sits above any database.
            g_CurrentObject = oServer

            ' The first call after Initialise always starts a new page. Later calls do so only
            ' when the server's options ask for print-on-new-page.
            If m_FirstTime Then
                PrepareNewPage()
                m_FirstTime = False
            ElseIf oOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                PrepareNewPage()
            End If
            '
            '   Output the main heading. 
            '
            OutputMainHeading(oServer, True, TextAlignSettings.taJustMiddle, mainHeading)
            '
            '   Display the status text
            '
            DisplayStatus(getCommonMessageText("Processing", oServer.Name))


            '
            '   Output properties
            '
            If oOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                ' Only the general properties depend on an option. The information, settings,
                ' user-option, configuration and permission sections are always printed.
                OutputProperties(oServer)
            End If
            '
            '   Output information properties
            '
            OutputInformationProperties(oServer)

            '
            '   Output settings properties
            '
            OutputSettingsProperties(oServer)
            '
            '   Output user options
            '
            OutputUserOptions(oServer)
            '
            '   Output Configuration
            '
            OutputConfiguration(oServer)
            '
            '   Output explicit permissions
            '
            OutputServerPermissions(oServer.EnumServerPermissions) ' server arrays


            ' Lets the window process pending messages before the status text is cleared.
            DoEvents()
            '
            '   Destroy grid objects
            '
            oGrid2 = Nothing
            '
            '   Update the status
            '
            DisplayStatus("")
        Catch ex As Exception
            ' Catches anything raised outside the section methods, including the registration
            ' check, and reports it.
            ShowError(ex, szErrorText)
        End Try
    End Sub

#End Region
    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Private
    '
    '   Purpose     : Output the permssions for the current user/database
    '
    '   Return      : VOID
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date	    Reason
    '       19/08/04    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Private Sub AddPermission(ByVal szPermission As String,
                                ByVal oGrid As clsGrid,
                                    ByRef szGrantee As String,
                                    ByVal oPI As ServerPermissionInfo,
                                    ByRef szDeny As String,
                                    ByRef szGrant As String,
                                    ByRef szGrantWith As String)

        ' Adds one grid row for a single permission name. Its ByRef flag strings are overwritten
        ' on every call, so no value carries over from an earlier row.
        Const ME_NAME As String = "AddPermission"

        Dim szErrorText As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            ' Each column gets "X" only when the permission state equals that column's state. A
            ' single state therefore marks at most one of these three columns.
            szDeny = IIf(oPI.PermissionState = PermissionState.Deny, "X", "")
            szGrantWith = IIf(oPI.PermissionState = PermissionState.GrantWithGrant, "X", "")
            szGrant = IIf(oPI.PermissionState = PermissionState.Grant, "X", "")
            'The Grant Option is added after a grant. so if grant with is X then both grant and grant with can be overwritten as X which seem to be what transact SQL is also doing
            If (szGrantWith <> "") Then
                ' GrantWithGrant also marks the plain Grant column. For example, that state gives
                ' Grant "X", GrantWith "X" and Deny "" for the row.
                szGrant = szGrantWith
            End If
            With oGrid
                ' The row label is looked up under "SvrPermission" joined with the permission
                ' name, for example "SvrPermissionConnectSql". The other columns are the grantor,
                ' grant, grant-with and deny.
                .AddColumns(getControlMessageText("OutputLayout", "SvrPermission" & szPermission), oPI.Grantor,
                szGrant, szGrantWith, szDeny)
            End With
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub

    ''' <summary>
    ''' Scans the whole permission array for one grantee. For each matching entry it adds a row for
    ''' every flag set in that entry's permission set.
    ''' </summary>
    Private Sub OutputPermissions(ByVal oGrid As clsGrid, ByVal szGrantee As String, ByVal oPIS() As ServerPermissionInfo)
        Const ME_NAME As String = "OutputPermissions"
        Dim oStandardPermission As ServerPermissionInfo, oDatabasePermission As ServerPermissionSet
        Dim szErrorText As String = ""
        Dim szDeny As String = ""
        Dim szGrant As String = ""
        Dim szGrantWith As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            For Each oStandardPermission In oPIS
                ' PermissionType is a ServerPermissionSet whose boolean properties say which
                ' permissions the entry covers.
                oDatabasePermission = oStandardPermission.PermissionType 'The CurrentPermission object holds the key values for standard permissions 
                ' Under Option Compare Text this string comparison ignores case, so "SA" matches
                ' "sa".
                If oStandardPermission.Grantee = szGrantee Then

                    ' Each true flag adds its own row with the same state. An entry that covers
                    ' three permissions therefore yields three rows.
                    If (oDatabasePermission.AdministerBulkOperations) Then
                        AddPermission("AdministerBulkOperations", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyConnection) Then
                        AddPermission("AlterAnyConnection", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyCredential) Then
                        AddPermission("AlterAnyCredential", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyDatabase) Then
                        AddPermission("AlterAnyDatabase", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyEndpoint) Then
                        AddPermission("AlterAnyEndpoint", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyEventNotification) Then
                        AddPermission("AlterAnyEventNotification", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyLinkedServer) Then
                        AddPermission("AlterAnyLinkedServer", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterAnyLogin) Then
                        AddPermission("AlterAnyLogin", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterResources) Then
                        AddPermission("AlterResources", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterServerState) Then
                        AddPermission("AlterServerState", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterSettings) Then
                        AddPermission("AlterSettings", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AlterTrace) Then
                        AddPermission("AlterTrace", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.AuthenticateServer) Then
                        AddPermission("AuthenticateServer", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.ConnectSql) Then
                        AddPermission("ConnectSql", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.ControlServer) Then
                        AddPermission("ControlServer", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.CreateAnyDatabase) Then
                        AddPermission("CreateAnyDatabase", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.CreateDdlEventNotification) Then
                        AddPermission("CreateDdlEventNotification", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.CreateEndpoint) Then
                        AddPermission("CreateEndpoint", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.CreateTraceEventNotification) Then
                        AddPermission("CreateTraceEventNotification", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.ExternalAccessAssembly) Then
                        AddPermission("ExternalAccessAssembly", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.Shutdown) Then
                        AddPermission("Shutdown", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.UnsafeAssembly) Then
                        AddPermission("UnsafeAssembly", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.ViewAnyDatabase) Then
                        AddPermission("ViewAnyDatabase", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.ViewAnyDefinition) Then
                        AddPermission("ViewAnyDefinition", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If
                    If (oDatabasePermission.ViewServerState) Then
                        AddPermission("ViewServerState", oGrid, szGrantee, oStandardPermission, szDeny, szGrant, szGrantWith)
                    End If

                End If
            Next oStandardPermission
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Scope       : Friend
    '
    '   Purpose     : Output the users and groups for which permissions are explicitly defined on the server.
    '
    '   Inputs      : 
    '
    '   Returns     : 
    '
    '   Notes       : None
    '
    '   Modification History
    '
    '       Date	    Reason
    '       19/08/04    Function created
    '---------------------------------------------------------------------------------------------------------------
    '
    Friend Sub OutputServerPermissions(ByVal oPIS() As ServerPermissionInfo)
        ' Prints one titled grid per distinct grantee. OutputPermissions rescans the full array
        ' for each grantee, so n grantees over m entries means n×m checks.
        Const ME_NAME As String = "OutputServerPermissions"

        Dim szErrorText As String = ""
        Dim objSortedList As New SortedList, i As Integer, oFont As clsFont, oPI As ServerPermissionInfo
        Dim oGrid As New clsGrid
        Dim oCurrentPI As ServerPermissionInfo

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ME_NAME)

            If g_OperationCancelled Then Exit Sub

            OutputHeading(0, getControlMessageText("OutputLayout", "ExplicitPermissions"))

            ' An empty array prints the shared "none" output under the heading.
            If oPIS.Length = 0 Then
                OutputNone()
            Else
                ' This sorted list is the collection of grantees (ordered alphabetically) to be output.
                For Each oCurrentPI In oPIS
                    Try
                        ' Keeps the first entry seen for each grantee. That entry is used only for
                        ' the grantee's name and type heading. The surrounding Try drops any entry
                        ' whose grantee cannot be used as a key, such as Nothing.
                        If Not objSortedList.Contains(oCurrentPI.Grantee) Then
                            objSortedList.Add(oCurrentPI.Grantee, oCurrentPI)
                        End If
                    Catch ex1 As Exception
                    End Try
                Next

                ' Grantees are visited in key order, so each grantee's table appears
                ' alphabetically.
                For i = 0 To objSortedList.Count - 1
                    oPI = objSortedList.GetByIndex(i)
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    ' The grantee heading uses the text font at a fixed size of 9, not the
                    ' configured size.
                    SetFont(oFont.Name, 9, oFont.Foreground, True, oFont.Italic, False)
                    ' The heading shows the grantee and its type, for example "sa [Login]".
                    DrawPara(oPI.Grantee + " [" & oPI.GranteeType.ToString + "]")
                    '
                    '   Now the permission types
                    '
                    With oGrid
                        ' The grid is initialised again for each grantee, so every table starts
                        ' with its own header and an empty body.
                        .Initialise(g_vsPrinter)
                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorder

                        oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "SchemaExplicitPermissionsColumnFormat"))

                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "SchemaExplicitPermissionsColumnHeading"))
                        .OutputHeader()
                        '
                        '   Now the permissions.
                        '
                        OutputPermissions(oGrid, oPI.Grantee, oPIS)
                        '
                        '   Output the table totally. 
                        '
                        .OutputBody()
                    End With

                    ' An empty paragraph separates one grantee's table from the next.
                    DrawPara("")
                Next 'i
            End If      ' oPIS.Length = 0
        Catch ex As Exception
            ShowError(ex, szErrorText)
        End Try
    End Sub

#Region "N.O.S. Server Impelmentation"


    '++
    '   Registration Functions
    '++

    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
        ' Becomes False at the first character mismatch in the inner loop. It stays True only when
        ' the whole name matches.
        Dim ChoriPakdaGayi As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim arrKey() As Byte
        Dim arrChors() As String
        Dim arrChor() As Char
        Dim arrUserName() As Char
        Dim vsRegistrationCode() As String
        Dim szVersionMajor As String
        Dim szVersionMinor As String
        Dim Value As String


        ' Cleared before Chabi runs, so the value returned below can only come from an event
        ' raised during this call.
        m_ProductCode = 0

        ' Chabi runs clsChabiWala. Events raised during that call fill m_RegisteredCode,
        ' m_RegisteredUser, m_RegisteredVersion and m_ProductCode.
        Chabi(UserName, RegistrationCode)

        ' The key and the list of encrypted entries both come from basMain.
        arrKey = basMain.chorkey
        arrChors = basMain.getChor
        arrUserName = UserName.ToCharArray
        ChoriPakdaGayi = True

        For i = 0 To arrChors.Length - 1
            ChoriPakdaGayi = True
            ' Each entry is decrypted with the key, saltValue and initVector, then compared to the
            ' user name.
            arrChor = clsEandD.Decrypt(arrChors(i), arrKey, saltValue, initVector).ToCharArray

            ' A length difference fails the entry at once. Equal lengths are then compared
            ' character by character.
            If arrChor.Length = UserName.Length Then
                For j = 0 To arrChor.Length - 1
                    If arrUserName(j) <> arrChor(j) Then
                        ChoriPakdaGayi = False
                        Exit For
                    End If
                Next
            Else
                ChoriPakdaGayi = False
            End If

            ' Stops at the first entry that matches the whole name.
            If ChoriPakdaGayi = True Then
                Exit For
            End If
        Next

        '
        '   CDisc registration.
        '
        If ChoriPakdaGayi Then
            ' A user name equal to any decrypted entry returns 0, which OutputServer treats as
            ' unregistered. An empty entry list also ends here, because the flag keeps its initial
            ' True.
            getChabi = 0
            Exit Function
        End If

        '
        '   If you got here then someone has hacked the key or you are registering for CDisc.
        '
        If m_RegisteredCode Is Nothing Then
            ' Reached only when the RegisteredKey event passed Nothing, because the field starts
            ' as an empty string.
            getChabi = 0
            Exit Function
        End If

        ' The code must split on "-" into exactly five parts. Any other count returns 0.
        vsRegistrationCode = (m_RegisteredCode.Split("-"))

        If vsRegistrationCode.Length <> 5 Then
            getChabi = 0
            Exit Function
        End If

        Value = vsRegistrationCode(2)

        ' The third part must be four characters: two hex digits for the major version and two for
        ' the minor.
        If Value.Length <> 4 Then
            getChabi = 0
            Exit Function
        End If

        szVersionMajor = Value.Substring(0, 2)
        szVersionMinor = Value.Substring(2)

        ' Both halves are parsed as hex and must equal the running application's version. For
        ' example, "0102" gives major 1 and minor 2. Non-hex text makes Integer.Parse throw, and
        ' this function does not catch it.
        If Integer.Parse(szVersionMajor, NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            getChabi = 0
            Exit Function
        End If
        ' With both version parts matching, the function returns the product code set by the
        ' event, which is 0 if no event set it.
        If Integer.Parse(szVersionMinor, NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            getChabi = 0
            Exit Function
        End If
        '
        '   If you got here then the version matched.
        '
        getChabi = m_ProductCode
    End Function

    ''' <summary>
    ''' Creates a clsChabiWala in the WithEvents field, runs it with the given name and code, then
    ''' releases it.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
        Dim oKey As New clsLicenseKey
        oChabiWala = New clsChabiWala

        ' The handlers below run for any events raised during this call, filling the module's
        ' registration fields.
        oChabiWala.ChabiWala(UserName, RegistrationCode)

        ' Setting the field to Nothing detaches the Handles clauses, so later events no longer
        ' update the module fields.
        oChabiWala = Nothing
    End Sub

    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey

        ' getChabi splits this value to check the version.
        m_RegisteredCode = Key

    End Sub

    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion

        ' The version arrives as a Short and is stored as its string form.
        m_RegisteredVersion = CStr(Version)

    End Sub

    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser

        ' The user name reported by clsChabiWala is stored as given.
        m_RegisteredUser = User

    End Sub


    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode

        ' getChabi returns this value once the registration code's version matches the
        ' application's.
        m_ProductCode = ProductCode

    End Sub

#End Region
End Module
End Namespace
