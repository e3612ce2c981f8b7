' Prints a SQL Server login through the shared print engine: OutputLogin sets the current object,
' decides on a page break and prints the main heading, then prints whichever sections the per-type
' options allow. Those sections are server roles, database user mappings with each user's role
' memberships, object permissions and a sorted property table. Before printing it runs a
' registration check, getChabi, whose clsChabiWala events fill module fields that are read right
' afterwards, and stores the outcome in the shared registration options. Module state such as
' m_FirstTime persists between logins, so Initialise must run before a batch. Each section method
' returns early once g_OperationCancelled is set and reports exceptions through ShowError.
Option Compare Text
Option Explicit On

Imports SQLServerPrint2005.OutputDatabaseObjects.clsVSPCommon
Imports SQLServerPrint2005.clsPrintForm

Imports Microsoft.SqlServer.Management
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Sdk.Sfc


Imports System.IO

Imports SQLServerPrint2005.clsChabiWala


Namespace OutputDatabaseObjects
Friend Module DatabaseObjectLogin

    Private Const COMPONENT_NAME As String = "DatabaseObjectLogin"
    Private Const EOT As String = Chr(3)
    ''' <summary>
    ''' Border style applied to every grid printed by this module.
    ''' </summary>
    Const TableBorder = VSPrinter7Lib.TableBorderSettings.tbAll

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its events; it holds an instance
    ''' only while Chabi runs.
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
    Private m_Stream As IO.StreamReader
    ''' <summary>
    ''' Set by the RegisteredKey handler; getChabi expects five dash-separated parts here.
    ''' </summary>
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    ''' <summary>
    ''' Cleared by getChabi before each check and set by the RegisteredProductCode handler; it
    ''' becomes getChabi's result when every check passes.
    ''' </summary>
    Private m_ProductCode As Integer
    ''' <summary>
    ''' True from Initialise until the first login is printed, which forces that login onto a fresh
    ''' page.
    ''' </summary>
    Private m_FirstTime As Boolean

    ''' <summary>
    ''' Call before printing a batch of logins so the first OutputLogin call starts a new page
    ''' whatever the print-on-new-page option says.
    ''' </summary>
    Friend Sub Initialise()

        m_FirstTime = True

    End Sub

    ''' <summary>
    ''' Collects the properties that pass isPropertyToOutput into a SortedList keyed by name, so
    ''' rows come out alphabetically whatever order the SMO collection uses. It then adds one grid
    ''' row per property (readable name and value) and prints the body once after all rows.
    ''' </summary>
    Friend Sub OutputProperties(ByVal oLogin As SMO.Login)

        ' <EhHeader>
        Dim sMethodName As String = ""
        ' </EhHeader>

        Try

            Dim vsGrid As New clsGrid
            Dim l As Integer

            Dim oFont As clsFont
            Dim oOptions As stObjectOption

            Dim oProperty As Smo.Property
            Dim htProperties As SortedList
            Dim sPropertyValue As String

            g_objTrace.SetContext(COMPONENT_NAME, "OutputProperties", "")

            htProperties = New SortedList
            If g_OperationCancelled = True Then
                Return
            End If

            OutputHeading(OutputLayout, getControlMessageText("OutputLayout", "Properties"))

            oOptions = g_objOptions.ObjectOptions(TypeName(oLogin))

            With vsGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(8)

                For Each oProperty In oLogin.Properties
                    If oOptions.isPropertyToOutput(oProperty.Name) Then
                        htProperties.Add(oProperty.Name, oProperty)
                    End If
                Next

                For l = 0 To htProperties.Count - 1

                    oProperty = htProperties.GetByIndex(l)
                    ' A property with no value yields an empty string instead of a null reference
                    ' error.
                    If oProperty.Value Is Nothing Then
                        sPropertyValue = ""
                    Else
                        sPropertyValue = oProperty.Value.ToString
                    End If
                    If oOptions.isPropertyToOutput(oProperty.Name) Then

                        vsGrid.AddColumns(toReadable(oProperty.Name), oProperty.Value)
                    End If
                Next

                .OutputBody(enFONTS.FONT_TEXT)


            End With

        Catch ex As Exception
            ShowError(ex, sMethodName) ' <EhLine/>
        End Try

    End Sub
    ''' <summary>
    ''' Prints a grid of database name, user name and default schema for each database this login is
    ''' mapped to, with that user's database role list printed under each row.
    ''' </summary>
    Private Sub OutputUserMapping(ByVal oLogin As SMO.Login)

        ' <EhHeader>
        Dim sMethodName As String = ""
        ' </EhHeader>

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputUserMapping", "")


            Dim vsGrid As New clsGrid
            Dim l As Integer

            Dim oFont As clsFont
            Dim oOptions As stObjectOption
            Dim htMapping As SortedList

            Dim dbMappings() As DatabaseMapping
            Dim oDBMapping As DatabaseMapping
            Dim oDB As Smo.Database
            Dim oUser As Smo.User

            htMapping = New SortedList
            If g_OperationCancelled = True Then
                Return
            End If

            OutputHeading(OutputLayout, getControlMessageText("OutputLayout", "LoginUserMapped"))

            oOptions = g_objOptions.ObjectOptions(TypeName(oLogin))

            dbMappings = oLogin.EnumDatabaseMappings
            ' A null or empty mapping array prints only the "none" placeholder; the grid is never
            ' set up.
            If dbMappings Is Nothing Then
                OutputNone()
            ElseIf dbMappings.Length = 0 Then
                OutputNone()
            Else

                With vsGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "LoginDatabaseMappingFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "LoginDatabaseMappingHeading"))
                    .OutputHeader(8)

                    ' Keyed by DBName so databases print alphabetically; a second mapping with the
                    ' same database name makes Add throw, and the Catch then ends the section.
                    For l = 0 To dbMappings.Length - 1
                        oDBMapping = dbMappings(l)
                        htMapping.Add(oDBMapping.DBName, oDBMapping)
                    Next

                    For l = 0 To htMapping.Count - 1

                        oDBMapping = htMapping.GetByIndex(l)
                        ' Database and user are looked up by name on the shared server object to
                        ' reach the user's DefaultSchema and roles.
                        oDB = g_objServer.Databases(oDBMapping.DBName)
                        oUser = oDB.Users(oDBMapping.UserName)

                        vsGrid.AddColumns(oDBMapping.DBName, oDBMapping.UserName, oUser.DefaultSchema)

                        ' OutputBody runs inside the loop so each mapping row is printed before
                        ' its role list, interleaving table rows with role paragraphs.
                        .OutputBody(enFONTS.FONT_TEXT)

                        OutputRoles(oUser, oDB.Name)

                    Next

                End With
            End If

            DoEvents()

        Catch ex As Exception
            ShowError(ex, sMethodName) ' <EhLine/>
        End Try

    End Sub
    ''' <summary>
    ''' Prints a "Script" heading followed by the given SQL text through OutputSQL.
    ''' </summary>
    Private Sub OutputScript(ByVal SQL As String)

        ' <EhHeader>
        Dim sMethodName As String = ""
        ' </EhHeader>
        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputScript", "")



            If g_OperationCancelled = True Then
                Return
            End If
            OutputHeading(OutputLayout, getControlMessageText("OutputLayout", "Script"))

            OutputSQL(SQL, True)

            DoEvents()

        Catch ex As Exception
            ShowError(ex, sMethodName) ' <EhLine/>
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for one login. The order of steps matters: registration check, printing mode and
    ''' current object, page break, main heading, then the optional sections, with the status line
    ''' cleared at the end.
    ''' </summary>
    Friend Sub OutputLogin(ByVal oLogin As SMO.Login, ByVal Node As System.Windows.Forms.TreeNode)

        ' <EhHeader>
        Dim sMethodName As String = ""
        ' </EhHeader>
        Try

            g_objTrace.SetContext(COMPONENT_NAME, "OutputLogin", "")


            Dim oOptions As stObjectOption

            Dim oDR() As DataRow
            Dim sFileDir() As String
            Dim Roles() As String

            Dim lChabi As Integer

            sFileDir = Nothing
            Dim cond As Boolean = False
            Dim sMainHeading As String = ""
            If g_OperationCancelled = True Then
                Return
            End If

            ' Only the results 7000, 7001 and 7002 mark the registration as valid; every other
            ' value, including the 0 that getChabi returns on any failed check, clears it.
            lChabi = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            Select Case lChabi
                Case 7000, 7001, 7002
                    g_objOptions.Registration.Registered = True
                Case Else
                    g_objOptions.Registration.Registered = False
            End Select

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            oOptions = g_objOptions.ObjectOptions(TypeName(oLogin))

            ' A login is server-level, so no current database is set while it prints.
            g_CurrentDatabase = Nothing
            g_CurrentObject = oLogin

            If m_FirstTime = True Then
                PrepareNewPage()
                m_FirstTime = False
            Else
                If oOptions.isRequired(enDetailLevel.dlPrintOnNewPage) = True Then
                    PrepareNewPage()
                End If
            End If

            OutputMainHeading(oLogin, True, VSPrinter7Lib.TextAlignSettings.taJustMiddle, sMainHeading)

            DisplayStatus(getCommonMessageText("Processing", oLogin.Name))

            ' Sections print in a fixed order: server roles, user mapping, securables, properties.
            ' Each of the first three is skipped once cancellation is flagged.
            If oOptions.isRequired(enDetailLevel.dlPrintServerRoles) And Not g_OperationCancelled Then
                OutputServerRoles(oLogin)
            End If

            If oOptions.isRequired(enDetailLevel.dlPrintUserMapping) And Not g_OperationCancelled Then
                OutputUserMapping(oLogin)
            End If

            If oOptions.isRequired(enDetailLevel.dlPrintSecurables) And Not g_OperationCancelled Then
                OutputPermissions(oLogin.EnumObjectPermissions)
            End If

            ' No cancellation test here, but OutputProperties returns at once when
            ' g_OperationCancelled is set.
            If oOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                OutputProperties(oLogin)
            End If

            DoEvents()


            DisplayStatus("")

        Catch ex As Exception
            ShowError(ex, sMethodName) ' <EhLine/>
        End Try

    End Sub
    ''' <summary>
    ''' Prints the names returned by oLogin.ListMembers as one paragraph each, sorted by name, or
    ''' the "none" placeholder when there are none.
    ''' </summary>
    Private Sub OutputServerRoles(ByVal oLogin As SMO.Login)

        ' <EhHeader>
        Dim sMethodName As String = ""
        ' </EhHeader>
        Try

            Dim RoleMembers As System.Collections.Specialized.StringCollection
            Dim oFont As clsFont
            Dim l As Integer
            Dim htDatabases As SortedList

            g_objTrace.SetContext(COMPONENT_NAME, "OutputServerRoles", "")

            htDatabases = New SortedList
            If g_OperationCancelled = True Then
                Return
            End If

            OutputHeading(OutputLayout, getControlMessageText("OutputLayout", "ServerRoles"))

            RoleMembers = oLogin.ListMembers

            If RoleMembers.Count = 0 Then
                OutputNone()
            Else

                For l = 0 To RoleMembers.Count - 1
                    ' Name is both key and value, so the SortedList sorts the roles; a repeated
                    ' name would make Add throw and the section would end in the Catch.
                    htDatabases.Add(RoleMembers.Item(l), RoleMembers.Item(l))
                Next

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                ' Count of RoleMembers equals the SortedList count because each name was added
                ' exactly once.
                For l = 0 To RoleMembers.Count - 1
                    DrawPara(htDatabases.GetByIndex(l))
                Next

            End If

            DoEvents()

        Catch ex As Exception
            ShowError(ex, sMethodName) ' <EhLine/>
        End Try

    End Sub
    ''' <summary>
    ''' Prints a bold "membership for DBName" line, then the user's database roles one per
    ''' paragraph, indented 360 units to the right of the current left indent.
    ''' </summary>
    Private Sub OutputRoles(ByVal oUser As Smo.User, ByVal DBName As String)

        ' <EhHeader>
        Dim sMethodName As String = ""
        ' </EhHeader>
        Try


            Dim RoleMembers As System.Collections.Specialized.StringCollection
            Dim nLeft As Double
            Dim oFont As clsFont
            Dim l As Integer

            g_objTrace.SetContext(COMPONENT_NAME, "OutputRoles", "")


            If g_OperationCancelled = True Then
                Return
            End If


            RoleMembers = oUser.EnumRoles

            oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            SetFont(oFont.Name, oFont.Size, oFont.Foreground, True, oFont.Italic, False)

            ' The left indent is saved so it can be restored after the roles, keeping the next
            ' mapping row at its original indent.
            nLeft = g_vsPrinter.IndentLeft

            g_vsPrinter.IndentLeft = g_vsPrinter.IndentLeft + 360

            DrawPara(getControlMessageText("OutputLayout", "DatabaseRoleMembershipFor", DBName))

            oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

            If RoleMembers.Count = 0 Then
                OutputNone()
            Else

                For l = 0 To RoleMembers.Count - 1
                    DrawPara(RoleMembers.Item(l))
                Next

            End If
            ' The blank paragraph separates this role list from the next mapping row.
            DrawPara("")
            g_vsPrinter.IndentLeft = nLeft

            DoEvents()

        Catch ex As Exception
            ShowError(ex, sMethodName) ' <EhLine/>
        End Try

    End Sub
    ''' <summary>
    ''' Returns the product code when the registration passes every check, and 0 otherwise. A user
    ''' name that matches any decrypted entry from getChor fails. So do a registered code that is
    ''' missing or not in five dash-separated parts, and a version part that differs from the
    ''' running application's major or minor version.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

        Dim k As Integer, i As Integer
        Dim key As Byte()
        Dim Kendigi As String()
        Dim ChorKendigi As String
        Dim chorTimIttu As Boolean
        Dim chorLen As Integer
        Dim chorChar() As Char
        Dim UserNameChar() As Char

        ' Cleared first so a product code from an earlier call cannot leak into this result.
        m_ProductCode = 0

        ' Chabi fills m_RegisteredCode and m_ProductCode through event handlers; the checks below
        ' rely on those events being raised during that call, because the object is released as
        ' soon as it returns.
        Chabi(UserName, RegistrationCode)
        key = chorkey
        Kendigi = getChor()

        UserNameChar = UserName.ToCharArray
        chorTimIttu = False

        ' Each entry is decrypted and compared with UserName character by character; the loop
        ' stops at the first full match, leaving chorTimIttu True.
        For i = 0 To Kendigi.Length - 1

            chorTimIttu = True
            chorChar = clsEandD.Decrypt(Kendigi(i), key, saltValue, initVector).ToCharArray
            ' Strings of different length can never match, so the character loop is skipped.
            If chorChar.Length = UserName.Length Then
                For k = 0 To chorChar.Length - 1
                    If UserNameChar(k) <> chorChar(k) Then
                        chorTimIttu = False
                        Exit For
                    End If
                Next
            Else
                chorTimIttu = False
            End If
            If chorTimIttu = True Then
                Exit For
            End If
        Next
        If chorTimIttu = True Then
            Return 0
        End If

        If m_RegisteredCode Is Nothing Then
            Return 0
        End If

        ' Example: a key split into five parts whose third part is "010A" passes this check and
        ' the next, and yields major 1 and minor 10.
        Dim ChabiParts() As String = m_RegisteredCode.Split("-"c)
        If ChabiParts.Length <> 5 Then
            Return 0
        End If

        Dim sVersion As String = ChabiParts(2)

        If sVersion.Length <> 4 Then
            Return 0
        End If

        ' The first two characters are the major version and the last two the minor version, both
        ' read as hexadecimal.
        Dim sMajor As String = sVersion.Substring(0, 2)
        Dim sMinor As String = sVersion.Substring(2)


        ' Int32.Parse throws on characters that are not hex digits; with no Try here, the
        ' exception reaches OutputLogin's Catch and the rest of that login is not printed.
        If Int32.Parse(sMajor, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            Return 0
        End If


        If Int32.Parse(sMinor, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            Return 0
        End If


        Return m_ProductCode

    End Function
    ''' <summary>
    ''' Creates the clsChabiWala instance, lets ChabiWala raise its registration events into the
    ''' handlers below, then drops the instance so no later events arrive.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

        Dim LicenseKey As New clsLicenseKey
        oChabiWala = New clsChabiWala

        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing
    End Sub

    ''' <summary>
    ''' Stores the key text that getChabi splits and checks.
    ''' </summary>
    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey

        m_RegisteredCode = Key

    End Sub

    ''' <summary>
    ''' The Short version is stored in a String field by implicit conversion.
    ''' </summary>
    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion

        m_RegisteredVersion = Version

    End Sub

    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser

        m_RegisteredUser = User

    End Sub

    ''' <summary>
    ''' Supplies the value getChabi returns when every check passes.
    ''' </summary>
    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode

        m_ProductCode = ProductCode

    End Sub
End Module
End Namespace
