''' <summary>
''' Builds plain (0x1C) and TEA-encrypted (0x6C) password packets.
''' </summary>
Public Class cePassword
    Inherits ceStandard
    Public Overridable Function Encode_password(ByVal Password As String) As Byte()
        Return Encode_courier_password(Password.ToCharArray())
    End Function

    Public Overridable Function Encode_password(ByVal Password() As Char) As Byte()
        Return Encode_courier_password(Password)
    End Function

    Private Function Encode_courier_password(ByVal Password() As Char) As Byte()
        Dim nByte(-1) As Byte
        Dim nIndex As Integer

        ' Uses one byte per character. A character above U+00FF, or more than 255 characters,
        ' throws OverflowException.
        ReDim nByte(Password.Length + 1)
        nByte(0) = DT_ASCII_PW
        nByte(1) = Password.Length
        For nIndex = 0 To Password.Length - 1
            nByte(DATA_OFFSET + nIndex) = CByte(AscW(Password(nIndex)))
        Next
        Return nByte
    End Function

    ''' <summary>
    ''' TEA encrypts one 64-bit block (two 32-bit words) with a 128-bit key, in place through ByRef.
    ''' ULong arithmetic is masked back to 32 bits after each step to keep unsigned 32-bit
    ''' wraparound.
    ''' </summary>
    Private Sub EncryptPassword(ByRef value() As UInteger, ByRef key() As UInteger)
        'TEA encryption routine (4 bytes = 4 subkeys = 128 bits).

        Dim sum, delta, Y, Z, K0, K1, K2, K3, nIndex As ULong

        Y = value(0)
        Z = value(1)
        sum = 0
        ' 2654435769 is 0x9E3779B9, the standard TEA delta.
        delta = 2654435769UL
        K0 = key(0)
        K1 = key(1)
        K2 = key(2)
        K3 = key(3)
        nIndex = 0

        Do
            sum += delta
            'encrypt routine
            Y += ((Z << 4) + K0) Xor (Z + sum) Xor ((Z >> 5) + K1)
            Y = Y And &HFFFFFFFFUL
            Z += ((Y << 4) + K2) Xor (Y + sum) Xor ((Y >> 5) + K3)
            Z = Z And &HFFFFFFFFUL
            nIndex = nIndex + 1UL
        Loop While (nIndex <= 31)
        value(0) = CType(Y, UInteger)
        value(1) = CType(Z, UInteger)
    End Sub

    Public Function Encode_encrypted_password(ByVal Password() As Char, _
                                              ByVal RelayEncryptionKey() As Char) As Byte()
        'Given the new password in CHAR format and a valid relay encryption key, 
        'return a CHAR array containing the new encrypted password. 
        'This uses the TEA encryption technique and should be used 
        'by other instruments that support C32 messaging.

        Dim nByte(9) As Byte
        Dim Cleartext(1) As UInteger
        Dim Key(3) As UInteger
        Dim buffer(16) As Byte

        ' Encode the cleartext
        Dim sPassword As New String(Password)
        ' The password is padded with spaces and only the first 8 UTF-8 bytes are used. Longer
        ' passwords are cut off, and non-ASCII characters take more than one byte each.
        sPassword = sPassword.PadRight(8)

        buffer = System.Text.Encoding.UTF8.GetBytes(sPassword)
        ' Packs the bytes little-endian, so "ab" padded gives 0x20206261. The top byte is
        ' multiplied as unsigned, so a byte of 0x80 or above does not overflow.
        Cleartext(0) = buffer(0) + buffer(1) * 256 + buffer(2) * 65536 + buffer(3) * 16777216UI
        Cleartext(1) = buffer(4) + buffer(5) * 256 + buffer(6) * 65536 + buffer(7) * 16777216UI

        'store the key in the unsigned integer array.
        Dim nKey As New String(RelayEncryptionKey)
        ' The key is padded to 16 bytes and split into four little-endian words the same way.
        nKey = nKey.PadRight(16)
        buffer = System.Text.Encoding.UTF8.GetBytes(nKey)
        Key(0) = buffer(0) + buffer(1) * 256 + buffer(2) * 65536 + buffer(3) * 16777216UI
        Key(1) = buffer(4) + buffer(5) * 256 + buffer(6) * 65536 + buffer(7) * 16777216UI
        Key(2) = buffer(8) + buffer(9) * 256 + buffer(10) * 65536 + buffer(11) * 16777216UI
        Key(3) = buffer(12) + buffer(13) * 256 + buffer(14) * 65536 + buffer(15) * 16777216UI

        'encrypt it 
        EncryptPassword(Cleartext, Key)

        'encode the response packet 
        nByte(0) = DT_ASCII_ENCRYPT_PW
        ' The data is the 8 ciphertext bytes, each word least significant byte first.
        nByte(1) = 8
        nByte(2) = Cleartext(0) And &HFF
        nByte(3) = (Cleartext(0) >> 8) And &HFF
        nByte(4) = (Cleartext(0) >> 16) And &HFF
        nByte(5) = (Cleartext(0) >> 24) And &HFF
        nByte(6) = Cleartext(1) And &HFF
        nByte(7) = (Cleartext(1) >> 8) And &HFF
        nByte(8) = (Cleartext(1) >> 16) And &HFF
        nByte(9) = (Cleartext(1) >> 24) And &HFF

        Return nByte

    End Function
End Class
