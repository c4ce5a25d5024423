' Reads three identity cells from one relay address with the inherited single-cell reader and
' reports them together through the Response event. Execute reads each cell in turn and combines
' the three outcomes into one success flag. It always sends all three byte arrays. A failed read
' leaves its array as it was before, which is empty on first use, because the helper only writes
' on success.
Imports C32CSLib

Public Class c32cs_Identify_device
    Inherits c32cs_std_read_write
    Implements C32CS.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mDescription() As Byte = {}
    Private mPlant_ref() As Byte = {}
    Private mModel_num() As Byte = {}
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mComplete = False
        mSuccess = False
    End Sub

    Public ReadOnly Property Name() As String Implements C32CS.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    Public ReadOnly Property Relay_description() As Byte()
        Get
            Return mDescription
        End Get
    End Property

    Public ReadOnly Property Relay_plant_ref() As Byte()
        Get
            Return mPlant_ref
        End Get
    End Property

    Public ReadOnly Property Model_number() As Byte()
        Get
            Return mModel_num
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

    Public Sub Execute(ByRef pEngine As C32) Implements C32CS.Ic32cs_Request.Execute
        Dim plant_ref_ok, description_ok, model_num_ok As Boolean
        Dim data_array As New ArrayList
        Dim comms_response As New c32cs_data

        ' Cell references 5, 4 and 6 are read in this order. Each call runs whether or not an
        ' earlier one failed, and each one overwrites mLast_Status.
        plant_ref_ok = Read_cell_value(pEngine, mAddress, 5, mPlant_ref)
        description_ok = Read_cell_value(pEngine, mAddress, 4, mDescription)
        model_num_ok = Read_cell_value(pEngine, mAddress, 6, mModel_num)
        ' All three reads must succeed; one failure fails the whole request.
        If plant_ref_ok AndAlso description_ok AndAlso model_num_ok Then
            mSuccess = True
        Else
            mSuccess = False
        End If

        ' Data order is description, plant reference, then model number, which differs from the
        ' read order. Each array holds a reference byte, a length byte, then the value bytes.
        data_array.Add(mDescription)
        data_array.Add(mPlant_ref)
        data_array.Add(mModel_num)
        ' Holds only the status of the last read (cell 6). If cell 5 fails but cell 6 succeeds,
        ' the response code is zero while Error_number is ERR_GENERAL.
        comms_response.c32cs_response_code = mLast_Status
        comms_response.Data = data_array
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

    Public Sub Abort(ByRef pEngine As C32) Implements C32CS.Ic32cs_Request.Abort
    End Sub

    Public Event Response As C32CS.Ic32cs_Request.ResponseEventHandler Implements C32CS.Ic32cs_Request.Response
End Class
