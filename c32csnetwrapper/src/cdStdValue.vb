Imports System.Math

''' <summary>
''' Conversion functions for commonly used Courier types. 
''' </summary>
''' <remarks>
''' Created            : 05/08/2009
''' </remarks>
<Serializable()> Public Class cdStdValue

#Region "Private Properties"

    ''' <summary>
    ''' Layout of every raw value: byte 0 is the type, byte 1 the count of data bytes, and data
    ''' starts at byte 2. The decoders below use literal offsets rather than these constants.
    ''' </summary>
    Private Const TYPE_OFFSET As Integer = 0
    Private Const LENGTH_OFFSET As Integer = 1
    Private Const DATA_OFFSET As Integer = 2

    Private mCourier_units() As String = New String(-1) {}

#End Region

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <remarks>Hard codes the Courier unit array in the object - technically should be in a class constnat table in future</remarks>
    Public Sub New()
        ' Decode_Courier_number indexes this array with byte 5 of the value, so entries must not
        ' be reordered or removed; a unit byte above 38 throws.
        mCourier_units = New String() {"A", "V", "Deg", "Ohms", "W", _
                                       "VA", "VAr", "m", "s", ":1", _
                                       "C", "Hz", "%", "PU", "A2", _
                                       "", "Wh", "VAh", "VArh", "mins", _
                                       "S", "V/Hz", "Hz/s", "mi", "ft", _
                                       "in", "hr", "d", "J", "A2s", _
                                       "m/s", "rev/s", "K", "F", "F", _
                                       "V/s", "wks", "mths", "yrs"}
    End Sub

#Region "Public Interface"

    ''' <summary>
    ''' Generic Courier value conversion function - converts a raw Courier value into usable info.
    ''' </summary>
    ''' <param name="Courier_value"></param>
    ''' <returns>Cell value data</returns>
    ''' <remarks></remarks>
    Public Function Decode_value(ByRef Courier_value() As Byte) As Object

        Dim cell_value As Object = Nothing
        Dim nulls As New cdNull_values

        ' Null values return Nothing before the type byte is read, and an empty array also returns
        ' Nothing.
        If nulls.Is_null_value(Courier_value) Then Return Nothing

        If Courier_value.Length < 1 Then Return Nothing

        '--------------------------------------------------------------------------
        ' Use the first byte in Courier_value to demux the response to a decode 
        ' handler
        '--------------------------------------------------------------------------
        Dim Courier_type As Byte = Courier_value(0)

        ' Both password types decode as plain text. Indexed strings return their index number, not
        ' text, and menu references and binary flags return plain unsigned integers.
        Select Case Courier_type

            Case cdTypes.TYPE_ASCII_TEXT : cell_value = Decode_ASCII_text(Courier_value)
            Case cdTypes.TYPE_ASCII_PASSWORD : cell_value = Decode_ASCII_text(Courier_value)
            Case cdTypes.TYPE_ENCRYTPED_PASSWORD : cell_value = Decode_ASCII_text(Courier_value)

            Case cdTypes.TYPE_BINARY_FLAGS : cell_value = Decode_binary_flags(Courier_value)

            Case cdTypes.TYPE_UNSIGNED_INT : cell_value = Decode_unsigned_integer(Courier_value)
            Case cdTypes.TYPE_SIGNED_INT : cell_value = Decode_signed_integer(Courier_value)

            Case cdTypes.TYPE_COURIER_NUMBER : cell_value = Decode_Courier_number(Courier_value)

            Case cdTypes.TYPE_DATE_TIME : cell_value = Decode_Date_and_time(Courier_value)
            Case cdTypes.TYPE_MENU_REF : cell_value = Decode_menu_location(Courier_value)

            Case cdTypes.TYPE_INDEXED_STRING : cell_value = Decode_unsigned_integer(Courier_value)

            Case cdTypes.TYPE_IFOREIGN_DATA : cell_value = Decode_Foreign_Data(Courier_value)

            ' An unknown type throws instead of returning Nothing, so callers must guard any cell
            ' whose type is not in cdTypes.
            Case Else : Throw New Exception("cdStdValue::Decode_value() was passed unsupported Courier type 0x" & Hex(Courier_value(0)) & "...")

        End Select

        Return cell_value

    End Function

    ''' <summary>
    ''' Return the Courier type code from the raw Courier data
    ''' </summary>
    ''' <param name="Courier_data"></param>
    ''' <returns>Courier type code of the data</returns>
    ''' <remarks></remarks>
    Public Function Get_Courier_data_type(ByVal Courier_data() As Byte) As Byte

        ' No length check: an empty array throws.
        Return Courier_data(0)

    End Function

    ''' <summary>
    ''' Return the Courier data length from the raw Courier data
    ''' </summary>
    ''' <param name="Courier_data"></param>
    ''' <returns>length of data sent in the following bytes</returns>
    ''' <remarks></remarks>
    Public Function Get_Courier_data_length(ByVal Courier_data() As Byte) As Byte

        ' Returns the length byte as sent, without checking it against the array size.
        Return Courier_data(1)

    End Function

