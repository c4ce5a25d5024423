Imports c32cs

''' <summary>
''' Implementation of Changing a Relay Address for c32cs.net
''' </summary>
''' <remarks>
''' Created date : 18-01-2012
''' </remarks>
Public Class c32cs_Change_address
	Implements Ic32cs_Request

#Region "Private Properties"

	Private mName As String

	Private mSerial_number As String

	Private mOld_address As Byte

	Private mNew_address As Byte

	Private mComplete As Boolean

	Private mSuccess As Boolean
#End Region

#Region "Constructor"
	''' <summary>
	''' Public class constructor.
	''' </summary>
	''' <param name="Name">Human readable name for the request (optional)</param>
	''' <param name="Relay_serial">CS serial of the relay to be addresses (must be respected) </param>
	''' <param name="Old_address">Old Courier address </param>
	''' <param name="New_address">New Courier Address for the relay</param>
	''' <remarks></remarks>
	Public Sub New(ByVal Name As String, ByVal Relay_serial As String, _
				   ByVal Old_address As Byte, ByVal New_address As Byte)
		mName = Name
		' The serial goes to the engine together with both addresses; the constructor checks none
		' of them.
		mSerial_number = Relay_serial
		mOld_address = Old_address
		mNew_address = New_address
		mComplete = False
		mSuccess = False
	End Sub
#End Region

#Region "Public Interface"

	''' <summary>
	''' Request human readable name 
	''' </summary>
	''' <value>Human readable name for the Courier request</value>
	''' <remarks></remarks>
	Public ReadOnly Property Name() As String Implements Ic32cs_Request.Name
		Get
			Return mName
		End Get
	End Property

	''' <summary>
	''' Request current target address. Will return the old Courier address.
	''' </summary>
	''' <value>Address of the relay being targeted for this address change</value>
	''' <remarks></remarks>
	Public ReadOnly Property Relay_address() As Byte
		Get
			' Still the old address after a successful change; the new one is in
			' New_relay_address.
			Return mOld_address
		End Get
	End Property

	''' <summary>
	''' New Courier address for the targed relay
	''' </summary>
	''' <value>Courier address to be ised for the relay after the address change</value>
	''' <remarks></remarks>
	Public ReadOnly Property New_relay_address() As Byte
		Get
			Return mNew_address
		End Get
	End Property

	''' <summary>
	''' Serial number of the relay to be addressed
	''' </summary>
	''' <value>String representation of the relay CS serial number</value>
	''' <remarks></remarks>
	Public ReadOnly Property Serial_number() As String
		Get
			Return mSerial_number
		End Get
	End Property

	''' <summary>
	''' Request completed flag
	''' </summary>
	''' <value>Returns TRUE if the request has been completed</value>
	''' <remarks></remarks>
	Public ReadOnly Property Request_complete() As Boolean
		Get
			Return mComplete
		End Get
	End Property

	''' <summary>
	''' Request successful flag
	''' </summary>
	''' <value>Returns TRUE is the Request is successful</value>
	''' <remarks></remarks>
	Public ReadOnly Property Request_Successful() As Boolean
		Get
			Return mSuccess
		End Get
	End Property


	''' <summary>
	''' Execute the relay address change
	''' </summary>
	''' <param name="pEngine">COM32SC engine that will be used to execute the command</param>
	''' <remarks></remarks>
	Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Execute

		Dim Response_data As New c32cs_data

		Response_data.c32cs_response_code = pEngine.ChangeDeviceAddress(mOld_address, mNew_address, mSerial_number)

		' C32CS_RESPONSE_ADDR_UPDATED also counts as success, alongside C32CS_RESPONSE_SUCCESS.
		mSuccess = IIf(Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SUCCESS _
					   Or Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_ADDR_UPDATED, _
					   True, False)

		If mSuccess Then
			Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
			Response_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
		Else
			' Serial rejections and a duplicate address map to ERR_ADDR_CHANGE_FAILED; every other
			' code maps to ERR_GENERAL. The exact code remains in c32cs_response_code for callers
			' that need the cause.
			If Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SER1_REJECTED _
					   Or Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SER2_REJECTED _
					   Or Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SER3_REJECTED _
					   Or Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SER4_REJECTED _
					   Or Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SER5_REJECTED _
					   Or Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_DUPLICATE_ADDR Then

				Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_ADDR_CHANGE_FAILED
				Response_data.Error_description = My.Resources.C32CS_DATA_ERR_FAILED_ADDR_CHANGE
			Else
				Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
				Response_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
			End If

		End If

		' Set before the event, so handlers see the request as complete.
		mComplete = True

		' Data is never set for this request; callers rely on the error fields and the response
		' code.
		RaiseEvent Response(Me, Response_data, mSuccess)

	End Sub

	''' <summary>
	''' Abort an in-progrss Relay Address Change request
	''' </summary>
	''' <param name="pEngine">COM32SC engine being used to execute the command</param>
	''' <remarks></remarks>
	Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Abort

	End Sub

	''' <summary>
	''' Generic response event handler
	''' </summary>
	''' <remarks>Raised with the request object, the response details in a c32cs_data object and the success/failure of the request</remarks>
	Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
#End Region

End Class
