' Prints one SQL Server user-defined function, read through SMO, to the shared printer or preview.
' OutputFunction is the entry point. It runs a registration check, starts a page when needed and
' prints a heading. It then prints a property grid, the script and any extended properties. A
' system function then gets a parameter table; any other function gets its permissions and
' dependencies. Initialise must run before a batch so that the first function starts on a new
' page. Every output routine stops early once g_OperationCancelled is set and yields with
' DoEvents. Option Compare Text makes every string comparison in this file case-insensitive.
Option Compare Text

Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.basOutputCommon

Imports SQLDMO
Imports Microsoft.SqlServer.Management.Smo

Namespace OutputDatabaseObjects
Module DatabaseObjectFunction

#Region " Module level declarations "

    ''' <summary>
    ''' Passed to g_objTrace.SetContext by every routine here, so trace entries name this module.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "DatabaseObjectFunction"
    Private Const EOT As String = Chr(3)

    ''' <summary>
    ''' Applied to each grid this module builds, so the property, extended-property and parameter
    ''' tables share one border style.
    ''' </summary>
    Private Const TableBorder As VSPrinter7Lib.TableBorderSettings = VSPrinter7Lib.TableBorderSettings.tbAll

    Private g_frmPreview As frmPreview       ' Form that holds preview pages
#End Region

#Region " privates "

    Private m_CurrentIndent As Long                 ' Amount to indent for source code
    Private m_CurrentIndentSpaces As Integer        ' No of spaces to indent on output
    Private m_CurrentScriptingLanguage As enSupportedLanguages ' The current scripting language
    Private m_Indent As Integer                     ' No of indents per tab
    Private m_IndentAt As Integer                   ' No of columns to advance at each write
    Private m_InScript As Boolean                   ' In a script tag or text
    Private m_LastPageIndexed As Integer            ' Points to the last page indexed. Must not
    ' rely upon vPrinter.Page as the value is increased in vPrinter.RemoveOrphans
    Private m_LineCountAfterScript As Integer       ' No of Lines after last script block
    Private m_LineNumberMargin As Integer           ' No of columns for line numbers
    Private m_lMax As Integer
    Private m_lValue As Integer
    Private m_OutputDivider As enDividers           ' What kind of dividing line to output
    Private m_ParsingTag As Boolean                 ' In a tag?
    Private m_Preview As Boolean                    ' Show preview instead of printing
    Private m_PreviousToken As TokenEntry           ' Track the previous tag token for RoboHELP
    Private m_PrintingCodeLine As Boolean           ' Printing more than one line of code?
    Private m_ProcessingStyleTag As Boolean         ' In <STYLE></STYLE>
    Private m_Stream As IO.StreamReader             ' The file being read


    ''' <summary>
    ''' These four fields are filled only by the oChabiWala event handlers below, while Chabi runs.
    ''' </summary>
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    Private m_RegisteredCode As String = ""
    Private m_ProductCode As Integer
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below fire during oChabiWala.ChabiWala; it is set
    ''' only inside Chabi and cleared right after.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala


