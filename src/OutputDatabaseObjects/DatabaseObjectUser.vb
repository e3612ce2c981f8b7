' Renders one database user into the shared print preview document. OutputUser is the entry point:
' it checks registration, decides whether to start a new page, writes the main heading, and then
' prints role membership, owned objects, filtered properties and extended properties in that
' order. Each section routine checks the global cancellation flag first, sets the trace context,
' and reports exceptions through ShowError instead of letting them escape. m_FirstTime, reset by
' Initialise, carries state across calls so that the first user printed after initialisation
' always opens a fresh page. The registration check combines a decrypted key list with values that
' clsChabiWala events write into module fields.
Option Compare Text

Imports Microsoft.SqlServer.Management

Namespace OutputDatabaseObjects
Module DatabaseObjectUser
#Region "	Constants	"
	Private Const COMPONENT_NAME As String = "DatabaseObjectUser"
	Private Const EOT As String = Chr(3) 			' ****** NON-PRINTABLE CHARACTER *******
#End Region

#Region "	Class level variables	"
	''' <summary>
	''' One border setting shared by the property and extended-property grids, so both tables are
	''' drawn alike.
	''' </summary>
	Private Const TableBorder As VSPrinter7Lib.TableBorderSettings = VSPrinter7Lib.TableBorderSettings.tbAll
	Private m_ProductCode As Integer
	''' <summary>
	''' WithEvents lets the handlers at the end of the module receive values raised by this object
	''' while Chabi holds it.
	''' </summary>
	Private WithEvents oChabiWala As clsChabiWala

	Dim g_frmPreview As frmPreview

	Private m_RegisteredCode As String = ""
	Private m_RegisteredUser As String = ""
	Private m_RegisteredVersion As String = ""

	Private m_CurrentIndent As Long
	Private m_CurrentIndentSpaces As Integer
	Private m_CurrentScriptingLanguage As enSupportedLanguages
	Private m_Indent As Integer
	Private m_IndentAt As Integer
	Private m_InScript As Boolean
	Private m_LastPageIndexed As Integer
	Private m_LineCountAfterScript As Integer
	Private m_LineNumberMargin As Integer

	'=== Text to RTF conversion
	Private m_lMax As Integer
	Private m_lValue As Integer
	'=== End text to RTF conversion

	Private m_OutputDivider As basMain.enDividers
	Private m_ParsingTag As Boolean
	Private m_Preview As Boolean
	Private m_PreviousToken As TokenEntry
	Private m_PrintingCodeLine As Boolean
	Private m_ProcessingStyleTag As Boolean
	Private m_Stream As System.IO.StreamReader

	Private m_FirstTime As Boolean
#End Region

	''' <summary>
	''' Call before each new printing run so that OutputUser forces a page break before the first
	''' user.
	''' </summary>
	Public Sub Initialise()
		m_FirstTime = True
	End Sub

