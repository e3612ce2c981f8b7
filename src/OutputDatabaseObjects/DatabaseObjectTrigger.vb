Option Compare Text

Namespace OutputDatabaseObjects
Friend Module DatabaseObjectTrigger

    ' Purpose   : All rendering code for object DatabaseObjectTrigger

    Private Const COMPONENT_NAME As String = "DatabaseObjectTrigger"

    Private Const EOT As String = Chr(3)

    Private Const TableBorder As VSPrinter7Lib.TableBorderSettings = VSPrinter7Lib.TableBorderSettings.tbAll
    'The VSPrinter settings changed to display the table in a better manner.

    Private WithEvents oChabiWala As clsChabiWala

    Private g_frmPreview As frmPreview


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
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""
    Private m_RegisteredVersion As String = ""
    Private m_Stream As System.IO.StreamReader

    Private m_ProductCode As Integer
    Private m_FirstTime As Boolean

    Friend Sub Initialise()

        m_FirstTime = True

    End Sub


    ''' <summary>
    ''' Output ExtendedProperties of trigger
    ''' </summary>
    ''' <param name="oTrigger"></param>
    ''' <remarks></remarks>
    Private Sub OutputExtendedProperties(ByVal oTrigger As Microsoft.SqlServer.Management.Smo.DatabaseDdlTrigger)

        ' Purpose   : Output the extended properties of a Trigger
        Const ThisMethod As String = "OutputExtendedProperties"
        Dim ErrorText As String = ""
        Dim oExtendedProperty As Microsoft.SqlServer.Management.Smo.ExtendedProperty
        Dim oFont As clsFont

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            Dim oGrid As New clsGrid

            'Check the operation has not been cancelled by the user
            If g_OperationCancelled Then
                Exit Sub
            End If


            ' With no extended properties neither the heading nor the table is output.
            If oTrigger.ExtendedProperties.Count > 0 Then
                'Output the first heading
                OutputHeading(0, getControlMessageText("OutputLayout", "ExtendedProperties"))

                'Populate the table
                With oGrid
                    'Initialise with The VSPrinter object
                    .Initialise(g_vsPrinter)

                    ' Cells are separated by tab and rows by CR, so a name or value containing
                    ' either would split across cells or rows.
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr

                    .TableBorder = TableBorder

                    oFont = g_objOptions.fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.foreground, False, oFont.Italic, False)
                    'Set column widths and alignment (column 1 calculatesd as a proportion of free space)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                    'Set the header text
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                    'Add the column headers to the table.
                    .OutputHeader(8)

                    'Work through each of the available extended properties
                    For Each oExtendedProperty In oTrigger.ExtendedProperties
                        'Add the extended property to the table
                        .AddColumns(oExtendedProperty.Name)
                        .AddColumns(oExtendedProperty.Value)
                    Next

                    'Add the body
                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
            End If

            'Allow other processed to execute
            DoEvents()

        Catch Ex As Exception
            ShowError(Ex, ErrorText)
        End Try

    End Sub

    ''' <summary>
    ''' Output the file properties
    ''' </summary>
    ''' <param name="oTrigger"></param>
    ''' <remarks></remarks>
    Friend Sub OutputProperties(ByVal oTrigger As Microsoft.SqlServer.Management.Smo.DatabaseDdlTrigger)

        ' Purpose   : Output general information about the property
        Const ThisMethod As String = "OutputProperties"
        Dim ErrorText As String = ""
        Dim i As Integer
        Dim CurrentFont As clsFont
        Dim oObjectOptions As stObjectOption
        Dim oProperty As Microsoft.SqlServer.Management.Smo.Property
        Dim sVal As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            Dim oGrid As New clsGrid
            Dim OrderedProperties As New SortedList

            'Check the operation has not been cancelled by the user
            If g_OperationCancelled Then
                Exit Sub
            End If

            'Mark FileName Heading on new Page
            OutputHeading(0, getControlMessageText("OutputLayout", "Properties"))

            'Extract the settings specific for field
            oObjectOptions = g_objOptions.ObjectOptions(TypeName(oTrigger))

            With oGrid
                'Initialise with The VSPrinter object
                .Initialise(g_vsPrinter)

                ' Cells are separated by tab and rows by CR, so a property name or value
                ' containing either would split across cells or rows.
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr

                .TableBorder = TableBorder

                CurrentFont = g_objOptions.fonts.Font(enFONTS.FONT_TEXT)
                SetFont(CurrentFont.Name, CurrentFont.Size, CurrentFont.foreground, False, CurrentFont.Italic, False)
                'Set column widths and alignment (column 1 calculatesd as a proportion of free space)
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))

                'Set the header text
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))

                'Add the column headers to the table.
                .OutputHeader(8)

                'Work through each of the available properties
                For Each oProperty In oTrigger.Properties
                    If oObjectOptions.isPropertyToOutput(oProperty.Name) Then
                        'Added To order list, we need to have the available properties
                        'in alphabtic order and some odd places do not contain all entries
                        OrderedProperties.Add(oProperty.Name, oProperty)
                    End If
                Next


                For i = 0 To OrderedProperties.Count - 1
                    oProperty = OrderedProperties.GetByIndex(i)

                    sVal = Convert.ToString(oProperty.Value)

                    Select Case oProperty.Name
                        ' Text is left out because the script section already prints it.
                        Case "Text" 'avoid script redundancy
                        Case Else
                            'Add the property to the gird
                            .AddColumns(basStringBinary.toReadable(oProperty.Name), oProperty.Value)
                    End Select

                    ' Cancelling here leaves without OutputBody, so the rows already added are not
                    ' printed.
                    If g_OperationCancelled Then
                        Exit Sub
                    End If
                    g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                Next

                'Add the body
                .OutputBody(enFONTS.FONT_TEXT, -1)
            End With

        Catch Ex As Exception
            ShowError(Ex, ErrorText)
        End Try

    End Sub

    ''' <summary>
    ''' Output trigger
    ''' </summary>
    ''' <param name="oTrigger"></param>
    ''' <remarks></remarks>
    Friend Sub OutputTrigger(ByVal oTrigger As Microsoft.SqlServer.Management.Smo.DatabaseDdlTrigger, ByVal Node As TreeNode)

        Const ThisMethod As String = "OutputTrigger"
        Dim ErrorText As String = ""

        Dim iChabi As Integer
        Dim oObjectOptions As stObjectOption


        Try
            'Set the error handling Context
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")
            Dim sDescription As String = ""

            'Check the operation has not been cancelled by the user
            If g_OperationCancelled Then
                Exit Sub
            End If

            iChabi = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)
            ' Only results 7000, 7001 and 7002 mark the copy as registered. Any other result,
            ' including 0 from a failed check, clears the flag, and this is recomputed for every
            ' trigger printed.
            If iChabi = 7000 Or iChabi = 7001 Or iChabi = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            'Extract the settings specific for the trigger
            oObjectOptions = g_objOptions.ObjectOptions(TypeName(oTrigger))


            g_CurrentDatabase = oTrigger.Parent
            g_CurrentObject = oTrigger


            ' While m_FirstTime is set, which Initialise does, a new page is always started;
            ' otherwise only when the print-on-new-page option is set.
            If m_FirstTime Then
                PrepareNewPage()
                m_FirstTime = False
            Else
                'Always a new line for new objects when the option is set
                If oObjectOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                    PrepareNewPage()
                End If
            End If

            'Mark trigger name Heading on new Page
            OutputMainHeading(oTrigger, True, VSPrinter7Lib.TextAlignSettings.taJustMiddle, sDescription)

            DisplayStatus(getCommonMessageText("Processing", oTrigger.Name))

            ' The script is skipped once the user has cancelled, even when the option asks for it.
            If oObjectOptions.isRequired(enDetailLevel.dlPrintScript) And (Not g_OperationCancelled) Then
                If oTrigger.Properties("Text").ToString <> "" Then
                    ' The script is taken from the Text property's string: it is split at its first
                    ' three '/' and the fourth piece, the whole script, is used from "Value=" on.
                    ' With fewer than four pieces no script section is printed.
                    Dim lines() As String = oTrigger.Properties("Text").ToString.Split("/".ToCharArray, 4)
                    If lines.Length >= 4 Then
                        OutputScript(After(lines(3), "Value="))
                    End If
                End If
            End If

            'check if object properties need to be outputed
            If oObjectOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                OutputProperties(oTrigger)
            End If

            'check if object extended properties need to be outputed
            If oObjectOptions.isRequired(enDetailLevel.dlPrintExtendedProperties) And Not g_OperationCancelled Then
                If oTrigger.ExtendedProperties.Count > 0 Then
                    ' A lone MS_Description extended property is not printed. The table appears
                    ' only for two or more entries, or for a single entry with another name.
                    If oTrigger.ExtendedProperties.Count = 1 _
                            And oTrigger.ExtendedProperties.Item(0).Name = "MS_Description" Then
                        'Small tric here: 
                        'c'mon nobody wants to see the MS_X extended propeties that are only created
                        'as soon as you enter a description and are umodifiable
                    Else
                        OutputExtendedProperties(oTrigger)
                    End If
                End If
            End If

            'Allow other processed to execute
            DoEvents()

            DisplayStatus("")

        Catch Ex As Exception
            ShowError(Ex, ErrorText)
        End Try

    End Sub


    Private Sub OutputScript(ByVal SQL As String)

        Const ThisMethod As String = "OutputScript"
        Dim ErrorText As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, ThisMethod, "")



            'Check the operation has not been cancelled by the user
            If g_OperationCancelled Then
                Exit Sub
            End If

            'Place Script on New Page
            OutputHeading(0, getControlMessageText("OutputLayout", "Script"))

            'Now script the object.
            basOutputCommon.OutputSQL(SQL, True)

            'Allow the other sub/functions to process
            DoEvents()

        Catch Ex As Exception
            ShowError(Ex, ErrorText)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the product code only when every check passes. Otherwise it returns 0: when the user
    ''' name matches the decrypted list, when the registration code does not have five
    ''' dash-separated parts, or when its third part does not match the running version.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
        ' Purpose : Checks to see if a valid chabi has been entered. If a chabi is present, do not display the nagging message.

        Dim I As Integer
        Dim J As Integer
        Dim Key() As Byte
        Dim bMatch As Boolean
        Dim aChors() As String
        Dim ChoreChar() As Char
        Dim NameChars() As Char
        Dim bChabi() As String
        Dim LibNameVerMaj As String
        Dim LibNameVerMin As String
        Dim LocalVerMaj As String

        ' Reset first so a product code stored by an earlier check cannot survive into this one if
        ' no event supplies a new value.
        m_ProductCode = 0
        ' The checks below read m_RegisteredCode and m_ProductCode, which the oChabiWala event
        ' handlers store, so this call must come first.
        Chabi(UserName, RegistrationCode)

        Key = chorkey
        aChors = getChor()

        NameChars = UserName.ToCharArray

        bMatch = True
        ' Each entry is decrypted with chorkey and compared with the user name, first by length
        ' and then character by character. Any difference clears bMatch.
        For I = 0 To aChors.Length - 1
            ChoreChar = clsEandD.Decrypt(aChors(I), Key, saltValue, initVector).ToCharArray
            If ChoreChar.Length = UserName.Length Then
                For J = 0 To ChoreChar.Length - 1
                    If NameChars(J) <> ChoreChar(J) Then
                        bMatch = False
                        Exit For
                    End If
                Next
            Else
                bMatch = False
            End If
            If bMatch Then Exit For
        Next
        ' bMatch still set means no comparison failed, and the result is then 0.
        If bMatch Then Return 0

        If m_RegisteredCode Is Nothing Then Return 0

        bChabi = m_RegisteredCode.Split("-"c)
        ' The third part must be four hex digits: two for the major and two for the minor version.
        ' For example, "010A" is accepted only by version 1.10.
        If bChabi.Length <> 5 Then Return 0

        LibNameVerMaj = bChabi(2)
        If LibNameVerMaj.Length <> 4 Then Return 0
        LocalVerMaj = LibNameVerMaj.Substring(0, 2)
        LibNameVerMin = LibNameVerMaj.Substring(2)
        ' Integer.Parse throws on a part that is not hex, and the exception reaches the caller.
        If Integer.Parse(LocalVerMaj, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then Return 0
        If Integer.Parse(LibNameVerMin, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then Return 0
        Return m_ProductCode

    End Function

    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

        Dim oLicense As New clsLicenseKey

        ' Assigning the WithEvents field hooks the handlers at the bottom of this module, and
        ' clearing it unhooks them. Only events raised while ChabiWala runs are stored.
        oChabiWala = New clsChabiWala
        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing

    End Sub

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


End Module
End Namespace
