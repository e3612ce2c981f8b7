' Prints the documentation section for one SQL Server database role onto the shared print surface.
' OutputDatabaseRole is the entry point: it refreshes the registration flag, decides whether to
' start a new page and prints the main heading. It then calls the property, extended property,
' owned schema, member and permission printers as the per-type object options allow. Each printer
' sets the trace context, returns early if the global cancel flag is set, and reports exceptions
' through ShowError rather than rethrowing. Initialise resets m_FirstTime, and getChabi reads back
' the m_ fields that clsChabiWala events fill. Option Compare Text makes this module's String
' comparisons case-insensitive.
Option Compare Text

Imports System.Collections.Specialized
Imports System.Globalization
Imports Microsoft.SqlServer.Management.Smo
Imports SMO = Microsoft.SqlServer.Management.Smo
Imports VSPrinter7Lib

Namespace OutputDatabaseObjects
    Module DatabaseObjectDatabaseRole
        '---------------------------------------------------------------------
        ' Module Name : DatabaseObjectDatabaseRole
        ' Date of Creation : 11/07/2007
        ' -------------------------------------------------------------------------------------------------------
        ' Description
        '   This module contains functions and subs supporting the documenting of
        '   the DatabaseRole object.
        ' -------------------------------------------------------------------------------------------------------
        '---------------------------------------------------------------------
        ' Modifications
        ' -------------
        ' 11/07/2007 Module added
        '---------------------------------------------------------------------

        ' =====================================================================
        ' =====================================================================
        ' Declarations
        ' =====================================================================
        ' =====================================================================
        ' Constants local to this module 
        Private Const COMPONENT_NAME As String = "DatabaseObjectDatabaseRole"
        ' Table border type for all tables generated
        Private Const TableBorder As TableBorderSettings = TableBorderSettings.tbAll
        Private Const EOT As String = Chr(3) ' end-of-text character
        ' Local variables for this module
        ' Properties
        Private WithEvents oChabiWala As clsChabiWala
        ' Local variables 
        Private g_frmPreview As frmPreview
        ''' <summary>
        ''' Filled by the RegisteredKey event handler; getChabi splits it on hyphens and needs five
        ''' parts, the third being four hex characters that encode the application version.
        ''' </summary>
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
        ''' Reset to zero at the start of each getChabi call, then set only by the
        ''' RegisteredProductCode event, so it stays zero if that event is not raised.
        ''' </summary>
        Private m_ProductCode As Integer
        ''' <summary>
        ''' True means the next role printed starts a new page even when the per-type options do not
        ''' ask for one.
        ''' </summary>
        Private m_FirstTime As Boolean

        ' =====================================================================
        ' =====================================================================
        ' Subroutines/Functions
        ' =====================================================================
        ' =====================================================================

        Friend Sub Initialise()
            ' Must be called before the first role of a run so that role's output begins on a
            ' fresh page.
            m_FirstTime = True

        End Sub
        '---------------------------------------------------------------------
        ' Procedure : OutputDatabaseRole
        ' DateTime  : 11/07/2007 
        ' Purpose   : Output technical specifications for a database role
        ' Modifications
        ' 11/07/2007 Sub created
        '---------------------------------------------------------------------
        '
        Friend Sub OutputDatabaseRole(ByVal oDatabaseRole As DatabaseRole,
                                      ByVal Node As TreeNode)
            Const PROCEDURE_NAME As String = "OutputDatabaseRole"

            Dim FONT_HEADING As clsFont

            Dim GRID_DETAIL As clsGrid
            Dim GRID_HEADING As clsGrid
            Dim lStat As Integer
            Dim oObjectOptions As stObjectOption


            Dim strData As String

            ' Every failure below, including ones raised inside getChabi, is shown through
            ' ShowError and the rest of this role's output is skipped; the caller never sees an
            ' exception.
            Try

                g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)

                GRID_HEADING = New clsGrid
                GRID_DETAIL = New clsGrid


                strData = ""

                If g_OperationCancelled Then
                    Return
                End If

                ' getChabi returns zero on every failed check and also when the user name matches
                ' a decoded entry, so only a non-zero product code from the registration events
                ' can land in the listed set.
                lStat = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
                ' Registered becomes True only for the three listed return values; any other
                ' value, zero included, sets it False, so the flag is recomputed on each role
                ' rather than kept from an earlier call.
                If lStat = 7000 Or lStat = 7001 Or lStat = 7002 Then
                    ' OK - fine so don't do anything - used while developing the upgrades!!
                    g_objOptions.Registration.Registered = True
                Else
                    g_objOptions.Registration.Registered = False
                End If

                ' Set before any output so shared printing routines called below know they are
                ' printing object details.
                g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                ' determine the type of output required (layout)
                oObjectOptions = g_objOptions.ObjectOptions(TypeName(oDatabaseRole))

                ' These globals must be set before the section printers run, since
                ' OutputOwnedSchemas reads g_CurrentDatabase rather than the role's parent.
                g_CurrentDatabase = oDatabaseRole.Parent
                g_CurrentObject = oDatabaseRole

                ' First role after Initialise always gets a new page; later roles get one only
                ' when dlPrintOnNewPage is required for this object type.
                If m_FirstTime Then
                    PrepareNewPage()
                    m_FirstTime = False
                Else
                    If oObjectOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                        PrepareNewPage()
                    End If
                End If

                OutputMainHeading(oDatabaseRole, True, TextAlignSettings.taJustMiddle, strData)

                DisplayStatus(getCommonMessageText("Processing", oDatabaseRole.Name))

                ' Output properties
                If oObjectOptions.isRequired(enDetailLevel.dlPrintProperties) Then OutputProperties(oDatabaseRole)

                ' Output extended properties
                If oDatabaseRole.ExtendedProperties.Count > 0 Then
                    ' A lone property named MS_Description, matched case-insensitively, is
                    ' skipped. With two properties, MS_Description included, both are printed. And
                    ' rather than AndAlso evaluates both sides, which is fine here because Count
                    ' is at least one.
                    If oDatabaseRole.ExtendedProperties.Count = 1 And
                        oDatabaseRole.ExtendedProperties(0).Name = "MS_Description" Then
                        ' ignore the description one as it is an automatically added one
                    Else
                        If oObjectOptions.isRequired(enDetailLevel.dlPrintExtendedProperties) And
                            Not g_OperationCancelled Then OutputExtendedProperties(oDatabaseRole)
                    End If
                End If

                ' Output owned schemas
                If oObjectOptions.isRequired(enDetailLevel.dlPrintOwnedSchemas) And
                    Not g_OperationCancelled Then OutputOwnedSchemas(oDatabaseRole)

                ' output member list
                If oObjectOptions.isRequired(enDetailLevel.dlPrintMembers) And
                    Not g_OperationCancelled Then OutputMembers(oDatabaseRole)

                ' The permission rows come from SMO's EnumObjectPermissions and are printed by the
                ' shared OutputPermissions routine.
                If oObjectOptions.isRequired(enDetailLevel.dlPrintSecurables) And
                    Not g_OperationCancelled Then OutputPermissions(oDatabaseRole.EnumObjectPermissions())

                DisplayStatus("")
                ' Lets the UI process pending messages, so a cancel request can set
                ' g_OperationCancelled before the next object is printed.
                DoEvents()

                GRID_DETAIL = Nothing
                FONT_HEADING = Nothing

                DisplayStatus("")

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

        '---------------------------------------------------------------------
        ' Procedure : OutputExtendedProperties
        ' Purpose   : Output the extended property details for the object
        ' Parameters: oDatabaseRole - the database role whose extended properties are output
        '---------------------------------------------------------------------
        '
        Private Sub OutputExtendedProperties(ByVal oDatabaseRole As DatabaseRole)
            Const PROCEDURE_NAME As String = "OutputExtendedProperties"

            Dim FONT_TEXT As clsFont
            Dim oEP As ExtendedProperty
            Dim GRID_DETAIL As clsGrid

            Try

                g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)

                GRID_DETAIL = New clsGrid

                If g_OperationCancelled Then
                    Return
                End If

                ' Without this check an empty collection would still produce a heading and an
                ' empty table.
                If oDatabaseRole.ExtendedProperties.Count > 0 Then

                    OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

                    With GRID_DETAIL
                        .Initialise(g_vsPrinter)
                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorder

                        FONT_TEXT = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                        SetFont(FONT_TEXT.Name, FONT_TEXT.Size, FONT_TEXT.Foreground, False, FONT_TEXT.Italic)

                        ' The column layout and heading text come from the message resources, so
                        ' this grid and the one in OutputProperties share the same two-column
                        ' property/value format.
                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                        .OutputHeader(8)

                        ' Name and value are passed in two separate AddColumns calls, one row per
                        ' property in collection order, unsorted, unlike OutputProperties.
                        For Each oEP In oDatabaseRole.ExtendedProperties
                            .AddColumns(oEP.Name)
                            .AddColumns(oEP.Value)
                        Next

                        ' Nothing is printed for the rows until OutputBody runs; AddColumns only
                        ' builds up the grid contents.
                        .OutputBody(enFONTS.FONT_TEXT)

                    End With
                End If

                DoEvents()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

        '---------------------------------------------------------------------
        ' Procedure : OutputMembers
        ' DateTime  : 11/12/2007 
        ' Purpose   : Output the details of each of the members of the role.
        ' Parameters: oDatabaseRole - the database role about which info is required.
        ' Modifications
        ' 11/12/2007 Sub created
        '---------------------------------------------------------------------
        Private Sub OutputMembers(ByVal oDatabaseRole As DatabaseRole)
            Const PROCEDURE_NAME As String = "OutputMembers"

            ' Local constants
            ' Local variables
            Dim lMemberCount As Integer
            Dim oMembers As StringCollection
            Dim FONT_TEXT As clsFont

            Try

                g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)

                If g_OperationCancelled Then
                    Return
                End If

                ' The heading is printed before the member list is fetched, so it appears even
                ' when the role has no members.
                OutputHeading(0, getControlMessageText("OutputLayout", "Members"))

                ' EnumMembers returns the member names as a StringCollection; an empty one prints
                ' the "none" marker instead of a list.
                oMembers = oDatabaseRole.EnumMembers

                If oMembers.Count = 0 Then
                    OutputNone()
                Else

                    FONT_TEXT = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                    SetFont(FONT_TEXT.Name, FONT_TEXT.Size, FONT_TEXT.Foreground, False, FONT_TEXT.Italic)

                    ' One paragraph per member name, in the order EnumMembers returns them.
                    For lMemberCount = 0 To oMembers.Count - 1
                        DrawPara(oMembers.Item(lMemberCount))
                    Next lMemberCount

                End If

                DoEvents()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub
        '---------------------------------------------------------------------
        ' Procedure : OutputProperties
        ' DateTime  : 11/12/2007 
        ' Purpose   : Output the properties of the database role
        ' Parameters: oDatabaseRole - the database role whose properties are output
        ' Modifications
        ' 11/12/2007 Sub created
        '---------------------------------------------------------------------
        '
        Friend Sub OutputProperties(ByVal oDatabaseRole As DatabaseRole)
            Const PROCEDURE_NAME As String = "OutputProperties"

            Dim FONT_TEXT As clsFont
            Dim GRID_DETAIL As clsGrid

            Dim oObjectOptions As stObjectOption

            Dim oProperty As SMO.Property

            Dim oProperties As SortedList

            Dim strValue As String
            Dim strName As String
            Dim iRow As Integer

            Try

                g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
                GRID_DETAIL = New clsGrid
                ' Keyed by property name, so reading it by index later yields the chosen
                ' properties in key order rather than SMO's order.
                oProperties = New SortedList

                If g_OperationCancelled Then
                    Return
                End If

                OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

                ' determine the type of output required (layout)
                oObjectOptions = g_objOptions.ObjectOptions(TypeName(oDatabaseRole))

                With GRID_DETAIL
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    FONT_TEXT = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                    SetFont(FONT_TEXT.Name, FONT_TEXT.Size, FONT_TEXT.Foreground, False, FONT_TEXT.Italic)

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                    .OutputHeader(8)

                    ' add to the array all properties that are required to be output 
                    For Each oProperty In oDatabaseRole.Properties
                        ' Only properties that the per-type options select are kept, so the table
                        ' can be empty apart from its header.
                        If oObjectOptions.isPropertyToOutput(oProperty.Name) Then
                            oProperties.Add(oProperty.Name, oProperty)
                        End If
                    Next

                    ' output the properties in alphabetical sequence
                    For iRow = 0 To oProperties.Count - 1
                        ' GetByIndex walks the list from 0 to Count-1, which is sorted key order;
                        ' for example Owner would come after IsFixedRole.
                        oProperty = oProperties.GetByIndex(iRow)
                        strValue = oProperty.Value
                        strName = oProperty.Name
                        ' Only the name passes through toReadable for display; the value is
                        ' printed as converted from the property's Value.
                        .AddColumns(basStringBinary.toReadable(oProperty.Name), strValue)
                    Next

                    .OutputBody(enFONTS.FONT_TEXT)

                End With

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub


        '---------------------------------------------------------------------
        ' Procedure : OutputOwnedSchemas
        ' DateTime  : 20/01/2009 
        ' Purpose   : Output list of all schemas owned by this role
        ' Parameters: oRole - the role whose owned schemas are output
        ' Modifications
        ' 20/01/2009 Sub created
        '---------------------------------------------------------------------
        Private Sub OutputOwnedSchemas(ByVal oRole As DatabaseRole)
            Const PROCEDURE_NAME As String = "OutputOwnedSchemas"

            Dim FONT_TEXT As clsFont
            Dim oObjects As Collection
            Dim oRow As DataRow
            Dim oSchema As Schema
            Dim oTable As DataTable

            Try

                g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)

                oObjects = New Collection

                If g_OperationCancelled Then
                    Return
                End If

                OutputHeading(0, getControlMessageText("OutputLayout", "OwnedSchemas"))

                ' The schema list comes from the database held in g_CurrentDatabase, sorted by
                ' name, as a DataTable with a Name column.
                oTable = g_CurrentDatabase.EnumObjects(DatabaseObjectTypes.Schema, SortOrder.Name)

                FONT_TEXT = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                SetFont(FONT_TEXT.Name, FONT_TEXT.Size, FONT_TEXT.Foreground, False, FONT_TEXT.Italic)

                For Each oRow In oTable.Rows
                    ' Each row's name is used to look up the full Schema object so its Owner can
                    ' be read.
                    oSchema = g_CurrentDatabase.Schemas((oRow.Item("Name")))
                    ' Owner and role name are compared case-insensitively because of Option
                    ' Compare Text.
                    If oSchema.Owner = oRole.Name Then
                        Try
                            ' The collection is keyed by schema name; a second add with the same
                            ' key raises, and the inner Catch swallows it, so each name appears
                            ' once.
                            oObjects.Add(oSchema, oSchema.Name)
                        Catch ex As Exception
                            ' ignore
                        End Try
                    End If
                Next oRow

                If oObjects.Count = 0 Then
                    OutputNone()
                Else
                    ' Names print in collection insertion order, which follows the name-sorted
                    ' table.
                    For Each oSchema In oObjects
                        DrawPara(oSchema.Name)
                    Next
                End If

                DoEvents()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Prints a Script heading and hands the SQL text to OutputSQL with its second argument set
        ''' True; the grid created below is not passed on.
        ''' </summary>
        Private Sub OutputScript(ByVal SQL As String)
            '---------------------------------------------------------------------
            ' Procedure : OutputScript
            ' DateTime  : 07/02/2009
            ' Purpose   : Output SQL script for object (and all it's children)
            '---------------------------------------------------------------------
            Const PROCEDURE_NAME As String = "OutputScript"

            Try

                g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)

                Dim GRID_DETAIL As New clsGrid

                If g_OperationCancelled Then
                    Return
                End If

                OutputHeading(0, getControlMessageText("OutputLayout", "Script"))

                OutputSQL(SQL, True)

                DoEvents()

            Catch ex As Exception
                ShowError(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Triggers the registration events through Chabi, then checks the user name against each
        ''' decrypted entry from getChor. A match returns zero at once. Otherwise the registration
        ''' code's version part must match the running application's major and minor version, and
        ''' only then is the event-supplied product code returned.
        ''' </summary>
        Private Function getChabi(ByVal UserName As String,
                               ByVal RegistrationCode As String) As Integer

            ' Cleared first so a product code left over from an earlier call cannot be returned if
            ' this run's events do not supply one.
            m_ProductCode = 0

            ' Any event raised while ChabiWala runs reaches the handlers below and updates the m_
            ' fields before the checks that follow read them.
            Chabi(UserName, RegistrationCode)

            Dim lPtr As Integer
            Dim chabiKey() As Byte = chorkey
            Dim chor() As String = getChor()
            Dim chorChar() As Char
            Dim chorData() As Char = UserName.ToCharArray

            Dim bResult As Boolean
            bResult = True
            ' now find a match
            For lPtr = 0 To chor.Length - 1
                ' Reset for each entry so a mismatch on one entry does not carry into the next.
                bResult = True
                chorChar = clsEandD.Decrypt(chor(lPtr), chabiKey, saltValue, initVector).ToCharArray
                ' The length test comes first, so the character loop never indexes past the end of
                ' either array.
                If chorChar.Length = UserName.Length Then
                    Dim lPtr2 As Integer
                    For lPtr2 = 0 To chorChar.Length - 1
                        If chorData(lPtr2) <> chorChar(lPtr2) Then
                            bResult = False
                            Exit For
                        End If
                    Next lPtr2
                Else
                    bResult = False
                End If
                ' Stops at the first matching entry. If getChor returns no entries the loop never
                ' runs and bResult stays True, so the function returns zero.
                If bResult Then Exit For
            Next lPtr

            If bResult = True Then
                getChabi = 0 ' OK
                Exit Function
            End If

            If m_RegisteredCode Is Nothing Then
                getChabi = 0
                Exit Function
            End If

            Dim strParts() As String
            Dim strVersionPart As String
            Dim strMinorVersion As String
            Dim strMajorVersion As String

            strParts = m_RegisteredCode.Split("-"c)

            ' A code that does not split into exactly five hyphen-separated parts gives zero.
            If strParts.Length <> 5 Then ' there are now 5 parts to the code
                getChabi = 0
                Exit Function
            End If
            strVersionPart = strParts(2)
            If strVersionPart.Length <> 4 Then
                getChabi = 0
                Exit Function
            Else
                ' The third part is read as two hex digits of major and two of minor version; for
                ' example 020A gives major 2 and minor 10, passing only when the application
                ' version is 2.10.
                strMajorVersion = strVersionPart.Substring(0, 2)
                strMinorVersion = strVersionPart.Substring(2)
                ' Integer.Parse raises on non-hex characters. That exception is not caught here
                ' and reaches the caller's Catch.
                If Integer.Parse(strMajorVersion, NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
                    getChabi = 0
                    Exit Function
                End If

                If Integer.Parse(strMinorVersion, NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
                    getChabi = 0
                    Exit Function
                End If

            End If
            ' Reached only when every version check passes; yields whatever RegisteredProductCode
            ' supplied, or zero if it was not raised.
            Return m_ProductCode
        End Function

        Private Sub Chabi(ByVal UserName As String,
                           ByVal RegistrationCode As String)

            Dim oKey As New clsLicenseKey

            ' A fresh instance goes into the WithEvents field so the Handles clauses below receive
            ' its events during ChabiWala. Setting the field to Nothing afterwards detaches them,
            ' so later events from that instance reach no handler.
            oChabiWala = New clsChabiWala
            oChabiWala.ChabiWala(UserName, RegistrationCode)
            oChabiWala = Nothing

        End Sub

        Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
            ' Stores the key for getChabi to split and check once ChabiWala returns.
            m_RegisteredCode = Key
        End Sub
        Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
            ' The Short version is kept as its decimal string form.
            m_RegisteredVersion = CStr(Version)
        End Sub
        Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
            m_RegisteredUser = User
        End Sub
        Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
            ' Becomes getChabi's return value when the registration code's version matches the
            ' application's.
            m_ProductCode = ProductCode
        End Sub
    End Module
End Namespace
