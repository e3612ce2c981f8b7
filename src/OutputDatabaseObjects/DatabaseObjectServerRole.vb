Option Compare Text

Imports SQLServerPrint2005.basOutputCommon
Imports SQLServerPrint2005.basSQLServer
Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.basHTML
Imports SQLServerPrint2005.clsFont
Imports SQLServerPrint2005.basStringBinary
Imports SQLServerPrint2005.My.Resources

Imports System.Collections.Specialized
Imports System.Drawing.Printing
Imports System.IO
Imports VSFlex7
Imports VSPrinter7Lib
Imports Crypto

Namespace OutputDatabaseObjects
''' <summary>
''' Prints one server role: heading, then members and properties as the role's object options allow.
''' Before each role it re-runs the registration check and stores the result in the global
''' registration options.
''' </summary>
Module DatabaseObjectServerRole
	Private Const COMPONENT_NAME As String = "DatabaseObjectServerRole"
	Const EOT As String = Chr(3)
	Const TableBorder As TableBorderSettings = TableBorderSettings.tbAll

    Private g_frmPreview As frmPreview

    Dim m_CurrentIndent As Long
    Dim m_CurrentIndentSpaces As Integer
    Dim m_CurrentScriptingLanguage As enSupportedLanguages  ' The scripting language in use
    Dim m_Indent As Integer	' Number of spaces for an indent
    Dim m_IndentAt As Integer	' Position on line to start script
    Dim m_InScript As Boolean
    Dim m_LastPageIndexed As Integer
    Dim m_LineCountAfterScript As Integer
    Dim m_LineNumberMargin As Integer	' Right hand margin for line numbers in scripts
    Dim m_lMax As Integer, m_lValue As Integer
    Dim m_OutputDivider As enDividers
    Dim m_ParsingTag As Boolean
    Dim m_Preview As Boolean
    Dim m_PreviousToken As TokenEntry
    Dim m_PrintingCodeLine As Boolean
    Dim m_ProcessingStyleTag As Boolean
    Dim m_Stream As StreamReader

    Dim m_ProductCode As Integer
    Private WithEvents oChabiWala As clsChabiWala

    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""

    Dim m_FirstTime As Boolean

    ''' <summary>
    ''' Must run before a print run so the first role printed starts on a fresh page.
    ''' </summary>
    Friend Sub Initialise()
        m_FirstTime = True
    End Sub

    '===========================================================================
    '	Purpose:	Extract the details of a serverrole/user group
    '	Inputs:		a ServerRole object
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Friend Sub OutputServerRole(ByVal oServerRole As Microsoft.SqlServer.Management.Smo.ServerRole, ByVal Node As TreeNode)
        Const THIS_SUB As String = "OutputServerRole"
        Dim oTableLayout As clsGrid
        Dim oGrid As clsGrid
        Dim oDetails As stObjectOption
        Dim lChabiWalaRetValue As Integer
        Dim sDescription As String

        Try

            g_objTrace.SetContext(COMPONENT_NAME, THIS_SUB)

            oTableLayout = New clsGrid()
            oGrid = New clsGrid()
            sDescription = ""

            If g_OperationCancelled Then Exit Sub
            ' The registration check runs again for every role, so a changed user name or code
            ' takes effect on the next role printed. The role is printed whatever the result; only
            ' the Registered flag changes.
            lChabiWalaRetValue = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            ' Only these three product codes count as registered; zero and any other value clear
            ' the flag.
            If lChabiWalaRetValue = 7000 Or lChabiWalaRetValue = 7001 Or lChabiWalaRetValue = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            oDetails = g_objOptions.ObjectOptions(TypeName(oServerRole))
            ' A server role belongs to the server rather than a database, so no current database
            ' is set for it.
            g_CurrentDatabase = Nothing
            g_currentObject = oServerRole

            ' A new page is prepared while m_FirstTime is set, or whenever the options ask for
            ' each role on its own page.
            If m_FirstTime Then
                PrepareNewPage()
                m_FirstTime = False
            ElseIf oDetails.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                PrepareNewPage()
            End If

            OutputMainHeading(oServerRole, True, TextAlignSettings.taLeftJustify, sDescription)

            DisplayStatus(getCommonMessageText("Processing", oServerRole.Name))

            ' Cancellation is checked here as well, because the heading above may have taken a
            ' while to print.
            If oDetails.isRequired(enDetailLevel.dlPrintMembers) And Not g_OperationCancelled Then OutputMembers(oServerRole)

            If oDetails.isRequired(enDetailLevel.dlPrintProperties) Then OutputProperties(oServerRole)

            DisplayStatus("")
            DoEvents()

            oGrid = Nothing

            DisplayStatus("")

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    '===========================================================================
    '	Purpose:	Extract the details of a server role's members
    '	Inputs:		a ServerRole object
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Private Sub OutputMembers(ByVal oServerRole As Microsoft.SqlServer.Management.Smo.ServerRole)
        Const THIS_SUB As String = "OutputMembers"
        Dim sMemberList As StringCollection
        Dim mvarCurrentFont As clsFont
        Dim x As Integer

        Try

            g_objTrace.SetContext(COMPONENT_NAME, THIS_SUB)

            If g_OperationCancelled Then Exit Sub
            OutputHeading(0, getControlMessageText("OutputLayout", "Members"))
            ' One entry per member login; the list may be empty.
            sMemberList = oServerRole.EnumServerRoleMembers()
            ' An empty role still gets its Members heading, followed by the none marker instead of
            ' a blank section.
            If sMemberList.Count = 0 Then
                OutputNone()
            Else
                mvarCurrentFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(mvarCurrentFont.Name, mvarCurrentFont.Size, mvarCurrentFont.Foreground, False, mvarCurrentFont.Italic, False)
                For x = 0 To sMemberList.Count - 1
                    DrawPara(sMemberList(x))
                Next x
            End If

            DoEvents()

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    '===========================================================================
    '	Purpose:	Extract the properties of a server role
    '	Inputs:		
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Friend Sub OutputProperties(ByVal oServerRole As Microsoft.SqlServer.Management.Smo.ServerRole)
        Const THIS_SUB As String = "OutputProperties"
        Dim iCounter As Integer
        Dim mvarCurrentFont As clsFont
        Dim oDetails As stObjectOption
        Dim oProperty As Microsoft.SqlServer.Management.Smo.Property
        Dim slProperties As New SortedList
        Dim sValue As String

        Dim oTableLayout As New clsGrid

        Try

            g_objTrace.SetContext(COMPONENT_NAME, THIS_SUB)

            If g_OperationCancelled Then Exit Sub
            OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))
            oDetails = g_objOptions.ObjectOptions(TypeName(oServerRole))

            With oTableLayout
                .Initialise(g_vsPrinter)

                .ColumnSeparator = vbTab
                .RowSeparator = vbCr

                .TableBorder = TableBorder

                mvarCurrentFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(mvarCurrentFont.Name, mvarCurrentFont.Size, mvarCurrentFont.Foreground, False, mvarCurrentFont.Italic, False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(8)

                'load up the properties to be output into a sorted list	
                For Each oProperty In oServerRole.Properties
                    If oDetails.isPropertyToOutput(oProperty.Name) Then
                        ' SortedList.Add throws on a duplicate key, so each property name may
                        ' appear only once in the collection.
                        slProperties.Add(oProperty.Name, oProperty)
                    End If

                Next
                ' Rows come out in key order, i.e. sorted by property name rather than in the
                ' order SMO returns them.
                For iCounter = 0 To slProperties.Count - 1
                    oProperty = slProperties.GetByIndex(iCounter)
                    sValue = CStr(oProperty.Value)
                    .AddColumns(toReadable(oProperty.Name), sValue)
                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

                oTableLayout = Nothing
            End With

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ' Check the registration and return the registered product code, or 0 if not registered
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

        Dim i As Integer, j As Integer
        Dim okey() As Byte
        Dim ochor() As String
        Dim ovalue() As Char
        Dim ovar() As Char
        Dim isOK As Boolean
        Dim sCode As String
        Dim sSplitCode() As String
        Dim sVersion As String
        Dim sProduct As String
        Dim sMyVersion As String
        Dim lProductVersion As Integer
        Dim lMyVersion As Integer

        ' Cleared first so that a product code from an earlier call cannot leak into this result
        ' if no RegisteredProductCode event is raised.
        m_ProductCode = 0

        ' Run the key check, the results are returned through the events of clsChabiWala
        Chabi(UserName, RegistrationCode)

        ' Set the global key
        okey = chorkey

        ' Set the locally stored blocked user names
        ochor = getChor()

        ' Set the user name into a char array
        ovar = UserName.ToCharArray()

        ' Assume that the user name matches
        isOK = True

        ' A match with any blocked name stops the loop with isOK still True.
        For i = 0 To (ochor.Length - 1)
            isOK = True
            ' Each blocked name is held encrypted and decrypted with the shared key, salt and init
            ' vector before comparing.
            ovalue = clsEandD.Decrypt(ochor(i), okey, saltValue, initVector).ToCharArray()

            ' If the lengths are NOT equal then no match
            If ovalue.Length = UserName.Length Then
                ' Under Option Compare Text this character comparison ignores case, so a blocked
                ' name matches in any capitalisation.
                For j = 0 To (ovalue.Length - 1)

                    ' As soon as there is NO match then no further checking is required
                    If ovar(j) <> ovalue(j) Then
                        isOK = False
                        Exit For
                    End If
                Next
            Else
                isOK = False
            End If

            ' Exit asap
            If isOK = True Then Exit For
        Next

        ' A blocked user name is never registered
        If isOK Then
            ' A blocked user is refused even if the registration code itself would pass.
            getChabi = 0
            Exit Function
        End If

        ' The user name is not blocked - check the product and version in the registration code

        If m_RegisteredCode Is Nothing Then Return 0

        ' m_RegisteredCode is filled by the RegisteredKey handler during the Chabi call above.
        sCode = m_RegisteredCode

        ' Parse the Product Codes in the registration code
        sSplitCode = sCode.Split("-"c)

        ' Not long enough no product code at all
        If sSplitCode.Length <> 5 Then
            ' The code must have exactly four dashes, giving five parts; the third part holds
            ' product and version.
            getChabi = 0
            Exit Function
        End If

        ' Parse out the product/version
        sVersion = sSplitCode(2)

        ' Not long enough so this is an invalid product/version
        If sVersion.Length <> 4 Then _
            Return 0

        ' Major version
        sProduct = sVersion.Substring(0, 2)

        ' This is version checking!
        ' Invalid version if we are only supposed to accept specific version codes
        sMyVersion = sVersion.Substring(2)

        'If the hex values don't compare then exit with error
        lProductVersion = Integer.Parse(sProduct, System.Globalization.NumberStyles.HexNumber)
        ' The two halves are read as hex, e.g. a third part of 0A01 gives major 10, minor 1. A
        ' non-hex character makes Integer.Parse throw; the caller's Catch then reports it and the
        ' role is not printed.
        lMyVersion = Integer.Parse(sMyVersion, System.Globalization.NumberStyles.HexNumber)

        ' Both must match this assembly's major and minor version, so a code issued for another
        ' version yields 0.
        If lProductVersion <> My.Application.Info.Version.Major Then Return 0
        If lMyVersion <> My.Application.Info.Version.Minor Then Return 0

        ' Only here does the product code from the RegisteredProductCode event reach the caller.
        Return m_ProductCode
    End Function

    ' Run the key check of clsChabiWala
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
        Dim oLicenseKey As New clsLicenseKey
        ' instantiates the WithEvents variable
        oChabiWala = New clsChabiWala()
        ' The handlers below fill the module fields only while oChabiWala refers to this instance.
        oChabiWala.ChabiWala(UserName, RegistrationCode)
        ' Clearing the WithEvents variable detaches the handlers, so nothing raised after this
        ' point reaches them.
        oChabiWala = Nothing
    End Sub

    ' Retrieve the returned value from clsChabiWala
    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        m_RegisteredCode = Key
    End Sub

    ' Retrieve the returned value from clsChabiWala
    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        m_RegisteredVersion = CStr(Version)
    End Sub

    ' Retrieve the returned value from clsChabiWala
    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        m_RegisteredUser = User
    End Sub

    ' Retrieve the returned value from clsChabiWala
    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        ' The only place m_ProductCode is set to anything other than 0.
        m_ProductCode = ProductCode
    End Sub

End Module
End Namespace
