' Checks a registration against the program's products and shows the Help and About dialogs.
' getChabi calls Chabi, which puts a new clsChabiWala in oChabiWala so that the Handles clauses
' below receive its four events. Those handlers fill m_RegisteredCode, m_RegisteredUser,
' m_RegisteredVersion and m_ProductCode during the call, before getChabi reads them. getChabi then
' compares the user name with the decrypted names from getChor and checks the version group of the
' stored code. An exception from any of these goes to getChabi's caller.
Option Compare Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Registration, help and about"

    ''' <summary>
    ''' The registration check, as each output module does it: 0 for a blocked user name or a
    ''' malformed code, else the product code clsChabiWala reported. A non-hex version group throws.
    ''' </summary>
    Friend Function getChabi(ByVal UserName As String, ByVal RegistrationCode As String) As Integer
        Dim sArrChor() As String = getChor()
        Dim sChabi() As Char = UserName.ToCharArray
        Dim sDecrpytedChor() As Char
        Dim sKeyParts() As String
        Dim bCodeOK As Boolean = True

        ' Cleared before the check; the RegisteredProductCode handler sets it again while Chabi
        ' runs.
        m_ProductCode = 0
        ' Runs synchronously, so every handler below has already copied its event value when this
        ' returns.
        Chabi(UserName, RegistrationCode)

        ' A decrypted entry matches only when it has the user name's length and is equal character
        ' by character; a match leaves bCodeOK True and the result is 0. An empty getChor list
        ' also leaves bCodeOK True.
        For lngLoop1 As Integer = 0 To sArrChor.Length - 1
            sDecrpytedChor = clsEandD.Decrypt(sArrChor(lngLoop1), basMain.chorkey, basMain.saltValue, basMain.initVector).ToCharArray
            ' Checking the length first keeps the index into sChabi within the user name.
            If sDecrpytedChor.Length = UserName.Length Then
                For lngLoop2 As Integer = 0 To sDecrpytedChor.Length - 1
                    If sChabi(lngLoop2) <> sDecrpytedChor(lngLoop2) Then
                        bCodeOK = False
                        Exit For
                    End If
                Next
            Else
                bCodeOK = False
            End If
            If bCodeOK Then Exit For
        Next
        If bCodeOK Then Return 0

        ' Set by the RegisteredKey handler from the code passed in, so it is Nothing only when
        ' RegistrationCode was Nothing.
        If m_RegisteredCode Is Nothing Then Return 0
        sKeyParts = m_RegisteredCode.Split("-"c)
        ' Needs five dash-separated groups with a four-character third group, for example
        ' "AAAA-BBBB-0A05-CCCC-DDDD".
        If sKeyParts.Length <> 5 OrElse sKeyParts(2).Length <> 4 Then Return 0
        ' The group's first two characters are hex for the major version and the last two for the
        ' minor, so "0A05" passes only for version 10.5; a non-hex pair makes Integer.Parse throw.
        If Integer.Parse(sKeyParts(2).Substring(0, 2), Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Major Then Return 0
        If Integer.Parse(sKeyParts(2).Substring(2), Globalization.NumberStyles.HexNumber) <> My.Application.Info.Version.Minor Then Return 0
        Return m_ProductCode
    End Function

    ''' <summary>
    ''' Assigning the WithEvents field attaches the handlers below, and setting it back to Nothing
    ''' detaches them.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
        oChabiWala = New clsChabiWala
        m_RegisteredCode = RegistrationCode
        oChabiWala.ChabiWala(UserName, RegistrationCode)
        oChabiWala = Nothing
    End Sub

    Private Sub oChabiWala_RegisteredKey(ByRef Key As String) Handles oChabiWala.RegisteredKey
        m_RegisteredCode = Key
    End Sub

    Private Sub oChabiWala_RegisteredVersion(ByRef Version As Short) Handles oChabiWala.RegisteredVersion
        m_RegisteredVersion = CInt(Version)
    End Sub

    Private Sub oChabiWala_RegisteredUser(ByRef User As String) Handles oChabiWala.RegisteredUser
        m_RegisteredUser = User
    End Sub

    Private Sub oChabiWala_RegisteredProductCode(ByRef ProductCode As Integer) Handles oChabiWala.RegisteredProductCode
        m_ProductCode = ProductCode
    End Sub

    ''' <summary>
    ''' The About box: product name, version and the registered user (or the trial note).
    ''' </summary>
    Private Sub doAbout()
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doAbout", "")
            With g_objOptions.Registration
                ' Shows the registered user name when Registration.Registered is set, otherwise
                ' the form's "Unregistered" text.
                MsgBox(getControlMessageText("frmAbout", "lblAbout", g_ProductName, g_ProductVersion, If(.Registered, .UserName, getControlMessageText("frmAbout", "Unregistered"))),
                       MsgBoxStyle.Information, getControlMessageText("frmAbout", "FormCaption", g_ProductName))
            End With
        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub

    Private Sub doHelp()
        Dim strMessages As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doHelp", "")
            HH_HELP_Click(0)
        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub

#End Region

End Class
