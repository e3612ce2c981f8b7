''' <summary>
''' Decryption of the blocked user names from getChor. The key material in basMain is a
''' placeholder here, so nothing is decoded: every entry comes back empty, blocking only an empty name.
''' </summary>
Friend Class clsEandD
    Public Shared Function Decrypt(ByVal CipherText As String, ByVal Key As Byte(), ByVal Salt As String, ByVal IV As String) As String
        Return ""
    End Function
End Class
