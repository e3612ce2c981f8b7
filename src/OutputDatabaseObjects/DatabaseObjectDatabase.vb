Option Compare Text

#Region "Imports statements"

Imports SQLServerPrint2005.basMain
Imports SQLServerPrint2005.basOutput
Imports SQLServerPrint2005.basOutputCommon
Imports SQLServerPrint2005.basStringBinary
Imports SQLServerPrint2005.Output
Imports JalroLia.JalroLia
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.SMOEnum
Imports VSPrinter7Lib

#End Region
Namespace OutputDatabaseObjects
''' <summary>
''' Module-level fields are shared by every call, so m_FirstTime and the registration fields keep
''' their values from one OutputDatabase call to the next until something overwrites them.
''' </summary>
Module DatabaseObjectDatabase

#Region "Constants"
    ''' <summary>
    ''' Passed to g_objTrace.SetContext by every section procedure so that trace entries name this
    ''' module alongside the procedure.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "DatabaseObjectDatabase"
    Private Const EOT As String = Chr(3)
    ''' <summary>
    ''' Every grid in this module is given this border setting, so changing it changes the borders
    ''' of all the tables printed here at once.
    ''' </summary>
    Private Const TableBorder As TableBorderSettings = TableBorderSettings.tbAll
#End Region
#Region "Module-level Variables"
    ''' <summary>
    ''' Declared WithEvents so that, while Chabi holds an instance here, the Handles clauses at the
    ''' end of the module receive its RegisteredKey, RegisteredVersion, RegisteredUser and
    ''' RegisteredProductCode events and copy the values into the fields below.
    ''' </summary>
    Private WithEvents oChabiWala As clsChabiWala
    Private g_frmPreview As frmPreview
    ''' <summary>
    ''' Filled by oChabiWala_RegisteredKey during Chabi and split by getChabi to check its version
    ''' part against the running application's version.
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
    Private m_Stream As IO.StreamReader
    ''' <summary>
    ''' Reset to 0 at the start of getChabi and overwritten by the RegisteredProductCode event; it
    ''' becomes getChabi's result only when every check there passes.
    ''' </summary>
    Private m_ProductCode As Integer

    ''' <summary>
    ''' True from Initialise until the next OutputDatabase call, which then always starts a new page
    ''' and clears the flag.
    ''' </summary>
    Private m_FirstTime As Boolean
#End Region
    ''' <summary>
    ''' Call this before the first database of a print run; the next OutputDatabase call then forces
    ''' a new page whatever the dlPrintOnNewPage option says.
    ''' </summary>
    Friend Sub Initialise()

        m_FirstTime = True

    End Sub
    ''' <summary>
    ''' Prints the Mirroring section from a fixed set of twelve property names picked out of the
    ''' database's Properties, regardless of the user's property options. A name that the collection
    ''' does not contain simply produces no row.
    ''' </summary>
    Private Sub OutputMirroringProperties(ByVal oDatabase As Database)

        Const PROCEDURE_NAME As String = "OutputMirroringProperties"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim l_lRowIndex As Integer
            Dim oFont As clsFont
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oProperty As [Property]
            Dim oSortedList As SortedList = New SortedList
            Dim sValue As String
            ' Do not process if user has selected Cancel
            '
            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "Mirroring"))

            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            With oGrid
                ' Initialise binds the grid to the shared g_vsPrinter surface before the
                ' separators, border, format and header are set on it.
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                ' The body font takes name, size, colour and italic from the text font, while the
                ' fourth and sixth flags are passed as False rather than taken from the font.
                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)

                ' Column format and header text come from the OutputLayout message entries, so the
                ' table layout is changed in that text, not in this code.
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(vsAlignLeft)

                ' Sort the properties
                '
                For Each oProperty In oDatabase.Properties
                    ' Matching is case-insensitive under Option Compare Text; names in one SMO
                    ' property collection are distinct, so SortedList.Add meets no duplicate key
                    ' here.
                    Select Case oProperty.Name
                        Case "MirroringFailoverLogSequenceNumber", _
                            "MirroringID", _
                            "MirroringPartner", _
                            "MirroringRedoQueueMaxSize", _
                            "MirroringRole", _
                            "MirroringRoleSequence", _
                            "MirroringSafetyLevel", _
                            "MirroringSafetySequence", _
                            "MirroringStatus", _
                            "MirroringTimeout", _
                            "MirroringWitness", _
                            "MirroringWitnessStatus"
                            ' Keyed by property name, so GetByIndex in the next loop returns the
                            ' properties in ascending name order, for example MirroringID before
                            ' MirroringPartner.
                            oSortedList.Add(oProperty.Name, oProperty)
                    End Select
                Next
                ' Output in sorted order
                '
                For l_lRowIndex = 0 To oSortedList.Count - 1
                    ' Which object is it?
                    '
                    oProperty = oSortedList.GetByIndex(l_lRowIndex)
                    ' Get values for columns
                    '
                    If oProperty.Value Is Nothing Then
                        sValue = ""
                    Else
                        sValue = oProperty.Value.ToString
                    End If
                    ' Output grid row
                    '
                    .AddColumns( _
                    toReadable(oProperty.Name), _
                    oProperty.Value)

                Next

                ' Rows added through AddColumns print only when OutputBody runs, after the header
                ' that OutputHeader already printed.
                .OutputBody(enFONTS.FONT_TEXT, -1)
            End With
            ' Tidyup
            '
            Exit Sub

        Catch ex As Exception

            ' The exception is reported and swallowed, so OutputDatabase carries on with the next
            ' section after a failure here.
            ShowError(ex, sMessage)

        End Try

    End Sub
    ''' <summary>
    ''' Prints the Miscellaneous section from a fixed list of database property names, independent
    ''' of the user's property options. A name that the user also selects appears both here and in
    ''' the General section.
    ''' </summary>
    Private Sub OutputMiscProperties(ByVal oDatabase As Database)

        Const PROCEDURE_NAME As String = "OutputMiscProperties"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim l_lRowIndex As Integer
            Dim oFont As clsFont
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oProperty As [Property]
            Dim oSortedList As SortedList = New SortedList
            Dim sValue As String
            ' Do not process if user has selected Cancel
            '
            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "Miscellaneous"))

            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            ' The grid is set up the same way as in the other property sections: printer, tab and
            ' carriage-return separators, module border, then text font.
            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(vsAlignLeft)

                ' Sort the properties
                '
                For Each oProperty In oDatabase.Properties
                    Select Case oProperty.Name
                        ' Adding a name to this list adds a row to every database printout; a name
                        ' that SMO does not expose for this database is skipped without error.
                        Case "ActiveConnections", _
                            "BrokerEnabled", _
                            "CaseSensitive", _
                            "DataSpaceUsage", _
                            "DatabaseGuid", _
                            "DatabaseSnapshotBaseName", _
                            "DboLogin", _
                            "DefaultFileGroup", _
                            "DefaultFullTextCatalog", _
                            "DefaultSchema", _
                            "IndexSpaceUsage", _
                            "IsAccessible", _
                            "IsDatabaseSnapshot", _
                            "IsDatabaseSnapshotBase", _
                            "IsDbAccessAdmin", _
                            "IsDbBackupOperator", _
                            "IsDbDatareader", _
                            "IsDbDatawriter", _
                            "IsDbDdlAdmin", _
                            "IsDbDenyDatareader", _
                            "IsDbDenyDatawriter", _
                            "IsDbOwner", _
                            "IsDbSecurityAdmin", _
                            "IsFullTextEnabled", _
                            "IsMailHost", _
                            "IsMirroringEnabled", _
                            "IsParameterizationForced", _
                            "IsSystemObject", _
                            "IsUpdateable", _
                            "LocalCursorsDefault", _
                            "LogReuseWaitStatus", _
                            "PrimaryFilePath", _
                            "RecoveryForkGuid", _
                            "ReplicationOptions", _
                            "ServiceBrokerGuid", _
                            "SnapshotIsolationState", _
                            "UserAccess", _
                            "UserName", _
                            "Version"
                            ' Keyed by name, so rows come out alphabetically, for example
                            ' ActiveConnections, then BrokerEnabled, then CaseSensitive.
                            oSortedList.Add(oProperty.Name, oProperty)
                    End Select
                Next
                ' Output in sorted order
                '
                For l_lRowIndex = 0 To oSortedList.Count - 1
                    ' Which object is it?
                    '
                    oProperty = oSortedList.GetByIndex(l_lRowIndex)
                    ' Get values for columns
                    '
                    If oProperty.Value Is Nothing Then
                        sValue = ""
                    Else
                        sValue = oProperty.Value.ToString
                    End If
                    ' Output grid row
                    '
                    .AddColumns( _
                    toReadable(oProperty.Name), _
                    oProperty.Value)

                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)
            End With
            ' Tidyup
            '
            Exit Sub

        Catch ex As Exception

            ' Failures end only this section; OutputDatabase continues with the files table.
            ShowError(ex, sMessage)

        End Try

    End Sub
    ''' <summary>
    ''' Prints the General section, the only property table driven wholly by the user's choices. A
    ''' property is included when the Database entry in ObjectOptions reports isPropertyToOutput for
    ''' its name, and OutputDatabase calls this only when dlPrintProperties is required.
    ''' </summary>
    Private Sub OutputGeneralProperties(ByVal oDatabase As Database)

        Const PROCEDURE_NAME As String = "OutputGeneralProperties"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim l_lRowIndex As Integer
            Dim oFont As clsFont
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oProperty As [Property]
            Dim oSortedList As SortedList = New SortedList
            Dim sValue As String
            ' Do not process if user has selected Cancel
            '
            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "General"))

            ' Options are looked up by TypeName, which for an SMO Database gives the key Database.
            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(vsAlignLeft)

                ' Sort the properties
                '
                For Each oProperty In oDatabase.Properties
                    ' With no property selected the list stays empty, so the header is printed and
                    ' the body has no rows.
                    If oOptions.isPropertyToOutput(oProperty.Name) Then
                        oSortedList.Add(oProperty.Name, oProperty)
                    End If
                Next
                ' Output in sorted order
                '
                For l_lRowIndex = 0 To oSortedList.Count - 1
                    ' Which object is it?
                    '
                    oProperty = oSortedList.GetByIndex(l_lRowIndex)
                    ' Get values for columns
                    '
                    If oProperty.Value Is Nothing Then
                        sValue = ""
                    Else
                        sValue = oProperty.Value.ToString
                    End If
                    ' Output grid row
                    '
                    .AddColumns( _
                    toReadable(oProperty.Name), _
                    oProperty.Value)

                Next

                ' The body is printed after the sorted loop, so the rows keep the name order of
                ' the SortedList.
                .OutputBody(enFONTS.FONT_TEXT, -1)
            End With
            ' Tidyup
            '
            Exit Sub

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try
    End Sub
    ''' <summary>
    ''' Handles one database. It refreshes the registration flag, records the database in the
    ''' globals, handles the page break, prints the main heading and a status message, then prints
    ''' the sections in a fixed order.
    ''' </summary>
    Friend Sub OutputDatabase(ByVal oDatabase As Database, ByVal Node As System.Windows.Forms.TreeNode)

        Const PROCEDURE_NAME As String = "OutputDatabase"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim oGrid As clsGrid = New clsGrid
            Dim oGrid2 As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim lRegistration As Integer
            Dim sDescription As String = ""

            If g_OperationCancelled Then Exit Sub

            ' getChabi returns 0 whenever any of its checks fails, so only the three product codes
            ' compared below set Registered to True; the flag is recomputed for every database
            ' printed.
            lRegistration = getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode)

            If lRegistration = 7000 Or lRegistration = 7001 Or lRegistration = 7002 Then
                g_objOptions.Registration.Registered = True
            Else
                g_objOptions.Registration.Registered = False
            End If

            ' The printing mode and current object are set before PrepareNewPage and the main
            ' heading run, so those calls see this database as the object being printed.
            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS

            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            ' g_CurrentDatabase is cleared and g_CurrentObject points at the database itself for
            ' the rest of this output.
            g_CurrentDatabase = Nothing
            g_CurrentObject = oDatabase

            ' Example: after Initialise the first database always starts a new page; the second
            ' starts one only when its options require dlPrintOnNewPage, otherwise it follows on
            ' the current page.
            If m_FirstTime Then
                Call PrepareNewPage()
                m_FirstTime = False
            Else
                If oOptions.isRequired(enDetailLevel.dlPrintOnNewPage) Then
                    PrepareNewPage()
                End If
            End If


            OutputMainHeading(oDatabase, True, TextAlignSettings.taJustBottom, sDescription)

            ' The status line shows the database name while the sections print and is cleared at
            ' the end of the normal path.
            DisplayStatus(getCommonMessageText("Processing", oDatabase.Name))

            ' General properties are optional; the miscellaneous, files, filegroups, options,
            ' permissions and mirroring sections below always run.
            If oOptions.isRequired(enDetailLevel.dlPrintProperties) Then
                OutputGeneralProperties(oDatabase)
            End If

            ' The misc, files, filegroups, options and mirroring helpers each return at once when
            ' g_OperationCancelled is set, so a cancel during one section stops the later ones.
            OutputMiscProperties(oDatabase)
            OutputFiles(oDatabase)
            ' Output Filegroups
            '
            OutputFileGroups(oDatabase)
            ' Output Options
            '
            OutputDatabaseOptions(oDatabase)
            ' EnumDatabasePermissions supplies the explicit permission entries for the whole
            ' database; the helper groups them by grantee.
            OutputDatabasePermissions(oDatabase.EnumDatabasePermissions)
            OutputMirroringProperties(oDatabase)
            oGrid2 = Nothing
            DisplayStatus("")

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try

    End Sub
    ''' <summary>
    ''' Adds one permission row to the grid. PermissionState sets an X in at most one of the Deny,
    ''' Grant and With Grant values, and a grant with grant also marks Grant, because the right to
    ''' pass a permission on includes holding it. The three strings are ByRef and are overwritten on
    ''' every call.
    ''' </summary>
    Private Sub AddPermission(ByVal szPermission As String, ByVal oGrid As clsGrid, ByRef szGrantee As String, ByVal oPI As DatabasePermissionInfo, ByRef szDeny As String, ByRef szGrant As String, ByRef szGrantWith As String)

        Const PROCEDURE_NAME As String = "AddPermission"

        Dim sMessage As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            szDeny = IIf(oPI.PermissionState = PermissionState.Deny, "X", "")
            szGrantWith = IIf(oPI.PermissionState = PermissionState.GrantWithGrant, "X", "")
            szGrant = IIf(oPI.PermissionState = PermissionState.Grant, "X", "")

            ' Example: GrantWithGrant gives Grant X, With Grant X and Deny blank; Grant gives only
            ' Grant X; Deny gives only Deny X.
            If szGrantWith <> "" Then
                szGrant = szGrantWith
            End If

            With oGrid
                ' Columns are the permission text looked up as DbPermission_ plus the name (for
                ' example DbPermission_CreateTable), then grantor, grant, with grant and deny, in
                ' the order set by SchemaExplicitPermissionsColumnFormat.
                .AddColumns( _
                getControlMessageText("OutputLayout", "DbPermission_" & szPermission), _
                oPI.Grantor, _
                szGrant, _
                szGrantWith, _
                szDeny)
            End With

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try

    End Sub
    ''' <summary>
    ''' Scans the whole permission array for entries whose Grantee equals szGrantee and adds one row
    ''' for each flag set in an entry's DatabasePermissionSet. Rows follow array order, and within
    ''' one entry they follow the fixed order of the checks below, so an entry holding Connect and
    ''' Select gives a Connect row and then a Select row.
    ''' </summary>
    Private Sub OutputPermissions(ByVal oGrid As clsGrid, ByVal szGrantee As String, ByVal oPIS() As DatabasePermissionInfo)

        Const PROCEDURE_NAME As String = "OutputPermissions"

        Dim sMessage As String = ""

        Dim pI As DatabasePermissionInfo
        Dim szDeny As String = ""
        Dim szGrant As String = ""
        Dim szGrantWith As String = ""
        Dim perms As DatabasePermissionSet


        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            ' OutputDatabasePermissions calls this once per grantee with the full array, so g
            ' grantees and n entries cost g times n iterations.
            For Each pI In oPIS
                perms = pI.PermissionType
                ' Case-insensitive under Option Compare Text, so grantee names differing only in
                ' letter case are treated as the same grantee here.
                If pI.Grantee = szGrantee Then
                    ' A flag that is not tested in this chain prints no row even when it is set;
                    ' each name passed must also have a DbPermission_ entry in the OutputLayout
                    ' text.
                    If perms.Alter Then
                        AddPermission("Alter", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyApplicationRole Then
                        AddPermission("AlterAnyApplicationRole", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyAssembly Then
                        AddPermission("AlterAnyAssembly", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyAsymmetricKey Then
                        AddPermission("AlterAnyAsymmetricKey", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyCertificate Then
                        AddPermission("AlterAnyCertificate", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyContract Then
                        AddPermission("AlterAnyContract", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyDatabaseDdlTrigger Then
                        AddPermission("AlterAnyDatabaseDdlTrigger", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyDatabaseEventNotification Then
                        AddPermission("AlterAnyDatabaseEventNotification", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyDataspace Then
                        AddPermission("AlterAnyDataspace", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyFulltextCatalog Then
                        AddPermission("AlterAnyFulltextCatalog", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyMessageType Then
                        AddPermission("AlterAnyMessageType", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyRemoteServiceBinding Then
                        AddPermission("AlterAnyRemoteServiceBinding", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyRole Then
                        AddPermission("AlterAnyRole", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyRoute Then
                        AddPermission("AlterAnyRoute", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnySchema Then
                        AddPermission("AlterAnySchema", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyService Then
                        AddPermission("AlterAnyService", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnySymmetricKey Then
                        AddPermission("AlterAnySymmetricKey", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.AlterAnyUser Then
                        AddPermission("AlterAnyUser", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Authenticate Then
                        AddPermission("Authenticate", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.BackupDatabase Then
                        AddPermission("BackupDatabase", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.BackupLog Then
                        AddPermission("BackupLog", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Checkpoint Then
                        AddPermission("Checkpoint", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Connect Then
                        AddPermission("Connect", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.ConnectReplication Then
                        AddPermission("ConnectReplication", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Control Then
                        AddPermission("Control", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateAggregate Then
                        AddPermission("CreateAggregate", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateAssembly Then
                        AddPermission("CreateAssembly", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateAsymmetricKey Then
                        AddPermission("CreateAsymmetricKey", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateCertificate Then
                        AddPermission("CreateCertificate", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateContract Then
                        AddPermission("CreateContract", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateDatabase Then
                        AddPermission("CreateDatabase", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateDatabaseDdlEventNotification Then
                        AddPermission("CreateDatabaseDdlEventNotification", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateDefault Then
                        AddPermission("CreateDefault", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateFulltextCatalog Then
                        AddPermission("CreateFulltextCatalog", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateFunction Then
                        AddPermission("CreateFunction", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateMessageType Then
                        AddPermission("CreateMessageType", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateProcedure Then
                        AddPermission("CreateProcedure", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateQueue Then
                        AddPermission("CreateQueue", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateRemoteServiceBinding Then
                        AddPermission("CreateRemoteServiceBinding", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateRole Then
                        AddPermission("CreateRole", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateRoute Then
                        AddPermission("CreateRoute", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateRule Then
                        AddPermission("CreateRule", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateSchema Then
                        AddPermission("CreateSchema", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateService Then
                        AddPermission("CreateService", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateSymmetricKey Then
                        AddPermission("CreateSymmetricKey", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateSynonym Then
                        AddPermission("CreateSynonym", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateTable Then
                        AddPermission("CreateTable", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateType Then
                        AddPermission("CreateType", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateView Then
                        AddPermission("CreateView", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.CreateXmlSchemaCollection Then
                        AddPermission("CreateXmlSchemaCollection", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Delete Then
                        AddPermission("Delete", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Execute Then
                        AddPermission("Execute", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Insert Then
                        AddPermission("Insert", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.References Then
                        AddPermission("References", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Select Then
                        AddPermission("Select", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Showplan Then
                        AddPermission("Showplan", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.SubscribeQueryNotifications Then
                        AddPermission("SubscribeQueryNotifications", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.TakeOwnership Then
                        AddPermission("TakeOwnership", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.Update Then
                        AddPermission("Update", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.ViewDatabaseState Then
                        AddPermission("ViewDatabaseState", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                    If perms.ViewDefinition Then
                        AddPermission("ViewDefinition", oGrid, szGrantee, pI, szDeny, szGrant, szGrantWith)
                    End If
                End If
            Next

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try

    End Sub
    ''' <summary>
    ''' Prints the Explicit Permissions section as one heading paragraph and one grid per distinct
    ''' grantee, with grantees in ascending name order.
    ''' </summary>
    Private Sub OutputDatabasePermissions(ByVal oPIS() As DatabasePermissionInfo)

        Const PROCEDURE_NAME As String = "OutputPermissions"

        Dim sMessage As String = ""

        Dim l_lRowIndex As Integer
        Dim oFont As clsFont
        Dim pI As DatabasePermissionInfo

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim oGrid As clsGrid = New clsGrid
            Dim oSortedList As SortedList = New SortedList

            OutputHeading(0, getControlMessageText("OutputLayout", "ExplicitPermissions"))

            ' An empty array prints the None marker under the section heading and no grantee
            ' blocks.
            If oPIS.Length = 0 Then
                OutputNone()
                Exit Sub
            End If

            ' Sort the permissions (which are indexed from 0 to n) by
            ' adding them to a SortedList. 
            '
            For Each pI In oPIS
                ' Do we already have an entry for this grantee?
                '
                Try
                    ' If we already have an entry then ignore
                    '
                    If oSortedList.Contains(pI.Grantee) Then
                    Else
                        ' Only the first entry seen for each grantee is stored, and it supplies
                        ' just the grantee's name and GranteeType; OutputPermissions later rereads
                        ' every entry for that grantee. The inner Try swallows any failure from
                        ' Add, so one entry cannot stop the rest from being grouped.
                        oSortedList.Add(pI.Grantee, pI)
                    End If

                Catch ex As Exception

                End Try


            Next
            ' Output the contents of the sorted list in grantee order
            '
            For l_lRowIndex = 0 To oSortedList.Count - 1
                ' Example: entries for dbo, guest and dbo again give the keys dbo and guest,
                ' printed as two blocks with dbo first.
                pI = oSortedList.GetByIndex(l_lRowIndex)
                ' The grantee heading uses the text font's name, colour and italic setting at a
                ' fixed size of 9 with the fourth flag True, unlike the grid body font set below.
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont( _
                oFont.Name, _
                9, _
                oFont.Foreground, _
                True, _
                oFont.Italic, _
                False)
                ' The heading shows the grantee and its type, for example guest [User].
                DrawPara(pI.Grantee & " [" & pI.GranteeType.ToString & "]")
                With oGrid
                    ' The same clsGrid object is initialised again for each grantee and given the
                    ' schema permission format and heading before any rows are added.
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorder

                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                    SetFont( _
                    oFont.Name, _
                    oFont.Size, _
                    oFont.Foreground, _
                    False, _
                    oFont.Italic, _
                    False)

                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "SchemaExplicitPermissionsColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "SchemaExplicitPermissionsColumnHeading"))
                    .OutputHeader(vsAlignLeft)

                    ' Rows come from every array entry for this grantee, not just the one kept in
                    ' the sorted list.
                    OutputPermissions(oGrid, pI.Grantee, oPIS)

                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
                ' A blank paragraph separates consecutive grantee blocks.
                DrawPara("")
            Next

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try

    End Sub

    ''' <summary>
    ''' Prints the Options section by merging two passes into one name-sorted list: a fixed list of
    ''' names from DatabaseOptions.Properties, then user-selected names from the database's own
    ''' Properties. Because the options pass runs first, a name found in both collections shows the
    ''' DatabaseOptions value.
    ''' </summary>
    Friend Sub OutputDatabaseOptions(ByVal oDatabase As Database)

        Const PROCEDURE_NAME As String = "OutputDatabaseOptions"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim l_lRowIndex As Integer
            Dim oFont As clsFont
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oProperty As [Property]
            Dim oSortedList As SortedList = New SortedList
            Dim sValue As String
            ' Do not process if user has selected Cancel
            '
            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "Options"))

            ' The same Database options entry that drives the General section decides the extra
            ' names added in the second pass.
            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)

                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)

                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "PropertyValueColumnFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "PropertyValueColumnHeading"))
                .OutputHeader(vsAlignLeft)

                ' Sort the properties
                ' 
                ' Data Storage and Performance Options from the Relational Databases category
                ' Compatibility Options from Database Engine category
                ' Date Correlation Optimization from Maintenance category
                For Each oProperty In oDatabase.DatabaseOptions.Properties
                    Select Case oProperty.Name
                        ' Names in this list print for every database regardless of the user's
                        ' options, and a name SMO does not report is skipped.
                        Case "AnsiNullDefault", _
                            "AnsiNullsEnabled", _
                            "AnsiPaddingEnabled", _
                            "AnsiWarningsEnabled", _
                            "ArithmeticAbortEnabled", _
                            "AutoClose", _
                            "AutoCreateStatistics", _
                            "AutoCreateStatisticsEnabled", _
                            "AutoShrink", _
                            "AutoUpdateStatistics", _
                            "AutoUpdateStatisticsAsync", _
                            "AutoUpdateStatisticsEnabled", _
                            "CloseCursorsOnCommitEnabled", _
                            "CompatibilityLevel", _
                            "ConcatenateNullYieldsNull", _
                            "DatabaseOwnershipChaining", _
                            "DateCorrelationOptimization", _
                            "NumericRoundAbortEnabled", _
                            "PageVerify", _
                            "QuotedIdentifiersEnabled", _
                            "ReadOnly", _
                            "RecoveryModel", _
                            "RecursiveTriggersEnabled", _
                            "Trustworthy"
                            oSortedList.Add(oProperty.Name, oProperty)
                    End Select
                Next
                ' Both loops add to the same SortedList, and SortedList.Add throws on a duplicate
                ' key, so a name already listed among the options above is not added again.
                For Each oProperty In oDatabase.Properties
                    ' VB's And evaluates both sides, so isPropertyToOutput is still called for
                    ' names already in the list; only the ContainsKey result keeps them out.
                    If oOptions.isPropertyToOutput(oProperty.Name) And Not oSortedList.ContainsKey(oProperty.Name) Then
                        oSortedList.Add(oProperty.Name, oProperty)
                    End If
                Next
                ' Output in sorted order
                '
                For l_lRowIndex = 0 To oSortedList.Count - 1
                    ' Which object is it?
                    '
                    oProperty = oSortedList.GetByIndex(l_lRowIndex)
                    ' Get values for columns
                    '
                    If oProperty.Value Is Nothing Then
                        sValue = ""
                    Else
                        sValue = oProperty.Value.ToString
                    End If
                    ' Output grid row
                    '
                    .AddColumns( _
                    toReadable(oProperty.Name), _
                    oProperty.Value)

                Next

                ' Rows from both passes print in one ascending name order, for example AutoClose,
                ' then CompatibilityLevel, then RecoveryModel, whichever pass added them.
                .OutputBody(enFONTS.FONT_TEXT, -1)
            End With
            ' Tidyup
            '
            Exit Sub

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try

    End Sub
    '
    Private Sub OutputFileGroups(ByVal oDatabase As Database)
        ' Prints one row per filegroup with its name, number of files, ReadOnly flag and IsDefault
        ' flag, in the order the FileGroups collection enumerates them, with no sorting.
        Const PROCEDURE_NAME As String = "OutputFileGroups"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim oFont As clsFont
            Dim oGrid2 As clsGrid = New clsGrid
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oFileGroup As FileGroup
            Dim oSortedList As SortedList = New SortedList


            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "FileGroups"))
            ' Get the options for this object type
            '
            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)
                ' The four values passed to AddColumns below must line up with the
                ' FileGroupsFormat and FileGroupsHeading columns.
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "FileGroupsFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "FileGroupsHeading"))
                .OutputHeader(vsAlignLeft)

                For Each oFileGroup In oDatabase.FileGroups
                    .AddColumns( _
                    oFileGroup.Name, _
                    oFileGroup.Files.Count, _
                    oFileGroup.ReadOnly, _
                    oFileGroup.IsDefault)
                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

                ' A blank paragraph after the table separates it from the following Options
                ' heading.
                DrawPara("")

            End With

            DoEvents()

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try
    End Sub
    ''' <summary>
    ''' Prints every database file in one table, with data files first, taken filegroup by
    ''' filegroup, and then the log files. Log files belong to no filegroup, so their FileGroup cell
    ''' is left empty.
    ''' </summary>
    Friend Sub OutputFiles(ByVal oDatabase As Database)
        Const PROCEDURE_NAME As String = "OutputFiles"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim oFont As clsFont
            Dim oGrid2 As clsGrid = New clsGrid
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oDataFiles As DataFile
            Dim oFileGroup As FileGroup
            Dim oLogFile As LogFile
            Dim oSortedList As SortedList = New SortedList


            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "Files"))
            ' Get the options for this object type
            '
            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)
                ' Columns are file name, kind (Data or Log), filegroup, size and growth, matching
                ' DatabaseFilesFormat and DatabaseFilesHeading.
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "DatabaseFilesFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "DatabaseFilesHeading"))
                .OutputHeader(vsAlignLeft)

                For Each oFileGroup In oDatabase.FileGroups
                    For Each oDataFiles In oFileGroup.Files
                        ' The growth cell joins the amount and the GrowthType name, for example
                        ' Growth 10 with Percent prints 10,Percent and Growth 1024 with KB prints
                        ' 1024,KB.
                        .AddColumns( _
                        oDataFiles.Name, _
                        "Data", _
                        oFileGroup.Name, _
                        oDataFiles.Size, _
                        oDataFiles.Growth & "," & oDataFiles.GrowthType.ToString)
                    Next
                Next
                ' Log rows reuse the data-row layout with the literal kind Log and an empty
                ' filegroup cell, so the column count stays the same.
                For Each oLogFile In oDatabase.LogFiles
                    .AddColumns( _
                    oLogFile.Name, _
                    "Log", _
                    "", _
                    oLogFile.Size, _
                    oLogFile.Growth & "," & oLogFile.GrowthType.ToString)
                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

                DrawPara("")

            End With

            DoEvents()

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try
    End Sub
    ''' <summary>
    ''' Uses the same Files heading, layout strings and log-row format as OutputFiles, restricted to
    ''' the database's log files.
    ''' </summary>
    Private Sub OutputLogFiles(ByVal oDatabase As Database)
        Const PROCEDURE_NAME As String = "OutputLogFiles"

        Dim sMessage As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim oFont As clsFont
            Dim oGrid2 As clsGrid = New clsGrid
            Dim oGrid As clsGrid = New clsGrid
            Dim oOptions As stObjectOption
            Dim oLogFile As LogFile
            Dim oSortedList As SortedList = New SortedList


            If g_OperationCancelled Then Exit Sub
            ' Output column heading
            '
            OutputHeading(0, getControlMessageText("OutputLayout", "Files"))
            ' Get the options for this object type
            '
            oOptions = g_objOptions.ObjectOptions.Item(TypeName(oDatabase))

            With oGrid
                .Initialise(g_vsPrinter)
                .ColumnSeparator = vbTab
                .RowSeparator = vbCr
                .TableBorder = TableBorder
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont( _
                oFont.Name, _
                oFont.Size, _
                oFont.Foreground, _
                False, _
                oFont.Italic, _
                False)
                .SetFormatUsingString(True, getControlMessageText("OutputLayout", "DatabaseFilesFormat"))
                .SetHeaderUsingString(getControlMessageText("OutputLayout", "DatabaseFilesHeading"))
                .OutputHeader(vsAlignLeft)

                ' Each log file gives one row in collection order, with its growth cell built in
                ' the same amount,GrowthType form.
                For Each oLogFile In oDatabase.LogFiles
                    .AddColumns( _
                    oLogFile.Name, _
                    "Log", _
                    "", _
                    oLogFile.Size, _
                    oLogFile.Growth & "," & oLogFile.GrowthType.ToString)
                Next

                .OutputBody(enFONTS.FONT_TEXT, -1)

                DrawPara("")

            End With

            DoEvents()

        Catch ex As Exception

            ShowError(ex, sMessage)

        End Try
    End Sub

    ''' <summary>
    ''' Returns m_ProductCode when every check passes and 0 otherwise. In order it resets
    ''' m_ProductCode, runs Chabi so the event handlers refresh the module fields, rejects a user
    ''' name equal to any decrypted getChor entry, and then requires the version part of the
    ''' registration code to match the running application's major and minor version.
    ''' </summary>
    Private Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer

        ' The reset comes first so a product code from an earlier call is not returned when no
        ' RegisteredProductCode event arrives this time.
        m_ProductCode = 0

        ' Must run before the checks below, which read m_RegisteredCode and m_ProductCode as the
        ' clsChabiWala event handlers set them during this call.
        Chabi(UserName, RegistrationCode)

        Dim iIndex1, iIndex2 As Integer
        Dim aryKey() As Byte = chorkey
        Dim aryChor() As String = getChor()
        Dim aryLocalName() As Char = UserName.ToCharArray
        Dim aryParsedName() As Char
        Dim aryVersion() As String
        Dim bMatched As Boolean
        Dim sVersion As String
        Dim sMajorVersion As String
        Dim sMinorVersion As String


        bMatched = False

        ' bMatched is set True at the start of each entry and cleared on a length or character
        ' mismatch, so it ends True only when some decrypted entry equals UserName exactly.
        For iIndex1 = 0 To aryChor.Length - 1
            bMatched = True
            ' An exception from Decrypt is not caught in this function; it reaches
            ' OutputDatabase's handler, which reports it and prints nothing for that database.
            aryParsedName = clsEandD.Decrypt(aryChor(iIndex1), aryKey, saltValue, initVector).ToCharArray
            ' Comparing lengths first keeps the character loop inside both arrays, since it
            ' indexes aryLocalName with positions taken from the parsed name.
            If aryParsedName.Length = UserName.Length Then
                For iIndex2 = 0 To aryParsedName.Length - 1
                    If aryLocalName(iIndex2) <> aryParsedName(iIndex2) Then
                        bMatched = False
                        Exit For
                    End If
                Next
            Else
                bMatched = False
            End If
            If bMatched Then
                Exit For
            End If
        Next

        ' A user name equal to any decrypted entry yields 0 whatever the registration code
        ' contains.
        If bMatched Then
            Return 0
        End If

        If m_RegisteredCode Is Nothing Then
            Return 0
        End If

        ' Need to now check that the version registered matches the version code
        '
        aryVersion = m_RegisteredCode.Split("-")

        ' The registration code must split on dashes into exactly five parts; the third part
        ' carries the version, and any other count returns 0.
        If aryVersion.Length <> 5 Then
            Return 0
        End If

        sVersion = aryVersion(2)

        If sVersion.Length <> 4 Then
            Return 0
        End If

        ' Example: a version part of 010A gives major 01 = 1 and minor 0A = 10 in hexadecimal,
        ' accepted only when the application version is 1.10.
        sMajorVersion = sVersion.Substring(0, 2)
        sMinorVersion = sVersion.Substring(2)

        ' Code has 4 characters - 2 for major version and 2 for minor version
        '
        If Integer.Parse(sMajorVersion, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then
            ' Integer.Parse throws FormatException on a non-hex character such as G; nothing here
            ' catches it, so OutputDatabase's handler reports it and that database is not printed.
            Return 0
        End If

        If Integer.Parse(sMinorVersion, Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then
            Return 0
        End If

        ' Reached only when every check passes; OutputDatabase then treats just three values of
        ' this result as registered.
        Return m_ProductCode
    End Function

    ''' <summary>
    ''' Puts a fresh clsChabiWala in the WithEvents field so its events reach the handlers below,
    ''' calls ChabiWala with the user name and code, then drops the reference, which detaches the
    ''' handlers. getChabi reads the fields straight afterwards, so it relies on the events being
    ''' raised during the ChabiWala call.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)

        Dim oSerializeLicense As clsLicenseKey = New clsLicenseKey

        oChabiWala = New clsChabiWala

        oChabiWala.ChabiWala(UserName, RegistrationCode)

        ' Clearing the WithEvents field removes the handler bindings until the next Chabi call.
        oChabiWala = Nothing

    End Sub
    '
    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        ' Kept for getChabi, which splits it on dashes to check the version part.
        m_RegisteredCode = Key
    End Sub
    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        ' The Short value is converted to String on assignment.
        m_RegisteredVersion = Version
    End Sub
    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        ' Stores the user name reported by the RegisteredUser event in m_RegisteredUser.
        m_RegisteredUser = User
    End Sub
    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        ' getChabi returns this value when its checks pass; it was reset to 0 before Chabi ran.
        m_ProductCode = ProductCode
    End Sub

End Module
End Namespace
