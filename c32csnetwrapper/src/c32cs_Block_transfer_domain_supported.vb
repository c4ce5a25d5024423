Option Explicit On 
Option Strict On

Imports c32cs.Ic32cs_Request


''' <summary>
''' Request that opens a block transfer on the relay and asks whether it supports one domain. The
''' answer is delivered through the Response event.
''' </summary>
Public Class c32cs_Block_transfer_domain_supported
    Inherits c32cs_block_transfer
    Implements c32cs.Ic32cs_Request


#Region "Member variables"

    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mDomain As UInt32

#End Region


#Region "Public fields"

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

#End Region


#Region "Public methods"

    ''' <summary>
    ''' c32cs_Block_transfer_domain_supported Class constructor
    ''' </summary>
    ''' <param name="Name">Variable to set the name of request for identification on response event</param>
    ''' <param name="Relay_address">Variable to set the device address when accessing the device</param>
    ''' <param name="Domain">Is the top level description of the functions in the unit</param>
    Sub New(ByVal Name As String, _
            ByVal Relay_address As Byte, _
            ByVal Domain As UInt32)

        mName = Name
        mAddress = Relay_address
        mDomain = Domain

        mComplete = False
        mSuccess = False

    End Sub

    ''' <summary>
    ''' The Execute function needs to contain the code to initiate the request this inturn will run in the background until it completes and it will need to contain the call to the response event to deliver the results to the GUI thread, it must also set the Request_complete flag so the engine object will free this request instance from memory, i.e. must be done after the response event delegate call
    ''' </summary>
    ''' <param name="pEngine">Variable reference to the C32CS enine class</param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute

        Dim supported As Boolean
        Dim redData As c32cs_net_wrapper.c32cs_data = New c32cs_net_wrapper.c32cs_data()
        supported = False

        ' Initialise block transfer
        mSuccess = xfer_initialise(pEngine, mAddress)
        If mSuccess = True Then
            'Is the selected domain supported
            supported = xfer_Is_domain_supported(mDomain)
        End If
        ' Data always carries a Boolean. It is False whenever initialisation failed, so a handler
        ' must check success before treating False as "not supported".
        redData.Data = supported
        redData.c32cs_response_code = mLast_Status
        ' Only initialisation affects mSuccess; the domain query result does not. So success with
        ' Data False means the domain is unsupported, not that an error occurred. That is why the
        ' failure text names initialisation.
        If mSuccess = False Then
            redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            redData.Error_description = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE
        Else
            redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        End If

        ' Fire the response event
        mComplete = True
        ' mComplete is set first so that Request_complete already reads True inside Response
        ' handlers.
        RaiseEvent Response(Me, redData, mSuccess)

    End Sub

    ''' <summary>
    ''' Provide a method to use in the application to stop a transfer mid process
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

#End Region


#Region "Events"

    ''' <summary>
    ''' Response event is fired when a response string is received from the device communications
    ''' is passed a c32cs_net_wrapper.C32CS_Data system object along with the object instance that requested it and finally a boolean value to indicate if the request was successful
    ''' </summary>
    Public Event Response(ByVal sender As Object, _
                          ByVal Data As C32CS_net_wrapper.c32cs_data, _
                          ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region


End Class
