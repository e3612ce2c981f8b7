' Prints one SQL Server user-defined data type into the shared print preview as a sequence of
' headed grids. OutputUserDefinedDataType is the entry point: it refreshes the registration flag
' through getChabi, records the current database and object in globals, starts a page, and prints
' the main heading. It then prints properties, extended properties, bound columns and permissions,
' each only when the type's object options ask for it and the run has not been cancelled. getChabi
' relies on the oChabiWala event handlers, which fill module fields while Chabi runs. Each routine
' catches its own exceptions and passes them to ShowError.
Option Compare Text
#Region "Imports"
Imports System.Math
Imports SQLServerPrint2005.basOutputCommon
Imports Microsoft.SqlServer.Management.Smo
Imports SQLServerPrint2005.basMain
Imports VSPrinter7Lib
#End Region
Namespace OutputDatabaseObjects
Friend Module DatabaseObjectUserDefinedDataType

#Region "Member variables"

    ''' <summary>
    ''' Passed to g_objTrace.SetContext so trace entries name this module together with the running
    ''' routine.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "DatabaseObjectUserDefinedDataType"

    Private Const EOT As String = Chr(3)

    ''' <summary>
    ''' Every grid built here uses this setting, so all tables are drawn with full borders.
    ''' </summary>
    Const TableBorder As TableBorderSettings = VSPrinter7Lib.TableBorderSettings.tbAll

    ''' <summary>
    ''' Declared WithEvents so the handlers at the end of the module receive the values raised while
    ''' Chabi calls ChabiWala.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala
    Private g_frmPreview As frmPreview
    Private m_CurrentIndent As Long
    Private m_CurrentIndentSpaces As Integer
    Private m_CurrentScriptingLanguage As enSupportedLanguages
    Private m_ProductCode As Integer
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
    ''' Set by the RegisteredKey handler and read by getChabi; it keeps the last key raised,
    ''' starting as an empty string.
    ''' </summary>
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    ''' <summary>
    ''' While True, the next type printed always starts a new page, whatever the print-on-new-page
    ''' option says.
    ''' </summary>
    Private m_FirstTime As Boolean
    Private m_Stream As System.IO.StreamReader
#End Region

