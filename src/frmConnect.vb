#Region " Imports "
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Smo.RegisteredServers
Imports System.Data.SqlClient
Imports Microsoft.SqlServer
#End Region
''' <summary>
''' Connection dialog: lists servers by type, takes sign-in details, timeout and working database,
''' and opens the SMO and SQL-DMO connections.
''' </summary>
Friend Class frmConnect

#Region " Mapped Windows API "
    ' Define API declarations for application
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

#End Region

#Region " Form Constants "

    Private Const COMPONENT_NAME As String = "frmConnect"

#End Region

#Region " Form Private variables"
    ' This event is fired when initialisation of the form has finished.
    Public Event CloseSplash()
    Private m_ServerConnection As ServerConnection
#End Region

#Region " Form Methods "

    ''' <summary>
    ''' The connection may be Nothing; one is then created on the first Connect click and reused on
    ''' later attempts.
    ''' </summary>
    Public Sub New(ByVal connection As ServerConnection)
      MyBase.New()
      InitializeComponent()

      'save connection to member variable
      m_ServerConnection = connection

    End Sub


    ''' <summary>
    ''' Activated fires each time the form regains focus, so the cursor returns to the password box
    ''' every time.
    ''' </summary>
    Private Sub frmConnect_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        'set the focus on password so user can just press enter
        txtPassword.Focus()
    End Sub

    ''' <summary>
    ''' Runs on every close, including Cancel, so values already copied into the options by the
    ''' change handlers are kept.
    ''' </summary>
    Private Sub frmConnect_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'store the current position and size of the form
        g_objOptions.SaveOptions()

        ' Cleared so that a later opening of the dialog ignores timeout changes until it is shown.
        g_frmConnectLoaded = False
    End Sub

    Private Sub frmConnect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = FormatMyMessage(g_objMessages.getMessageForControl(Me.Name, "FormCaption"), My.Application.Info.ProductName)
        Me.lblProductVersion.Text = g_objMessages.getMessage("Version") & " " & My.Application.Info.Version.ToString
    End Sub
#End Region

#Region "  Call After Form is Instantiated "
    Friend Function Initialise() As Boolean
        ' --------------------------
        ' Declaration of Variables
        ' --------------------------
        Dim objException As Exception
        Dim strMessage As String
        Dim bReturnValue As Boolean
        Dim CurrentMouse As System.Windows.Forms.Cursor
        ' --------------------------
        ' Initialisation of Variables
        ' --------------------------
        strMessage = ""
        bReturnValue = True
        CurrentMouse = Nothing
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise", "")

            g_objMessages.LoadFormControls(Me.Name, Me, False)

            CurrentMouse = Me.Cursor

            ' Display the containers
            Me.cboServerTypes.Items.Add(g_objMessages.getMessageForControl(Me.Name, "ServerTypeLocal"))
            Me.cboServerTypes.Items.Add(g_objMessages.getMessageForControl(Me.Name, "ServerTypeNetwork"))
            Me.cboServerTypes.Items.Add(g_objMessages.getMessageForControl(Me.Name, "ServerTypeRegistered"))
            'Is there a record is Server Types
            'If so, select that option
            If g_objOptions.Connection.ServerTypes >= 0 _
                    AndAlso g_objOptions.Connection.ServerTypes <= 2 _
                    AndAlso Me.cboServerTypes.Items.Count = 3 Then
                ' Setting the index raises cboServerTypes_SelectedIndexChanged, which fills the
                ' server list; values outside 0 to 2 leave the type unselected and the list empty.
                Me.cboServerTypes.SelectedIndex = g_objOptions.Connection.ServerTypes
            ElseIf g_objOptions.Connection.ServerTypes = 2 AndAlso Me.cboServerTypes.Items.Count <= 2 Then
                Me.cboServerTypes.SelectedIndex = 2
            End If

            'Display Authentication method
            With Me.cboAuthentication
                .Items.Add(g_objMessages.getMessageForControl(Me.Name, "M_WindowsAuthentication"))
                .Items.Add(g_objMessages.getMessageForControl(Me.Name, "M_SQLServerAuthentication"))
                ' A saved value that matches neither item gives -1, leaving no method selected.
                .SelectedIndex = .FindStringExact(g_objOptions.Connection.Authentication)
            End With

            Me.txtUsername.Text = g_objOptions.Connection.UserName
            'Never display password
            Me.txtPassword.Text = ""
            Me.txtConnectionTimeout.Text = CStr(g_objOptions.Connection.Timeout)
            g_objTrace.LogTrace("Show Working Database on the Form:" & g_objOptions.Connection.WorkingDatabase.Trim)
            Me.txtWorkingDatabase.Text = g_objOptions.Connection.WorkingDatabase.Trim


        Catch objException
            ShowError(objException, strMessage)
            bReturnValue = False
        Finally
            CurrentMouse = Me.Cursor
            ' Raised in Finally so the splash closes whether or not initialisation succeeds.
            RaiseEvent CloseSplash()
        End Try
        Return bReturnValue
    End Function
