' PLACEHOLDER until the registration work lands.
Friend Class clsEandD
    Public Shared Function Decrypt(ByVal CipherText As String, ByVal Key As Byte(), ByVal Salt As String, ByVal IV As String) As String
        Return ""
    End Function
End Class
