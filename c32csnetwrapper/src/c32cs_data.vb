Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Clone copies the object by serialising it, so this attribute is required. Whatever is stored
''' in Data must also be serialisable, or Clone throws.
''' </summary>
<Serializable()> _
Public Class c32cs_data
    Implements ICloneable

    Private mData As Object
    Private mC32CS_response As Long
    Private mErrno As c32cs_data_ERROR
    Private mErr_desc As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Courier data type codes handed to Courier_formatter.Format_value. UINT_0x000D prints a
    ''' number as four hex digits in brackets, for example a cell reference as [BF03].
    ''' </summary>
    Public Enum FORMAT_TYPE As Byte
        UINT_0x000D = 68
    End Enum

    Public Enum c32cs_data_ERROR

        'Unique C32CS layer error messages...
        ERR_OK = 0
        ERR_NONE = 0
        ERR_GENERAL = 1
        ERR_BAD_FILE_FORMAT = 3
        ERR_COULD_NOT_SAVE = 4
        ERR_UNSUPPORTED_MODEL = 5
        ERR_NO_EVENTS = 6
        ERR_NOT_SUPPORTED = 7
        ERR_SETTINGS_TRANSFER_WARNINGS = 8
        ERR_NOT_RESETABLE = 9
        ERR_TIME_SYNCH_FAILED = 10
        ERR_ADDR_CHANGE_FAILED = 11
        ERR_VERSION_NOT_SUPPORTED = 12
        ERR_NO_ACCESS = 13

        'Courier protocol error messages...
        ERR_PASSWORD_REQUIRED = 14          'Password required
        ERR_REFERENCE_NOT_SUPPORTED = 15    'Reference setting not supported
        ERR_SETTINGS_FAILED = 16            'Settings failed verification

        'Generic resp for MODBUS errors, allow only 1 outstanding operation...
        ERR_ANOTHER_IN_PROGRESS = 17

        ''' <summary>
        ''' ERR_ABORTED is declared last but its value is 2. Code that maps numbers to these
        ''' names must go by value, not by declaration order.
        ''' </summary>
        ERR_ABORTED = 2

    End Enum

    ''' <summary>
    ''' Typed as Object so a request can return any payload. Callers must cast it to the type
    ''' that request produces.
    ''' </summary>
    Public Property Data() As Object
        Get
            Return mData
        End Get
        Set(ByVal value As Object)
            mData = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the raw engine result, alongside the mapped Error_number.
    ''' </summary>
    Public Property c32cs_response_code() As Long
        Get
            Return mC32CS_response
        End Get
        Set(ByVal value As Long)
            mC32CS_response = value
        End Set
    End Property

    Public Property Error_number() As c32cs_data_ERROR
        Get
            Return mErrno
        End Get
        Set(ByVal value As c32cs_data_ERROR)
            mErrno = value
        End Set
    End Property

    Public Property Error_description() As String
        Get
            Return mErr_desc
        End Get
        Set(ByVal value As String)
            mErr_desc = value
        End Set
    End Property

    ''' <summary>
    ''' This is a deep copy. Data and all its referenced objects are rebuilt from the stream, so
    ''' changes to the clone never reach the original.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone

        Dim clone_class As c32cs_data
        Dim stream As New MemoryStream
        Dim formatter As New BinaryFormatter
        formatter.Serialize(stream, Me)
        ' The stream must be rewound after writing. Otherwise Deserialize starts at the end
        ' and fails.
        stream.Seek(0, SeekOrigin.Begin)
        clone_class = CType(formatter.Deserialize(stream), c32cs_data)
        stream.Close()
        Return clone_class

    End Function

End Class
