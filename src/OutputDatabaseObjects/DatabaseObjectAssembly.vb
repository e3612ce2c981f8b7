' Renders a SQL Server assembly (SMO SqlAssembly) into the print preview. The output is a main
' heading, followed by optional sections for properties, extended properties, permissions and
' dependencies. OutputDatabaseAssembly is the entry point: it sets the registration flag through
' getChabi, decides on a page break using m_FirstTime, and then calls each section writer the
' object's options ask for. getChabi depends on Chabi raising events on oChabiWala, which fill
' m_RegisteredCode and m_ProductCode before they are read. Each step checks the shared
' cancellation flag, and exceptions are reported through ShowError rather than rethrown.
Option Compare Text
Option Strict Off
Option Explicit On


Imports Microsoft.SqlServer.Management.Smo
Namespace OutputDatabaseObjects
    Friend Module DatabaseObjectAssembly


#Region "Constant Declarations"
        Private Const COMPONENT_NAME As String = "DatabaseObjectAssembly"

        Private Const EOT As String = Chr(3)
#End Region

#Region "Static Variables"
        ''' <summary>
        ''' Border style shared by both the properties grid and the extended-properties grid.
        ''' </summary>
        Private Const TableBorder As VSPrinter7Lib.TableBorderSettings = VSPrinter7Lib.TableBorderSettings.tbAll
#End Region


#Region "Object Declarations"
        Dim g_frmPreview As frmPreview
        ''' <summary>
        ''' Declared WithEvents so the handlers in the Chabi region receive its events; it is only
        ''' assigned while Chabi runs.
        ''' </summary>
        Private WithEvents oChabiWala As clsChabiWala
#End Region

#Region "Module Variables"

        Private m_CurrentIndent As Long
        Private m_CurrentIndentSpaces As Integer
        Private m_CurrentScriptingLanguage As basMain.enSupportedLanguages
        Private m_Indent As Integer
        Private m_IndentAt As Integer
        Private m_InScript As Boolean
        Private m_LastPageIndexed As Integer
        Private m_LineCountAfterScript As Integer
        Private m_LineNumberMargin As Integer
        Private m_lMax As Integer
        Private m_lValue As Integer
        Private m_OutputDivider As basMain.enDividers
        Private m_ParsingTag As Boolean
        Private m_Preview As Boolean
        Private m_PreviousToken As basMain.TokenEntry
        Private m_PrintingCodeLine As Boolean
        Private m_ProcessingStyleTag As Boolean
        ''' <summary>
        ''' Set to 0 by getChabi and then overwritten by the RegisteredProductCode event; it becomes
        ''' getChabi's result when every check passes.
        ''' </summary>
        Private m_ProductCode As Integer
        ''' <summary>
        ''' Filled by the RegisteredKey handler during Chabi, then split by getChabi into
        ''' dash-separated parts; it keeps its last value between calls.
        ''' </summary>
        Private m_RegisteredCode As String = ""
        Private m_RegisteredUser As String = ""
        Private m_RegisteredVersion As String = ""
        Private m_Stream As System.IO.StreamReader
        ''' <summary>
        ''' True until the first assembly of a run is output, which then always starts a new page
        ''' whatever the options say.
        ''' </summary>
        Private m_FirstTime As Boolean

#End Region

        ''' <summary>
        ''' Call before each output run so that the first assembly printed begins on a fresh page.
        ''' </summary>
        Friend Sub Initialise()
            m_FirstTime = True


        End Sub



        ''' <summary>
        ''' Writes a grid of the assembly's extended properties; when there are none, neither the
        ''' heading nor the grid is written.
        ''' </summary>
        Private Sub OutputExtendedProperties(ByVal oAssembly As SqlAssembly)
            Const ThisMethod As String = "OutputExtendedProperties"
            Dim strMessage As String = ""
            Dim ExtendedProperty As ExtendedProperty
            Dim objGrid As clsGrid
            Dim objFont As clsFont
            Try
                basMain.g_objTrace.SetContext(COMPONENT_NAME, ThisMethod)

                objGrid = New clsGrid
                If basMain.g_OperationCancelled Then Exit Sub
                If oAssembly.ExtendedProperties.Count > 0 Then
                    basOutputCommon.OutputHeading(0, basMain.getControlMessageText("OutputLayout", "ExtendedProperties"))
                    With objGrid
                        .Initialise(basMain.g_vsPrinter)
                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorder
                        objFont = basMain.g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        ' The text font is applied before the header and body are output, so both
                        ' use it.
                        SetFont(objFont.Name, objFont.Size, objFont.Foreground, False, objFont.Italic, False)
                        .SetFormatUsingString(True, basMain.getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                        Call .SetHeaderUsingString(basMain.getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                        .OutputHeader(8)
                        ' Each property contributes its name and then its value as successive
                        ' cells, giving one name/value pair per property.
                        For Each ExtendedProperty In oAssembly.ExtendedProperties
                            Call .AddColumns(ExtendedProperty.Name)
                            Call .AddColumns(ExtendedProperty.Value)
                        Next
                        .OutputBody()
                    End With
                End If
                ' Lets pending UI messages run between sections, so a cancel request can set
                ' g_OperationCancelled.
                basMain.DoEvents()

            Catch ex As Exception
                ShowError(ex, strMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the assembly's SMO properties as a grid, keeping only the names the object
        ''' options select and ordering them by name.
        ''' </summary>
        Friend Sub OutputProperties(ByVal oAssembly As SqlAssembly)
            Const ThisMethod As String = "OutputProperties"
            Dim strMessage As String = ""

            Dim Count As Integer
            Dim objFont As clsFont
            Dim Grid As clsGrid
            Dim ObjectOption As basMain.stObjectOption
            Dim Property1 As Microsoft.SqlServer.Management.Smo.Property
            Dim Properties As SortedList
            Dim strPermission As String

            Try
                basMain.g_objTrace.SetContext(COMPONENT_NAME, ThisMethod)

                Grid = New clsGrid
                Properties = New SortedList

                If basMain.g_OperationCancelled Then Exit Sub

                basOutputCommon.OutputHeading(0, basMain.getControlMessageText("OutputLayout", "Properties"))
                ObjectOption = basMain.g_objOptions.ObjectOptions(TypeName(oAssembly))
                With Grid
                    .Initialise(basMain.g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    objFont = basMain.g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(objFont.Name, objFont.Size, objFont.Foreground, False, objFont.Italic, False)
                    .SetFormatUsingString(True, basMain.getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    Call .SetHeaderUsingString(basMain.getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(8)
                    ' The SortedList is keyed by property name, so rows come out alphabetical
                    ' whatever SMO's order; a repeated name would make Add throw and end this
                    ' section in the catch.
                    For Each Property1 In oAssembly.Properties
                        If ObjectOption.isPropertyToOutput(Property1.Name) Then
                            Call Properties.Add(Property1.Name, Property1)
                        End If
                    Next
                    For Count = 0 To Properties.Count - 1
                        Property1 = CType(Properties.GetByIndex(Count), Microsoft.SqlServer.Management.Smo.Property)
                        strPermission = CType(Property1.Value, String)
                        Call .AddColumns(toReadable(Property1.Name), Property1.Value)
                        ' Cancelling here leaves before OutputBody, so the rows already added are
                        ' not written.
                        If basMain.g_OperationCancelled Then Exit Sub
                        basMain.g_CurrentPrintingMode = basMain.enPrinting.PRINTING_OBJECT_DETAILS
                    Next Count
                    .OutputBody()
                End With

            Catch ex As Exception
                ShowError(ex, strMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Prints one assembly: it rechecks registration, handles paging, prints the heading, then
        ''' runs each detail section enabled in the options for the SqlAssembly type name.
        ''' </summary>
        Friend Sub OutputDatabaseAssembly(ByVal oAssembly As SqlAssembly, ByVal Node As System.Windows.Forms.TreeNode)
            Const ThisMethod As String = "OutputDatabaseAssembly"
            Dim strMessage As String = ""
            Dim ObjectOption As basMain.stObjectOption
            Dim strText As String
            Dim Tag As Int32
            Try
                basMain.g_objTrace.SetContext(COMPONENT_NAME, ThisMethod)

                strText = ""

                If basMain.g_OperationCancelled Then Exit Sub

                ' Registration is rechecked for every assembly; only the results 7000, 7001 and
                ' 7002 count as registered. Any other value, including the 0 getChabi returns on
                ' each failed check, clears the flag.
                Tag = getChabi(basMain.g_objOptions.Registration.UserName, basMain.g_objOptions.Registration.RegistrationCode)
                If Tag = 7000 Or Tag = 7001 Or Tag = 7002 Then
                    basMain.g_objOptions.Registration.Registered = True
                Else
                    basMain.g_objOptions.Registration.Registered = False
                End If
                basMain.g_CurrentPrintingMode = basMain.enPrinting.PRINTING_OBJECT_DETAILS
                ObjectOption = basMain.g_objOptions.ObjectOptions(TypeName(oAssembly))
                ' Records the database and object in shared state before the common output
                ' routines run.
                basMain.g_CurrentDatabase = oAssembly.Parent
                basMain.g_CurrentObject = oAssembly
                ' The first assembly always gets a new page; later ones get one only when
                ' dlPrintOnNewPage is required.
                If m_FirstTime = True Then
                    basOutputCommon.PrepareNewPage()
                    m_FirstTime = False
                Else
                    If ObjectOption.isRequired(basMain.enDetailLevel.dlPrintOnNewPage) Then basOutputCommon.PrepareNewPage()
                End If


                basOutputCommon.OutputMainHeading(oAssembly, True, VSPrinter7Lib.TextAlignSettings.taJustMiddle, strText)
                basOutputCommon.DisplayStatus(basMain.getCommonMessageText("Processing", oAssembly.Name))
                If ObjectOption.isRequired(basMain.enDetailLevel.dlPrintProperties) Then OutputProperties(oAssembly)

                If oAssembly.ExtendedProperties.Count > 0 Then
                    ' A collection holding only MS_Description produces no extended-property
                    ' section, while any other content is printed if the option allows; Option
                    ' Compare Text makes this name test ignore case.
                    If oAssembly.ExtendedProperties.Count = 1 And oAssembly.ExtendedProperties(0).Name = "MS_Description" Then
                    Else
                        If ObjectOption.isRequired(basMain.enDetailLevel.dlPrintExtendedProperties) And basMain.g_OperationCancelled = False Then OutputExtendedProperties(oAssembly)
                    End If
                End If

                If ObjectOption.isRequired(basMain.enDetailLevel.dlPrintPermissions) And basMain.g_OperationCancelled = False Then basOutputCommon.OutputPermissions(oAssembly.EnumObjectPermissions())

                If ObjectOption.isRequired(basMain.enDetailLevel.dlPrintDependencies) And basMain.g_OperationCancelled = False Then basOutputCommon.OutputDependencies(oAssembly)


                basMain.DoEvents()

                ' Clears the status text that was set at the start of processing.
                basOutputCommon.DisplayStatus("")
            Catch ex As Exception
                ShowError(ex, strMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Returns m_ProductCode only when every check below passes, and 0 otherwise; it has no
        ''' handler of its own, so a parse error reaches the caller's catch.
        ''' </summary>
        Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

            Dim keyBytes() As Byte
            Dim VC As Integer
            Dim HC As Integer
            Dim userok As Boolean
            Dim appCodes() As String
            Dim v As String
            Dim chor() As String
            Dim charusername() As Char
            Dim DecW() As Char
            Dim versionHR As String
            Dim versionLR As String

            ' Reset first, so the result reflects only what the events raise during this Chabi
            ' call.
            m_ProductCode = 0
            Call Chabi(UserName, RegistrationCode)


            keyBytes = basMain.chorkey
            chor = basMain.getChor()
            charusername = UserName.ToCharArray

            userok = True
            ' Each entry of getChor is decrypted and compared character by character with
            ' UserName; a length or character difference clears userok, and the loop stops once an
            ' entry leaves userok set.
            For HC = 0 To chor.Length - 1
                DecW = clsEandD.Decrypt(chor(HC), keyBytes, basMain.saltValue, basMain.initVector).ToCharArray
                If DecW.Length = UserName.Length Then
                    For VC = 0 To DecW.Length - 1
                        If charusername(VC) <> DecW(VC) Then
                            userok = False
                            Exit For
                        End If
                    Next
                Else
                    userok = False
                End If
                If userok Then
                    Exit For
                End If
            Next

            ' A user name accepted by the loop above ends the check with 0, so Registered becomes
            ' False.
            If userok Then
                Return 0
            End If

            If m_RegisteredCode Is Nothing Then Return 0

            ' The key must split into exactly five dash-separated parts, and the third part must
            ' be four characters long.
            appCodes = m_RegisteredCode.Split("-"c)

            If appCodes.Length <> 5 Then
                Return 0
            End If

            v = appCodes(2)
            If v.Length <> 4 Then
                Return 0
            End If

            ' The first two characters are read as hex and compared with the major version, the
            ' last two with the minor; for example "0A03" gives 10 and 3, which matches only
            ' version 10.3.
            versionHR = v.Substring(0, 2)
            versionLR = v.Substring(2)

            If Integer.Parse(versionHR, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
                Return 0
            End If
            If Integer.Parse(versionLR, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
                Return 0
            End If

            Return m_ProductCode

        End Function

#Region " Chabi "
        ''' <summary>
        ''' Values raised while ChabiWala runs reach the handlers below; setting oChabiWala to
        ''' Nothing afterwards unhooks them.
        ''' </summary>
        Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
            Dim oLic As New clsLicenseKey
            oChabiWala = New clsChabiWala
            oChabiWala.ChabiWala(UserName, RegistrationCode)
            oChabiWala = Nothing
        End Sub

        ''' <summary>
        ''' Of the four handlers, getChabi reads only the key and product code; the user and version
        ''' are stored but not used in this module.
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
