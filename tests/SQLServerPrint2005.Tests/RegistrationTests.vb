' Starts the main window as a trial copy and checks the registration gate: the nag form appears,
' the Register button stays visible, and made-up or malformed keys are rejected by getChabi and
' clsLicenseKey without error reports. Start closes the connect and nag forms as they appear and
' waits until start-up has finished before returning the form.
Imports SQLServerPrint2005

''' <summary>
''' The registration check as a trial user meets it; the keys are made up and never valid.
''' </summary>
Public Class RegistrationTests
    Private Const MadeUpKey As String = "1A2B-3C4D-0100-5E6F-7A8B"

    ''' <summary>
    ''' nagShown is ByRef so the caller can read it; a caller that passes Nothing gets a throwaway
    ''' value.
    ''' </summary>
    Private Function Start(ByRef nagShown As Boolean) As frmMain
        Dim shown As Boolean
        Dim nag As Boolean
        WhenShown(Of frmConnect)(Sub(f) f.Close())
        WhenShown(Of frmRegisterNag)(Sub(f)
                                         nag = True
                                         f.Close()
                                     End Sub)
        Dim main As New frmMain
        AddHandler main.Shown, Sub() shown = True
        main.Show()
        ' Waits for Shown, for the nag to have appeared, and for no nag to be left open.
        WaitFor(Function() shown AndAlso nag AndAlso Not Application.OpenForms.OfType(Of frmRegisterNag).Any)
        nagShown = nag
        Return main
    End Function

    <Fact>
    Public Sub Start_TrialCopyShowsNagAndKeepsRegisterButton()
        Dim nag As Boolean
        Using main As frmMain = Start(nag)
            Assert.True(nag)
            Assert.False(g_objOptions.Registration.Registered)
            Assert.True(main.tsRegister.Visible)
            Assert.Empty(Errors)
        End Using
    End Sub

    <Fact>
    Public Sub GetChabi_MadeUpKeyIsRefused()
        Using main As frmMain = Start(Nothing)
            ' The made-up key must not give 7000, and an empty user name must give 0.
            Assert.NotEqual(7000, main.getChabi("Test User", MadeUpKey))
            Assert.False(g_objOptions.Registration.Registered)
            Assert.Equal(0, main.getChabi("", MadeUpKey))
            ' The ZZZZ group makes getChabi throw FormatException, while TestKey and ValidateKey
            ' return False for the same key.
            Assert.Throws(Of FormatException)(Function() main.getChabi("Test User", "1A2B-3C4D-ZZZZ-5E6F-7A8B"))
            Assert.Empty(Errors)
        End Using
    End Sub

    <Fact>
    Public Sub LicenseKey_MalformedKeysFailQuietly()
        Dim key As New clsLicenseKey
        ' A key with only three groups, and keys with ZZZZ in the third or fifth group, must all
        ' give False without throwing.
        For Each code As String In {"1A2B-3C4D-0100", "1A2B-3C4D-ZZZZ-5E6F-7A8B", "1A2B-3C4D-0100-5E6F-ZZZZ"}
            Assert.False(key.TestKey(code, "Test User"))
        Next
        Assert.False(key.ValidateKey("1A2B-3C4D-0100", "", "Test User", 7000))
        Assert.False(key.ValidateKey("1A2B-3C4D-ZZZZ-5E6F-7A8B", "", "Test User", 7000))
        Assert.Empty(Errors)
    End Sub
End Class