#End Region

#Region "Private implementation"

    ''' <summary>
    ''' Converts from Courier values to ACSII text.
    ''' </summary>
    ''' <param name="Courier_value"></param>
    ''' <returns>ASCII text representation of the value</returns>
    ''' <remarks></remarks>
    Private Function Decode_ASCII_text(ByRef Courier_value() As Byte) As String

        Dim ASCII_char As Char
        Dim text_value As String = ""
        Dim cc As New cdCharSet

        '-----------------------------------------------------------------------
        ' Loop through the block and get each character information out in 
        ' turn, last to first 
        '-----------------------------------------------------------------------
        Dim block_length As Integer = Courier_value(1)

        ' Bytes are read from the last data byte back to byte 2 and prepended, so the text comes
        ' out in forward order. A length byte of zero gives an empty string; one larger than the
        ' data throws.
        While block_length > 0

            block_length -= 1

            ASCII_char = cc.Convert_Courier_character(Courier_value(2 + block_length))

            text_value = ASCII_char.ToString() & text_value

        End While

        Return text_value

    End Function

    ''' <summary>
    ''' Converts from Courier values to Foreign Data.
    ''' </summary>
    ''' <param name="Courier_value">Encoded value</param>
    ''' <returns>Foreign Data text representation of the value (changed to ASCII Hex)</returns>
    ''' <remarks></remarks>
    Private Function Decode_Foreign_Data(ByRef Courier_value() As Byte) As String

        Dim ASCII_char As Char
        Dim text_value As String = ""
        Dim cc As New cdCharSet

        '-----------------------------------------------------------------------
        ' Loop through the block and get each character information out in 
        ' turn, last to first 
        '-----------------------------------------------------------------------
        Dim block_length As Integer = Courier_value(1)

        While block_length > 0

            block_length -= 1

            ' Same back-to-front walk as Decode_ASCII_text, but each byte goes through
            ' Convert_Courier_Foreign.
            ASCII_char = cc.Convert_Courier_Foreign(Courier_value(2 + block_length))

            text_value = ASCII_char.ToString() & text_value

        End While

        Return text_value

    End Function

    ''' <summary>
    ''' Trivial conversion function for unsigned integer values
    ''' </summary>
    ''' <param name="Courier_value">Encoded value (an unsigned integer)</param>
    ''' <returns>Value as an unsigned 32 bit integer</returns>
    ''' <remarks></remarks>
    Private Function Decode_unsigned_integer(ByRef Courier_value() As Byte) As UInt32

        Dim i As Integer
        Dim BlockMultiplier As UInt32
        Dim DecodedValue As UInt32 = 0

        '-----------------------------------------------------------------------
        ' Set each value into the result dealing with the possible presence of
        ' multiple bytes by multiplying each byte by the appropriate factor of
        ' 256
        ' 
        ' Example: &H00& * 256 ^ 3 + &H03& * 256 ^ 2 + &H0B& * 256 ^ 1 + &HE1& * 256 ^ 0
        ' Result2 := 0& * ((((256& * 256&) * 256&) * 256&) + &H3& ((256& * 256&) * 256&) + &HB& * (256& * 256&) + &HE1& = 205273

        ' However, we need the reverse, parsing from the back.  Also ensure that non multi-byte
        ' numbers are properly parsed
        '-----------------------------------------------------------------------

        ' get the length of the number (the number will be stored like this:
        ' "9" =  04 24 01 09
        ' "551" =  05 24 02 05 27

        Dim block_length As Integer = Courier_value(1)

        While block_length > 0

            block_length -= 1

            ' Little-endian: the byte at offset 2 is least significant. Example: 24 02 27 02 gives
            ' &H27 + &H02 * 256 = 551.
            BlockMultiplier = CType(IIf(block_length > 0, 1 << (block_length * 8), 1), UInt32)

            DecodedValue = DecodedValue + (Courier_value(2 + block_length) * BlockMultiplier)

        End While

        Return DecodedValue

    End Function

    ''' <summary>
    ''' Trivial conversion function for signed integer values
    ''' </summary>
    ''' <param name="Courier_value">encoded value (Signed integer)</param>
    ''' <returns>value as a 64 bit signed integer</returns>
    ''' <remarks></remarks>
    Private Function Decode_signed_integer(ByRef Courier_value() As Byte) As Int64

        Dim block_length As Integer
        Dim negative As Boolean
        Dim inverted_Value() As Byte

        Dim Result As Int64 = 0

        ReDim inverted_Value(-1)

        ' this is the top bit of the last octet - indicates whether this is a negative or positive number
        negative = IIf(Courier_value(2 + (Courier_value(1) - 1)) And &H80, True, False)

        ' The sign comes from bit 7 of the last data byte, the most significant in this
        ' little-endian layout. The copy has the input's length, so the unsigned decoder sees the
        ' same type and length bytes.
        ReDim Preserve inverted_Value(Courier_value.Length - 1)

        ' the first values of the Courier value and the length are unchanged
        inverted_Value(0) = Courier_value(0)
        inverted_Value(1) = Courier_value(1)

        ' if the value is a negative number, then convert it into an unsigned number, by 
        ' inverting all the bits in each of the octets that comprise the signed number
        If negative Then

            ' negate all the bytes and try again
            For block_length = 2 To 2 + (Courier_value(1) - 1)
                ' Ones' complement of each data byte; the result below adds the one back.
                inverted_Value(block_length) = CType(&HFFS, Byte) And (Not Courier_value(block_length))
            Next

        Else

            '-------------------------------------------------------------------------------------------------
            ' If positive, no bits are changed as the number is already an unsigned value, so in effect
            ' just make a copy of the array.  Not efficient, but more readable than less code, and best
            ' addressed by having a Decode_integer(bRequired_result as byte) function
            '-----------------------------------------------------------------------------------------------
            For block_length = 2 To 2 + (Courier_value(1) - 1)
                inverted_Value(block_length) = Courier_value(block_length)
            Next

        End If

        ' Now call the unsigned integer decode function to decode what is really the 
        ' unsigned value.
        Dim unsigned_value As UInt32 = Decode_unsigned_integer(inverted_Value)

        ' If the relay response is negative, return it with a negative value
        If negative Then

            ' Two's complement rebuilt from the ones' complement. Example: 28 01 FE is negative
            ' and inverts to 01, giving -(1 + 1) = -2.
            Result = -(unsigned_value + 1)

        Else

            Result = unsigned_value

        End If

        ' return the value
        Return Result

    End Function

    ''' <summary>
    ''' Converts from Courier values into bianry flags - immediately returns unsigned integer
    ''' </summary>
    ''' <param name="Courier_value">Enncoded value (binary flags)</param>
    ''' <returns>Object as an unsigned 32 bit integer</returns>
    ''' <remarks></remarks>
    Private Function Decode_binary_flags(ByRef Courier_value() As Byte) As UInt32
        Return Me.Decode_unsigned_integer(Courier_value)
    End Function

    ''' <summary>
    ''' Converts from Courier values into Courier numbers
    ''' </summary>
    ''' <param name="Courier_value">Encoded value (Courier number)</param>
    ''' <returns>ArrayList containing the value (as a double) and the units</returns>
    ''' <remarks></remarks>
    Private Function Decode_Courier_number(ByRef Courier_value() As Byte) As ArrayList

        Dim response_value As New ArrayList
        Dim double_value As Double
        Dim scaling_factor As Integer
        Dim base_value As Integer

        ' Byte 4 minus 126 is the power of ten, and bytes 2-3 hold a 15-bit magnitude, low byte
        ' first. Example: 2C 04 F4 01 7D 00 gives 500 * 10^-1 = 50.0 with unit "A".
        scaling_factor = Courier_value(4) - 126

        base_value = ((Courier_value(3) And &H7F) * 256) + Courier_value(2)

        double_value = base_value * (10 ^ scaling_factor)

        ' Bit 7 of byte 3 is a sign flag on the magnitude, not two's complement, so that bit set
        ' with a zero magnitude gives -0.0.
        double_value *= IIf(Courier_value(3) And &H80, -1.0, 1.0)

        response_value.Add(double_value)

        ' List order: the value as a Double first, then the unit text.
        response_value.Add(Me.mCourier_units(Courier_value(5)))

        Return response_value

    End Function

    ''' <summary>
    ''' Converts from Courier values into date/time string
    ''' </summary>
    ''' <param name="Courier_value">Encoded value (DateTime)</param>
    ''' <returns>Array list containing the date and time</returns>
    ''' <remarks></remarks>
    Private Function Decode_Date_and_time(ByRef Courier_value() As Byte) As ArrayList

        Dim cdDate(2) As Integer
        Dim cdTime(3) As Integer

        ' Bytes 2-3 hold milliseconds within the minute, low byte first, and are split below into
        ' seconds and milliseconds. Example: &H18, &H79 is 31000, giving 31 s and 0 ms.
        Dim response_value As New ArrayList

        ' Perform decoding for mSeconds
        cdTime(3) = (CInt(Courier_value(3)) << 8) + Courier_value(2)

        ' seconds - integer division 1000 is larger
        cdTime(2) = IIf(cdTime(3) > 999, cdTime(3) \ 1000, 0)

        ' mseconds - integers are so simple
        cdTime(3) = cdTime(3) Mod 1000

        ' Each mask keeps only the low bits of its byte; the higher bits are discarded.
        cdTime(1) = Courier_value(4) And &H3F  ' Minutes
        cdTime(0) = Courier_value(5) And &H1F  ' Hours

        cdDate(0) = Courier_value(6) And &H1F  ' Days
        cdDate(1) = Courier_value(7) And &HF   ' Month
        ' The year is the raw byte, with no base added.
        cdDate(2) = Courier_value(8)           ' Year

        ' List order: the date array (day, month, year), then the time array (hours, minutes,
        ' seconds, milliseconds).
        response_value.Add(cdDate)
        response_value.Add(cdTime)

        Return response_value

    End Function

    ''' <summary>
    ''' Converts from Courier values into menu location - immediately returns unsigned integer.
    ''' </summary>
    ''' <param name="Courier_value">Encoded value</param>
    ''' <returns>Object as an unsigned 32 bit integer</returns>
    ''' <remarks></remarks>
    Private Function Decode_menu_location(ByRef Courier_value() As Byte) As UInt32
        ' For a two-byte value this equals cdCell_reference.Decode_cell_reference: byte 3 times
        ' 256 plus byte 2.
        Return Me.Decode_unsigned_integer(Courier_value)
    End Function

#End Region

End Class
