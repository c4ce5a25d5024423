Imports System.Math

''' <summary>
''' Type constants for standard Courier Values
''' </summary>
''' <remarks>
''' - Type constants are from the Courier suite
''' - Does not currently support all Courier types
''' </remarks>
Public Class cdTypes

#Region "Type Constants"

    ' Courier Types
    Public Const TYPE_ASCII_TEXT As Byte = &H18
    ''' <summary>
    ''' These values are compared with byte 0 of a raw value in cdStdValue.Decode_value. A type byte
    ''' not listed here makes that method throw.
    ''' </summary>
    Public Const TYPE_ASCII_PASSWORD As Byte = &H1C
    Public Const TYPE_BINARY_FLAGS As Byte = &H20
    Public Const TYPE_UNSIGNED_INT As Byte = &H24
    Public Const TYPE_SIGNED_INT As Byte = &H28
    Public Const TYPE_COURIER_NUMBER As Byte = &H2C
    Public Const TYPE_DATE_TIME As Byte = &H3C
    Public Const TYPE_MENU_REF As Byte = &H44
    Public Const TYPE_INDEXED_STRING As Byte = &H50
    Public Const TYPE_IFOREIGN_DATA As Byte = &H64
    Public Const TYPE_ENCRYTPED_PASSWORD As Byte = &H6C

#End Region

End Class
