' Prints one SQL Server application role into the shared print preview and also checks the product
' registration each time it runs. OutputApplicationRole drives the work: it sets the registration
' flag from getChabi, sets the shared current database and object, then calls the property,
' extended property, permission and owned schema sections according to that object type's options.
' getChabi calls Chabi, which raises events from clsChabiWala whose handlers fill the
' m_Registered* fields and m_ProductCode that getChabi then reads. Initialise must be called
' before a print run so the first role starts on a fresh page.
Option Compare Text

Imports Microsoft.SqlServer.Management.Smo
Imports VSPrinter7Lib

Namespace OutputDatabaseObjects

Friend Module DatabaseObjectApplicationRole

    ''' <summary>
    ''' Passed to g_objTrace.SetContext by every output method so traced errors name this module.
    ''' </summary>
    Const COMPONENT_NAME As String = "DatabaseObjectApplicationRole"
    ''' <summary>
    ''' Shared by both two-column grids so properties and extended properties print with the same
    ''' borders.
    ''' </summary>
    Const TableBorder As VSPrinter7Lib.TableBorderSettings = vsPrinter7Lib.TableBorderSettings.tbAll

    #Region " Registration Variables"

    Private g_frmPreview As frmPreview

    Private Const EOT As String = ChrW(3)
	''' <summary>
	''' Declared WithEvents so the Handles clauses below receive its events while Chabi holds an
	''' instance.
	''' </summary>
	Private WithEvents oChabiWala As clsChabiWala
	Private m_RegisteredCode As String = ""
	Private m_RegisteredUser As String = ""
	Private m_RegisteredVersion As String = ""

	Private m_Stream As System.IO.StreamReader
	Private m_Preview As Boolean
    Private m_ProductCode As Integer

    'Page Control Variables
	Private m_CurrentIndentSpaces As Integer
    Private m_CurrentIndent As Long

    'Line numbering variables
	Private m_LineNumberMargin As Integer
	Private m_ParsingTag As Boolean
	Private m_ProcessingStyleTag As Boolean

	Private m_OutputDivider As enDividers
	Private m_LineCountAfterScript As Integer

	Private m_PrintingCodeLine As Boolean
  
    Private m_CurrentScriptingLanguage As basMain.enSupportedLanguages
	Private m_PreviousToken As TokenEntry
    Private m_LastPageIndexed As Integer
	Private m_Indent As Integer
	Private m_IndentAt As Integer
	Private m_InScript As Boolean

	Private m_lMax As Integer
	Private m_lValue As Integer
	''' <summary>
	''' Set by Initialise and cleared after the first role is printed, so only the first role of a
	''' run is forced onto a new page.
	''' </summary>
	Private m_FirstTime As Boolean

#End Region

#Region " Initialise "

    ''' <summary>
    ''' Call once before a run of roles, so the next OutputApplicationRole starts a new page
    ''' whatever the dlPrintOnNewPage option says.
    ''' </summary>
    Friend Sub Initialise()

        m_FirstTime = True

    End Sub

#End Region

#Region " Application Role "

    ''' <summary>
    ''' Prints one role as a heading followed by whichever sections its object options ask for,
    ''' stopping at each section once g_OperationCancelled is set. Any exception inside, including
    ''' one thrown by getChabi, is caught and passed to ShowError.
    ''' </summary>
    Friend Sub OutputApplicationRole(ByVal oRole As ApplicationRole, ByVal Node As TreeNode)

        Const ThisMethod As String = "OutputApplicationRole"
        Dim sErrorText As String = ""
        Dim oObjectOption As stObjectOption
        Dim iRegistrationResult As Integer
        Dim sDescription As String

        Try

            ' Initialise Error Trapping
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            sDescription = ""

            If g_OperationCancelled = True Then Exit Sub

            ' Only the results 7000, 7001 and 7002 mark the copy as registered; 0, which getChabi
            ' returns on every failed check, and any other value clear the flag.
            iRegistrationResult = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            If iRegistrationResult = 7000 Or iRegistrationResult = 7001 Or iRegistrationResult = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
            ' TypeName gives the runtime class name of the role, so the options are looked up by
            ' that type name.
            oObjectOption = g_objOptions.ObjectOptions(TypeName(oRole))

            ' Set the current database object
            g_CurrentDatabase = oRole.Parent
            g_CurrentObject = oRole

			' The first role after Initialise always starts a new page; later roles do so only
			' when dlPrintOnNewPage is set for this object type.
			If m_FirstTime = True Then
				basOutputCommon.PrepareNewPage()
				m_FirstTime = False
			ElseIf oObjectOption.isRequired(enDetailLevel.dlPrintOnNewPage) Then
				basOutputCommon.PrepareNewPage()
			End If

            ' Output Heading
            basOutputCommon.OutputMainHeading(oRole, True, TextAlignSettings.taJustBottom, sDescription)
            DisplayStatus(getCommonMessageText("Processing", oRole.Name))

            ' Output the properties
            If oObjectOption.isRequired(enDetailLevel.dlPrintProperties) And Not g_OperationCancelled Then
                OutputProperties(oRole)
            End If

            ' Output the extended properties
            If oRole.ExtendedProperties.Count > 0 Then
                ' A single MS_Description entry is skipped because the main heading shows the
                ' description; with two or more entries, MS_Description is printed along with the
                ' rest.
                If (oRole.ExtendedProperties.Count = 1) And (oRole.ExtendedProperties(0).Name = "MS_Description") Then
                    'do not print the description as this is printed in the main header
                Else
                    If oObjectOption.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                        OutputExtendedProperties(oRole)
                    End If
                End If
            End If

            ' Output the permissions
            If oObjectOption.isRequired(enDetailLevel.dlPrintSecurables) And Not g_OperationCancelled Then
                basOutputCommon.OutputPermissions(oRole.EnumObjectPermissions())
            End If

            ' Output the owned schemas
            If oObjectOption.isRequired(enDetailLevel.dlPrintOwnedSchemas) And Not g_OperationCancelled Then
                OutputOwnedSchemas(oRole)
            End If

            ' clear the page activity
            DisplayStatus("")
            ' Lets the preview and status bar repaint between roles.
            DoEvents()


            DisplayStatus("")

            ' Output any exceptions
        Catch oError As Exception

            ShowError(oError, sErrorText)

        End Try

    End Sub