#End Region

#Region " Form Control Events "
    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        ' --------------------------
        ' Declaration of Variables
        ' --------------------------
        Dim strMessage As String
        Dim bReturnValue As Boolean
        Dim CurrentMouse As System.Windows.Forms.Cursor
        ' --------------------------
        ' Initialisation of Variables
        ' --------------------------
        strMessage = ""
        bReturnValue = True
        CurrentMouse = Nothing

        g_objTrace.SetContext(COMPONENT_NAME, "cmdConnect_Click", "")

        If Me.cboServerNames.Text.Trim = "" Then
            MsgBox(g_objMessages.getMessageForControl(Me.Name, "SelectServer"), MsgBoxStyle.Information)
            Me.cboServerNames.Focus()
            ' Don't close the dialog; reuse it for next trial
            Me.cmdConnect.DialogResult = DialogResult.Retry
            ' With no connection passed in or built earlier, the application is marked as not
            ' connected.
            If m_ServerConnection Is Nothing Then
                g_objOptions.Connection.State = enApplicationStates.STATE_DISCONNECTED
            End If
        Else
            Try


                CurrentMouse = Me.Cursor
                Me.Cursor = Cursors.WaitCursor
                ' State is set to connected before the attempt; only the two Catch blocks set it
                ' back, so the check after the Try sees connected only when Connect returned.
                g_objOptions.Connection.State = enApplicationStates.STATE_CONNECTED
                'Save in options; though this is done before testing the connection works
                g_objTrace.LogTrace("Remember Working Database in options: " & txtWorkingDatabase.Text.Trim)
                ' The working database is stored even if the connection attempt that follows
                ' fails.
                g_objOptions.Connection.WorkingDatabase = txtWorkingDatabase.Text.Trim

                ' Initialize server connection if needed
                If m_ServerConnection Is Nothing Then
                    m_ServerConnection = New ServerConnection()
                End If

                With m_ServerConnection
                    .ServerInstance = cboServerNames.Text
                    'SQL Server 6.5 : LoginTimeout : Microsoft says, "this property can cause problems and is phasing it out". 
                    'Instead use the SqlConnection.Connect_Timeout (SMO) property or ConnectionString Connection_Timeout setting: Connect Timeout which can be negotiated between client / server. Any value less than the server's setting will come into play.
                    .ConnectTimeout = Convert.ToInt32(txtConnectionTimeout.Value)
                    g_objOptions.Connection.Authentication = cboAuthentication.Text
                    ' The branch depends on the displayed text being exactly "Windows
                    ' Authentication"; any other item text takes the SQL Server sign-in branch.
                    If cboAuthentication.Text = "Windows Authentication" Then
                        .LoginSecure = True
                    Else
                        .LoginSecure = False
                        .Login = txtUsername.Text
                        .Password = txtPassword.Text
                    End If
                    'Connect
                    .Connect()
                End With
                'This exception class represents failures that occur while attempting to connect to the SQL server
            Catch oSE As ConnectionFailureException
                Dim dlgBox As New Microsoft.SqlServer.MessageBox.ExceptionMessageBox(oSE)
                dlgBox.Show(Me)
                g_objOptions.Connection.State = enApplicationStates.STATE_DISCONNECTED
            Catch oSMO As SmoException ' you stay in connection screen
                Dim dlgBox As New Microsoft.SqlServer.MessageBox.ExceptionMessageBox(oSMO)
                dlgBox.Show(Me)
                g_objOptions.Connection.State = enApplicationStates.STATE_DISCONNECTED
            Finally
                Me.Cursor = CurrentMouse
            End Try
        End If

        ' After SMO connects, a second connection is opened through SQL-DMO with the same server,
        ' timeout and credentials, so both objects are ready once the dialog closes.
        If g_objOptions.Connection.State = enApplicationStates.STATE_CONNECTED Then
            'SQL Server 6.5 : LoginTimeout : Microsoft says, "this property can cause problems and is phasing it out". 
            'Instead use the SqlConnection.Connect_Timeout 
            'http://support.microsoft.com/kb/q200190/ 
            With g_objOptions
                .Connection.ServerName = Me.cboServerNames.Text
                .Connection.UserName = Me.txtUsername.Text
                .Connection.Timeout = CInt(Me.txtConnectionTimeout.Text)
            End With
            g_objSQLDMOServer.LoginTimeout = CInt(Me.txtConnectionTimeout.Text)
            g_objSQLDMOServer.ODBCPrefix = False
            Try
                If cboAuthentication.Text = "Windows Authentication" Then
                    g_objSQLDMOServer.LoginSecure = True
                    g_objSQLDMOServer.Connect(Me.cboServerNames.Text)
                Else
                    g_objSQLDMOServer.LoginSecure = False
                    g_objSQLDMOServer.Connect(Me.cboServerNames.Text, Me.txtUsername.Text, Me.txtPassword.Text)
                End If
            Catch oDMO As Exception ' a refused second connection leaves the application not connected
                Dim dlgBox As New Microsoft.SqlServer.MessageBox.ExceptionMessageBox(oDMO)
                dlgBox.Show(Me)
                g_objOptions.Connection.State = enApplicationStates.STATE_DISCONNECTED
            End Try
            ' Closing raises FormClosing, which saves the options gathered here.
            Me.Close()
        End If
    End Sub

    Private Sub cboAuthentication_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAuthentication.SelectedIndexChanged
        ' --------------------------
        ' Declaration of Variables
        ' --------------------------
        Dim objException As Exception
        Dim strMessage As String
        Dim bReturnValue As Boolean
        Dim CurrentMouse As System.Windows.Forms.Cursor
        ' --------------------------
        ' Initialisation of Variables
        ' --------------------------
        strMessage = ""
        bReturnValue = True
        CurrentMouse = Nothing
        Try

            g_objTrace.SetContext(COMPONENT_NAME, "cboAuthentication_SelectedIndexChanged", "")

            CurrentMouse = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            g_objOptions.Connection.Authentication = Me.cboAuthentication.Text

            ' Windows sign-in needs no user name or password, so those fields are disabled.
            If Me.cboAuthentication.Text = "Windows Authentication" Then
                Me.lblPassword.Enabled = False
                Me.lblUsername.Enabled = False
                Me.txtUsername.Enabled = False
                Me.txtPassword.Enabled = False
            Else
                Me.lblPassword.Enabled = True
                Me.lblUsername.Enabled = True
                Me.txtUsername.Enabled = True
                Me.txtPassword.Enabled = True
            End If
        Catch objException
            ShowError(objException, strMessage)
        Finally
            Me.Cursor = CurrentMouse
        End Try
    End Sub

    Private Sub cboServerNames_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServerNames.SelectedIndexChanged
        ' Keeps the options in step with the list, since the selection also changes from code when
        ' the list is refilled.
        g_objOptions.Connection.ServerName = Me.cboServerNames.Text
    End Sub

    Private Sub txtUsername_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUsername.TextChanged
        g_objOptions.Connection.UserName = Me.txtUsername.Text
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub txtConnectionTimeout_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConnectionTimeout.ValueChanged
        ' The flag is set only in Shown, so the value loaded during Initialise is not written
        ' straight back to the options.
        If g_frmConnectLoaded Then
            g_objOptions.Connection.Timeout = CInt(Me.txtConnectionTimeout.Text)
        End If
    End Sub

    Private Sub frmConnect_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Set here rather than in Load so that changes made while the form is being filled are
        ' ignored by txtConnectionTimeout_ValueChanged.
        g_frmConnectLoaded = True
    End Sub

    Private Sub txtWorkingDatabase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWorkingDatabase.TextChanged
        Dim strMessage As String = ""

        g_objTrace.SetContext(COMPONENT_NAME, "txtWorkingDatabase_TextChanged", "")
        g_objOptions.Connection.WorkingDatabase = Me.txtWorkingDatabase.Text.Trim
        g_objTrace.LogTrace("Working Database: " & Me.txtWorkingDatabase.Text.Trim)
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The help file is expected beside the executable, named after the assembly.
        Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".chm", HelpNavigator.Topic, "Connect_to_Server.htm")
    End Sub
    Private Sub cboServerTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServerTypes.SelectedIndexChanged
        ' --------------------------
        ' Declaration of Variables
        ' --------------------------
        Dim objException As Exception
        Dim strMessage As String
        Dim bReturnValue As Boolean
        Dim currentMouse As System.Windows.Forms.Cursor
        ' --------------------------
        ' Initialisation of Variables
        ' --------------------------
        strMessage = ""
        bReturnValue = True
        currentMouse = Nothing
        Try

            g_objTrace.SetContext(COMPONENT_NAME, "cboServerTypes_SelectedIndexChanged", "")

            Me.cboServerNames.Items.Clear()
            ' Lets the emptied list repaint before the enumeration, which can take a while; other
            ' queued events also run here.
            DoEvents()
            currentMouse = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Select Case Me.cboServerTypes.SelectedIndex
                Case 0, 1
                    Dim dt As System.Data.DataTable

                    'Enumerate local (0) or network (1) servers 
                    dt = SmoApplication.EnumAvailableSqlServers(Me.cboServerTypes.SelectedIndex = 0) '0=local
                    If dt.Rows.Count > 0 Then
                        For Each oDR As DataRow In dt.Rows
                            ' An instance can appear more than once in the enumeration, so
                            ' duplicates are skipped.
                            If Not Me.cboServerNames.Items.Contains(oDR("Name")) Then
                                Me.cboServerNames.Items.Add(oDR("Name"))
                            End If
                        Next
                    End If
                    g_objOptions.Connection.ServerTypes = Me.cboServerTypes.SelectedIndex
                    If Me.cboServerNames.Items.Count = 0 Then
                        MsgBox(g_objMessages.getMessageForControl(Me.Name, "NoServers"), MsgBoxStyle.Information)
                    End If
                Case 2
                    'Enumerate registered servers
                    Dim registeredServers() As Microsoft.SqlServer.Management.Smo.RegisteredServers.RegisteredServer
                    registeredServers = SmoApplication.SqlServerRegistrations.EnumRegisteredServers()

                    ' Display server list if there are registered servers
                    Dim server As Microsoft.SqlServer.Management.Smo.RegisteredServers.RegisteredServer
                    For Each server In registeredServers
                        ' Convert to "real" machine name and display it.
                        Dim MachineName As String = System.Environment.MachineName
                        ' Maps a registered name that refers to this machine onto the real machine
                        ' name, so ".\SQLEXPRESS" on a machine called PC01 is listed as
                        ' "PC01\SQLEXPRESS" and can match the saved name or
                        ' Environment.MachineName below. Only a leading "." standing for the machine
                        ' is replaced; the dots of a host name or IP address stay.
                        Dim RegisteredServerName As String = System.Text.RegularExpressions.Regex.Replace(server.Name, "^\.(?=\\|$)", MachineName).Replace("(local)", MachineName).Replace("localhost", MachineName)
                        ' Two registrations can map to the same name after the replacement, so
                        ' each name is added only once.
                        If Not Me.cboServerNames.Items.Contains(RegisteredServerName) Then
                            Me.cboServerNames.Items.Add(RegisteredServerName)
                        End If
                    Next
                    g_objOptions.Connection.ServerTypes = Me.cboServerTypes.SelectedIndex
                    If Me.cboServerNames.Items.Count = 0 Then
                        MsgBox(g_objMessages.getMessageForControl(Me.Name, "NoRegisteredServersFound"), MsgBoxStyle.Information)
                    End If
            End Select

            'Is there a record is Server Name, select that option
            If g_objOptions.Connection.ServerName = "" Then
                ' With no saved name, the local machine is preferred; FindStringExact gives -1
                ' when it is not listed.
                Me.cboServerNames.SelectedIndex = Me.cboServerNames.FindStringExact(Environment.MachineName) 'Servername is local machine name
            Else
                Me.cboServerNames.SelectedIndex = Me.cboServerNames.FindStringExact(g_objOptions.Connection.ServerName)
            End If
            'If not recorded last time, select the first in the list
            'Remember selected text does not change as user selects the combo so remember to handle this in cboSelectedIndexChange
            If Me.cboServerNames.SelectedIndex < 0 AndAlso Me.cboServerNames.Items.Count >= 1 Then Me.cboServerNames.SelectedIndex = 0

        Catch objException
            ShowError(objException, strMessage)
        Finally
            Me.Cursor = currentMouse
        End Try

    End Sub

#End Region

 End Class