#Region "Main processing"
    ''' <summary>
    ''' Call before a print run so the first type output starts on a fresh page.
    ''' </summary>
    Friend Sub Initialise()
        m_FirstTime = True
    End Sub
    ''' <summary>
    ''' Prints a two-column grid using the shared text font and the layout's column format and
    ''' heading; for each property it adds the name and then the value.
    ''' </summary>
    Private Sub OutputExtendedProperties(ByVal oType As UserDefinedDataType)
        Dim Command As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputExtendedProperties")
            Dim oNewFont As clsFont
            Dim oProperty As ExtendedProperty
            Dim oGrid As New clsGrid

            If g_OperationCancelled Then Exit Sub
            ' A type with no extended properties prints nothing, not even the heading.
            If oType.ExtendedProperties.Count > 0 Then
                OutputHeading(enFONTS.FONT_HEADER, _
                    getControlMessageText("OutputLayout", "ExtendedProperties"))
                With oGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    oNewFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oNewFont.Name, oNewFont.Size, oNewFont.Foreground, , oNewFont.Italic)
                    .SetFormatUsingString(True, _
                        getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString( _
                        getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader()
                    For Each oProperty In oType.ExtendedProperties
                        .AddColumns(New Object() {oProperty.Name})
                        .AddColumns(New Object() {oProperty.Value})
                    Next oProperty
                    .OutputBody()
                End With
            End If
            DoEvents()
        Catch ex As Exception
            ShowError(ex, Command)
        End Try
    End Sub

    ''' <summary>
    ''' Always prints the heading, then only the properties the type's options select, in name
    ''' order, with names passed through toReadable.
    ''' </summary>
    Friend Sub OutputProperties(ByVal oType As UserDefinedDataType)
        Dim Command As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputProperties")
            Dim oNewFont As clsFont
            Dim oProperty As [Property]
            Dim iLoop As Integer
            Dim oGrid As New clsGrid
            ' The SortedList keyed by property name gives alphabetical order; a duplicate name
            ' would make Add throw, which the Catch hands to ShowError.
            Dim oSortedList As New SortedList
            Dim sValue As String

            If g_OperationCancelled Then Exit Sub

            OutputHeading(enFONTS.FONT_HEADER, getControlMessageText("OutputLayout", "Properties"))
            ' Options are looked up by the runtime type name, so every user-defined data type
            ' shares the same option set.
            Dim stOptions As stObjectOption = g_objOptions.ObjectOptions(TypeName(oType))
            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder
                oNewFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oNewFont.Name, oNewFont.Size, oNewFont.Foreground, , oNewFont.Italic)
                .SetFormatUsingString(True, _
                    getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader()
                For Each oProperty In oType.Properties
                    If stOptions.isPropertyToOutput(oProperty.Name) Then
                        oSortedList.Add(oProperty.Name, oProperty)
                    End If
                Next
                For iLoop = 0 To oSortedList.Count - 1
                    oProperty = CType(oSortedList.GetByIndex(iLoop), [Property])
                    sValue = CStr(oProperty.Value)
                    .AddColumns(New Object() {toReadable(oProperty.Name), oProperty.Value})
                    ' A cancel here leaves the routine before OutputBody, so the rows already
                    ' added are not printed.
                    If g_OperationCancelled Then Exit Sub
                    g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                Next
                .OutputBody()
            End With
        Catch ex As Exception
            ShowError(ex, Command)
        End Try
    End Sub

    ''' <summary>
    ''' Also needs the tree node in its signature, although the node is not read here.
    ''' </summary>
    Friend Sub OutputUserDefinedDataType(ByVal oType As UserDefinedDataType, _
      ByVal Node As System.Windows.Forms.TreeNode)
        Dim Command As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputUserDefinedDataType")
            Dim sProperty As String = ""
            Dim Result As Integer
            If g_OperationCancelled Then Exit Sub
            Result = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            ' Only these three results mark the registration as valid; any other value clears it.
            If Result = 7000 Or Result = 7001 Or Result = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            Dim stOptions As stObjectOption = g_objOptions.ObjectOptions(TypeName(oType))
            ' DirectCast throws if the parent is not a Database; the Catch reports that through
            ' ShowError.
            g_CurrentDatabase = DirectCast(oType.Parent, Database)
            g_CurrentObject = oType
            ' The first type after Initialise always gets a new page; later ones get one only when
            ' dlPrintOnNewPage is required.
            If m_FirstTime Then
                PrepareNewPage()
                m_FirstTime = False
            Else
                If stOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then PrepareNewPage()
            End If
            OutputMainHeading(oType, True, TextAlignSettings.taJustBottom, sProperty)
            DisplayStatus(getCommonMessageText("Processing", New Object() {oType.Name}))

            If stOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                OutputProperties(oType)
            End If
            If oType.ExtendedProperties.Count > 0 Then
                ' A lone MS_Description property is skipped, and Option Compare Text makes the
                ' name test case-insensitive. With two properties, one of them MS_Description,
                ' both are printed.
                If oType.ExtendedProperties.Count = 1 _
                And oType.ExtendedProperties(0).Name = "MS_Description" Then
                    'OK - bypass
                Else
                    If stOptions.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                        OutputExtendedProperties(oType)
                    End If
                End If
            End If
            If stOptions.isRequired(enDetailLevel.dlPrintBoundColumns) And Not g_OperationCancelled Then
                OutputBoundColumns(oType)
            End If
            If stOptions.isRequired(enDetailLevel.dlPrintPermissions) And Not g_OperationCancelled Then
                OutputPermissions(oType.EnumObjectPermissions())
            End If
            DoEvents()
            DisplayStatus()
        Catch ex As Exception
            ShowError(ex, Command)
        End Try
    End Sub
    ''' <summary>
    ''' Lists the columns bound to the type, sorted by name, as rows of column name and the text of
    ''' the column's parent.
    ''' </summary>
    Friend Sub OutputBoundColumns(ByVal oType As UserDefinedDataType)
        Dim Command As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputBoundColumns")
            Dim oNewFont As clsFont
            Dim oBoundColumn As Column
            Dim iLoop As Integer
            Dim oGridBoundColumns As New clsGrid
            Dim oBoundColumns As New Collection
            Dim oItem As SqlSmoObject
            If g_OperationCancelled Then Exit Sub
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
            Dim stOptions As stObjectOption = g_objOptions.ObjectOptions(TypeName(oType))
            g_CurrentDatabase = DirectCast(oType.Parent, Database)
            g_CurrentObject = oType
            OutputHeading(enFONTS.FONT_HEADER, getControlMessageText("OutputLayout", "BoundColumns"))
            stOptions = g_objOptions.ObjectOptions(TypeName(oType))
            Dim oCol As SqlSmoObject()
            oCol = oType.EnumBoundColumns()
            ' With no bound columns the heading is followed by OutputNone and no grid is set up.
            If oCol.Length = 0 Then
                OutputNone()
            Else
                With oGridBoundColumns
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    oNewFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oNewFont.Name, _
                        oNewFont.Size, oNewFont.Foreground, , oNewFont.Italic)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "BoundColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "BoundColumnHeading"))
                    .OutputHeader()
                    ' Items are copied into a Collection so SortCollection can order them by Name
                    ' before any row is added.
                    For Each oItem In oCol
                        oBoundColumn = CType(oItem, Column)
                        oBoundColumns.Add(oBoundColumn)
                    Next
                    SortCollection(oBoundColumns, "Name")
                    ' VB Collection indexes start at 1, so the loop runs from 1 to Count.
                    For iLoop = 1 To oBoundColumns.Count
                        oBoundColumn = CType(oBoundColumns.Item(iLoop), Column)
                        .AddColumns(New Object() {oBoundColumn.Name, oBoundColumn.Parent.ToString})
                        If g_OperationCancelled Then Exit Sub
                        g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                    Next
                    .OutputBody()
                End With
            End If
            DoEvents()
            oGridBoundColumns = Nothing
            oNewFont = Nothing
            DisplayStatus()
        Catch ex As Exception
            ShowError(ex, Command)
        End Try
    End Sub
