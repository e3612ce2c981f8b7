''' <summary>
''' Checks a registration code through clsLicenseKey against each product code this program accepts
''' and reports what it found; product code 0 when no product matches.
''' </summary>
Friend Class clsChabiWala
    ''' <summary>
    ''' Raised in this order at the end of every ChabiWala call. The parameters are ByRef, so a
    ''' handler receives the caller's variables.
    ''' </summary>
    Public Event RegisteredKey(ByRef Key As String)
    Public Event RegisteredUser(ByRef User As String)
    Public Event RegisteredVersion(ByRef Version As Short)
    Public Event RegisteredProductCode(ByRef ProductCode As Integer)

    Public Sub ChabiWala(ByVal UserName As String, ByVal RegistrationCode As String)
        Dim oLicenseKey As New clsLicenseKey
        ' Column 0 holds the product code and column 1 the two joined constants that ValidateKey
        ' gets for that product.
        Dim Products(,) As Object = {{g_PRODUCT_CODE_SQLServerPrint2005, g_PRODUCT_SQLServerPrint2005_1 & g_PRODUCT_SQLServerPrint2005_2},
            {g_PRODUCT_CODE_SQLServerPrint2005_UPGRADE_FROM_SQL7PRINT, g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL7PRINT_1 & g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL7PRINT_2},
            {g_PRODUCT_CODE_SQLServerPrint2005_UPGRADE_FROM_SQL2000PRINT, g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL2000PRINT_1 & g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL2000PRINT_2}}
        Dim ProductCode As Integer = 0
        Dim Version As Short = 0

        ' When TestKey fails, no product is tried and ProductCode and Version stay 0.
        If oLicenseKey.TestKey(RegistrationCode, UserName) Then
            For i As Integer = 0 To Products.GetUpperBound(0)
                ' The first product that validates is taken, and the later rows are not tried.
                If oLicenseKey.ValidateKey(RegistrationCode, Products(i, 1), UserName, Products(i, 0)) Then
                    ProductCode = Products(i, 0)
                    ' Taken from the running assembly's major version, not from the registration
                    ' code.
                    Version = My.Application.Info.Version.Major
                    Exit For
                End If
            Next
        End If
        ' Raised whether or not a product matched, so after a failed check the listeners receive 0
        ' for the version and the product code.
        RaiseEvent RegisteredKey(RegistrationCode)
        RaiseEvent RegisteredUser(UserName)
        RaiseEvent RegisteredVersion(Version)
        RaiseEvent RegisteredProductCode(ProductCode)
    End Sub
End Class
