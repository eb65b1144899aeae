''' <summary>
''' Converts between raw byte arrays and text: plain characters, packed two-digit dates,
''' minute-count times, hex strings and big-endian integers. ToText, ToDate and ToTime skip the
''' first two bytes of their input. FromText, FromTime and FromDate build bytes without those two
''' leading bytes. None of the methods share state, so they can be called in any order.
''' </summary>
Public Class Decode

    Friend Function ToText(ByVal input() As Byte) As String
        Dim str As String

        str = ""
        For cont = 2 To input.Length - 1 'inizio da due per ignorare
            ' Each byte becomes one character through Chr. An array of two bytes or fewer gives an
            ' empty string, because the loop never runs.
            str = str + Chr(input(cont))
        Next

        Return str
    End Function

    Friend Function ToDate(ByVal input() As Byte) As String
        Dim str As String

        str = ""
        For cont = 2 To 4
            ' Each of bytes 2 to 4 holds two decimal digits, one per nibble, and OR with 0x30
            ' turns a digit into its ASCII character. For example, bytes 0x12, 0x34, 0x56 give
            ' "12/34/56", with a slash after every group but the last.
            str = str + Chr((input(cont) >> 4) Or &H30)
            str = str + Chr((input(cont) And &HF) Or &H30)
            If (cont <> 4) Then str = str + "/"
        Next

        Return str
    End Function

    Friend Function ByteToText(ByVal input() As Byte, ByVal Start As UInteger, ByVal Length As UInteger) As String
        Dim str As String

        If input Is Nothing Then Return ""

        str = ""
        For cont As Integer = Start To Start + Length - 1
            ' Nibbles 0 to 9 OR 0x30 fall below 0x3A and become '0' to '9'. Nibbles 10 to 15 take
            ' the other branch, where adding 0x37 gives 'A' to 'F'. For example, byte 0x3C gives
            ' "3C".
            If ((input(cont) >> 4) Or &H30) < &H3A Then str = str + Chr((input(cont) >> 4) Or &H30) Else str = str + Chr((input(cont) >> 4) + &H37)
            If ((input(cont) And &HF) Or &H30) < &H3A Then str = str + Chr((input(cont) And &HF) Or &H30) Else str = str + Chr(((input(cont) And &HF)) + &H37)
        Next

        Return str

    End Function
    Friend Function TextToByte(ByVal aHex As String) As Byte()
        Dim str() As Char

        If (String.IsNullOrEmpty(aHex)) Then Return (New Byte() {})

        Dim strLen As Integer = aHex.Length
        str = aHex.ToCharArray()
        ' The output has half as many bytes as there are characters, so an odd final character is
        ' ignored.
        Dim outBytes(((strLen >> 1) - 1)) As Byte

        Dim i, j, tmp, tmp_low As Integer

        For i = 0 To outBytes.Length - 1
            j = i << 1
            tmp = AscW(str(j))
            tmp_low = AscW(str(j + 1))

            ' Codes below 58 are digits and lose 48. Codes below 97 are taken as uppercase and
            ' lose 55, and the rest as lowercase and lose 87. For example, "3c" gives 3 and 12,
            ' then (3 << 4) + 12 = 0x3C.
            tmp = tmp - (If(tmp < 58, 48, If(tmp < 97, 55, 87)))
            tmp_low = tmp_low - (If(tmp_low < 58, 48, If(tmp_low < 97, 55, 87)))

            tmp <<= 4
            outBytes(i) = tmp + tmp_low
        Next

        Return outBytes

    End Function
    Friend Sub ToTime(ByVal input() As Byte, ByRef Hour As String, ByRef Minute As String)
        Dim time As UInteger

        ' Bytes 2 and 3 form a big-endian count of minutes. For example, 0x01, 0x2C is 300, which
        ' gives Hour "5" and Minute "0".
        time = input(2) * &H100 + input(3)
        Hour = Int(time / 60)
        Minute = time - (Int(Hour) * 60)
    End Sub

    Friend Function FromText(ByVal str As String, ByVal Len As UInteger) As Byte()
        Dim tmp() As Byte
        Dim cont As Integer

        ReDim tmp(0 To Len - 1)

        For cont = 0 To Len - 1
            ' str must hold at least Len characters, or Substring throws. Each character becomes
            ' one byte.
            tmp(cont) = Asc(str.Substring(cont, 1))
        Next

        Return tmp
    End Function

    Friend Function FromTime(ByVal Hour As String, ByVal Minute As String) As Byte()
        Dim tmp As UShort
        Dim rtmp(1) As Byte

        ' This is the reverse of ToTime: "5" and "0" give 300, which is stored high byte first as
        ' 0x01, 0x2C.
        tmp = (CDbl(Hour) * 60) + CDbl(Minute)
        rtmp(0) = (tmp >> 8) And &HFF
        rtmp(1) = tmp And &HFF

        Return rtmp
    End Function

    Friend Function FromDate(ByVal Dates As String) As Byte()
        Dim tmp(2) As Byte

        ' Two-digit fields are read at positions 0, 3 and 6 and parsed as decimal, so "12" becomes
        ' byte 12.
        tmp(0) = CByte(Dates.Substring(0, 2))
        tmp(1) = CByte(Dates.Substring(3, 2))
        tmp(2) = CByte(Dates.Substring(6, 2))
        Return tmp

    End Function

    Friend Function TestHex(ByVal str As String) As Boolean
        Dim code As Integer

        For cont As Integer = 0 To str.Length - 1
            code = Asc(str(cont))
            ' True means some character is outside '0'-'9' and 'A'-'F', so lowercase letters count
            ' as invalid. An empty string returns False.
            If code < &H30 Or code > &H46 Or (code > &H39 And code < &H41) Then Return True
        Next
        Return False
    End Function

    Friend Function IntToBytes(ByVal Int As Integer) As Byte()
        Dim tmp(3) As Byte

        ' Bytes are written most significant first, so 0x01020304 gives 1, 2, 3, 4.
        tmp(0) = (Int >> 24) And &HFF
        tmp(1) = (Int And &HFF0000) >> 16
        tmp(2) = (Int And &HFF00) >> 8
        tmp(3) = (Int And &HFF)
        Return tmp
    End Function

End Class
