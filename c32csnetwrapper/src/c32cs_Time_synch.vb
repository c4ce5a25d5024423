Imports c32cs

''' <summary>
''' Implementation of Time Synhronisation for c32cs.net
''' </summary>
''' <remarks>
''' Created date : 18-01-2012
''' </remarks>
Public Class c32cs_Time_synch
	Implements Ic32cs_Request

#Region "Private Properties"

	Private mName As String

	Private mAddress As Byte

	Private mSystem_time As Date

	Private mCourier_time() As Byte

	Private mUse_sys_time As Boolean

	Private mSummer_time As Boolean

	Private mComplete As Boolean

	Private mSuccess As Boolean

#End Region

#Region "Constructor"
	''' <summary>
	''' Public class constructor.
	''' </summary>
	''' <param name="Name">Human readable name for the request (optional)</param>
	''' <param name="Relay_address">Courier Address of the relay to be targeted </param>
	''' <param name="Use_system_time">Flag to define whether the systme time or the forced time is used </param>
	''' <remarks></remarks>
	Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Use_system_time As Boolean)
		' An empty array, so mCourier_time is never Nothing before the first Execute.
		ReDim mCourier_time(-1)
		mName = Name
		mAddress = Relay_address
		mUse_sys_time = Use_system_time
		' If Use_system_time is False and no forced time is set, this construction-time value is
		' the one sent.
		mSystem_time = Date.Now
		mSummer_time = False
		mComplete = False
		mSuccess = False
	End Sub
#End Region

#Region "Private Methods"

	''' <summary>
	''' Convert a date to its Courier data format
	''' </summary>
	''' <param name="The_date">System date to be converted</param>
	''' <returns>Byte array of the date in Courier format</returns>
	''' <remarks></remarks>
	Private Function Get_date_time_Courier_frame(ByVal The_date As Date) As Byte()

		Dim SystemDateAndTime As ceDateTime = New ceDateTime

		' mSummer_time is read when the frame is built during Execute, so changing Summer_time
		' after construction still takes effect.
		Return SystemDateAndTime.Encode_DateTime(The_date, mSummer_time)

	End Function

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
	''' Request target address
	''' </summary>
	''' <value>Address of the relay being targeted for this time sync.</value>
	''' <remarks></remarks>
	Public ReadOnly Property Relay_address() As Byte
		Get
			Return mAddress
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
	''' Use system time flag
	''' </summary>
	''' <value>Flag to dictate whether the system time is used, or is something else </value>
	''' <remarks></remarks>
	Public Property Use_system_time() As Boolean
		Get
			Return mUse_sys_time
		End Get
		Set(ByVal value As Boolean)
			mUse_sys_time = value
		End Set
	End Property

	''' <summary>
	''' Force a date and time to be synched with the relay
	''' </summary>
	''' <value>A date and time value to be used to synch the relay</value>
	''' <remarks>Can be used to help random number generation in the relay, or for using UTC time</remarks>
	Public Property Forced_date_and_time() As Date
		Get
			' After an Execute that used system time, this returns the time actually sent.
			Return mSystem_time
		End Get
		Set(ByVal value As Date)
			' Only used when Use_system_time is False; otherwise Execute overwrites it.
			mSystem_time = value
		End Set
	End Property

	''' <summary>
	''' Summer Time flag
	''' </summary>
	''' <value>Used to set whether summer time transitions are  to be taken into account or not.</value>
	''' <remarks></remarks>
	Public Property Summer_time() As Boolean
		Get
			Return mSummer_time
		End Get
		Set(ByVal value As Boolean)
			mSummer_time = value
		End Set
	End Property

	''' <summary>
	''' Execute the Time Synchronisation
	''' </summary>
	''' <param name="pEngine">COM32SC engine that will be used to execute the command</param>
	''' <remarks></remarks>
	Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Execute

		Dim Response_data As New c32cs_data

		' Taken at Execute rather than at construction, so time spent waiting in a queue does not
		' skew the relay clock.
		If mUse_sys_time Then mSystem_time = Date.Now

		mCourier_time = Get_date_time_Courier_frame(mSystem_time)

		Response_data.c32cs_response_code = pEngine.SetRealTime(mAddress, mCourier_time)

		' Only C32CS_RESPONSE_SUCCESS counts; the raw code stays in the response either way.
		mSuccess = IIf(Response_data.c32cs_response_code = c32cs_response_codes.C32CS_RESPONSE_SUCCESS, True, False)

		If mSuccess Then
			Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
			Response_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
			' Data carries the sent time as local-culture text. On failure, Data is left unset.
			Response_data.Data = mSystem_time.ToString()
		Else
			Response_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_TIME_SYNCH_FAILED
			Response_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_TIME_SYNCH_FAILED
		End If

		mComplete = True

		RaiseEvent Response(Me, Response_data, mSuccess)

	End Sub

	''' <summary>
	''' Abort an in-progrss Time Synchronisation request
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
