' Handles the main window's menu commands and its lifecycle events. Commands pass printing and
' preview to OutputObjects, open dialogs modally, or rebuild the server object while keeping the
' tree's ticks. Load creates the trace, message and options objects, reads the language texts and
' options XML from the config folder beside the executable, restores the window geometry and
' localises the menu and toolbar captions. Shown then builds the splash and options forms, sets
' m_Shown, connects and checks registration. Only once m_Shown is true do the Move, Resize and
' SizeChanged handlers copy the window bounds into the shared options, which FormClosing saves
' before disconnecting and releasing the global objects.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Environment
Imports System.Xml
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Commands"

    ''' <summary>
    ''' Show options dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub doOptions()
        ' strMessages stays empty and is only passed to ShowError as extra context, so any
        ' exception raised while the dialog runs is reported here rather than passed to the
        ' caller.
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doOptions", "")

            ' column does not appear to be working properly so ensure it's reset to 0 by intialising the array here
            '   the array is not initialised by the options frame but if it is re-instanced that routines gets
            '   the first size elements i.e. the right number
            ReDim g_ColumnStart(1)

            ' m_frmOptions is created in frmMain_Shown, so this command depends on Shown having
            ' run; ShowDialog blocks until the user closes the dialog.
            m_frmOptions.ShowDialog()

        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub


    ''' <summary>
    ''' Print the contents
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub doPreview()
        ' There is no Try block here, so exceptions from OutputObjects are not caught in this
        ' routine, unlike the clipboard variant.
        OutputObjects(enOutputType.PREVIEW, False)
    End Sub

    ''' <summary>
    ''' Print the contents
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub doPreviewUsingClipboard()
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doPreviewUsingClipboard", "")

            ' Same PREVIEW output type as doPreview; only the second argument differs, True here
            ' and False there.
            OutputObjects(enOutputType.PREVIEW, True)

        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub

    ''' <summary>
    ''' Print the contents
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub doPrint()
        ' Follows the doPreview pattern with the Print output type, again with no trace context or
        ' local error handling.
        OutputObjects(enOutputType.Print, False)
    End Sub

    ''' <summary>
    ''' Refresh the method tree
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub doRefresh()
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doRefresh", "")

            ' When not connected the whole refresh is skipped, so the command does nothing instead
            ' of raising an error.
            If g_objOptions.Connection.State = enApplicationStates.STATE_CONNECTED Then

                Dim strTempFileName As String

                strTempFileName = IO.Path.GetTempFileName

                ' The tree's ticks are saved to a temp file, the Server is rebuilt over the same
                ' ServerConnection so no cached object metadata is reused, the tree is reloaded,
                ' and the ticks are put back before the temp file is deleted. Reloading before
                ' saving would lose the user's selection.
                SaveSelection(strTempFileName)

                g_objServer = Nothing
                g_objServer = New Server(m_ServerConnection)

                LoadObjectTree()
                RestoreSelection(strTempFileName)
                IO.File.Delete(strTempFileName)

            End If

        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub

    ''' <summary>
    ''' Show the registration dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub doRegister()
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doRegister", "")

            ' A new frmRegister is built on each call, so no state carries over between openings
            ' of the dialog.
            Dim objFrm As New frmRegister

            objFrm.ShowDialog()

        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub

#End Region


