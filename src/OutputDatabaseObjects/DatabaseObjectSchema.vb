' Prints one SQL Server schema into the shared report through g_vsPrinter: a main heading, then
' the owned objects, permissions, properties and extended properties that the options for this
' object type ask for, each shown as a grid built with clsGrid. OutputSchema is the entry point
' and calls the private section writers in a fixed order, checking g_OperationCancelled between
' sections. Before printing, it sets g_objOptions.Registration.Registered from getChabi. getChabi
' relies on Chabi, whose clsChabiWala raises events that fill the module fields. Call Initialise
' before a run so the first schema starts on a fresh page.
Option Compare Text
Option Explicit On

Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

Namespace OutputDatabaseObjects
	Module DatabaseObjectSchema

		Private Const COMPONENT_NAME As String = "DatabaseObjectSchema"
		Private Const EOT As String = Chr(3)
		''' <summary>
		''' Every grid in this module gets this border setting.
		''' </summary>
		Private Const TableBorder As VSPrinter7Lib.TableBorderSettings = VSPrinter7Lib.TableBorderSettings.tbAll

		''' <summary>
		''' Declared WithEvents so the handlers at the end of the module run only while Chabi holds
		''' an instance here, which is during its ChabiWala call.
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
		''' These registration fields are written only by the event handlers. getChabi then parses
		''' m_RegisteredCode and returns m_ProductCode.
		''' </summary>
		Private m_RegisteredCode As String = ""
		Private m_RegisteredUser As String = ""
		Private m_RegisteredVersion As String = ""
		Private m_ProductCode As Integer
		''' <summary>
		''' When True, the next OutputSchema starts a new page whatever the dlPrintOnNewPage option
		''' says, then clears the flag.
		''' </summary>
		Private m_FirstTime As Boolean

		''' <summary>
		''' Resets the first-page flag, so call this once before each batch of schema output.
		''' </summary>
		Friend Sub Initialise()
			
			m_FirstTime = True
			
		End Sub
		''' <summary>
		''' Prints each extended property as a name/value row in collection order, unsorted. With no
		''' extended properties, not even the heading is printed.
		''' </summary>
		Private Sub OutputExtendedProperties(ByVal oSchema As Schema)

			Dim sMessage As String = ""
			Dim oExtendedProperty As ExtendedProperty
			Dim Font As clsFont

			Try
				g_objTrace.SetContext(COMPONENT_NAME, "OutputExtendedProperties", "")

				Dim oGridFields As New clsGrid

				If g_OperationCancelled Then Exit Try

				If oSchema.ExtendedProperties.Count > 0 Then
					OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))
					With oGridFields
						.Initialise(g_vsPrinter)

						.ColumnSeparator = vbTab
						.RowSeparator = vbCr
						.TableBorder = TableBorder
						Font = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
						SetFont(Font.Name, Font.Size, Font.Foreground, False, Font.Italic, False)
						.SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
						.SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
						.OutputHeader(8)

						For Each oExtendedProperty In oSchema.ExtendedProperties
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
		''' The heading is always printed, and OutputNone marks an empty list. The inner Try drops
		''' any error from enumeration or grid output, so the section may end up with no body and no
		''' error shown.
		''' </summary>
		Private Sub OutputOwnedObjects(ByVal oSchema As Schema)

			Dim sMessage As String = ""
			Dim Font As clsFont
			Dim oUrn As Urn
			Dim intLoop As Integer

			Try
				g_objTrace.SetContext(COMPONENT_NAME, "OutputOwnedObjects", "")

				' Keyed by object name, so rows print in name order: owned objects "b" and "a"
				' come out as "a" then "b". Adding a name that is already a key throws, and the
				' inner Catch then abandons the grid.
				Dim aryUrnsSorted As New SortedList
				Dim oGridFields As New clsGrid

				If g_OperationCancelled Then Exit Try

				OutputHeading(0, getControlMessageText("OutputLayout", "OwnedObjects"))

				Dim aryUrns() As Urn

				Try

					aryUrns = oSchema.EnumOwnedObjects

					If aryUrns.Length = 0 Then
						OutputNone()
						Exit Try
					End If

					Font = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
					SetFont(Font.Name, Font.Size, Font.Foreground, False, Font.Italic, False)
					With oGridFields
						.Initialise(g_vsPrinter)

						.ColumnSeparator = vbTab
						.RowSeparator = vbCr
						.TableBorder = TableBorder
						Font = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
						SetFont(Font.Name, Font.Size, Font.Foreground, False, Font.Italic, False)
						.SetFormatUsingString(True, getControlMessageText("OutputLayout", "OwnedObjectsFormat"))
						.SetHeaderUsingString(getControlMessageText("OutputLayout", "OwnedObjectsHeading"))
						.OutputHeader(8)

						For intLoop = 0 To aryUrns.Length - 1
							oUrn = aryUrns(intLoop)
							aryUrnsSorted.Add(oUrn.GetAttribute("Name"), oUrn)
						Next

						For intLoop = 0 To aryUrnsSorted.Count - 1
							oUrn = CType(aryUrnsSorted.GetByIndex(intLoop), Urn)
							.AddColumns(oUrn.GetAttribute("Name"), oUrn.Type.ToString)
						Next

						.OutputBody(enFONTS.FONT_TEXT, -1)
					End With

				Catch ex As Exception

					'Ignore

				End Try

				DoEvents()

			Catch ex As Exception

				ShowError(ex, sMessage)

			End Try
		End Sub
		''' <summary>
		''' Keeps only the properties that the option for this object type allows, sorts them by
		''' name and prints the readable name beside the raw value. Any error, including a duplicate
		''' sort key, goes to ShowError.
		''' </summary>
		Friend Sub OutputProperties(ByVal oSchema As Schema)

			Dim sMessage As String = ""
			Dim i As Integer
			Dim Font As clsFont
			Dim Grid As clsGrid
			Dim oProperty As [Property]
			Dim oObjectOption As stObjectOption
			Dim propertyString As String
			Dim aryProperties As New SortedList

			Try
				g_objTrace.SetContext(COMPONENT_NAME, "OutputProperties", "")

				Grid = New clsGrid

				If g_OperationCancelled Then Exit Try

				OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

				' Option lookup is by runtime type name, so a Schema object reads the options
				' stored under "Schema".
				oObjectOption = g_objOptions.ObjectOptions.Item(TypeName(oSchema))
				With Grid
					.Initialise(g_vsPrinter)

					.ColumnSeparator = vbTab
					.RowSeparator = vbCr
					.TableBorder = TableBorder
					Font = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
					SetFont(Font.Name, Font.Size, Font.Foreground, False, Font.Italic, False)
					.SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
					.SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
					.OutputHeader(8)

					For Each oProperty In oSchema.Properties
						If oObjectOption.isPropertyToOutput(oProperty.Name) Then
							aryProperties.Add(oProperty.Name, oProperty)
						End If
					Next

					For i = 0 To aryProperties.Count - 1
						oProperty = CType(aryProperties.GetByIndex(i), [Property])

						If oProperty.Value Is Nothing Then
							propertyString = ""
						Else
							propertyString = oProperty.Value.ToString
						End If

						.AddColumns(toReadable(oProperty.Name), oProperty.Value)
					Next

					.OutputBody(enFONTS.FONT_TEXT, -1)
				End With

			Catch ex As Exception

				ShowError(ex, sMessage)

			End Try
		End Sub
		''' <summary>
		''' The section order is owned objects, permissions, properties, then extended properties.
		''' Each section prints only when its detail level is required. The cancel flag is tested at
		''' the call site for all of them except properties, and OutputProperties tests it itself.
		''' </summary>
		Friend Sub OutputSchema(ByVal oSchema As Schema, ByVal Node As TreeNode)

			Dim sMessage As String = ""
			Dim objectOption As stObjectOption
			Dim iChabi As Integer

			Try
				g_objTrace.SetContext(COMPONENT_NAME, "OutputSchema", "")

				Dim Header As String = ""

				If g_OperationCancelled Then Exit Try

				' Registration state is recomputed on every call. Only the results 7000, 7001 and
				' 7002 mark it registered; any other result, including 0, clears it.
				iChabi = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
				If iChabi = 7000 Or iChabi = 7001 Or iChabi = 7002 Then
					g_objOptions.Registration.Registered = True
				Else
					g_objOptions.Registration.Registered = False
				End If

				g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

				objectOption = g_objOptions.ObjectOptions.Item(TypeName(oSchema))
				' Publishes the schema and its parent database through globals for the shared
				' output helpers.
				g_CurrentDatabase = oSchema.Parent
				g_CurrentObject = oSchema

				If m_FirstTime Then
					PrepareNewPage()
					m_FirstTime = False
				Else
					If objectOption.isRequired(enDetailLevel.dlPrintOnNewPage) Then
						PrepareNewPage()
					End If
				End If

				' Header stays empty and is handed to the heading routine.
				OutputMainHeading(oSchema, True, VSPrinter7Lib.TextAlignSettings.taJustMiddle, Header)

				DisplayStatus(getCommonMessageText("Processing", oSchema.Name))

				If objectOption.isRequired(enDetailLevel.dlPrintOwnedObjects) And Not g_OperationCancelled Then
					OutputOwnedObjects(oSchema)
				End If

				If objectOption.isRequired(enDetailLevel.dlPrintPermissions) And Not g_OperationCancelled Then
					OutputPermissions(oSchema.EnumObjectPermissions)
				End If

				If objectOption.isRequired(enDetailLevel.dlPrintProperties) Then
					OutputProperties(oSchema)
				End If
				' Extended properties are skipped when the only one is MS_Description, compared
				' case-insensitively under Option Compare Text. With two or more, all are printed,
				' MS_Description included. For example, a single "Owner" property prints if its
				' option is on.
				If oSchema.ExtendedProperties.Count > 0 Then
					If oSchema.ExtendedProperties.Count = 1 And oSchema.ExtendedProperties(0).Name = "MS_Description" Then
					Else
						If objectOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
							OutputExtendedProperties(oSchema)
						End If
					End If
				End If

				DoEvents()

				' Clears the status text set before the sections.
				DisplayStatus("")

			Catch ex As Exception

				ShowError(ex, sMessage)

			End Try
		End Sub
		''' <summary>
		''' Prints a Script heading followed by the SQL text through OutputSQL.
		''' </summary>
		Private Sub OutputScript(ByVal SQL As String)

			Dim sMessage As String = ""

			Try
				g_objTrace.SetContext(COMPONENT_NAME, "OutputScript", "")


				If g_OperationCancelled Then Exit Try

				OutputHeading(0, getControlMessageText("OutputLayout", "Script"))
				OutputSQL(SQL, True)

				DoEvents()

			Catch ex As Exception

				ShowError(ex, sMessage)

			End Try
		End Sub
		''' <summary>
		''' Returns 0 or the product code delivered by the clsChabiWala events, after checking the
		''' user name list and the code's version part. A Parse failure on non-hex text is not
		''' caught here and reaches the caller's Catch.
		''' </summary>
		Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

			' Reset first so that a code not supplied by an event during Chabi cannot carry over
			' from an earlier call.
			m_ProductCode = 0
			Chabi(UserName, RegistrationCode)

			Dim blnMatch As Boolean
			Dim i, j As Integer
			Dim keyBytes() As Byte = chorkey
			Dim chorData() As String = getChor()
			Dim charsDecoded() As Char
			Dim UserNameAsChars() As Char = UserName.ToCharArray

			' blnMatch is only ever cleared inside the loop. It therefore ends True when the list
			' is empty or when the first decoded entry equals UserName character for character,
			' and either way the result is 0.
			blnMatch = True

			For i = 0 To chorData.Length - 1
				charsDecoded = clsEandD.Decrypt(chorData(i), keyBytes, saltValue, initVector).ToCharArray
				If charsDecoded.Length = UserName.Length Then
					For j = 0 To charsDecoded.Length - 1
						If UserNameAsChars(j) <> charsDecoded(j) Then
							blnMatch = False
							Exit For
						End If
					Next j
				Else
					blnMatch = False
				End If
				If blnMatch = True Then
					Exit For
				End If
			Next i
			If blnMatch = True Then
				getChabi = 0
				Exit Function
			End If

			If m_RegisteredCode Is Nothing Then
				getChabi = 0
				Exit Function
			End If

			' The code must have exactly five hyphen-separated parts. The third part must be four
			' hex digits: the first two must equal the application's major version and the last
			' two its minor version. For example, "0A03" passes only for version 10.3.
			Dim ssplit() As String = m_RegisteredCode.Split(New Char() {"-"c})
			If ssplit.Length <> 5 Then
				getChabi = 0
				Exit Function
			End If
			Dim krab As String = ssplit(2)
			If krab.Length <> 4 Then
				getChabi = 0
				Exit Function
			End If
			Dim krabMajor As String = krab.Substring(0, 2)
			Dim krabMinor As String = krab.Substring(2)
			If Int32.Parse(krabMajor, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
				getChabi = 0
				Exit Function
			End If
			If Int32.Parse(krabMinor, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
				getChabi = 0
				Exit Function
			End If
			' Every check passed, so the result is whatever the RegisteredProductCode event
			' stored.
			getChabi = m_ProductCode

		End Function
		''' <summary>
		''' The instance lives only for the ChabiWala call. Setting the field back to Nothing
		''' detaches the handlers, so later events from it are not received.
		''' </summary>
		Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

			Dim objKey As New clsLicenseKey

			oChabiWala = New clsChabiWala
			oChabiWala.ChabiWala(UserName, RegistrationCode)
			oChabiWala = Nothing

		End Sub
		''' <summary>
		''' Stores the code that getChabi splits and checks against the version.
		''' </summary>
		Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey

			m_RegisteredCode = Key

		End Sub
		''' <summary>
		''' Stores the version as its decimal text.
		''' </summary>
		Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion

			m_RegisteredVersion = CStr(Version)

		End Sub
		Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser

			m_RegisteredUser = User

		End Sub
		''' <summary>
		''' Supplies the value getChabi returns once the version checks pass.
		''' </summary>
		Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode

			m_ProductCode = ProductCode

		End Sub
	End Module

End Namespace