#End Region


    ''' <summary>
    ''' True after Initialise; OutputFunction clears it once the first function has forced a new
    ''' page.
    ''' </summary>
    Private m_FirstTime As Boolean
    Friend Sub Initialise()
        m_FirstTime = True
    End Sub

    ''' <summary>
    ''' Prints a name/value grid of the function's extended properties, with its heading only when
    ''' at least one exists. OutputFunction calls it only when the set is something other than a
    ''' lone MS_Description.
    ''' </summary>
    Private Sub OutputExtendedProperties(oFunction As Microsoft.SqlServer.Management.Smo.UserDefinedFunction)

        Const cProcedure As String = "OutputExtendedProperties"
        Dim strTemp As String = ""

        Dim oFont As clsFont
        Dim oEP As Microsoft.SqlServer.Management.Smo.ExtendedProperty
        Dim oEPGrid As clsGrid

        Try
            g_objTrace.SetContext(COMPONENT_NAME, cProcedure, "")

            oEPGrid = New clsGrid

            'Output Extended Properties


            If g_OperationCancelled Then Exit Sub

            If oFunction.ExtendedProperties.Count > 0 Then
                OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

                With oEPGrid
                    .Initialise(g_vsPrinter)

                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(8)
                    ' Name and value are added by separate AddColumns calls, name first.
                    For Each oEP In oFunction.ExtendedProperties
                        .AddColumns(oEP.Name)
                        .AddColumns(oEP.Value)
                    Next

                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
            End If

            'Yield to the message pump, in case the 'Cancel' button is pressed
            DoEvents()

        Catch oError As Exception
            ' strTemp is never assigned, so errors are shown with an empty context string.
            ShowError(oError, strTemp)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the function's SMO properties allowed by the options for its type and prints them as
    ''' rows sorted by name. The SortedList keys on the property name and orders rows
    ''' alphabetically.
    ''' </summary>
    Friend Sub OutputProperties(oFunction As Microsoft.SqlServer.Management.Smo.UserDefinedFunction)

       Const cProcedure As String ="OutputProperties"
        Dim strTemp As String =""

        Dim i As Integer
        Dim oFont As clsFont
        Dim oGrid As clsGrid
        Dim oOption As stObjectOption

        Dim oProperty As Microsoft.SqlServer.Management.Smo.Property
        Dim oPropertyList As New SortedList
        Dim strData As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, cProcedure, "")
            oGrid = New clsGrid

            'Output Property sheet

            If g_OperationCancelled Then Exit Sub

            OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

            ' Options are keyed by the runtime type name, so every UserDefinedFunction shares one
            ' option entry.
            oOption = g_objOptions.ObjectOptions(TypeName(oFunction))

            With oGrid
                .Initialise(g_vsPrinter)

                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(8)

                'Build a sorted collection of the object's properties
                For Each oProperty In oFunction.Properties
                    If oOption.isPropertyToOutput(oProperty.Name) Then
                        oPropertyList.Add(oProperty.Name, oProperty)
                    End If
                Next

                ' Iterating by index over the SortedList gives the rows in key order.
                For i = 0 To oPropertyList.Count - 1
                    oProperty = oPropertyList.GetByIndex(i)
                    strData = oProperty.Value

                    ' Only the name goes through basStringBinary.toReadable; the value is passed
                    ' as is.
                    .AddColumns(basStringBinary.toReadable(oProperty.Name), oProperty.Value)

                    ' A cancel here leaves the added rows unprinted, because OutputBody is never
                    ' reached.
                    If g_OperationCancelled Then Exit Sub
                    g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

            End With

            'Yield to the message pump, in case the 'Cancel' button is pressed
            DoEvents()

        Catch oError As Exception
            ShowError(oError, strTemp)
        End Try

    End Sub

    ''' <summary>
    ''' Prints one function. The steps run in this order: registration check, page break, main
    ''' heading, properties, script, extended properties, then either the system parameter table or
    ''' permissions and dependencies. Each optional step is gated by the object options for the
    ''' function's type.
    ''' </summary>
    Friend Sub OutputFunction(oFunction As Microsoft.SqlServer.Management.Smo.UserDefinedFunction, Node As TreeNode)

       Const cProcedure As String ="OutputFunction"
        Dim strTemp As String =""

        Dim oOption As stObjectOption
        Dim intReturn As Integer
        Dim strHeading As String = ""
        Dim strTextBlocks() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, cProcedure, "")


            'Output details of a Function

            If g_OperationCancelled Then Exit Sub

            ' Any exception from getChabi, such as a non-hex version field, skips the rest of this
            ' routine and goes to its error handler.
            intReturn = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)

            ' Only these three return values mark the registration valid; every other value,
            ' including the 0 that getChabi returns on any failed check, clears it.
            If intReturn = 7000 Or intReturn = 7001 Or intReturn = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            oOption = g_objOptions.ObjectOptions(TypeName(oFunction))

            ' The database and object are stored in globals before any heading or section routine
            ' runs.
            g_CurrentDatabase = oFunction.Parent
            g_CurrentObject = oFunction

            ' The first function after Initialise always starts a new page; later ones do so only
            ' when dlPrintOnNewPage is set.
            If m_FirstTime Then
                PrepareNewPage()
                m_FirstTime = False
            Else
                If oOption.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                    PrepareNewPage()
                End If
            End If

            OutputMainHeading(oFunction, True, VSPrinter7Lib.TextAlignSettings.taLeftMiddle, strHeading)

            'Main 'Function Name' heading
            DisplayStatus(getCommonMessageText("Processing", oFunction.Name))

            'Output Function properties
            If oOption.isRequired(enDetailLevel.dlPrintProperties) Then
                OutputProperties(oFunction)
            End If


            ' The Text property's string form is Name=/Type=/Writable=/Value=. It is split at its
            ' first three "/" only, so the fourth block holds the whole script, "/" included.
            If oFunction.Properties("Text").ToString <> "" Then
                strTextBlocks = oFunction.Properties("Text").ToString.Split("/".ToCharArray, 4)
                ' If the split yields fewer than four blocks, no script section is printed.
                If strTextBlocks.Length >= 4 Then
                    OutputScript(After(strTextBlocks(3), "Value="))
                End If
            End If

            If oFunction.ExtendedProperties.Count > 0 Then
                ' The empty Then branch skips the section when the only extended property is
                ' MS_Description. For example, one property named MS_Description prints nothing,
                ' while two properties print a grid that lists both.
                If oFunction.ExtendedProperties.Count = 1 And oFunction.ExtendedProperties(0).Name = "MS_Description" Then
                Else
                    'output the extendedProperties
                    If oOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                        OutputExtendedProperties(oFunction)
                    End If
                End If
            End If
            ' System functions get the parameter table in place of the permissions and
            ' dependencies sections, with no option check.
            If oFunction.IsSystemObject Then
                OutputSystemFunction(oFunction)
            Else
                If oOption.isRequired(enDetailLevel.dlPrintPermissions) And Not g_OperationCancelled Then
                    OutputPermissions(oFunction.EnumObjectPermissions())
                End If

                If oOption.isRequired(enDetailLevel.dlPrintDependencies) And Not g_OperationCancelled Then
                    OutputDependencies(oFunction)
                End If
            End If


            'Yield to the message pump, in case the 'Cancel' button is pressed
            DoEvents()


            DisplayStatus("")

        Catch oError As Exception
            ShowError(oError, strTemp)
        End Try

    End Sub

    ''' <summary>
    ''' Prints a three-column table of the function's parameters: name, type and default.
    ''' </summary>
    Friend Sub OutputSystemFunction(oFunction As Microsoft.SqlServer.Management.Smo.UserDefinedFunction)

       Const cProcedure As String ="OutputSystemFunction"
        Dim strTemp As String =""

        Dim oFont As clsFont
        Dim oGrid As clsGrid
        Dim Parameter As Microsoft.SqlServer.Management.Smo.Parameter

        Dim strDefv As String
        Dim strFields() As String
        Dim strType As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, cProcedure, "")
            oGrid = New clsGrid

            'Output Function system Parameters

            If g_OperationCancelled Then Exit Sub

            OutputHeading(0, getControlMessageText("OutputLayout", "Parameters"))

            With oGrid
                .Initialise(g_vsPrinter)

                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .Indent = 0
                .Alignment = VSPrinter7Lib.TextAlignSettings.taLeftTop
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "SystemFunctionParametersFormat"))

                .SetHeaderUsingString(getControlMessageText("OutputLayout", "SystemFunctionParametersHeading"))

                strFields = oGrid.Format.Split(oGrid.ColumnSeparator)

                .OutputHeader(8)

                strDefv = ""
                strType = ""
                For Each Parameter In oFunction.Parameters
                    .AddColumns(Parameter.Name)
                    ' The default column shows the NoDefault message text unless the parameter has
                    ' a non-empty DefaultValue.
                    strDefv = getControlMessageText("OutputLayout", "NoDefault")
                    If Parameter.DefaultValue <> "" Then strDefv = Parameter.DefaultValue
                    strType = Parameter.DataType.ToString()

                    ' A length is appended only for these three type names, compared
                    ' case-insensitively. For example, an nvarchar parameter with MaximumLength 50
                    ' gets its DataType text followed by "(50)".
                    Select Case Parameter.DataType.Name
                        Case "varbinary", "varchar", "nvarchar"
                            strType &= "(" & Parameter.DataType.MaximumLength.ToString & ")"
                    End Select
                    ' Together with the name added above, this gives three cells for each
                    ' parameter.
                    .AddColumns(strType, strDefv)
                Next
                .OutputBody(enFONTS.FONT_TEXT, -1)

                DrawPara("")

                'Yield to the message pump, in case the 'Cancel' button is pressed
                DoEvents()
            End With

            'Yield to the message pump, in case the 'Cancel' button is pressed
            DoEvents()

            oGrid = Nothing
            oFont = Nothing

            DisplayStatus("")

        Catch oError As Exception
            ShowError(oError, strTemp)
        End Try

    End Sub

    ''' <summary>
    ''' Prints a Script heading, then passes the SQL text to OutputSQL.
    ''' </summary>
    Private Sub OutputScript(SQL As String)

       Const cProcedure As String ="OutputScript"
        Dim strTemp As String =""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, cProcedure, "")

            Dim oGridDefn = New clsGrid

            'Output the SQL for this item
            If g_OperationCancelled Then Exit Sub

            OutputHeading(0, getControlMessageText("OutputLayout", "Script"))
            OutputSQL(SQL, True)


            'Yield to the message pump, in case the 'Cancel' button is pressed
            DoEvents()

        Catch oError As Exception
            ShowError(oError, strTemp)
        End Try

    End Sub

    ''' <summary>
    ''' Runs Chabi, which fills m_RegisteredCode and m_ProductCode through events, then applies two
    ''' tests. First, the user name is compared character by character with each decrypted entry
    ''' from getChor; any exact match returns 0. Otherwise the registered code must have five
    ''' dash-separated parts, and its third part must be four hex digits matching the application's
    ''' major and minor version. For example, "010A" needs version 1.10. Any failed test returns 0;
    ''' passing both returns m_ProductCode.
    ''' </summary>
    Private Function getChabi(UserName As String, RegistrationCode As String) As Integer

        Dim x As Integer
        Dim i As Integer

        ' Reset first, so a product code from an earlier call is never returned when no event sets
        ' a new one.
        m_ProductCode = 0
        Chabi(UserName, RegistrationCode)

        Dim Matched As Boolean
        Dim ch() As Char
        Dim key() As Byte = chorkey
        Dim aryChors() As String = getChor()
        Dim UserChar() As Char = UserName.ToCharArray

        ' If getChor returns no entries, the loop never runs and Matched stays True, so the
        ' function returns 0.
        Matched = True
        For x = 0 To aryChors.Length - 1
            ch = clsEandD.Decrypt(aryChors(x), key, saltValue, initVector).ToCharArray
            ' The lengths must be equal before comparing characters, which also keeps UserChar(i)
            ' in range.
            If ch.Length = UserName.Length Then
                Matched = True
                For i = 0 To ch.Length - 1
                    If UserChar(i) <> ch(i) Then
                        Matched = False
                        Exit For
                    End If
                Next
            Else
                Matched = False
            End If
            If Matched Then
                Exit For
            End If
        Next

        If Matched Then
            Return 0
        End If

        ' OK, that tests whether the username is in the key. Now test the Registration key.

        If m_RegisteredCode Is Nothing Then Return 0

        ' m_RegisteredCode starts as an empty string, which splits into one part and so returns 0
        ' here.
        Dim cde() As String = m_RegisteredCode.Split("-")
        If cde.Length <> 5 Then Return 0

        Dim strVers As String = cde(2)
        If strVers.Length <> 4 Then Return 0

        Dim v As String = strVers.Substring(0, 2)
        Dim m As String = strVers.Substring(2)

        ' Integer.Parse throws on non-hex characters, and nothing in this function catches that.
        If Integer.Parse(v, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then Return 0
        If Integer.Parse(m, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then Return 0

        Return m_ProductCode

    End Function

    ''' <summary>
    ''' Creates the event source, assigns it to the WithEvents field so the handlers below receive
    ''' its events during ChabiWala, and then releases it.
    ''' </summary>
    Private Sub Chabi(UserName As String, RegistrationCode As String)

        Dim objEandD As New clsLicenseKey
        oChabiWala = New clsChabiWala

        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing

    End Sub

    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        m_RegisteredCode = Key
    End Sub

    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        ' The Short value is stored in its string form.
        m_RegisteredVersion = Version
    End Sub

    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        m_RegisteredUser = User
    End Sub

    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        m_ProductCode = ProductCode

    End Sub

End Module
End Namespace