#Region "Output database object."
	''' <summary>
	''' Prints a two-column name/value grid of the user's extended properties, with a heading, only
	''' when at least one exists. With none, nothing at all is written, unlike the role and schema
	''' sections, which print a 'none' line.
	''' </summary>
	Private Sub OutputExtendedProperties(ByVal oUser As Smo.User)
		Const ThisProc As String = "OutputExtendedProperties"
		Dim	strOutput As String = ""

		Try
			g_objTrace.SetContext(COMPONENT_NAME, ThisProc, "")

			Dim	objGrid As New clsGrid
			Dim	objFont As clsFont
			Dim	oExtendedProperty As Smo.ExtendedProperty

			If g_OperationCancelled Then
				Exit Sub
			End If

			If (oUser.ExtendedProperties.Count > 0) Then
				OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

                With objGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    objFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    Call SetFont(objFont.Name, objFont.Size, objFont.Foreground, False, objFont.Italic, False)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(8)

                    ' Each property contributes two cells, name then value, so the grid fills row
                    ' by row under the column format set above.
                    For Each oExtendedProperty In oUser.ExtendedProperties
                        Call .AddColumns(oExtendedProperty.Name)
                        Call .AddColumns(oExtendedProperty.Value)
                    Next

                    Call .OutputBody(enFONTS.FONT_TEXT, -1)

                End With
			End If

			' DoEvents lets the UI process pending messages, such as a cancel request, between
			' sections.
			Call DoEvents()
		Catch ex As Exception
			ShowError(ex, strOutput)
		End Try

	End Sub

	''' <summary>
	''' Lists each database role the user belongs to, one paragraph per name from EnumRoles, or
	''' prints the 'none' marker when the collection is empty.
	''' </summary>
	Private Sub OutputRoles(ByVal oUser As Smo.User)
		Const ThisProc As String = "OutputRoles"
		Dim	strOutput As String = ""

		Try
			g_objTrace.SetContext(COMPONENT_NAME, ThisProc, "")

			Dim	sourceRole As System.Collections.Specialized.StringCollection
			Dim	objFont As clsFont
			Dim	lRoleIndex As Integer

			If g_OperationCancelled Then
				Exit Sub
			End If

			OutputHeading(0, getControlMessageText("OutputLayout", "DatabaseRoleMembers"))

			sourceRole = oUser.EnumRoles()
			If sourceRole.Count = 0 Then
				OutputNone()
            Else
                objFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                Call SetFont(objFont.Name, objFont.Size, objFont.Foreground, False, objFont.Italic, False)
                For lRoleIndex = 0 To sourceRole.Count - 1
                    Call DrawPara(sourceRole.Item(lRoleIndex))
                Next
            End If

            Call DoEvents()
        Catch ex As Exception
            Call ShowError(ex, strOutput)
        End Try

    End Sub

    ''' <summary>
    ''' Lists the owned objects returned by EnumOwnedObjects by reading the Name attribute of each
    ''' URN, one paragraph each, or prints the 'none' marker for an empty array.
    ''' </summary>
    Private Sub OutputOwnedSchemas(ByVal oUser As Smo.User)
        Const ThisProc As String = "OutputOwnedSchemas"
        Dim strOutput As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ThisProc, "")

            Dim objFont As clsFont
            Dim schemas() As Smo.Urn
            Dim loop1 As Integer
            Dim oSchema As Smo.Urn

            If g_OperationCancelled Then
                Exit Sub
            End If

            OutputHeading(0, getControlMessageText("OutputLayout", "OwnedSchemasByUser"))

            schemas = oUser.EnumOwnedObjects()

            If schemas.Length = 0 Then
                OutputNone()
            Else
                objFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                Call SetFont(objFont.Name, objFont.Size, objFont.Foreground, False, objFont.Italic, False)

                For loop1 = 0 To schemas.Length - 1
                    oSchema = schemas(loop1)
                    Call DrawPara(oSchema.GetAttribute("Name"))
                Next
            End If

            Call DoEvents()
        Catch ex As Exception
            Call ShowError(ex, strOutput)
        End Try
    End Sub

	''' <summary>
	''' Writes only the properties that the per-type object options allow. They are keyed by
	''' property name in a SortedList, so rows come out in alphabetical name order whatever order
	''' the SMO collection uses.
	''' </summary>
	Friend Sub OutputProperties(ByVal oUser As Smo.User)
		Const ThisProc As String = "OutputProperties"
		Dim strOutput As String = ""

		Try
			g_objTrace.SetContext(COMPONENT_NAME, ThisProc, "")

			Dim objGrid As New clsGrid
			Dim objFont As clsFont
			Dim objOption As stObjectOption
			Dim oProp As Smo.Property
			Dim oSortedList As New System.Collections.SortedList
			Dim i As Integer
			Dim strColValue As String

			If g_OperationCancelled Then
				Exit Sub
			End If

			OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

			objOption = g_objOptions.ObjectOptions(TypeName(oUser))

			With objGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder
                objFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                Call SetFont(objFont.Name, objFont.Size, objFont.Foreground, False, objFont.Italic, False)
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(8)

                For Each oProp In oUser.Properties
                    If objOption.isPropertyToOutput(oProp.Name) Then
                        ' SortedList.Add throws on a duplicate key; such an exception would end
                        ' this section through the Catch below.
                        oSortedList.Add(oProp.Name, oProp)
                    End If
                Next

                For i = 0 To oSortedList.Count - 1
                    oProp = CType(oSortedList.GetByIndex(i), Smo.Property)
                    If oProp.Value Is Nothing Then
                        strColValue = ""
                    Else
                        strColValue = CStr(oProp.Value)
                    End If

                    ' The name is made readable for display, while the raw value object, not the
                    ' string built above, goes into the grid.
                    Call .AddColumns(toReadable(oProp.Name), oProp.Value)
                Next

                Call .OutputBody(enFONTS.FONT_TEXT, -1)
            End With

            Call DoEvents()
		Catch ex As Exception
			ShowError(ex, strOutput)
		End Try

	End Sub

	Friend Sub OutputUser(ByVal oUser As Smo.User, ByVal Node As System.Windows.Forms.TreeNode)
		Const ThisProc As String = "OutputUser"
		Dim strOutput As String = ""

		Try
			g_objTrace.SetContext(COMPONENT_NAME, ThisProc, "")


			Dim objOption As stObjectOption

			Dim ProductLevel As Integer
			Dim sDescription As String = ""

			If g_OperationCancelled Then
				Exit Sub
			End If

			' Registration is re-evaluated for every user printed. Only the levels 7000, 7001 and
			' 7002 mark the product as registered; any other result, including 0 from a failed
			' check, clears the flag.
			ProductLevel = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)

			If ProductLevel = 7000 Or ProductLevel = 7001 Or ProductLevel = 7002 Then
				g_objOptions.Registration.Registered = True
			Else
				g_objOptions.Registration.Registered = False
			End If

			g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

			objOption = g_objOptions.ObjectOptions(TypeName(oUser))
			' The user's parent database and the user itself are stored in the globals before the
			' heading and sections are written.
			g_CurrentDatabase = oUser.Parent
			g_CurrentObject = oUser
			' The first user since Initialise always gets a new page; later users get one only
			' when the dlPrintOnNewPage option for this object type is set.
			If m_FirstTime Then
				PrepareNewPage() 'Always start new page if this is first object to print
				m_FirstTime = False
			ElseIf objOption.isRequired(enDetailLevel.dlPrintOnNewPage) Then
				PrepareNewPage()
			End If

			OutputMainHeading(oUser, True, VSPrinter7Lib.TextAlignSettings.taJustBottom, sDescription)

			DisplayStatus(getCommonMessageText("Processing", oUser.Name))

			' Roles and owned objects are always printed, while properties depend on the
			' dlPrintProperties option.
			OutputRoles(oUser)
			OutputOwnedSchemas(oUser)

			If objOption.isRequired(enDetailLevel.dlPrintProperties) Then
				Call OutputProperties(oUser)
			End If

			If oUser.ExtendedProperties.Count > 0 Then
                ' Option Compare Text makes this name test case-insensitive. A user whose only
                ' extended property is MS_Description gets no extended-property grid, while any
                ' other set, including MS_Description alongside others, is printed in full.
                If oUser.ExtendedProperties.Count = 1 And _
                    oUser.ExtendedProperties.Item(0).Name = "MS_Description" Then
                    'Not Keen on this hard coding of what should in fact be constants, but some constants are not needed elsewhere so they have 
                    ' not been made global.
                Else
                    Call OutputExtendedProperties(oUser)
                End If
            End If

            Call DoEvents()
			
			DisplayStatus("")

		Catch ex As Exception
			ShowError(ex, strOutput)
		End Try

	End Sub

