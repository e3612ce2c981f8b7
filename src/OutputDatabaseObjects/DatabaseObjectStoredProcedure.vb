Option Compare Text

Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports Crypto
Imports Microsoft.SqlServer.Management.Smo
Imports VSPrinter7Lib
Imports VSFlex7
Imports SQLServerPrint2005.clsFont
Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.basStringBinary
Imports SQLServerPrint2005.basHTML
Imports SQLServerPrint2005.basSQLServer
Imports SQLServerPrint2005.basOutputCommon
Imports SQLServerPrint2005.My.Resources

Namespace OutputDatabaseObjects
''' <summary>
''' Prints one stored procedure: heading, script, properties, extended properties, permissions and
''' dependencies, each only if its object option is set. Before each procedure it re-runs the
''' registration check and stores the result in the global registration options.
''' </summary>
Module DatabaseObjectStoredProcedure
    Private Const COMPONENT_NAME As String = "DatabaseObjectStoredProcedure"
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
    Dim m_PreStoredProcedure As Boolean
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
    ''' Must run before a print run so the first procedure printed starts on a fresh page.
    ''' </summary>
    Friend Sub Initialise()
        m_FirstTime = True
    End Sub

    '===========================================================================
    '	Purpose:	Extract the ExtendedProperties of a storedprocedure
    '	Inputs:		a StoredProcedure object
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Private Sub OutputExtendedProperties(ByVal oStoredProcedure As Microsoft.SqlServer.Management.Smo.StoredProcedure)
        Const THIS_SUB As String = "OutputExtendedProperties"
        Dim mvarCurrentFont As clsFont
        Dim oExtendedPro As Microsoft.SqlServer.Management.Smo.ExtendedProperty
        Dim oGrid As clsGrid

        Try

            g_objTrace.SetContext(COMPONENT_NAME, THIS_SUB)

            oGrid = New clsGrid

            If g_OperationCancelled Then Exit Sub

            ' Without this check an object with no extended properties would still print an empty
            ' heading.
            If oStoredProcedure.ExtendedProperties.Count > 0 Then
                OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))
                With oGrid
                    .Initialise(g_vsPrinter)

                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr

                    .TableBorder = TableBorderSettings.tbAll

                    mvarCurrentFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                    SetFont(mvarCurrentFont.Name, mvarCurrentFont.Size, mvarCurrentFont.Foreground, False, mvarCurrentFont.Italic, False)


                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                    .OutputHeader(8)

                    For Each oExtendedPro In oStoredProcedure.ExtendedProperties
                        ' Name and value go in as two separate calls, one column each, per
                        ' extended property.
                        .AddColumns(oExtendedPro.Name)
                        .AddColumns(oExtendedPro.Value)
                    Next

                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
            End If

            DoEvents()

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    '===========================================================================
    '	Purpose:	Extract the properties of a stored procedure
    '	Inputs:		
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Private Sub OutputProperties(ByVal oStoredProcedure As Microsoft.SqlServer.Management.Smo.StoredProcedure)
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
            oDetails = g_objOptions.ObjectOptions(TypeName(oStoredProcedure))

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
                For Each oProperty In oStoredProcedure.Properties
                    If oDetails.isPropertyToOutput(oProperty.Name) Then
                        ' SortedList.Add throws on a duplicate key, so each property name may
                        ' appear only once; rows then print sorted by name.
                        slProperties.Add(oProperty.Name, oProperty)
                    End If

                Next
                For iCounter = 0 To slProperties.Count - 1
                    oProperty = slProperties.GetByIndex(iCounter)
                    sValue = CStr(oProperty.Value)
                    Select Case oProperty.Name
                        ' Only these two values get a KB unit; every other property is passed
                        ' through as its raw value.
                        Case "DataSpaceUsed", "IndexSpaceUsed"
                            .AddColumns(toReadable(oProperty.Name), sValue & " KB")
                        Case Else
                            .AddColumns(toReadable(oProperty.Name), oProperty.Value)
                    End Select
                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

                oTableLayout = Nothing
            End With

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    '===========================================================================
    '	Purpose:	Extract the details of a StoredProcedure
    '	Inputs:		a StoredProcedure
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Friend Sub OutputStoredProcedure(ByVal oStoredProcedure As Microsoft.SqlServer.Management.Smo.StoredProcedure, ByVal Node As TreeNode)
        Const THIS_SUB As String = "OutputStoredProcedures"
        Dim oDetails As stObjectOption

        Dim lChabiWalaRetValue As Integer
        Dim sDescription As String

        Try


            g_objTrace.SetContext(COMPONENT_NAME, THIS_SUB)
            sDescription = ""
            If g_OperationCancelled Then Exit Sub
            ' The registration check runs again for every procedure, so a changed user name or
            ' code takes effect on the next one.
            lChabiWalaRetValue = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            ' Only these three product codes count as registered; zero and any other value clear
            ' the flag.
            If lChabiWalaRetValue = 7000 Or lChabiWalaRetValue = 7001 Or lChabiWalaRetValue = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            oDetails = g_objOptions.ObjectOptions(TypeName(oStoredProcedure))


            ' Start each storedprocedure on a new page?
            If m_FirstTime Then
                ' A new page is prepared while m_FirstTime is set, or whenever the options ask for
                ' each procedure on its own page.
                PrepareNewPage()
                m_FirstTime = False
            ElseIf oDetails.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                PrepareNewPage()
            End If

            ' The procedure's Parent is its database, recorded as the current one together with
            ' the object and printing mode.
            g_CurrentDatabase = oStoredProcedure.Parent
            g_currentObject = oStoredProcedure
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            ' Output the main heading
            OutputMainHeading(oStoredProcedure, True, TextAlignSettings.taLeftJustify, sDescription)

            DisplayStatus(getCommonMessageText("Processing", oStoredProcedure.Name))

            ' Header and body are printed as one script, joined by a line break.
            If oDetails.isRequired(enDetailLevel.dlPrintScript) And Not g_OperationCancelled Then OutputScript(oStoredProcedure.TextHeader & vbCrLf & oStoredProcedure.TextBody)

            If oDetails.isRequired(enDetailLevel.dlPrintProperties) Then OutputProperties(oStoredProcedure)
            If oStoredProcedure.ExtendedProperties.Count > 0 Then
                ' Both sides of And are evaluated, so indexing item 0 relies on the Count > 0
                ' check above. A procedure whose only extended property is MS_Description gets no
                ' extended property section. Under Option Compare Text the name comparison ignores
                ' case.
                If Not (oStoredProcedure.ExtendedProperties.Count = 1 And oStoredProcedure.ExtendedProperties(0).Name = "MS_Description") Then
                    If oDetails.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then OutputExtendedProperties(oStoredProcedure)
                End If
            End If
            ' Permissions are passed as the enumerated permission set for this object, not the
            ' object itself.
            If oDetails.isRequired(enDetailLevel.dlPrintPermissions) And Not g_OperationCancelled Then OutputPermissions(oStoredProcedure.EnumObjectPermissions())
            If oDetails.isRequired(enDetailLevel.dlPrintDependencies) And Not g_OperationCancelled Then OutputDependencies(oStoredProcedure)

            DisplayStatus("")
            DoEvents()

            oStoredProcedure = Nothing

            DisplayStatus("")

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    '===========================================================================
    '	Purpose:	Output the script of a StoredProcedure
    '	Inputs:		the SQL text of the StoredProcedure
    '	Outputs:	
    '	Assumes:	
    '	Note:		
    '===========================================================================
    Private Sub OutputScript(ByVal SQL As String)
        Const THIS_SUB As String = "OutputScript"


        Try


            g_objTrace.SetContext(COMPONENT_NAME, THIS_SUB)




            If g_OperationCancelled Then Exit Sub
            OutputHeading(0, getControlMessageText("OutputLayout", "Script"))

            ' The heading comes first, so the script prints under its own Script heading.
            OutputSQL(SQL, True)

            DoEvents()

        Catch ex As System.Exception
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

        ' Loop through the stored values
        ' Check the corresponding UserName key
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
        ' procedure is not printed.
        lMyVersion = Integer.Parse(sMyVersion, System.Globalization.NumberStyles.HexNumber)

        ' Both must match this assembly's major and minor version, so a code issued for another
        ' version yields 0.
        If lProductVersion <> My.Application.Info.Version.Major Then Return 0
        If lMyVersion <> My.Application.Info.Version.Minor Then Return 0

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
