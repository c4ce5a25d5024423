Imports c32cs_net_wrapper.c32cs
''' <summary>
''' Summary of c32cs_extract_events.
''' </summary>
Public Class c32cs_extract_events
    Inherits c32cs_records
    Implements Ic32cs_Request

#Region "Local Data storage"
    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean

    ''' <summary>
    ''' This holds Event_data entries in the order the engine returns them.
    ''' </summary>
    Private mEvents As ArrayList
#End Region

#Region "Constructors"
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mEvents = New ArrayList
        mComplete = False
        mSuccess = False
    End Sub
#End Region

#Region "Interface Ic32cs_Request"
#Region "Properties"
    ''' <summary>
    ''' Gets The name of the Request
    ''' </summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>
    ''' Gets the Relay address that the request is for
    ''' </summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>
    ''' Gets the status of the Request.
    ''' </summary>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>
    ''' Gets the result of the Request.
    ''' </summary>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
    ''' <summary>
    ''' Gets the extracted events.
    ''' </summary>
    Public ReadOnly Property Events() As ArrayList
        Get
            Return mEvents
        End Get
    End Property
#End Region
#Region "Events"
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

#End Region
#Region "Methods"
    ''' <summary>
    ''' Executes the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim dataEvent As Event_data
        Dim lEvent_num As Integer = 0

        Dim eventData As c32cs_data = New c32cs_data
        Dim errorCode As Byte = 1

        ' The loop ends when errorCode is no longer 1 or the engine returns a nonzero code,
        ' whichever comes first.
        While (errorCode = 1)
            ' A new Event_data is made on every pass. If one object were reused, every entry in
            ' mEvents would be the same object.
            dataEvent = New Event_data
            dataEvent.eSource = Event_data.EVENT_SOURCE.SOURCE_EXTRACTION
            eventData.c32cs_response_code = pEngine.GetEvent(mAddress, _
                                      dataEvent.eType, dataEvent.eData, errorCode)

            ' A failed call is not added, so mEvents holds only entries read with code 0.
            If (eventData.c32cs_response_code <> 0) Then
                Exit While
            End If
            mEvents.Add(dataEvent)
            lEvent_num += 1
        End While

        ' Only a final code of 0 counts as success. Code 529 means there are no records and is
        ' reported as ERR_NO_EVENTS. Events read before a failure stay in Events, but
        ' eventData.Data is not set.
        mSuccess = IIf((eventData.c32cs_response_code = 0), True, False)
        If (mSuccess) Then
            eventData.Data = mEvents
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            ' Manage specific error codes.
            If (eventData.c32cs_response_code = C32CS_INVALID_CMD) Then
                eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NOT_SUPPORTED
                eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NOT_SUPPORTED
            ElseIf (eventData.c32cs_response_code = C32CS_NO_DATA) Then ' No records to extract
                eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NO_EVENTS
                eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_EVENTS
            Else
                eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If

        ' Complete is set before Response is raised, so handlers already see Request_complete as
        ' True.
        mComplete = True
        RaiseEvent Response(Me, eventData, mSuccess)
    End Sub
    ''' <summary>
    ''' Aborts the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

#End Region
#End Region

End Class
''' <summary>
''' Summary of c32cs_upload_events.
''' </summary>
Public Class c32cs_upload_events
    Inherits c32cs_records
    Implements Ic32cs_Request
    Implements Ic32cs_Progress

#Region "Local Data storage"
    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean

    ''' <summary>
    ''' This holds Event_data entries, one per event number, in ascending order.
    ''' </summary>
    Private mEvents As ArrayList
#End Region

#Region "Constructors"
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mEvents = New ArrayList
        mComplete = False
        mSuccess = False
    End Sub
#End Region

#Region "Interface Ic32cs_Request"
#Region "Properties"
    ''' <summary>
    ''' Gets The name of the Request.
    ''' </summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>
    ''' Gets the Relay address that the request is for.
    ''' </summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>
    ''' Gets the status of the Request.
    ''' </summary>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>
    ''' Gets the result of the Request.
    ''' </summary>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
    ''' <summary>
    ''' Gets the uploaded events.
    ''' </summary>
    Public ReadOnly Property Events() As ArrayList
        Get
            Return mEvents
        End Get
    End Property
