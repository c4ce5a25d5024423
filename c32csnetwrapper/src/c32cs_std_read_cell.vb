' Reads one cell at a given relay address and cell reference through the inherited Read_cell_value
' helper. It reports the resulting bytes through the Response event and Courier_data. The helper
' leaves its final engine status in the shared mLast_Status field, and Execute copies that into
' the response code.
Imports C32CSLib

Public Class c32cs_std_read_cell
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    ''' <summary>
    ''' Empty until a successful read. The helper then replaces it with a reference byte, a length
    ''' byte and the value bytes. A failed read leaves it untouched.
    ''' </summary>
    Private mValue() As Byte = {}
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Cell_reference As Integer)
        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mComplete = False
        mSuccess = False
    End Sub

    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property

    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property

    Public ReadOnly Property Courier_data() As Byte()
        Get
            Return mValue
        End Get
    End Property

    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim comms_response As New c32cs_data

        ' mLast_Status must be read after this call, since the helper sets it.
        mSuccess = Me.Read_cell_value(pEngine, Me.mAddress, Me.mCell_ref, Me.mValue)
        comms_response.c32cs_response_code = mLast_Status
        ' Sent even on failure. It then holds the previous contents: empty, or the bytes from an
        ' earlier successful run.
        comms_response.Data = mValue
        If mSuccess Then
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        RaiseEvent Response(Me, comms_response, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
