''' <summary> The cdNull_values class is used to decode Null values in 
''' binary flags returned by Courier devices </summary>
<Serializable()> Public Class cdNull_values
    ''' <summary>Function to determine if data returned from the Courier device
    ''' is a null value object</summary>
    Public Function Is_null_value(ByVal Courier_data() As Byte) As Boolean
        ' A missing array is reported as a null value.
        If Courier_data Is Nothing Then
            Return True
        End If

        ' The null marker is 0xFF followed by 0x00. Arrays shorter than two bytes are never null
        ' values.
        If Courier_data.Length >= 2 Then
            If Courier_data(0) = &HFF AndAlso Courier_data(1) = &H0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
End Class