#End Region
#Region "Events"
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

#End Region
#Region "Methods"
    ''' <summary>
    ''' Executes the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim eventData As c32cs_data = New c32cs_data ' to hold response and data
        Dim Event_range As ArrayList
        Dim cdValue As cdStdValue
        Dim ceValue As ceStdValue
        Dim lStart_index As Integer
        Dim lStop_index As Integer
        Dim lEvent_num As Integer
        Dim bytCurrent_event_number() As Byte

        Dim ProgressData As c32cs_progress_data

        Dim bytEvtVal() As Byte
        Dim bytEvtText() As Byte
        Dim bytEvtType() As Byte
        Dim bytEvtValDecode() As Byte
        Dim bytEvtTime() As Byte
        Dim arrStrings As ArrayList

        Dim dataEvent As ArrayList
        Dim uploadedEvent As Event_data

        ' Get event range.
        Event_range = New ArrayList
        ' Event_range must hold at least three items. Item 0 is passed to Encode_value with each
        ' event number, and items 1 and 2 give the first and last event numbers.
        mSuccess = Read_cell_limits(pEngine, mAddress, CELL_REF_SELECT_EVT, Event_range)
        ' Get event entries.
        If (mSuccess) Then
            cdValue = New cdStdValue
            ceValue = New ceStdValue
            lEvent_num = 0
            lStart_index = cdValue.Decode_value(Event_range.Item(1))
            lStop_index = cdValue.Decode_value(Event_range.Item(2))
            ' Both ends are included, so start 0 and stop 9 read 10 events. If stop is below
            ' start, nothing is read, mSuccess stays True and an empty list is returned.
            For lEvent_num = lStart_index To lStop_index
                ' The position counts from the first event and the total is stop minus start. Start
                ' 5 and stop 9 report positions 0 to 4 against a total of 4.
                ProgressData = New c32cs_progress_data("Uploading event records...", lEvent_num - lStart_index, lStop_index - lStart_index)
                RaiseEvent Progress(Me, ProgressData)
                ' Writing the encoded number to CELL_REF_SELECT_EVT selects the event. The five
                ' reads below depend on this write coming first.
                bytCurrent_event_number = ceValue.Encode_value(Event_range.Item(0), lEvent_num)
                ' This call puts its status straight into the response code. The reads below copy
                ' mLast_Status instead.
                mSuccess = Write_cell_value(pEngine, mAddress, CELL_REF_SELECT_EVT, bytCurrent_event_number, eventData.c32cs_response_code)
                If (mSuccess = False) Then
                    Exit For
                End If
                ' ReDim allocates fresh empty arrays on every pass. The arrays already stored for
                ' earlier events are never overwritten by the next read.
                ReDim bytEvtType(-1)
                ReDim bytEvtValDecode(-1)
                ReDim bytEvtText(-1)
                ReDim bytEvtVal(-1)
                ReDim bytEvtTime(-1)
                arrStrings = New ArrayList
                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_TYPE, bytEvtType)
                If (mSuccess = False) Then
                    eventData.c32cs_response_code = mLast_Status
                    Exit For
                End If
                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_TIME, bytEvtTime)
                If (mSuccess = False) Then
                    eventData.c32cs_response_code = mLast_Status
                    Exit For
                End If
                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_TEXT, bytEvtText)
                If (mSuccess = False) Then
                    eventData.c32cs_response_code = mLast_Status
                    Exit For
                End If
                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_VALUE, bytEvtValDecode)
                If (mSuccess = False) Then
                    eventData.c32cs_response_code = mLast_Status
                    Exit For
                End If
                mSuccess = Read_cell_text(pEngine, mAddress, CELL_REF_EVT_VALUE, bytEvtVal)
                If (mSuccess = False) Then
                    eventData.c32cs_response_code = mLast_Status
                    Exit For
                End If


                ' The result is not checked, so a failure here does not stop or fail the upload.
                Read_cell_strings(pEngine, mAddress, CELL_REF_EVT_VALUE, arrStrings)

                ' Consumers index by position: 0 type, 1 time, 2 text, 3 value from
                ' Read_cell_text, 4 value from Read_cell_value, 5 strings.
                dataEvent = New ArrayList
                dataEvent.Add(bytEvtType)
                dataEvent.Add(bytEvtTime)
                dataEvent.Add(bytEvtText)
                dataEvent.Add(bytEvtVal)
                dataEvent.Add(bytEvtValDecode)
                dataEvent.Add(arrStrings)
                uploadedEvent = New Event_data
                uploadedEvent.eSource = Event_data.EVENT_SOURCE.SOURCE_UPLOAD
                uploadedEvent.eData = dataEvent

                mEvents.Add(uploadedEvent)
            Next
        Else
            ' The failure code from reading the cell limits becomes the response code.
            eventData.c32cs_response_code = mLast_Status
        End If

        ' Every failure is reported as ERR_GENERAL. Events uploaded before the failure stay in
        ' Events.
        If (mSuccess) Then
            eventData.Data = mEvents
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Complete is set before Response is raised, so handlers see the finished state.
        mComplete = True
        RaiseEvent Response(Me, eventData, mSuccess)
    End Sub
    ''' <summary>
    ''' Aborts the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

