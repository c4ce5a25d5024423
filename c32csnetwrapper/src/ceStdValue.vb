''' <summary>
''' Builds outgoing Courier data packets from .NET values. Encode_value dispatches on the type byte
''' to a private encoder, and each encoder returns an array whose first byte is the type, whose
''' second is the declared length, and whose remaining Courier_Length bytes hold the data. Text and
''' passwords are mapped character by character through the character table filled in the
''' constructor. Courier numbers look their unit up in the unit table. Indexed strings and binary
''' flags end up in Encode_unsigned_integer's little-endian byte loop, while signed integers use a
''' parallel loop of their own.
''' </summary>
Public Class ceStdValue
    Inherits ceStandard

    ''*************************************************************************
    '' ENCODE VALUE
    ''*************************************************************************    
    ''Module-level array of unit types
    Private mCourier_units() As String = {}
    ''' <summary>
    ''' A character found at index j of this table is sent as byte j + 0x7F, which reverses
    ''' cdCharSet's lookup at byte minus 127.
    ''' </summary>
    Private mCourier_chars() As Char = {}
    ''' <summary>
    ''' Both tables are filled here, and a unit's position in mCourier_units is the unit byte that
    ''' Encode_Courier_number writes, so reordering either list changes the bytes produced.
    ''' </summary>
    Sub New()
        ' Courier character set
        mCourier_chars = New Char() {ChrW(&HC0), ChrW(&HC1), ChrW(&HC4), ChrW(&HC7), ChrW(&HC8), ChrW(&HC9), ChrW(&HCA), ChrW(&HCB), ChrW(&HCE), ChrW(&HCF), ChrW(&HD1), ChrW(&HD4), ChrW(&HD6), ChrW(&HD9), ChrW(&HDB), ChrW(&HDC), ChrW(&HDF), ChrW(&HE0), ChrW(&HE1), ChrW(&HE4), ChrW(&HE7), ChrW(&HE8), ChrW(&HE9), ChrW(&HEA), ChrW(&HEB), ChrW(&HEE), ChrW(&HEF), ChrW(&HF1), ChrW(&HF4), ChrW(&HF6), ChrW(&HF9), ChrW(&HFB), ChrW(&HFC), ChrW(&HCD), ChrW(&HD3), ChrW(&HED), ChrW(&HF3), ChrW(&HC5), ChrW(&HE5), ChrW(&HD8), ChrW(&HF8), ChrW(&HE3), ChrW(&HF5), ChrW(&H10C), ChrW(&H10D), ChrW(&H10E), ChrW(&H10F), ChrW(&H11A), ChrW(&H11B), ChrW(&H147), ChrW(&H148), ChrW(&H158), ChrW(&H159), ChrW(&H160), ChrW(&H161), ChrW(&H164), ChrW(&H165), ChrW(&HDA), ChrW(&HFA), ChrW(&H16C), ChrW(&H16F), ChrW(&HDD), ChrW(&HFD), ChrW(&H17D), ChrW(&H17E), ChrW(&H104), ChrW(&H106), ChrW(&H118), ChrW(&H141), ChrW(&H143), ChrW(&H15A), ChrW(&H179), ChrW(&H17B), ChrW(&H105), ChrW(&H107), ChrW(&H119), ChrW(&H142), ChrW(&H144), ChrW(&H15B), ChrW(&H17A), ChrW(&H17C), ChrW(&H411), ChrW(&H413), ChrW(&H414), ChrW(&H416), ChrW(&H417), ChrW(&H418), ChrW(&H419), ChrW(&H41B), ChrW(&H41F), ChrW(&H424), ChrW(&H426), ChrW(&H427), ChrW(&H428), ChrW(&H429), ChrW(&H42A), ChrW(&H42B), ChrW(&H42D), ChrW(&H42E), ChrW(&H42F), ChrW(&HC2), ChrW(&HE2), ChrW(&H15E), ChrW(&H15F), ChrW(&H3B9), ChrW(&H130), ChrW(&H11E), ChrW(&H11F), ChrW(&HBA), ChrW(&HB5), ChrW(&H3A9), " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c}
        '
        mCourier_units = New String() {"A", "V", "Deg", "Ohms", "W", "VA", "VAr", "m", "s", ":1", "C", "Hz", "%", "PU", "A2", "", "Wh", "VAh", "VArh", "mins", "S", "V/Hz", "Hz/s", "mi", "ft", "in", "hr", "d", "J", "A2s", "m/s", "rev/s", "K", "F", "F", "V/s", "wks", "mths", "yrs"}
    End Sub
    ''*************************************************************************
    ' Convert a courier value to a byte stream for 
    Public Overridable Function Encode_value(ByVal Courier_Type As Byte, _
                          ByVal Courier_Length As Byte, _
                          ByVal Courier_value As Object) As Byte()

        ' Each supported case replaces this value and unsupported types throw, so the empty array
        ' is never returned.
        Dim fByte(-1) As Byte

        ' A null value returns Nothing rather than a packet, so callers must check before sending.
        If Courier_value Is Nothing Then Return Nothing

        ' The CType conversions throw when the value can't be converted to the type its case
        ' expects.
        Select Case Courier_Type
            Case cdTypes.TYPE_ASCII_PASSWORD
                fByte = Encode_ASCII_Password(Courier_Type, Courier_Length, CType(Courier_value, String))
            Case cdTypes.TYPE_ASCII_TEXT
                fByte = Encode_ASCII_text(Courier_Type, Courier_Length, CType(Courier_value, String))
            Case cdTypes.TYPE_BINARY_FLAGS
                fByte = Encode_binary_flags(Courier_Type, Courier_Length, CType(Courier_value, String))
            Case cdTypes.TYPE_UNSIGNED_INT
                fByte = Encode_unsigned_integer(Courier_Type, Courier_Length, CType(Courier_value, UInt32))
            Case cdTypes.TYPE_SIGNED_INT
                fByte = Encode_signed_integer(Courier_Type, Courier_Length, CType(Courier_value, Int32))
            Case cdTypes.TYPE_COURIER_NUMBER
                ' Item 0 must be the numeric value and item 1 the unit string.
                fByte = Encode_Courier_number(Courier_Type, Courier_Length, CType(Courier_value, ArrayList))
            Case cdTypes.TYPE_INDEXED_STRING
                fByte = Encode_indexed_string(Courier_Type, Courier_Length, CType(Courier_value, UInt32))
            Case Else
                Throw New Exception("ceStdValue::Encode_value() was passed unsupported Courier type 0x" & Hex(Courier_Type) & "...")
                ' cannot be supported
        End Select

        Return fByte

    End Function

    ''' <summary>
    ''' Copies the type and length from a packet read earlier, so the new packet keeps the same
    ''' shape; Old_Courier_data needs at least two bytes.
    ''' </summary>
    Public Overridable Function Encode_value(ByVal Old_Courier_data() As Byte, _
                                     ByVal Courier_value As Object) As Byte()

        'Returns the data byte array used to set server data to the requested value.
        'Used as a convenience for updating an existing data byte array.

        Return Encode_value(Old_Courier_data(0), Old_Courier_data(1), Courier_value)

    End Function

    Private Function Encode_ASCII_text(ByVal Courier_Type As Byte, _
                                      ByVal Courier_Length As Byte, _
                                      ByVal Courier_value As String) As Byte()

        Dim j As Integer
        Dim i As Byte
        Dim fByte(-1) As Byte
        Dim fChar() As Char = Courier_value.ToCharArray()
        Dim fStdChar As Boolean

        ' Upper bound Courier_Length + 1 gives Courier_Length + 2 elements, the header plus the
        ' data.
        ReDim fByte(Courier_Length + 1)
        fByte(0) = Courier_Type
        fByte(1) = Courier_Length
        Try
            ' A string shorter than Courier_Length makes fChar(i) throw, and the empty Catch ends
            ' the loop, leaving the remaining bytes as zero.
            While (i < Courier_Length)
                ' Attempt to convert from extended to standard
                ' values within the courier_course standard defined
                ' in the .fnt file.  If there is no foreign match, then
                ' just strip off the high order byte and encode it 
                ' as a standard courier value.  Ok for printer control 
                ' which is ASCII based.
                fStdChar = False
                ' Only characters above 0x7E are searched; a match at index 5 is written as 0x84.
                If fChar(i) > ChrW(&H7E) Then
                    For j = 0 To mCourier_chars.Length - 1
                        If mCourier_chars(j) = fChar(i) Then
                            fByte(2 + i) = CType(j + &H7F, Byte)
                            fStdChar = True
                            Exit For
                        End If
                    Next
                End If
                ' Unmatched characters use their Asc code; if that code doesn't fit in a Byte, the
                ' conversion throws and encoding stops in the same way.
                If Not fStdChar Then
                    fByte(2 + i) = CType(Asc(fChar(i)), Byte)
                End If
                i = i + 1
            End While
        Catch ex As Exception

        End Try

        Return fByte

    End Function

    Private Function Encode_ASCII_Password(ByVal Courier_Type As Byte, _
                                          ByVal Courier_Length As Byte, _
                                          ByVal Courier_value As String) As Byte()
        ' Passwords go through the same foreign-character mapping as text.
        Return Encode_ASCII_text(Courier_Type, Courier_Length, Courier_value)
    End Function

    Private Function Encode_unsigned_integer(ByVal Courier_Type As Byte, _
                                            ByVal Courier_Length As Byte, _
                                            ByVal Courier_value As UInt32) As Byte()

        Dim nIndex As Integer = 0
        Dim fByte(-1) As Byte

        ReDim fByte(Courier_Length + 1)
        fByte(0) = Courier_Type
        fByte(1) = Courier_Length
        While nIndex < Courier_Length
            ' Least significant byte first, so 0x1234 with length 2 gives 34 12.
            fByte(2 + nIndex) = CByte((Courier_value >> (nIndex * 8)) And &HFF)
            nIndex = nIndex + 1
        End While

        Return fByte

    End Function

    Private Function Encode_signed_integer(ByVal Courier_Type As Byte, _
                                           ByVal Courier_Length As Byte, _
                                           ByVal Courier_value As Int32) As Byte()

        Dim nIndex As Integer = 0
        Dim fByte(-1) As Byte

        ReDim fByte(Courier_Length + 1)
        fByte(0) = Courier_Type
        fByte(1) = Courier_Length
        While nIndex < Courier_Length
            ' The right shift keeps the sign, so -2 with length 2 gives FE FF.
            fByte(2 + nIndex) = ((Courier_value >> (nIndex * 8)) And &HFF)
            nIndex = nIndex + 1
        End While

        Return fByte

    End Function

    Private Function Encode_indexed_string(ByVal Courier_Type As Byte, _
                                          ByVal Courier_Length As Byte, _
                                          ByVal Courier_value As UInt32) As Byte()
        ' An indexed string is sent as its unsigned index.
        Return Encode_unsigned_integer(Courier_Type, Courier_Length, Courier_value)
    End Function

    Private Function Encode_binary_flags(ByVal Courier_Type As Byte, _
                                        ByVal Courier_Length As Byte, _
                                        ByVal Courier_value As String) As Byte()

        Dim i As Integer
        Dim fChar() As Char = Courier_value.ToCharArray()
        Dim nByte As UInt32

        nByte = 0
        ' Reads the string as binary with the most significant bit first: "101" has upper bound 2,
        ' so i=0 sets bit 2 and i=2 sets bit 0, giving 5; any character other than '1' counts as a
        ' zero bit.
        For i = 0 To fChar.GetUpperBound(0)
            If fChar(i) = "1"c Then
                nByte = nByte + (1UI << (fChar.GetUpperBound(0) - i))
            End If
        Next

        Return Encode_unsigned_integer(Courier_Type, Courier_Length, nByte)

    End Function

    Private Function Encode_Courier_number(ByVal Courier_Type As Byte, _
                                          ByVal Courier_Length As Byte, _
                                          ByVal Courier_value As ArrayList) As Byte()

        Dim nExp, nMantissa As Long
        Dim nByte(-1) As Byte
        Dim nFlags As Byte

        ' Zero is handled separately because Log10(0) is negative infinity; nFlags also stays 0,
        ' so no sign is set.
        If CDbl(Courier_value(0)) = 0 Then
            nMantissa = 0
            nExp = 0
        Else
            Dim X = Math.Abs(CDbl(Courier_value(0)))
            nFlags = IIf(CDbl(Courier_value(0)) < 0, CByte(&H80), CByte(0))
            ' Subtracting 3 scales the mantissa to four digits (1000–9999 before rounding). For
            ' 0.5, Log10 floors to -1, so engExp is -4 and the mantissa is 5000; the value is
            ' mantissa times 10^nExp.
            Dim engExp = Math.Floor(Math.Log10(X)) - 3
            ' engExp is already a whole number, so the rounding leaves it unchanged.
            nExp = Fix(Math.Floor(engExp + 0.5))
            nMantissa = Math.Floor(0.5 + X * 10 ^ -engExp)
        End If
        ' Bytes 2 to 5 are written whatever Courier_Length is, so the declared length must allow
        ' four data bytes.
        ReDim nByte(Courier_Length + 1)
        nByte(0) = Courier_Type
        nByte(1) = Courier_Length
        nByte(2) = nMantissa And &HFF
        ' Mantissa bits 8–14 fill the low seven bits of byte 3, leaving bit 7 for the sign flag
        ' ORed in next; 1235 gives D3 04.
        nByte(3) = (nMantissa >> 8) And &H7F
        nByte(3) = nByte(3) Or nFlags
        ' The exponent is stored with a bias of 126, so -4 is stored as 122.
        nByte(4) = nExp + 126
        ' IndexOf returns the first match, so a unit name listed twice always encodes as its first
        ' index.
        nByte(5) = Array.IndexOf(mCourier_units, Courier_value(1))

        Return nByte

    End Function

End Class
