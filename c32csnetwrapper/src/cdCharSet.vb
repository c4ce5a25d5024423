''' <summary>The cdCharSet class is used to decode standard foreign characters from
''' value and text objects.  Foreign characters are in the range decimal 127 to
''' decimal 255.</summary>
<Serializable()> Public Class cdCharSet
    ''' <summary>
    ''' Maps device bytes 127 to 255 to Unicode characters, with index = byte - 127. It has 133
    ''' entries, so every byte up to 255 (index 128) has one. The trailing entries are spaces.
    ''' ceStdValue keeps an identical copy for encoding, so both tables must change together.
    ''' </summary>
    Dim mCourier_chars() As Char = {}
    '*******************************************
    ' constructor function
    '******************************************
    Sub New()
        mCourier_chars = New Char() {ChrW(&HC0), ChrW(&HC1), ChrW(&HC4), ChrW(&HC7), ChrW(&HC8), ChrW(&HC9), ChrW(&HCA), ChrW(&HCB), ChrW(&HCE), ChrW(&HCF), ChrW(&HD1), ChrW(&HD4), ChrW(&HD6), ChrW(&HD9), ChrW(&HDB), ChrW(&HDC), ChrW(&HDF), ChrW(&HE0), ChrW(&HE1), ChrW(&HE4), ChrW(&HE7), ChrW(&HE8), ChrW(&HE9), ChrW(&HEA), ChrW(&HEB), ChrW(&HEE), ChrW(&HEF), ChrW(&HF1), ChrW(&HF4), ChrW(&HF6), ChrW(&HF9), ChrW(&HFB), ChrW(&HFC), ChrW(&HCD), ChrW(&HD3), ChrW(&HED), ChrW(&HF3), ChrW(&HC5), ChrW(&HE5), ChrW(&HD8), ChrW(&HF8), ChrW(&HE3), ChrW(&HF5), ChrW(&H10C), ChrW(&H10D), ChrW(&H10E), ChrW(&H10F), ChrW(&H11A), ChrW(&H11B), ChrW(&H147), ChrW(&H148), ChrW(&H158), ChrW(&H159), ChrW(&H160), ChrW(&H161), ChrW(&H164), ChrW(&H165), ChrW(&HDA), ChrW(&HFA), ChrW(&H16C), ChrW(&H16F), ChrW(&HDD), ChrW(&HFD), ChrW(&H17D), ChrW(&H17E), ChrW(&H104), ChrW(&H106), ChrW(&H118), ChrW(&H141), ChrW(&H143), ChrW(&H15A), ChrW(&H179), ChrW(&H17B), ChrW(&H105), ChrW(&H107), ChrW(&H119), ChrW(&H142), ChrW(&H144), ChrW(&H15B), ChrW(&H17A), ChrW(&H17C), ChrW(&H411), ChrW(&H413), ChrW(&H414), ChrW(&H416), ChrW(&H417), ChrW(&H418), ChrW(&H419), ChrW(&H41B), ChrW(&H41F), ChrW(&H424), ChrW(&H426), ChrW(&H427), ChrW(&H428), ChrW(&H429), ChrW(&H42A), ChrW(&H42B), ChrW(&H42D), ChrW(&H42E), ChrW(&H42F), ChrW(&HC2), ChrW(&HE2), ChrW(&H15E), ChrW(&H15F), ChrW(&H3B9), ChrW(&H130), ChrW(&H11E), ChrW(&H11F), ChrW(&HBA), ChrW(&HB5), ChrW(&H3A9), " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c, " "c}
    End Sub
    '******************************************************************************************
    ' Convert_Courier_character() converts standard characters in the INCLUSIVE range 127 to 255
    ' into foreign characters.
    ' Parameter:
    '    cCharacter: Input character byte (usually represented in decimal)
    ' Return values:
    '    cCharacter>126: Standard foreign character relative to character set file
    '    cCharacter of any other value  : No change
    '*****************************************************************************************
    Public Overridable Function Convert_Courier_character(ByVal cCharacter As Byte) As Char
        If cCharacter > 126 Then
            ' For example, byte 127 gives index 0 (U+00C0) and byte 128 gives index 1 (U+00C1).
            Return mCourier_chars(cCharacter - 127)
        Else
            Return ChrW(cCharacter)
        End If
    End Function

    Public Overridable Function Convert_Courier_character(ByVal cCharacter As Char) As Char
        ' Asc uses the system ANSI code page, so the byte depends on locale. Convert.ToByte throws
        ' OverflowException when the code falls outside 0 to 255.
        Dim fByte As Byte = Convert.ToByte(Asc(cCharacter))
        Return Convert_Courier_character(fByte)
    End Function

    ''' <summary>This function translates a string object with CDC4 encoding to windows
    ''' ANSI encoding with foreign characters mapped windows characters, based on
    ''' locale settings.  To display the resulting string, you will need to make sure
    ''' that the font settings in your application picks up alternative characters, 
    ''' otherwise they will appear as boxes</summary>
    Public Overridable Function Convert_Courier_string(ByVal Courier_string As String) As String
        ' Need to convert any extended characters that match 
        ' courier_course character set file
        Dim c_string() As Char = Courier_string.ToCharArray()
        ' A Nothing string fails at ToCharArray above. An empty string skips the loop and returns
        ' an empty string.
        Dim cIndex As Integer
        Dim returnString As String = ""

        For cIndex = 0 To c_string.Length - 1
            c_string(cIndex) = Convert_Courier_character(c_string(cIndex))
        Next

        returnString = New String(c_string)
        Return returnString
    End Function

    ''' <summary>The Convert_Courier_Foreign method returns a a single byte for 
    ''' communicating foreign characters.  If you want to display the character
    ''' using the foreign character set, you will need to make sure that the font 
    ''' setting in your application picks up alternative characters, otherwise they 
    ''' will be triangles.</summary> 
    Public Overridable Function Convert_Courier_Foreign(ByVal cCharacter As Byte) As Char
        ' No table lookup happens here: the byte value is returned as the same code point, unlike
        ' Convert_Courier_character.
        Return ChrW(cCharacter)
    End Function
End Class
