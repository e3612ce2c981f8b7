' Prints the documentation for one SQL Server Default, read through SMO, onto the shared print
' surface g_vsPrinter. OutputDefault is the entry point. It refreshes the registration flag
' through getChabi, starts a page when needed and prints the main heading. It then calls the
' properties, extended properties, bound columns, bound data types and script sections in that
' fixed order, each gated by the options for the object type. Each grid section configures a
' clsGrid (tab between columns, carriage return between rows), sets the text font, writes a
' header, adds rows and flushes the body; errors go to ShowError instead of propagating.
' Initialise must run before the first OutputDefault so that the opening call always begins a
' page.
Option Compare Text
Imports System
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports VSPrinter7Lib
Imports System.Runtime.InteropServices
Imports System.IO

Namespace OutputDatabaseObjects
Module DatabaseObjectDefault
    ''' <summary>
    ''' Passed to g_objTrace.SetContext by every routine here, together with its own THIS_PROC, so
    ''' trace output names this module and the current routine.
    ''' </summary>
    Private Const COMPONENT_NAME = "DatabaseObjectDefault"
    Private Const EOT As String = ChrW(3)

    ''' <summary>
    ''' Border style applied to every grid this module builds, so all sections look the same.
    ''' </summary>
    Private Const TableBorder As TableBorderSettings = TableBorderSettings.tbAll

    ''' <summary>
    ''' Declared WithEvents so that the handlers at the end of the module receive the registration
    ''' values raised while Chabi runs.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala

    Private g_frmPreview As frmPreview
    ''' <summary>
    ''' Set to 1 by OutputProperties before it prints anything.
    ''' </summary>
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
    ''' Filled by the RegisteredProductCode handler and returned by getChabi when every version
    ''' check passes.
    ''' </summary>
    Private m_ProductCode As Integer
    ''' <summary>
    ''' Filled by the RegisteredKey handler and split into five parts by getChabi.
    ''' </summary>
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    ''' <summary>
    ''' True until the first OutputDefault after Initialise has started a page.
    ''' </summary>
    Private m_FirstTime As Boolean

    ''' <summary>
    ''' Called before a run so the next OutputDefault starts a fresh page whatever the
    ''' print-on-new-page option says.
    ''' </summary>
    Friend Sub Initialise()
        ' Initialise Module variables that need special treatment
        m_FirstTime = True
    End Sub

    ''' <summary>
    ''' Prints a name/value grid of the Default's extended properties. With an empty collection
    ''' nothing is printed, not even the heading.
    ''' </summary>
    Private Sub OutputExtendedProperties(ByVal oDefault As Microsoft.SqlServer.Management.Smo.Default)
        Const THIS_PROC As String = "OutputExtendedProperties"
        Dim ep As ExtendedProperty
        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")

            Dim oFont As clsFont
            Dim oGrid As New clsGrid

            If g_OperationCancelled Then Exit Sub

            ' Output the list of properties
            '##############################
            If oDefault.ExtendedProperties.Count > 0 Then
                OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))
                With oGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    ' The text font is set before the grid writes anything, so both the header and
                    ' the rows use it.
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(8)
                    ' Each property takes two AddColumns calls, one for the name and one for the
                    ' value, while OutputProperties passes both values in a single call.
                    For Each ep In oDefault.ExtendedProperties
                        .AddColumns(ep.Name)
                        .AddColumns(ep.Value)
                    Next ep
                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
            End If

            ' Yields to pending events before returning to the caller, which checks
            ' g_OperationCancelled before the next section.
            DoEvents()

        Catch Ex As Exception

            ' sMessage is never assigned here, so ShowError always gets an empty message with the
            ' exception.
            ShowError(Ex, sMessage)

        End Try
    End Sub

    ''' <summary>
    ''' Prints the SMO properties chosen in the options for this object type, sorted by name. The
    ''' SortedList keyed on the name gives the order. A repeated name would make Add throw, and
    ''' ShowError would then end the section.
    ''' </summary>
    Friend Sub OutputProperties(ByVal oDefault As Microsoft.SqlServer.Management.Smo.Default)
        Const THIS_PROC As String = "OutputProperties"
        Dim lPropertyCount As Integer
        Dim sValue As String
        Dim sMessage As String = ""
        Dim p As Microsoft.SqlServer.Management.Smo.Property

        ' Set outside the Try, so it changes even when the routine exits early on cancel.
        m_CurrentIndent = 1

        Try

            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")

            Dim oFont As clsFont
            Dim objOptions As stObjectOption
            Dim oGrid As New clsGrid
            Dim propertyList As New SortedList


            If g_OperationCancelled Then Exit Sub

            ' Output the list of properties
            '##############################
            OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))
            ' TypeName gives the runtime class name of the Default, so the options lookup uses
            ' that type's settings.
            objOptions = g_objOptions.ObjectOptions(TypeName(oDefault))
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

                For Each p In oDefault.Properties
                    ' Only properties accepted by the options are kept, so the grid can contain
                    ' just the heading row.
                    If objOptions.isPropertyToOutput(p.Name) Then
                        propertyList.Add(p.Name, p)
                    End If
                Next

                For lPropertyCount = 0 To propertyList.Count - 1 Step 1

                    ' GetByIndex walks the keys in sorted order. For example, properties named
                    ' "TextHeader" and "ID" are printed as ID, then TextHeader, whatever order SMO
                    ' enumerated them in.
                    p = CType(propertyList.GetByIndex(lPropertyCount), Microsoft.SqlServer.Management.Smo.Property)
                    sValue = CStr(p.Value)

                    ' toReadable is applied only to the name. The value goes to the grid as it is.
                    .AddColumns(toReadable(p.Name), p.Value)

                    ' A cancel here leaves the loop before OutputBody, so rows already added are
                    ' never flushed to the page.
                    If g_OperationCancelled Then Exit Sub

                    g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)
            End With
            oFont = Nothing

        Catch Ex As Exception

            ShowError(Ex, sMessage)

        End Try
    End Sub

    ''' <summary>
    ''' Prints the full documentation for one Default. The TreeNode argument is not used in this
    ''' routine.
    ''' </summary>
    Friend Sub OutputDefault(ByVal oDefault As Microsoft.SqlServer.Management.Smo.Default, ByVal Node As System.Windows.Forms.TreeNode)
        Const THIS_PROC As String = "OutputDefault"
        Dim sMessage As String = ""
        Dim objOptions As stObjectOption
        Dim lAnswer As Integer
        Dim sDescription As String
        Dim sScript() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")

            sDescription = ""


            If g_OperationCancelled Then Exit Sub

            ' Registration is rechecked on every Default. Only a return of 7000, 7001 or 7002 sets
            ' Registered, and any other value, including the 0 that getChabi uses for every
            ' failure, clears it.
            lAnswer = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            If lAnswer = 7000 Or lAnswer = 7001 Or lAnswer = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            ' Get the options for this object type
            objOptions = g_objOptions.ObjectOptions(TypeName(oDefault))

            ' The database and object are stored in shared globals before any heading or section
            ' is printed.
            g_CurrentDatabase = oDefault.Parent
            g_CurrentObject = oDefault

            ' The first Default after Initialise always gets a new page. Later ones get one only
            ' when the print-on-new-page option is set.
            If m_FirstTime Then
                PrepareNewPage()
                m_FirstTime = False
            Else
                If objOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then PrepareNewPage()
            End If

            ' Output the base information about the default itself
            '#####################################################
            OutputMainHeading(oDefault, True, TextAlignSettings.taRightMiddle, sDescription)

            ' The status text shows the Default being processed and is cleared again after the
            ' sections finish.
            DisplayStatus(getCommonMessageText("Processing", oDefault.Name))

            If objOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                OutputProperties(oDefault)
            End If

            If oDefault.ExtendedProperties.Count > 0 Then
                ' A collection holding only MS_Description is skipped. Under Option Compare Text
                ' the name test ignores case. Because And evaluates both sides, Item(0) is read
                ' only after the outer Count > 0 check has passed.
                If Not (oDefault.ExtendedProperties.Count = 1 And oDefault.ExtendedProperties.Item(0).Name = "MS_Description") Then
                    If objOptions.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                        OutputExtendedProperties(oDefault)
                    End If
                End If
            End If

            If objOptions.isRequired(enDetailLevel.dlPrintBoundColumns) And Not g_OperationCancelled Then
                OutputBoundColumns(oDefault)
            End If

            If objOptions.isRequired(enDetailLevel.dlPrintBoundDataTypes) And Not g_OperationCancelled Then
                OutputBoundDataTypes(oDefault)
            End If

            If objOptions.isRequired(enDetailLevel.dlPrintScript) And Not g_OperationCancelled Then
                ' The script is taken from the fourth '/'-separated piece of Text, after "Value=".
                ' Text is split at its first three '/' only, so that piece holds the whole script,
                ' '/' included. With fewer than four pieces no Script section is printed.
                If oDefault.Properties("Text").ToString <> "" Then
                    ' For a Text of "a/b/c/Value=x/y", Split with a limit of 4 gives "a", "b", "c"
                    ' and "Value=x/y", and the script passed on is taken from "Value=x/y".
                    sScript = oDefault.Properties("Text").ToString.Split("/".ToCharArray, 4)
                    If sScript.Length >= 4 Then
                        OutputScript(basMain.After(sScript(3), "Value="))
                    End If
                End If
            End If

            DoEvents()


            DisplayStatus("")

        Catch Ex As Exception

            ShowError(Ex, sMessage)

        End Try
    End Sub


    ''' <summary>
    ''' Prints the columns bound to the Default, sorted by name. The heading is always printed, and
    ''' OutputNone follows it when there are none.
    ''' </summary>
    Friend Sub OutputBoundColumns(ByVal oDefault As Microsoft.SqlServer.Management.Smo.Default)
        Const THIS_PROC As String = "OutputBoundColumns"
        Dim sMessage As String = ""
        Dim items As Microsoft.VisualBasic.Collection
        Dim l As Integer
        Dim oFont As clsFont
        Dim oColumn As Column
        Dim oGrid2 As clsGrid
        Dim objOptions As stObjectOption
        Dim objCol As SqlSmoObject()
        Dim obj As SqlSmoObject

        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")

            oGrid2 = New clsGrid
            items = New Microsoft.VisualBasic.Collection

            If g_OperationCancelled Then Exit Sub

            ' Output the Columns bound to this Default
            '#########################################

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
            objOptions = g_objOptions.ObjectOptions(TypeName(oDefault))

            g_CurrentDatabase = oDefault.Parent
            g_CurrentObject = oDefault

            OutputHeading(0, getControlMessageText("OutputLayout", "BoundColumns"))
            ' EnumBoundColumns is called after the heading is printed, so a failure here leaves
            ' the heading with no body.
            objCol = oDefault.EnumBoundColumns

            If objCol.Length = 0 Then
                OutputNone()
            Else
                With oGrid2
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "BoundColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "BoundColumnHeading"))
                    .OutputHeader(8)
                    For Each obj In objCol
                        ' Any item that is not a Column makes CType throw, and ShowError ends the
                        ' section.
                        oColumn = CType(obj, Column)
                        items.Add(oColumn)
                    Next
                    ' SortCollection orders the 1-based VB Collection by each item's Name before
                    ' any row is added.
                    SortCollection(items, "Name", True, "")

                    For l = 1 To items.Count
                        oColumn = items.Item(l)
                        ' The second cell is the string form of the column's Parent, the object
                        ' that owns the column.
                        .AddColumns(oColumn.Name, oColumn.Parent.ToString)

                        If g_OperationCancelled Then Exit Sub

                        g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                    Next l
                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
            End If
            DoEvents()

            oGrid2 = Nothing

            oFont = Nothing

            DisplayStatus("")

        Catch Ex As Exception

            ShowError(Ex, sMessage)

        End Try
    End Sub

    ''' <summary>
    ''' Same layout as OutputBoundColumns, for the user-defined data types bound to the Default.
    ''' </summary>
    Private Sub OutputBoundDataTypes(ByVal oDefault As Microsoft.SqlServer.Management.Smo.Default)
        Const THIS_PROC As String = "OutputBoundDataTypes"
        Dim sMessage As String = ""
        Dim items As Microsoft.VisualBasic.Collection
        Dim l As Integer
        Dim oFont As clsFont
        Dim oGrid2 As clsGrid
        Dim objOptions As stObjectOption
        Dim objCol As SqlSmoObject()
        Dim udt As UserDefinedDataType
        Dim obj As SqlSmoObject

        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")

            oGrid2 = New clsGrid
            items = New Microsoft.VisualBasic.Collection

            If g_OperationCancelled Then Exit Sub

            ' Output the User Defined Data Types bound to this Default
            '#########################################################

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
            objOptions = g_objOptions.ObjectOptions(TypeName(oDefault))

            g_CurrentDatabase = oDefault.Parent
            g_CurrentObject = oDefault

            ' Unlike the bound columns section, the enumeration runs before the heading, so a
            ' failure here prints nothing for this section.
            objCol = oDefault.EnumBoundDataTypes()
            OutputHeading(0, getControlMessageText("OutputLayout", "BoundDataTypes"))
            If objCol.Length = 0 Then
                OutputNone()
            Else
                With oGrid2
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "BoundDataTypeFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "BoundDataTypeHeading"))
                    .OutputHeader(8)

                    For Each obj In objCol
                        udt = CType(obj, UserDefinedDataType)
                        items.Add(udt)
                    Next
                    SortCollection(items, "Name", True, "")

                    For l = 1 To items.Count
                        udt = items.Item(l)

                        .AddColumns(udt.Name, udt.Parent.ToString)
                        If g_OperationCancelled Then Exit Sub

                        g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                    Next l
                    .OutputBody(enFONTS.FONT_TEXT, -1)

                End With
            End If

            DoEvents()

            oGrid2 = Nothing

            oFont = Nothing

            DisplayStatus("")

        Catch Ex As Exception

            ShowError(Ex, sMessage)

        End Try
    End Sub

    ''' <summary>
    ''' Prints the Script heading and then the SQL text through OutputSQL.
    ''' </summary>
    Private Sub OutputScript(ByVal SQL As String)
        Const THIS_PROC As String = "OutputScript"
        Dim sMessage As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, THIS_PROC, "")


            If g_OperationCancelled Then Exit Sub

            ' Output the Script used to create the Default
            '#############################################
            OutputHeading(0, getControlMessageText("OutputLayout", "Script"))
            OutputSQL(SQL, True)

            DoEvents()

        Catch Ex As Exception

            ShowError(Ex, sMessage)

        End Try
    End Sub

    ''' <summary>
    ''' Works out the product code for a registration. It returns 0 when the user name matches a
    ''' listed entry, when no key was raised, or when the key is malformed or its version does not
    ''' match the application. Otherwise it returns the code raised by the event.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

        ' Reset first, so a code left over from an earlier call is never returned.
        m_ProductCode = 0

        ' The code after this line relies on the clsChabiWala events having set m_RegisteredCode
        ' and m_ProductCode by the time Chabi returns.
        Chabi(UserName, RegistrationCode)

        Dim Valid As Boolean
        Dim l As Integer
        Dim k As Integer
        Dim m As Integer
        Dim ar1 As Byte() = chorkey
        Dim ar3 As String() = getChor()
        Dim ar2 As Char()
        Dim ar4 As Char() = UserName.ToCharArray

        Valid = False
        ' Each entry from getChor is decrypted and compared with UserName one character at a time.
        ' Lengths must match first. The first exact match stops the loop with Valid True, and an
        ' empty list leaves Valid False.
        For l = 0 To ar3.Length - 1
            Valid = True
            ar2 = clsEandD.Decrypt(ar3(l), ar1, saltValue, initVector).ToCharArray
            If ar2.Length = UserName.Length Then
                For k = 0 To ar2.Length - 1
                    If ar4(k) <> ar2(k) Then
                        Valid = False
                        Exit For
                    End If
                Next
            Else
                Valid = False
            End If
            If Valid Then
                Exit For
            End If

        Next l

        ' A name matching any decrypted entry returns 0 before the registration key is looked at.
        If Valid Then
            Return 0
        End If

        If m_RegisteredCode Is Nothing Then
            Return 0
        End If


        'Registration Code = Customer Name - Company Name - Version No - Product Code - Serial No

        Dim sSerial() As String = m_RegisteredCode.Split("-"c)
        ' The key must split into exactly five dash-separated parts. A name containing a dash
        ' gives more parts and returns 0.
        If sSerial.Length <> 5 Then
            Return 0
        End If

        Dim sVersion As String = sSerial(2)
        ' The version part must be exactly four characters: two hex digits for the major number
        ' and two for the minor.
        If sVersion.Length <> 4 Then
            Return 0
        End If

        Dim sMajor As String
        Dim sMinor As String

        sMajor = sVersion.Substring(0, 2)
        sMinor = sVersion.Substring(2)

        ' For example, a version part of "0102" parses as major 1 and minor 2, and it passes only
        ' when the application version is 1.2. A non-hex character makes Integer.Parse throw, and
        ' the exception reaches the Catch in OutputDefault, which stops printing that Default.
        If Integer.Parse(sMajor, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            Return 0
        End If
        If Integer.Parse(sMinor, System.Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            Return 0
        End If

        ' Reached only when every check has passed. The value is the one raised by
        ' RegisteredProductCode, or 0 if that event did not fire.
        Return m_ProductCode
    End Function

    ''' <summary>
    ''' Creates a fresh clsChabiWala for each check and releases it afterwards. While it is assigned
    ''' to the WithEvents field, its events reach the handlers below.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
        Dim clsKey As New clsLicenseKey
        oChabiWala = New clsChabiWala
        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing
    End Sub

    ''' <summary>
    ''' Stores the key raised by clsChabiWala for getChabi to split and check.
    ''' </summary>
    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        m_RegisteredCode = Key
    End Sub

    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        ' The Short is kept as text, so a raised 3 is stored as "3".
        m_RegisteredVersion = CStr(Version)
    End Sub

    ''' <summary>
    ''' Stores the registered user name raised by clsChabiWala.
    ''' </summary>
    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        m_RegisteredUser = User
    End Sub

    ''' <summary>
    ''' Stores the product code that getChabi returns after the version checks pass.
    ''' </summary>
    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        m_ProductCode = ProductCode
    End Sub

End Module
End Namespace