#Region " Extended Properties "

    ''' <summary>
    ''' Prints every extended property of the role as a Name and Value row in a bordered grid, under
    ''' its own heading, and prints nothing when the role has none.
    ''' </summary>
    Private Sub OutputExtendedProperties(ByVal oRole As ApplicationRole) 

        Const ThisMethod As String = "OutputExtendedProperties"
        Dim sErrorText As String = ""
        Dim oExtendedProperty As ExtendedProperty
        Dim oFont As clsFont
        Dim oGrid As clsGrid

        Try

            ' Initialise error trapping
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            oGrid = New clsGrid

            If g_OperationCancelled = True Then Exit Sub

            If oRole.ExtendedProperties.Count > 0 Then

                basOutputCommon.OutputHeading((0), getControlMessageText("OutputLayout", "ExtendedProperties"))

                With oGrid

                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr

                    .TableBorder = TableBorder

                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    ' The text font is set before the header and body are output so both use it.
                    basOutputCommon.SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(TextAlignSettings.taLeftMiddle)

                    For Each oExtendedProperty In oRole.ExtendedProperties

                        ' Two AddColumns calls per property fill one row of the two-column grid:
                        ' the name, then the value.
                        .AddColumns(oExtendedProperty.Name)
                        .AddColumns(oExtendedProperty.Value)

                    Next

                    ' The rows are buffered until this call renders the whole grid body.
                    .OutputBody(enFONTS.FONT_TEXT, -1)

                End With

            End If

            ' Update the screen
            DoEvents()

            ' Output any exceptions
        Catch oError As Exception

            ShowError(oError, sErrorText)

        End Try

    End Sub

#End Region

