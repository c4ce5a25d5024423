Public Class ceCellReference

    ''' <summary>
    ''' Column goes in the high byte and row in the low byte: Col 3, Row 7 gives 0x0307.
    ''' </summary>
    Public Function Encoded_cell_reference(ByVal Col As Byte, ByVal Row As Byte) As Integer

        Return (CInt(Col) << 8) + Row 'Shifts the Col value 8 bits and adds the row value to make it in the form 0xC5R7

    End Function

End Class