#End Region

#Region "	Chabi banata hai	"
    ''' <summary>
    ''' Returns the product code reported for the name and code, or 0 when a check fails. It runs
    ''' Chabi to collect values through events, decrypts each getChor entry with chorkey and
    ''' compares it with the user name, then checks the registered code's format and version.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
        Dim CodeParts() As String
        Dim Year As String
        Dim Rlkey As Byte()
        Dim Key() As String
        Dim MyValue() As Char
        Dim Incorect As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim User() As Char
        Dim x1 As String
        Dim x2 As String
        Dim Tpee As Integer


        ' Cleared first so that a code left over from an earlier user is not returned if the
        ' events supply no new one.
        m_ProductCode = 0
        Call Chabi(UserName, RegistrationCode)
        Rlkey = chorkey
        Key = getChor()
        User = UserName.ToCharArray
        Incorect = True
        ' Entries are compared character by character with the user name; a length difference or
        ' any differing character sets Incorect to False. When an entry matches in full while
        ' Incorect is still True, the loop stops and the function returns 0.
        For j = 0 To Key.Length - 1

            MyValue = (clsEandD.Decrypt(Key(j), Rlkey, saltValue, initVector).ToCharArray())
            If MyValue.Length = UserName.Length Then
                For i = 0 To MyValue.Length - 1
                    If User(i) <> MyValue(i) Then
                        Incorect = False
                        Exit For
                    End If
                Next
            Else
                Incorect = False
            End If
            If Incorect = True Then
                Exit For
            End If
        Next
        If Incorect = True Then
            Return 0
        End If
        If m_RegisteredCode Is Nothing Then
            Return 0
        End If


        ' The registered code must split on hyphens into exactly five parts. The third part must
        ' be four hex digits: the first pair must equal the application's major version and the
        ' second pair its minor version. For example, "010A" passes only for version 1.10.
        CodeParts = m_RegisteredCode.Split("-"c)

        If CodeParts.Length <> 5 Then
            Return 0
        End If
        Year = CodeParts(2)

        If Year.Length <> 4 Then
            Return 0
        End If

        x1 = Year.Substring(0, 2)
        x2 = Year.Substring(2)

        ' Integer.Parse throws on non-hex text. getChabi has no handler, so the exception reaches
        ' OutputUser's Catch and the rest of that user's output is skipped.
        Tpee = Integer.Parse(x1, Globalization.NumberStyles.HexNumber)

        If Tpee <> My.Application.Info.Version.Major Then
            Return 0
        End If
        Tpee = Integer.Parse(x2, Globalization.NumberStyles.HexNumber)

        If Tpee <> My.Application.Info.Version.Minor Then
            Return 0
        End If

        Return m_ProductCode
    End Function

    ''' <summary>
    ''' Creates a clsChabiWala, runs ChabiWala with the name and code, and releases it. Results come
    ''' back through the event handlers below, which fill the module fields that getChabi reads.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

        Dim t As New clsLicenseKey

        oChabiWala = New clsChabiWala
        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing
    End Sub

#Region "	Events	"
	''' <summary>
	''' Each handler copies one value raised by clsChabiWala into the matching module field; the
	''' version arrives as a Short and is stored as text.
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

#End Region


End Module
End Namespace