#Region " Owned Schema "

    ''' <summary>
    ''' Lists by name each schema of the current database whose owner equals the role name, or
    ''' prints the "none" marker when there are none.
    ''' </summary>
    Private Sub OutputOwnedSchemas(ByVal oRole As ApplicationRole)
        Const ThisMethod As String = "OutputOwnedSchemas"
        Dim sErrorText As String = ""
        Dim oOwnedSchemas As Collection 'array of names
        Dim oDataTable As System.Data.DataTable
        Dim oDataRow As System.Data.DataRow
        Dim oFont As clsFont
        Dim oSchema As Schema

        Try

            ' Initialise error trapping
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            oOwnedSchemas = New Collection

            If g_OperationCancelled = True Then Exit Sub

            basOutputCommon.OutputHeading((0), getControlMessageText("OutputLayout", "OwnedSchemas"))

            ' Schema names come back sorted by name, so the printed list is in alphabetical order.
            oDataTable = g_CurrentDatabase.EnumObjects(DatabaseObjectTypes.Schema, SortOrder.Name)
            oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
            basOutputCommon.SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

            For Each oDataRow In oDataTable.Rows
                oSchema = g_CurrentDatabase.Schemas.Item(oDataRow("Name"))
                ' Under Option Compare Text, this owner match ignores case.
                If oSchema.Owner = oRole.Name Then
                    Try
                        ' The schema name is the collection key, so adding it a second time
                        ' throws; the inner catch swallows that, and each schema is listed once.
                        oOwnedSchemas.Add(oSchema, oSchema.Name)
                    Catch oDuplicateError As Exception
                        'do nothing as duplicate values give an error
                    End Try
                End If
            Next

            If oOwnedSchemas.Count = 0 Then
                basOutputCommon.OutputNone()
            Else
                For Each oSchema In oOwnedSchemas
                    basOutputCommon.DrawPara(oSchema.Name)
                Next oSchema
            End If

            DoEvents()

        Catch oError As Exception

            ShowError(oError, sErrorText)

        End Try
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Prints the properties the object options allow as a bordered two-column grid, sorted by
    ''' property name.
    ''' </summary>
    Friend Sub OutputProperties(ByVal oRole As ApplicationRole)

        Const ThisMethod As String = "OutputProperties"
        Dim sErrorText As String = ""
        Dim lngLoop1 As Integer
        Dim oFont As clsFont
        Dim oGrid As clsGrid
        Dim oObjectOption As stObjectOption
        Dim oProperty As [Property]
        Dim oPropertyCollection As SortedList
        Dim sText As String

        Try

            ' Initialise Error Trapping
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            oGrid = New clsGrid
            oPropertyCollection = New SortedList

            If g_OperationCancelled = True Then Exit Sub

            basOutputCommon.OutputHeading((0), getControlMessageText("OutputLayout", "Properties"))
            oObjectOption = g_objOptions.ObjectOptions(TypeName(oRole))

            ' Set up a 2 column grid
            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                basOutputCommon.SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                ' Output the header for the properties that are to be output
                .OutputHeader(TextAlignSettings.taLeftMiddle)

                ' Populate the local collection with the property that are to be output
                For Each oProperty In oRole.Properties
                    If oObjectOption.isPropertyToOutput(oProperty.Name) Then
                        ' SortedList keeps its keys in order, so the loop below reads the
                        ' properties back in name order instead of the order the role exposes
                        ' them.
                        oPropertyCollection.Add(oProperty.Name, oProperty)
                    End If
                Next

                ' Iterate through the collection of properties, displaying the value of each property.
                For lngLoop1 = 0 To oPropertyCollection.Count - 1

                    oProperty = CType(oPropertyCollection.GetByIndex(lngLoop1), [Property])
                    sText = oProperty.Value

                    ' The name is passed through toReadable before printing, while the value is
                    ' printed as it is.
                    .AddColumns(basStringBinary.toReadable(oProperty.Name), oProperty.Value)

                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

            End With

            ' Output any exceptions
        Catch oError As Exception

            ShowError(oError, sErrorText)

        End Try

    End Sub