#End Region

#Region "Helper routines"


#End Region

#Region "Support Routines"
    ''' <summary>
    ''' Prints a Script heading followed by the SQL text through OutputSQL.
    ''' </summary>
    Private Sub OutputScript(ByVal SQL As String)
        Dim Command As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputScript")

            If g_OperationCancelled Then Exit Sub
            OutputHeading(enFONTS.FONT_HEADER, getControlMessageText("OutputLayout", "Script"))

            OutputSQL(SQL, True)
            DoEvents()
        Catch ex As Exception
            ShowError(ex, Command)
        End Try
    End Sub
#End Region

#Region "Security"
    ''' <summary>
    ''' Returns either 0 or the product code raised during Chabi. A nonzero result needs every check
    ''' below to pass: the user-name comparison, a key with five dash-separated parts, and a version
    ''' part matching the running application's major and minor version.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer


        ' Cleared first so a product code from an earlier call cannot be returned when no
        ' RegisteredProductCode event is raised this time.
        m_ProductCode = 0 ' must reset

        Chabi(UserName, RegistrationCode)
        Dim key() As Byte = chorkey
        Dim thorr() As String = getChor()
        Dim iLoop1, iLoop2 As Integer
        Dim MatchFound As Boolean
        Dim thor() As Char
        Dim red() As Char = UserName.ToCharArray
        MatchFound = True
        For iLoop1 = 0 To thorr.Length - 1
            ' Each entry from getChor is decrypted with clsEandD using the key, salt value and
            ' init vector before comparison.
            thor = clsEandD.Decrypt(thorr(iLoop1), key, saltValue, initVector).ToCharArray
            ' Lengths must agree before the character comparison; a different length counts as a
            ' mismatch.
            If thor.Length = UserName.Length Then
                For iLoop2 = 0 To thor.Length - 1
                    ' The first differing character ends the inner loop and marks that entry as
                    ' not matching.
                    If red(iLoop2) <> thor(iLoop2) Then
                        MatchFound = False
                        Exit For   'go to next thor string
                    End If
                Next
            Else
                'Length not matching
                MatchFound = False
            End If
            ' The outer loop stops as soon as MatchFound is still True after an entry.
            If MatchFound Then Exit For
        Next

        ' When MatchFound is True here, 0 is returned without the key being examined.
        If MatchFound = True Then
            Return 0 'User not registered
        End If

        'Job Chabi confirms registration - do we have a key?
        If m_RegisteredCode Is Nothing Then
            Return 0 'No registration code
        End If

        ' An empty key, as left by the field's initial value, splits into one element and fails
        ' the five-part check.
        Dim aryCode() As String = m_RegisteredCode.Split("-"c)
        If aryCode.Length <> 5 Then
            Return 0 'Not enough elements
        End If

        ' The third part carries the version as four hex digits: the first two give the major
        ' number and the last two the minor. For example, "010A" gives major 1 and minor 10.
        Dim sVersion As String = aryCode(2)
        If sVersion.Length() <> 4 Then
            Return 0 'Wrong length
        End If

        Dim sMajor As String = sVersion.Substring(0, 2)
        Dim sMinor As String = sVersion.Substring(2)

        ' Int32.Parse throws on non-hex text; getChabi has no handler, so the exception reaches
        ' the caller's Catch and ShowError.
        If Int32.Parse(sMajor, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            Return 0 'Wrong version
        End If

        If Int32.Parse(sMinor, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            Return 0 'Wrong version
        End If

        Return m_ProductCode

    End Function
    ''' <summary>
    ''' Creates a clsChabiWala and calls ChabiWala; the events raised during that call are stored by
    ''' the handlers below, and the object is then released.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

        Dim oKey As New clsLicenseKey
        oChabiWala = New clsChabiWala

        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing
    End Sub
    ''' <summary>
    ''' These handlers copy each raised value into its module field: key, version as text, user and
    ''' product code.
    ''' </summary>
    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        m_RegisteredCode = Key
    End Sub
    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        m_RegisteredVersion = CStr(Version)
    End Sub
    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        m_RegisteredUser = User
    End Sub
    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        m_ProductCode = ProductCode
    End Sub
#End Region

End Module
End Namespace
