#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Text

#End Region

Class clsLicenseKey

    Const COMPONENT As String = "LicenseKey"
    Enum Segments As Integer
        iProdCode = 0
        iExpire = 1
        iUserData = 2
        iCRC = 3
        iCRC2 = 4
    End Enum
    Private m_Bits() As TBits
    Private m_nSwaps As Integer
    Friend Structure TBits
        Friend iWord1 As Byte
        Friend iBit1 As Byte
        Friend iWord2 As Byte
        Friend iBit2 As Byte
    End Structure
    Friend Enum MapFileChecksumErrors As Integer
        CHECKSUM_SUCCESS = 0
        CHECKSUM_OPEN_FAILURE = 1
        CHECKSUM_MAP_FAILURE = 2
        CHECKSUM_MAPVIEW_FAILURE = 3
        CHECKSUM_UNICODE_FAILURE = 4
    End Enum

    Private Declare Function MapFileAndCheckSumA Lib "IMAGEHLP.DLL" _
     (ByVal Filename As String, _
      ByVal HeaderSum As Long, _
      ByVal CheckSum As Long _
      ) As Long

    Friend Function CreateKey(ByVal PK As String, _
                              ByVal Licensee As String, _
                              ByVal ProductCode As Integer, _
                              ByVal ExpireDate As Date, _
                              ByVal UserData As Integer) As String
        '---------------------------------------
        'Create a license key
        'arguments := PrivateKey (PK)
        '             Licensee - name of purchaser (who gets the key)
        '             ProductCode - code unique to product
        '             ExpireDate - date key becomes invalid
        '             UserData - various data items
        'encode key fields so they are opaque
        '---------------------------------------
        Dim KeySegs(4) As String
        Dim nSeg As Integer

        'Encode the fields
        KeySegs(0) = HexWORD(ProductCode)
        KeySegs(1) = HexWORD(DateDiff("d", DateValue(#1/1/1970#), DateValue(ExpireDate)))
        KeySegs(2) = HexWORD(UserData)
        KeySegs(3) = HexWORD(CRC(UCase(Licensee & KeySegs(0) & KeySegs(1) & KeySegs(2) & PK)))
        'Like to construct interdependencies between the segments by swapping bits between the various segments
        For nSeg = 0 To m_nSwaps - 1
            SwapBit(m_Bits(nSeg), KeySegs)
        Next
        KeySegs(4) = HexWORD(CRC(UCase(Licensee & KeySegs(0) & KeySegs(1) & KeySegs(2) & KeySegs(3))))
        'return the key
        Return (UCase(KeySegs(0) & "-" & KeySegs(1) & "-" & KeySegs(2) & "-" & KeySegs(3) & "-" & KeySegs(4)))
    End Function

    Friend Function TestKey(ByVal LicenseKey As String, _
                            ByVal Licensee As String) As Boolean
        '---------------------------------------
        'Test a license key
        'arguments := LicenseKey (the key, duh)
        '             Licensee (the person to whom the key was issued)
        '---------------------------------------
        Dim KeyValue As Long
        Dim KeySegs(0) As String


        Try

            If SplitKey(LicenseKey, KeySegs) Then
                KeyValue = CRC(UCase(Licensee & KeySegs(0) & KeySegs(1) & KeySegs(2) & KeySegs(3)))
                TestKey = (KeyValue = SegmentValue(KeySegs(4)))
                TestKey = TestKey And Not (ExeIsPatched(Application.ExecutablePath))
            Else
                Return False
            End If

        Catch ex As Exception

        End Try

    End Function

    Friend Function ValidateKey(ByVal LicenseKey As String, _
                                ByVal PK As String, _
                                ByVal Licensee As String, _
                                ByVal ProductCode As Integer, _
                                Optional ByVal ExpireDate As Date = #1/1/2001#, _
                                Optional ByVal UserData As Long = 0) As Boolean
        '---------------------------------------
        'Validate a license key
        'arguments := LicenseKey (the key)
        '             PK (the private key)
        '             Licensee (name of purchaser / registered user)
        '             ProductCode (code unique to product)
        '             ExpireDate
        '             UserData
        '---------------------------------------

        Const PROCEDURE As String = "clsLicenseKey::ValidateKey"

        Dim nSeg As Integer
        Dim KeySegs(0) As String
        Dim KeyValue As Long
        Dim ValCrc1 As Long
        Dim ValCrc2 As Long
        Dim ValCrc3 As Long
        Dim ValCrc4 As Long
        Dim strMsg As String = ""

        Try

            'split key and convert segments
            If Not SplitKey(LicenseKey, KeySegs) Then
                Return False
            End If

            'check key (1st segement only)
            KeyValue = CRC(UCase(Licensee) & KeySegs(0) & KeySegs(1) & KeySegs(2) & KeySegs(3))
            If KeyValue <> SegmentValue(KeySegs(4)) Then
                Return False
            End If

            For nSeg = m_nSwaps - 1 To 0 Step -1
                SwapBit(m_Bits(nSeg), KeySegs)
            Next nSeg

            'compute sub-contributions to CRC, with fields sandwiched by crc segments
            If (ProductCode = SegmentValue(KeySegs(Segments.iProdCode)) AndAlso _
             SegmentValue(KeySegs(Segments.iCRC2)) = KeyValue) Then
                KeyValue = CRC(UCase(Licensee))
            End If

            ValCrc1 = CRC(UCase(KeySegs(Segments.iProdCode)), KeyValue)
            ValCrc2 = CRC(UCase(KeySegs(Segments.iExpire)), ValCrc1)
            ValCrc3 = CRC(UCase(KeySegs(Segments.iUserData)), ValCrc2)
            ValCrc4 = CRC(UCase(PK), ValCrc3)
            'Validate fourth CRC
            If (ValCrc4 = SegmentValue(KeySegs(Segments.iCRC))) Then
                ExpireDate = DateAdd("d", SegmentValue(KeySegs(Segments.iExpire)), #1/1/1970#)
                UserData = SegmentValue(KeySegs(Segments.iUserData))
                Return True
            End If

        Catch ex As Exception

            ShowError(ex, strMsg)

        End Try

    End Function

    Friend Sub AddSwapBits(ByVal Word1 As Long, _
                           ByVal Bit1 As Long, _
                           ByVal Word2 As Long, _
                           ByVal Bit2 As Long)
        Dim nIndex As Integer

        'Expand the array and add an entry
        If m_nSwaps = 0 Then
            ReDim m_Bits(m_nSwaps)
        Else
            ReDim Preserve m_Bits(m_nSwaps)
        End If
        m_nSwaps += 1
        If Word1 < 0 Or Word1 > 3 Or Word2 < 0 Or Word2 > 3 Then
            Err.Raise(5, COMPONENT, "Word specification is not within 0-3.")
        End If
        If Bit1 < 0 Or Bit1 > 15 Or Bit2 < 0 Or Bit2 > 15 Then
            Err.Raise(5, COMPONENT, "Bit specification is not within 0-15.")
        End If
        nIndex = m_nSwaps - 1
        m_Bits(nIndex).iWord1 = Word1
        m_Bits(nIndex).iBit1 = Bit1
        m_Bits(nIndex).iWord2 = Word2
        m_Bits(nIndex).iBit2 = Bit2

    End Sub

    Private Function SplitKey(ByVal LicenseKey As String, _
                              ByRef KeySegs() As String) As Boolean
        '---------------------------------------
        'Extract Key Segments
        '---------------------------------------

        Dim nPos As Integer

        nPos = InStr(LicenseKey, "-")
        If nPos = 0 Then
            'Can't find the delimiter
            Return False
        Else
            LicenseKey = Replace(LicenseKey, "o", "0", , , CompareMethod.Text)      'Replace O(h) with 0
            KeySegs = Split(UCase(LicenseKey), "-", 5)
            If UBound(KeySegs) <> 4 Then
                Return False
            End If
            Return True
        End If
    End Function

    Private Function SegmentValue(ByVal HexString As String) As Long
        '---------------------------------------
        'Given a string that contains a hex-coded number, return
        'the value of the hex-coded number
        '---------------------------------------

        Dim nNumber As Long

        If HexString.TrimEnd.Equals("") Then Return 0
        nNumber = CLng("&H" & HexString)
        Return nNumber
    End Function


    Private Sub SwapBit(ByVal BitList As TBits, ByVal KeySegs() As String)
        '---------------------------------------
        'Swap bits between segments of a key
        '---------------------------------------
        If (SegmentValue(KeySegs(BitList.iWord1)) And 2 ^ BitList.iBit2) = 2 ^ BitList.iBit2 Then
            'The bit is set
            KeySegs(BitList.iWord1) = HexWORD(SegmentValue(KeySegs(BitList.iWord1)) Or 2 ^ BitList.iBit2)
        Else
            'The bit is not set
            KeySegs(BitList.iWord1) = HexWORD(SegmentValue(KeySegs(BitList.iWord1)) And Not 2 ^ BitList.iBit2)
        End If
        If (SegmentValue(KeySegs(BitList.iWord2)) And 2 ^ BitList.iBit1) = 2 ^ BitList.iBit1 Then
            'The bit is set
            KeySegs(BitList.iWord2) = HexWORD(SegmentValue(KeySegs(BitList.iWord2)) Or 2 ^ BitList.iBit1)
        Else
            'The bit is not set
            KeySegs(BitList.iWord2) = HexWORD(SegmentValue(KeySegs(BitList.iWord2)) And Not 2 ^ BitList.iBit1)
        End If
    End Sub

    Private Function CRC(ByVal pBuffer As String, _
                         Optional ByVal InputCrc As Long = 0) As Long
        '---------------------------------------
        'Create a 16-bit (decimal 65536) CRC
        'NOTE: This approach is only valid for unicode
        '      The use of the Encoding.default.get_bytes() is to ensure
        '      that all characters are translated and included in the arg array
        '      supplied to ComputeCRC16.
        'arguments := NULL terminated string (a byte array whose last element is NULL)
        '             Starting CRC value
        '---------------------------------------
        Const PROCEDURE As String = "clsLicenseKey::CRC"
        Dim nPos As Integer
        Dim n As Integer
        Dim bXor As Long
        Dim strMsg As String = ""

        Dim args(0 To pBuffer.Length * 2 - 1) As Byte


        Try

            'Convert buffer to array of unicode characters
            nPos = 0
            Dim UniBuffer() As Byte
            UniBuffer = Encoding.Default.GetBytes(pBuffer)

            For n = 0 To UniBuffer.Length - 1
                args(nPos) = UniBuffer(n)                 'Add unicode char from string
                args(nPos + 1) = 0                        'Msb = 00
                nPos = nPos + 2
            Next


            CRC = InputCrc
            For n = LBound(args) To UBound(args)
                For nPos = 0 To 7
                    bXor = ((CRC And 32768) = 32768) Xor _
                           (args(n) And 2 ^ nPos) = 2 ^ nPos
                    CRC = (CRC And 32767) * 2
                    If bXor Then CRC = CRC Xor 4129
                Next
            Next

        Catch ex As Exception
            ShowError(ex, strMsg)
        End Try

    End Function

    Private Function HexWORD(ByVal WORD As Long, _
                             Optional ByVal Prefix As String = "") As String
        '---------------------------------------
        'Create a different number by retrieving the unicode from the segment CRC
        'and converting them to hex
        '---------------------------------------
        Dim n As Integer
        Dim byte16(4) As Byte
        Dim sResult As String

        byte16 = Encoding.Default.GetBytes(WORD.ToString)
        sResult = Prefix
        For n = 3 To byte16.Length() Step -1
            If Len(Hex(byte16(n))) = 1 Then
                sResult = sResult & "0" & LCase(Hex(byte16(n)))
            Else
                sResult = sResult & LCase(Hex(byte16(n)))
            End If
        Next
        Return CStr(Encoding.Default.GetChars(byte16))
    End Function


    Friend Function ExeIsPatched(ByVal FilePath As String) As Boolean
        Return False
    End Function
End Class
