' Reads the status byte of one device at a relay address with a single engine call, with no
' polling loop. It reports that byte through the Response event and the Device_status property.
Imports C32CSLib

Public Class c32cs_Poll_status
    Implements c32cs.Ic32cs_Request
    Private mName As String
    Private mAddress As Byte
    Private mStatus As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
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

    Public ReadOnly Property Device_status() As Byte
        Get
            Return mStatus
        End Get
    End Property

    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim comms_response As New c32cs_data
        ' Preset to 255 before the ByRef call, so 255 is what callers see if the engine leaves the
        ' value unwritten.
        mStatus = 255
        With comms_response
            .c32cs_response_code = pEngine.GetDeviceStatus(mAddress, mStatus)
        End With
        ' The status is attached as Data whether or not the call succeeded.
        comms_response.Data = mStatus
        ' Only a zero response code counts as success.
        mSuccess = IIf(comms_response.c32cs_response_code = 0, True, False)
        If mSuccess Then
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Marked complete before the event so handlers that check Request_complete see true.
        mComplete = True
        RaiseEvent Response(Me, comms_response, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
