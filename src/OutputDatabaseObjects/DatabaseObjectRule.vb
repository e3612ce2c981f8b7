' Prints the details of a database rule object into the shared print preview, and checks the
' product registration before each rule. OutputRule is the entry point: it sets the registration
' flag from getChabi, decides whether to start a new page, then prints the heading, script,
' dependencies, properties and extended properties according to the per-type options. getChabi
' relies on Chabi raising clsChabiWala events, whose handlers fill the module's registration
' fields before getChabi reads them. Initialise must be called before the first OutputRule so that
' the first rule opens a fresh page.
Option Compare Text

Imports VSPrinter7Lib
Imports System.Data.SqlClient
Imports System.Security.Cryptography 
Imports System.IO
Imports SQLServerPrint2005.SQLServerPrint2005
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Sdk

Namespace OutputDatabaseObjects
    Friend Module DatabaseObjectRule
        Private Const COMPONENT_NAME As String = "DatabaseObjectRule"
        Private Const EOT As String = Chr(3)
        Private Const TableBorder As VSPrinter7Lib.TableBorderSettings = TableBorderSettings.tbAll
        Private m_CurrentIndent As Long
        Private m_CurrentIndentSpaces As Integer
        Private m_CurrentScriptingLanguage As enSupportedLanguages
        Private m_Indent As Integer
        Private m_IndentAt As Integer
        Private g_frmPreview As frmPreview
        Private m_InScript As Boolean
        Private m_LastPageIndexed As Integer
        Private m_LineCountAfterScript As Integer
        Private m_LineNumberMargin As Integer
        Private m_lMax As Integer
        Private m_lValue As Integer
        Private m_OutputDivider As enDividers
        Private m_ParsingTag As Boolean
        Private m_PreStoredProcedure As Boolean
        Private m_PreviousToken As TokenEntry
        Private m_PrintingCodeLine As Boolean
        Private m_ProcessingStyleTag As Boolean
        Private m_Stream As StreamReader

        ''' <summary>
        ''' Declared WithEvents so the handlers at the end of the module receive the registration
        ''' events; Chabi assigns it only for the duration of one call.
        ''' </summary>
        Private WithEvents oChabiWala As clsChabiWala
        ''' <summary>
        ''' Reset to 0 at the start of each getChabi call and set by the RegisteredProductCode
        ''' event; it becomes getChabi's result when every check passes.
        ''' </summary>
        Private m_ProductCode As Integer
        ''' <summary>
        ''' Filled by the RegisteredKey event; getChabi expects five hyphen-separated groups in it.
        ''' </summary>
        Private m_RegisteredCode As String = ""
        Private m_RegisteredUser As String = ""
        Private m_RegisteredVersion As String = ""

        ''' <summary>
        ''' True until the first rule has been printed; this forces a new page regardless of the
        ''' per-type option.
        ''' </summary>
        Private m_FirstTime As Boolean

        ''' <summary>
        ''' Call this before a run of OutputRule calls so the next rule starts on a new page.
        ''' </summary>
        Friend Sub Initialise()

            m_FirstTime = True

        End Sub

        ''' <summary>
        ''' Prints the rule's extended properties as a two-column name/value grid, using the
        ''' heading, format and column titles from the message text.
        ''' </summary>
        Private Sub OutputExtendedProperties(ByVal oRule As Rule)

            Const ThisMethod As String = "OutputExtendedProperties"
            Dim oExtendedProperty As ExtendedProperty
            Dim oGrid As clsGrid


            Try

                g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")

                oGrid = New clsGrid

                If g_OperationCancelled Then
                    Exit Sub
                End If

                ' An empty collection prints nothing, not even the heading.
                If oRule.ExtendedProperties.Count > 0 Then

                    ' Get Extended Properties
                    OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

                    With oGrid

                        .Initialise(g_vsPrinter)

                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorder

                        With g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                            SetFont(.Name, .Size, .Foreground, False, .Italic, False)
                        End With

                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                        .OutputHeader(8)

                        ' Each property adds its name and then its value, so the grid gets one
                        ' name/value pair per property.
                        For Each oExtendedProperty In oRule.ExtendedProperties
                            .AddColumns(oExtendedProperty.Name)
                            .AddColumns(oExtendedProperty.Value)
                        Next oExtendedProperty

                        .OutputBody(enFONTS.FONT_TEXT, -1)

                    End With

                End If

                DoEvents()

            Catch ex As Exception

                ShowError(ex, "")

            End Try

        End Sub

        ''' <summary>
        ''' Prints the rule's ordinary properties as a name/value grid, filtered by the per-type
        ''' options and sorted by property name.
        ''' </summary>
        Private Sub OutputProperties(ByVal oRule As Rule)

            Const ThisMethod As String = "OutputProperties"

            Dim iLoop As Integer
            Dim oGrid As clsGrid
            Dim objectOptions As stObjectOption
            Dim oProperty As [Property]
            Dim oSortedList As New SortedList
            Dim sValue As String

            Try

                g_objTrace.SetContext(COMPONENT_NAME, ThisMethod)
                oGrid = New clsGrid

                If g_OperationCancelled Then
                    Exit Sub
                End If

                If g_OperationCancelled Then
                    Exit Sub
                End If

                g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

                ' Options are looked up by the runtime type name of the object, so every Rule
                ' shares one option set.
                objectOptions = g_objOptions.ObjectOptions(TypeName(oRule))

                OutputHeading(4, getControlMessageText("OutputLayout", "Properties"))

                With oGrid

                    .Initialise(g_vsPrinter)

                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    With g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        SetFont(.Name, .Size, .Foreground, False, .Italic, False)
                    End With

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(OUTPUT_HEADING_INDENT)

                    ' Must populate Sorted List with all properties that need to be output
                    ' This is used to ensure that they are output in alphabetic order
                    For Each oProperty In oRule.Properties
                        ' Only properties the options select go into the list. SortedList.Add
                        ' throws on a repeated key, which would end up in the Catch below and stop
                        ' the table.
                        If objectOptions.isPropertyToOutput(oProperty.Name) Then
                            oSortedList.Add(oProperty.Name, oProperty)
                        End If
                    Next oProperty

                    ' Walking the SortedList by index returns the entries in key order. For
                    ' example, properties named Name and Id are printed as Id, then Name.
                    For iLoop = 0 To oSortedList.Count - 1
                        oProperty = CType(oSortedList.GetByIndex(iLoop), [Property])
                        sValue = oProperty.Value
                        ' Names are passed through toReadable for display, and values are written
                        ' as they stand.
                        .AddColumns(toReadable(oProperty.Name), oProperty.Value)
                    Next iLoop

                    .OutputBody(enFONTS.FONT_TEXT)

                End With

                oGrid = Nothing

            Catch ex As Exception

                ShowError(ex, ThisMethod)

            End Try

        End Sub

        ''' <summary>
        ''' Prints one rule. The order matters: registration state and page break come first, then
        ''' the globals used by the shared output routines, then the heading, and only then the
        ''' optional sections.
        ''' </summary>
        Friend Sub OutputRule(ByVal oRule As Rule, ByVal Node As TreeNode)

            Const ThisMethod As String = "OutputRules"

            Dim objectOptions As stObjectOption
            Dim sName As String
            Dim intReturnValue As Integer

            Try
                g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
                sName = ""

                If g_OperationCancelled Then
                    Exit Sub
                End If

                ' Only a result of 7000, 7001 or 7002 marks the registration as valid. Any other
                ' value, including the 0 that getChabi returns when a check fails, clears it.
                intReturnValue = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)

                If intReturnValue = 7000 Or intReturnValue = 7001 Or intReturnValue = 7002 Then
                    'all is well
                    g_objOptions.Registration.Registered = True
                Else
                    g_objOptions.Registration.Registered = False
                End If

                objectOptions = g_objOptions.ObjectOptions(TypeName(oRule))

                ' The first rule after Initialise always gets a new page. Later rules get one only
                ' when the per-type option asks for it.
                If m_FirstTime Then
                    PrepareNewPage()
                    m_FirstTime = False
                Else
                    If objectOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                        PrepareNewPage()
                    End If
                End If

                ' These globals identify the object currently being printed to the shared heading
                ' and output routines, so they must be set before OutputMainHeading.
                g_CurrentDatabase = oRule.Parent
                g_CurrentObject = oRule

                g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

                ' sName is empty at this point and is passed by the caller into the heading
                ' routine.
                OutputMainHeading(oRule, True, TextAlignSettings.taJustBottom, sName)

                DisplayStatus(getCommonMessageText("Processing", oRule.Name))

                If objectOptions.isRequired(enDetailLevel.dlPrintScript) And Not g_OperationCancelled Then
                    ' The printed script is the rule's header text and body text joined by a line
                    ' break.
                    OutputScript(oRule.TextHeader & vbCrLf & oRule.TextBody)
                End If

                If objectOptions.isRequired(enDetailLevel.dlPrintDependencies) And Not g_OperationCancelled Then
                    'Get dependencies
                    OutputDependencies(oRule)
                End If

                ' No cancellation test is made here because OutputProperties returns early on its
                ' own when the operation has been cancelled.
                If objectOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                    OutputProperties(oRule)
                End If

                ' A rule whose only extended property is MS_Description prints no
                ' extended-property section. Under Option Compare Text this name comparison
                ' ignores case.
                If oRule.ExtendedProperties.Count > 0 Then
                    'at least one property
                    If oRule.ExtendedProperties.Count = 1 And _
                        oRule.ExtendedProperties(0).Name = "MS_Description" Then
                        'do nothing as it's already shown in the General tab
                    Else
                        If objectOptions.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                            OutputExtendedProperties(oRule)
                        End If
                    End If
                End If

                DisplayStatus("")

                DoEvents()

                oRule = Nothing

                DisplayStatus("")

            Catch ex As Exception

                ShowError(ex, "")

            End Try

        End Sub

        ''' <summary>
        ''' Prints a "Script" heading followed by the SQL text through OutputSQL. It does nothing
        ''' once the operation has been cancelled.
        ''' </summary>
        Private Sub OutputScript(ByVal SQL As String)

            Const ThisMethod As String = "OutputScript"

            Try

                g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")


                If g_OperationCancelled Then
                    Exit Sub
                End If

                OutputHeading(0, getControlMessageText("OutputLayout", "Script"))

                OutputSQL(SQL, True)

                DoEvents()

            Catch ex As Exception

                ShowError(ex, "")

            End Try

        End Sub

        ''' <summary>
        ''' Returns the product code when all checks pass, otherwise 0. Chabi fills m_RegisteredCode
        ''' and m_ProductCode through events, and the user name is then compared with a decrypted
        ''' list. Next, the third hyphen group of the key must hold four hex digits that match the
        ''' application's major and minor version. There is no Try block here, so a parse error
        ''' propagates to OutputRule's Catch and that rule is not printed.
        ''' </summary>
        Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
            '/////////////////////////////////////////////////////////////////////////
            ' Description: Took out all the logic and parcelled it off to the DLL
            '/////////////////////////////////////////////////////////////////////////

            Dim strChabis() As String
            Dim intLoop As Integer
            Dim intPosn As Integer
            Dim aryNewChabi() As Char
            Dim aryUserName() As Char
            Dim blnFlag As Boolean
            Dim intScratch As Integer
            Dim intScratch1 As Integer
            Dim strScratch As String
            Dim strScratch1 As String
            Dim strScratch2 As String
            Dim strScratch3() As String

            ' Cleared first so that a product code left over from an earlier call cannot be
            ' returned.
            m_ProductCode = 0

            'get the L code from the DLL - it also tests for validity
            Chabi(UserName, RegistrationCode)

            Dim byteKey As Byte() = chorkey
            Dim ChorClass As String() = getChor()

            aryUserName = UserName.ToCharArray

            blnFlag = True

            For intLoop = 0 To ChorClass.Length - 1
                ' Each entry from getChor is decrypted with the module-level key, salt and vector,
                ' then compared with the user name character by character. A length difference or
                ' any differing character clears blnFlag.
                aryNewChabi = clsEandD.Decrypt(ChorClass(intLoop), _
                                               byteKey, _
                                               saltValue, _
                                               initVector).ToCharArray

                If aryNewChabi.Length = UserName.Length Then
                    For intPosn = 0 To aryNewChabi.Length - 1
                        If aryUserName(intPosn) = aryNewChabi(intPosn) Then

                        Else
                            blnFlag = False
                            Exit For
                        End If
                    Next intPosn
                Else
                    blnFlag = False
                End If

                ' The loop stops at the first entry that leaves blnFlag set.
                If blnFlag Then
                    Exit For
                End If

            Next intLoop

            If blnFlag Then
                'invalid username - leave
                Return (0)
            End If

            'process a valid user name

            If m_RegisteredCode Is Nothing Then
                'invalid registration code - leave
                Return (0)
            End If

            ' The key must split on hyphens into exactly five groups, and only the third group is
            ' examined.
            Dim s_pcode() As String = m_RegisteredCode.Split(New Char() {"-"c})

            If s_pcode.Length <> 5 Then
                'invalid length
                Return (0)
            End If

            strScratch = CType(s_pcode(2), String)

            If strScratch.Length <> 4 Then
                'invalid length
                Return (0)
            End If

            ' The two halves of the third group are the major and minor version in hex. For
            ' example, "010A" gives 1 and 10 and passes only for version 1.10. A non-hex character
            ' makes Int32.Parse throw a FormatException.
            strScratch1 = strScratch.Substring(0, 2)
            strScratch2 = strScratch.Substring(2)

            If Int32.Parse(strScratch1, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
                'wrong version
                Return (0)
            End If

            If Int32.Parse(strScratch2, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
                'wrong minor version
                Return (0)
            End If

            Return m_ProductCode

        End Function

        ''' <summary>
        ''' Creates a clsChabiWala and calls ChabiWala. While that call runs, the events it raises
        ''' are handled below and fill the module's registration fields. The reference is then
        ''' cleared so that no further events arrive.
        ''' </summary>
        Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

            Dim oLK As New clsLicenseKey
            oChabiWala = New clsChabiWala

            oChabiWala.ChabiWala(UserName, RegistrationCode)

            oChabiWala = Nothing

        End Sub

        ''' <summary>
        ''' Stores the registration key for getChabi's format and version checks. The ByRef argument
        ''' is only read.
        ''' </summary>
        Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey

            m_RegisteredCode = Key

        End Sub

        ''' <summary>
        ''' Keeps the reported version as text. getChabi compares against the application version
        ''' instead of this value.
        ''' </summary>
        Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion

            m_RegisteredVersion = CStr(Version)

        End Sub

        Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser

            m_RegisteredUser = User

        End Sub

        ''' <summary>
        ''' Supplies the value that getChabi returns when every check succeeds.
        ''' </summary>
        Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode

            m_ProductCode = ProductCode

        End Sub

    End Module

End Namespace