#End Region
#End Region
#Region "Interface Ic32cs_Progress"
#Region "Events"
    Public Event Progress As c32cs.Ic32cs_Progress.ProgressEventHandler Implements c32cs.Ic32cs_Progress.Progress

#End Region
#End Region

End Class

''' <summary>
''' Selects a fault record by number in the fault column, then reads every cell of that column
''' together with its strings.
''' </summary>
Public Class c32cs_upload_fault_record
    Inherits c32cs_std_read_write
    Implements Ic32cs_Request

#Region "Local Data storage"
    Private mName As String
    Private mAddress As Byte
    Private mRecord_no As Byte() = New Byte() {}
    Private mFault_col As Byte ' Base number of fault column
    Private mCell_refs As Short() = New Short() {}
    Private mCell_text As Object
    Private mCell_vals As Object
    Private mCell_strs As Object() = New Object() {}
    Private mComplete As Boolean
    Private mSuccess As Boolean
#End Region
#Region "Constructors"
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Fault_rec_col As Byte, ByVal Record_number As Byte())
        mName = Name
        mAddress = Relay_address
        mFault_col = Fault_rec_col
        ' The record number is copied, so changing the caller's array after construction does not
        ' affect the request.
        mRecord_no = Record_number.Clone
        mComplete = False
        mSuccess = False
    End Sub
