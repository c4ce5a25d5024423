''' <summary>Defines constants for standard encodings</summary>
Public MustInherit Class ceStandard
   ' Constant size definitions
   Protected Const TYPE_OFFSET As Integer = 0
   ''' <summary>
   ''' The encoders built on these constants lay out packets with the type byte at 0, the length
   ''' byte at 1 and data from 2.
   ''' </summary>
   Protected Const LENGTH_OFFSET As Integer = 1
   Protected Const DATA_OFFSET As Integer = 2
   Protected Const DT_ASCII_PW As Byte = &H1C
   Protected Const DT_DATE_TIME As Byte = &H3C
   Protected Const DT_IFOREIGN_DATA As Byte = &H64
   Protected Const DT_ASCII_ENCRYPT_PW As Byte = &H6C
End Class