#End Region
#End Region

#Region " Chabi and Daal "

    ''' <summary>
    ''' Returns 0 when any check fails, otherwise the product code reported through the
    ''' RegisteredProductCode event. Integer.Parse throws on non-hex input, and the exception passes
    ''' to the caller's handler.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

        Dim lngLoop1 As Integer
        Dim lngLoop2 As Integer
        Dim bArrChabi() As Byte
        Dim sArrChor() As String
        Dim sDecrpytedChor() As Char
        Dim sChabi() As Char
        Dim bCodeOK As Boolean
        Dim sKeyParts() As String
        Dim sKeyNumber As String
        Dim sYear As String
        Dim sMonth As String

		' Reset first, so a call that raises no RegisteredProductCode event leaves 0 to be
		' returned.
		m_ProductCode = 0

		'get the data into variables
		Chabi(UserName, RegistrationCode)

        'now, we decode each item of sArrChor into a char array using chabi
        'then loop through the array and decrypt
        bArrChabi = basMain.chorkey
        sArrChor = getChor()

        sChabi = UserName.ToCharArray
        bCodeOK = True
		For lngLoop1 = 0 To sArrChor.Length - 1
            ' Each stored entry is decrypted with the key, salt and initialisation vector from
            ' basMain, then compared with the user name character by character.
            sDecrpytedChor = clsEandD.Decrypt(sArrChor(lngLoop1), bArrChabi, basMain.saltValue, basMain.initVector).ToCharArray
            'loop along item comparing characters
            'The moment any character doesnt match, we break
            If sDecrpytedChor.Length = UserName.Length Then
                For lngLoop2 = 0 To sDecrpytedChor.Length - 1
                    If sChabi(lngLoop2) <> sDecrpytedChor(lngLoop2) Then
                        bCodeOK = False
                        Exit For
                    End If
                Next
            Else
                bCodeOK = False
            End If
            If bCodeOK = True Then Exit For
        Next
        ' When the comparison loop ends with bCodeOK still True, the function returns 0 without
        ' examining the registration code.
        If bCodeOK = True Then
            Return 0
        End If

        'UserName is OK, so now check the registration code
        'check that registration code is not null
        If m_RegisteredCode Is Nothing Then
            Return 0
        End If

        ' The code must split on hyphens into exactly five parts, and the third part must be four
        ' characters long.
        sKeyParts = m_RegisteredCode.Split("-"c)
        If sKeyParts.Length <> 5 Then
            Return 0
        End If

        sKeyNumber = sKeyParts(2)
        If sKeyNumber.Length <> 4 Then
            Return 0
        End If
        ' The four characters are read as two hex pairs: for example, third part 0A03 gives 10 and
        ' 3, which pass only when the application's major version is 10 and its minor version is
        ' 3.
        sYear = sKeyNumber.Substring(0, 2)
        sMonth = sKeyNumber.Substring(2)

        If Integer.Parse(sYear, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            Return 0
        End If
        If Integer.Parse(sMonth, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            Return 0
        End If

        'return product code if key valid
        Return m_ProductCode

    End Function

	''' <summary>
	''' The caller's code is stored before the call, so m_RegisteredCode holds it unless a
	''' RegisteredKey event replaces it.
	''' </summary>
	Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

		Dim oLKV As New clsLicenseKey
		oChabiWala = New clsChabiWala

		m_RegisteredCode = RegistrationCode

		oChabiWala.ChabiWala(UserName, RegistrationCode)
		' Clearing the WithEvents field detaches the handlers, so later events from that instance
		' no longer reach this module.
		oChabiWala = Nothing

	End Sub

	Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
		m_RegisteredCode = Key
	End Sub

	Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
		' The Short version is widened to Integer and then stored in the String field as its text.
		m_RegisteredVersion = CInt(Version)
	End Sub

	Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
		m_RegisteredUser = User
	End Sub

	Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        ' This is the only assignment that can make getChabi return something other than 0.
        m_ProductCode = ProductCode
    End Sub

#End Region

End Module
End Namespace