#Region "Form Event Procedures"

    '''-----------------------------------------------------------------
    ''' Project :            SQLServerPrint2005
    ''' Class:              frmMain
    ''' Procedure:          frmMain_FormClosing
    ''' 
    ''' Description:        Save options on close.
    '''     
    ''' Inputs:             
    '''     sender
    '''     e
    ''' Returns:            Nothing
    ''' 
    ''' Created:            28 February 2007
    ''' -----------------------------------------------------------------
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The final bounds are copied only if the form reached Shown; a form closed earlier keeps
        ' the geometry that was loaded from the options.
        If (Not g_objOptions Is Nothing) Then
            If (m_Shown) Then
                With g_objOptions
                    .MainWindow.Top = Me.Top
                    .MainWindow.Left = Me.Left
                    .MainWindow.Height = Me.Height
                    .MainWindow.Width = Me.Width
                End With
            End If
        End If

        ' The options form is closed and released before the options are written, and the writing
        ' happens before the disconnect and before the globals are set to Nothing.
        m_frmOptions.Close()
        m_frmOptions = Nothing

        g_objOptions.SaveOptions()

        ' Runs while g_objServer is still set; the shared objects are cleared only after the
        ' disconnect.
        doDisConnect()

        g_objOptions = Nothing
        g_objMessages = Nothing
        g_objServer = Nothing

    End Sub

    ''' <summary>
    ''' Setup all major objects and initialise this form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strMessageText As String = ""
        Dim instFontsCol As System.Drawing.Text.InstalledFontCollection
        Dim strFileName As String

        Try
            ' Keeping m_Shown false stops the Move and Resize handlers from writing geometry while
            ' Load applies the saved bounds below; otherwise setting Top would fire Move, which
            ' copies the designer Height and Width into the options before they are read back.
            m_Shown = False

            ' strMessageText is changed before each stage so that ShowError names the stage that
            ' failed.
            strMessageText = "Create trace object"
            g_objTrace = New clsTrace
            g_objTrace.SetContext(COMPONENT_NAME, "frmMain_Activated", "")

            Me.Text = My.Application.Info.Title & " v" & My.Application.Info.Version.ToString

            lblObjectCount.Text = ""
            lblNodeText.Text = ""
            lblObjectsFullPath.Text = ""

            strMessageText = "Load installed fonts"

            instFontsCol = New Drawing.Text.InstalledFontCollection
            cboFonts.Items.Clear()

            g_xmlOptions = New XmlDocument
            g_objOptions = New clsOptions
            g_objMessages = New clsMessages

            ' The thread's culture is captured before the message texts are processed.
            g_CurrentCultureInfo = Thread.CurrentThread.CurrentCulture

            ' set the language culture
            g_objMessages.Culture = "en"
            ' Every later getControlMessageText call needs these texts, so a failure here ends the
            ' application at once through End.
            If Not g_objMessages.ProcessMessages(Path.Combine(My.Application.Info.DirectoryPath, "config\LanguageTexts.xml")) Then
                End
                Exit Sub
            End If

            ' Replaces the plain title set above with the localised FormCaption, filled in with
            ' the product name and version.
            Me.Text = getControlMessageText(Me.Name, "FormCaption", My.Application.Info.ProductName, My.Application.Info.Version.ToString)

            ' Load options
            strFileName = ""
            strFileName = Path.Combine(My.Application.Info.DirectoryPath, "config\options.xml")

            g_objTrace.LogTrace("Check if options file '" & strFileName & "' exists ")
            ' Check for Options file existence
            If File.Exists(strFileName) = False Then
                MsgBox(getControlMessageText(Me.Name, "M_OptionsFileMissing", strFileName))
                Exit Sub
            ElseIf g_objOptions.LoadOptions(strFileName, True) = False Then
                MsgBox(getControlMessageText(Me.Name, "M_FailureToLoadOptions", strFileName))
                Exit Sub
            End If

            ' The trace setting from the options takes effect only from here, so earlier trace
            ' calls use clsTrace's own default.
            g_objTrace.SetTrace = g_objOptions.Trace

            'set up positioning of form
            Me.StartPosition = FormStartPosition.Manual
            ' StartPosition was set to Manual just before this, so these saved bounds are used
            ' instead of the system's default placement.
            Me.Top = g_objOptions.MainWindow.Top
            Me.Left = g_objOptions.MainWindow.Left
            Me.Height = g_objOptions.MainWindow.Height
            Me.Width = g_objOptions.MainWindow.Width

            ' The splitter position comes from the options, and the left panel minimum of 100 is
            ' applied after it.
            Me.splitContainer1.SplitterDistance = g_objOptions.MainWindow.VSplitter
            splitContainer1.Panel1MinSize = 100

            ' set state of application
            ' can be used to control various interface items
            g_objOptions.Connection.State = enApplicationStates.STATE_DISCONNECTED
            ' The application always starts disconnected; the connection is made later, in
            ' frmMain_Shown through doConnect.
            g_frmConnectLoaded = False

            ' The labels that were blanked earlier now get their localised texts; each lookup uses
            ' the form's Name together with the control name as its key.
            lblNodeText.Text = getControlMessageText(Me.Name, "lblNodeText")
            lblObjectCount.Text = getControlMessageText(Me.Name, "lblObjectCount")
            lblObjectsFullPath.Text = getControlMessageText(Me.Name, "lblObjectsFullPath")

            mnuAbout.Text = getControlMessageText(Me.Name, "mnuAbout")
            mnuApplicationHelp.Text = getControlMessageText(Me.Name, "mnuApplicationHelp")
            mnuCollapseAll.Text = getControlMessageText(Me.Name, "mnuCollapseAll")
            mnuCollapseBranch.Text = getControlMessageText(Me.Name, "mnuCollapseBranch")
            mnuConnect.Text = getControlMessageText(Me.Name, "mnuConnect")
            mnuDisconnect.Text = getControlMessageText(Me.Name, "mnuDisconnect")
            mnuExit.Text = getControlMessageText(Me.Name, "mnuExit")
            mnuExport.Text = getControlMessageText(Me.Name, "mnuExport")
            mnuFile.Text = getControlMessageText(Me.Name, "mnuFile")
            mnuHelp.Text = getControlMessageText(Me.Name, "mnuHelp")
            mnuOptions.Text = getControlMessageText(Me.Name, "mnuOptions")
            mnuPreview.Text = getControlMessageText(Me.Name, "mnuPreview")
            mnuPreviewClipboard.Text = getControlMessageText(Me.Name, "mnuPreviewClipboard")
            mnuPrint.Text = getControlMessageText(Me.Name, "mnuPrint")
            mnuRefresh.Text = getControlMessageText(Me.Name, "mnuRefresh")
            mnuRegister.Text = getControlMessageText(Me.Name, "mnuRegister")
            mnuTree.Text = getControlMessageText(Me.Name, "mnuTree")
            mnuUncheckAllNodes.Text = getControlMessageText(Me.Name, "mnuUncheckAllNodes")

            tsConnect.Text = getControlMessageText(Me.Name, "tsConnect")
            tsConnect.ToolTipText = getControlMessageText(Me.Name, "tsConnectTooltip")
            tsDisconnect.Text = getControlMessageText(Me.Name, "tsDisconnect")
            tsDisconnect.ToolTipText = getControlMessageText(Me.Name, "tsDisconnectTooltip")
            tsExport.Text = getControlMessageText(Me.Name, "tsExport")
            tsExport.ToolTipText = getControlMessageText(Me.Name, "tsExportTooltip")
            tsHelp.Text = getControlMessageText(Me.Name, "tsHelp")
            tsHelp.ToolTipText = getControlMessageText(Me.Name, "tsHelpTooltip")
            tsObjectRefresh.Text = getControlMessageText(Me.Name, "tsObjectRefresh")
            tsObjectRefresh.ToolTipText = getControlMessageText(Me.Name, "tsObjectRefreshTooltip")
            tsObjectSave.Text = getControlMessageText(Me.Name, "tsObjectRestore")
            tsObjectSave.ToolTipText = getControlMessageText(Me.Name, "tsObjectRestoreTooltip")
            tsObjectLoad.Text = getControlMessageText(Me.Name, "tsObjectSave")
            tsObjectLoad.ToolTipText = getControlMessageText(Me.Name, "tsObjectSaveTooltip")
            tsObjectUncheck.Text = getControlMessageText(Me.Name, "tsObjectUncheck")
            tsObjectUncheck.ToolTipText = getControlMessageText(Me.Name, "tsObjectUncheckTooltip")
            tsOptions.Text = getControlMessageText(Me.Name, "tsOptions")
            tsOptions.ToolTipText = getControlMessageText(Me.Name, "tsOptionsTooltip")
            tsPreview.Text = getControlMessageText(Me.Name, "tsPreview")
            tsPreview.ToolTipText = getControlMessageText(Me.Name, "tsPreviewTooltip")
            tsPrint.Text = getControlMessageText(Me.Name, "tsPrint")
            tsPrint.ToolTipText = getControlMessageText(Me.Name, "tsPrintTooltip")
            tsRegister.Text = getControlMessageText(Me.Name, "tsRegister")
            tsRegister.ToolTipText = getControlMessageText(Me.Name, "tsRegisterTooltip")
            tsStatus.Text = getControlMessageText(Me.Name, "tsStatus")

            lblObjectCount.Visible = False

            ' The context menu is set up after the captions are in place.
            SetupTreeviewContextMenu()

            Me.Show()

        Catch ex As Exception
            ShowError(ex, strMessageText)
        End Try
    End Sub

    ''' <summary>
    ''' Keep track of last known position of MDI parent.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
        ' Every geometry handler copies all four values, so whichever event fires last leaves the
        ' options holding the window's current bounds.
        If (Not g_objOptions Is Nothing) Then
            If (m_Shown) Then
                With g_objOptions
                    .MainWindow.Top = Me.Top
                    .MainWindow.Left = Me.Left
                    .MainWindow.Height = Me.Height
                    .MainWindow.Width = Me.Width
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keep track of the last known size and position of the main window
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' A size change can raise both Resize and SizeChanged; both read the same current bounds,
        ' so the second write stores the same values.
        If (Not g_objOptions Is Nothing) Then
            If (m_Shown) Then
                With g_objOptions
                    .MainWindow.Top = Me.Top
                    .MainWindow.Left = Me.Left
                    .MainWindow.Height = Me.Height
                    .MainWindow.Width = Me.Width
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form shown event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "frmMain_Shown", "")

            ' Show Splash screen
            g_objTrace.LogTrace("Create mandatory objects")
            ' The splash is shown first, and DoEvents lets it paint before the slower
            ' initialisation of the options form.
            m_frmSplash = New frmSplash
            m_frmSplash.Show()

            DoEvents()

            m_frmOptions = New frmOptions
            ' g_LoadingOptions is set before InitialiseForm runs and is not reset in this routine.
            g_LoadingOptions = True
            m_frmOptions.InitialiseForm()

            DoEvents()

            ' Geometry tracking starts only here, once Load has applied the saved bounds and the
            ' forms above exist.
            m_Shown = True


            ' go do connection 
            doConnect()

            ' getChabi is given the stored user name and registration code; any result other than
            ' 7000 opens frmRegisterNag modally, and only an exact 7000 sets Registered to True.
            If Me.getChabi(g_objOptions.Registration.UserName, g_objOptions.Registration.RegistrationCode) <> 7000 Then
                ' run the registration dialog
                Dim F As New frmRegisterNag()

                F.ShowDialog()

            Else
                g_objOptions.Registration.Registered = True
            End If

            ' This check is separate from the branch above, so a Registered value that is already
            ' True also hides the Register button; nothing here shows the button again.
            If g_objOptions.Registration.Registered = True Then
                tsRegister.Visible = False
            End If


        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub


    ''' <summary>
    ''' Keep a track of the last known position of the main window
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Same copy as the Move and Resize handlers, guarded by the same null and m_Shown checks.
        If (Not g_objOptions Is Nothing) Then
            If (m_Shown) Then
                With g_objOptions
                    .MainWindow.Top = Me.Top
                    .MainWindow.Left = Me.Left
                    .MainWindow.Height = Me.Height
                    .MainWindow.Width = Me.Width
                End With
            End If
        End If
    End Sub

#End Region



#Region "User Interface Procedures"


    ''' <summary>
    ''' Control is typed Object, so ContextMenu is resolved late, at run time; the control passed in
    ''' needs a ContextMenu that is not Nothing, and the menu opens at the mouse position relative
    ''' to that control.
    ''' </summary>
    Private Sub HandleMouseUp(ByVal Control As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Control.ContextMenu.Show(Control, New Point(e.X, e.Y))
        End If
    End Sub

#End Region


End Class
