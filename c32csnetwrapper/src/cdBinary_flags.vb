''' <summary> The cdBinary_flags class is used to decode Binary Flags returned by
''' Courier devices </summary>
<Serializable()> Public Class cdBinary_flags
    Const TYPE_OFFSET As Integer = 0
    Const LENGTH_OFFSET As Integer = 1
    Const DATA_OFFSET As Integer = 2

    ''' <summary>Function to determine if data returned from the Courier device
    ''' is a binary flag type</summary>
    Public Function Is_binary_flag_data(ByVal Courier_data() As Byte) As Boolean
        ' Only byte 0 is checked against 0x20, the same type code Encode_value uses for binary
        ' flags. An empty array throws IndexOutOfRangeException.
        Return IIf(Courier_data(TYPE_OFFSET) = cdTypes.TYPE_BINARY_FLAGS, True, False)
    End Function

    ''' <summary>Function to determine the state of a bit in a binary flag object</summary>
    Public Function Get_flag_state(ByVal Courier_data() As Byte, _
                                   ByVal Flag_number As Integer) As Boolean
        Dim XCourier As New cdStdValue
        Dim bValue As UInteger
        Dim nMask As UInteger
        ' Flag_number is 1-based and meaningful for 1 to 32: flag 1 gives mask 1 and flag 3 gives
        ' mask 4.
        nMask = 1UI << (Flag_number - 1)
        ' the Courier value requires a reference 
        bValue = XCourier.Decode_value(Courier_data)
        Return IIf((bValue And nMask) = 0, False, True)
    End Function
End Class
