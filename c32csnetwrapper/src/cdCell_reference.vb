Imports System.Math

''' <summary>
''' Class to convert cell references into row, column and row-column values. 
''' </summary>
''' <remarks>
''' Created            : 10/08/2009
''' </remarks>
<Serializable()> Public Class cdCell_reference

    ''' <summary>
    ''' Function to get 'column' reference from a Courier value
    ''' </summary>
    ''' <param name="Courier_value"></param>
    ''' <returns>column</returns>
    ''' <remarks></remarks>
    Public Function Decode_column_reference(ByVal Courier_value() As Byte) As Byte
        ' Byte 3 is the column and byte 2 the row; bytes 0 and 1 are not read. The array needs at
        ' least four bytes.
        Return Courier_value(3)
    End Function

    ''' <summary>
    ''' Fucntion to get 'row' reference from a Courier value
    ''' </summary>
    ''' <param name="Courier_value">the Courier value to be passed</param>
    ''' <returns>row</returns>
    ''' <remarks></remarks>
    Public Function Decode_row_reference(ByVal Courier_value() As Byte) As Byte
        Return Courier_value(2)
    End Function

    ''' <summary>
    ''' Fucntion to get unique cell reference from the Courier value
    ''' </summary>
    ''' <param name="Courier_value">The Courier value to be passed</param>
    ''' <returns>Cell reference</returns>
    ''' <remarks></remarks>
    Public Function Decode_cell_reference(ByVal Courier_value() As Byte) As Integer
        ' CInt before the shift is required: on a Byte, VB masks the shift count to 0-7, so << 8
        ' would not shift at all. Example: column &H0A and row &H05 give &H0A05 = 2565.
        Return (CInt(Me.Decode_column_reference(Courier_value)) << 8) + _
            Me.Decode_row_reference(Courier_value)
    End Function

End Class