#End Region
#Region "Interface Ic32cs_Request"
#Region "Properties"
    ''' <summary>
    ''' Gets The name of the Request
    ''' </summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>
    ''' Gets the Relay address that the request is for
    ''' </summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>
    ''' Gets the status of the Request.
    ''' </summary>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>
    ''' Gets the result of the Request.
    ''' </summary>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
    ''' <summary>
    ''' Gets the cell references of the fault record.
    ''' </summary>
    Public ReadOnly Property Cell_refs() As Short()
        Get
            Return mCell_refs
        End Get
    End Property
    ''' <summary>
    ''' Gets the cell texts of the fault record.
    ''' </summary>
    Public ReadOnly Property Cell_texts() As Object
        Get
            Return mCell_text
        End Get
    End Property
    ''' <summary>
    ''' Gets the cell values of the fault record.
    ''' </summary>
    Public ReadOnly Property Cell_values() As Object
        Get
            Return mCell_vals
        End Get
    End Property
    ''' <summary>
    ''' Gets the cell strings of the fault record.
    ''' </summary>
    Public ReadOnly Property Cell_strings() As Object()
        Get
            Return mCell_strs
        End Get
    End Property
#End Region
#Region "Events"
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

#End Region
#Region "Methods"
    ''' <summary>
    ''' Executes the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim eventData As c32cs_data = New c32cs_data ' to hold response and data
        ' This stays 0 unless the selector write, the column read or a string read reports an
        ' error.
        Dim error_status As Long
        Dim record_reader As c32cs_Get_column_cells
        ' CInt is needed because a Byte shifted by 8 is shifted by 0, since VB masks Byte shift
        ' counts to 0-7. The row sits in the low byte and the column in the high byte, so fault
        ' column 4 gives 4 * 256 + 1 = 1025. The record number goes to row 1 before the column is
        ' read, so the read returns that record.
        If (Write_cell_value(pEngine, mAddress, (CInt(mFault_col) << 8) + 1, mRecord_no, error_status)) Then
            record_reader = New c32cs_Get_column_cells("Get_Fault_Record", mAddress, mFault_col)
            ' A failed column read fails the request with the read's own code.
            AddHandler record_reader.Response, Sub(owner As Object, data As c32cs_data, result As Boolean) error_status = data.c32cs_response_code
            record_reader.Execute(pEngine)
            mCell_refs = record_reader.Cell_refs
            mCell_text = record_reader.Cell_text
            mCell_vals = record_reader.Cell_data

            ' There is one slot per cell reference. An empty reference array gives an empty string
            ' array.
            ReDim mCell_strs(mCell_refs.GetUpperBound(0))
            Dim lIndx As Integer
            Dim arrStrings As ArrayList
            For lIndx = 0 To mCell_refs.GetUpperBound(0)
                arrStrings = New ArrayList
                ' The low byte of a reference is the row, so 1025 is row 1 and is skipped. Skipped
                ' rows keep Nothing in mCell_strs.
                If (((mCell_refs(lIndx) And 255) = 0) Or ((mCell_refs(lIndx) And 255) = 1)) Then
                    ' Strings can not be extracted from index cells (row 0 and row 1)
                    Continue For
                End If
                ' If the read fails with status 14, that slot stays Nothing and the loop goes on.
                ' Any other failure stops the loop and fails the whole request.
                If (Read_cell_strings(pEngine, mAddress, mCell_refs(lIndx), arrStrings)) Then
                    mCell_strs(lIndx) = arrStrings
                ElseIf (mLast_Status <> LAYER_F_DATA_NOT_READY) Then
                    error_status = mLast_Status
                    Exit For
                End If
            Next
            eventData.c32cs_response_code = error_status

        Else
            eventData.c32cs_response_code = error_status
        End If
        mSuccess = IIf((eventData.c32cs_response_code = 0), True, False)
        If (mSuccess) Then
            Dim return_data As ArrayList = New ArrayList
            ' Consumers index by position: 0 references, 1 texts, 2 values, 3 strings.
            return_data.Add(mCell_refs)
            return_data.Add(mCell_text)
            return_data.Add(mCell_vals)
            return_data.Add(mCell_strs)
            eventData.Data = return_data
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        RaiseEvent Response(Me, eventData, mSuccess)
    End Sub
    ''' <summary>
    ''' Aborts the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub
#End Region
#End Region
End Class
''' <summary>
''' Summary of c32cs_get_DistRec_availability.
''' </summary>
Public Class c32cs_get_DistRec_availability
    Inherits c32cs_records
    Implements Ic32cs_Request

#Region "Local Data storage"
    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mAvailability As Byte
#End Region

#Region "Constructors"
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mAvailability = 0
        mComplete = False
        mSuccess = False
    End Sub
#End Region

#Region "Interface Ic32cs_Request"

#Region "Properties"
    ''' <summary>
    ''' Gets The name of the Request
    ''' </summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>
    ''' Gets the Relay address that the request is for
    ''' </summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>
    ''' Gets the status of the Request.
    ''' </summary>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>
    ''' Gets the result of the Request.
    ''' </summary>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
#End Region

#Region "Methods"

    Public ReadOnly Property Availability() As Byte
        Get
            Return mAvailability
        End Get
    End Property

#End Region

#Region "Events"
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

#End Region

#Region "Methods"
    ''' <summary>
    ''' Executes the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim eventData As c32cs_data = New c32cs_data ' to hold response and data


        ' The engine fills mAvailability. Only status 0 puts it in eventData.Data, but the
        ' Availability property returns whatever is held.
        eventData.c32cs_response_code = pEngine.TestAvailableDisturbanceRecord(mAddress, mAvailability)

        mSuccess = IIf((eventData.c32cs_response_code = 0), True, False)
        If (mSuccess) Then
            eventData.Data = mAvailability
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR

        Else
            eventData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            eventData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        RaiseEvent Response(Me, eventData, mSuccess)
    End Sub
    ''' <summary>
    ''' Aborts the Request.
    ''' </summary>
    ''' <param name="pEngine">C32 calculation engine object </param>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

#End Region
#End Region
End Class
