' Writes a byte array to one cell at a relay address through the inherited Write_cell_value helper
' and reports the engine's return code through the Response event. The cell reference and the data
' are settable properties, so one instance can be changed and executed again. Execute clears its
' flags at the start of each run.
Imports C32CSLib

Public Class c32cs_std_write_cell
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    Private mValue() As Byte = {}
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Cell_reference As Integer, ByVal Data() As Byte)
        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        ' Keeps a reference to the caller's array, so changes made to that array before Execute
        ' change what is written.
        mValue = Data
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

    Public Property Courier_data() As Byte()
        Get
            Return mValue
        End Get
        Set(ByVal Value As Byte())
            mValue = Value
        End Set
    End Property

    Public Property CellReference() As Integer
        Get
            Return mCell_ref
        End Get
        Set(ByVal Value As Integer)
            mCell_ref = Value
        End Set
    End Property

    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim comms_response As New c32cs_data
        Dim l_safe_return As Long

        ' Resets both flags so a repeated Execute reports not complete until this run finishes.
        mComplete = False
        mSuccess = False
        ' Retries up to three times on a communications error. Statuses 0, 1 and 3089 all count as
        ' success.
        mSuccess = Me.Write_cell_value(pEngine, Me.mAddress, Me.mCell_ref, Me.mValue, l_safe_return)
        comms_response.c32cs_response_code = mLast_Status
        ' Data carries the raw return code, the same value as the response code, not the written
        ' bytes.
        comms_response.Data = l_safe_return
        If mSuccess Then
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Set before the event so handlers see the request as complete.
        mComplete = True
        RaiseEvent Response(Me, comms_response, mSuccess)
    End Sub

    ''' <summary>
    ''' Does nothing; a started write always runs to completion.
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
