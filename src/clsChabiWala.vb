' PLACEHOLDER until the registration work lands.
Friend Class clsChabiWala
    Public Event RegisteredKey(ByRef Key As String)
    Public Event RegisteredUser(ByRef User As String)
    Public Event RegisteredVersion(ByRef Version As Short)
    Public Event RegisteredProductCode(ByRef ProductCode As Integer)

    Public Sub ChabiWala(ByVal UserName As String, ByVal RegistrationCode As String)
    End Sub
End Class
