' Wraps a C32CSLib.C32 engine so that requests run over an Ethernet tunnel or a serial port,
' either one at a time on the caller's thread or queued for a background worker. In task mode,
' Add_request appends to a synchronized list and signals an auto-reset event. taskMain then wakes
' and runs the head request's Execute repeatedly until the queue empties, configuration starts or
' comms are suspended. Counters in mStats are changed under the queue's lock and published through
' the statistics event together with the live queue. Constructors must call New_common_initialise
' before Configure_*, because the latter sends the stored transaction values, and call
' New_commom_finalise last.
Imports System.IO.Ports
Imports System.Threading

Public Class c32cs : Implements IDisposable

    'Unique c32cs layer messages...
    Public Const C32CS_OK As Long = 0
    Public Const C32CS_OK_CHANGE As Long = 1
    Public Const C32CS_BUSY_COUNTER As Long = 2
    Public Const C32CS_ANOTHER_IN_PROGRESS As Long = 7
    Public Const C32CS_COMM_ERROR As Long = 8
    Public Const C32CS_WRONG_PARAMETERS As Long = 10
    Public Const C32CS_DATA_NOT_READY As Long = 14
    Public Const C32CS_DATA_ERROR As Long = 16
    Public Const C32CS_CANCEL_OPERATION As Long = 18

    Public Const C32CS_WRONG_SERIAL_NO As Long = 22
    Public Const C32CS_SAME_ADDR As Long = 23
    Public Const C32CS_ADDR_EXISTS As Long = 24
    Public Const C32CS_OLD_ADDR_NOT_FND As Long = 25
    Public Const C32CS_ADDR_NOT_CHANGED As Long = 26
    Public Const C32CS_ADDR_SET_FAILED As Long = 27

    Public Const C32CS_NO_CODE As Long = 273
    Public Const C32CS_NO_DATA As Long = 529
    Public Const C32CS_NO_ACCESS As Long = 785
    Public Const C32CS_NO_VERIFY As Long = 1041
    Public Const C32CS_NO_SETTING As Long = 1297
    Public Const C32CS_LOCAL_OPERATOR As Long = 1809
    Public Const C32CS_INVALID_CMD As Long = 2321

    'Courier protocol error messages...
    Public Const COURIER_OK As Long = 0
    Public Const COURIER_NO_CODE As Long = 1
    Public Const COURIER_NO_DATA As Long = 2
    Public Const COURIER_NO_ACCESS As Long = 3
    Public Const COURIER_NO_VERIFY As Long = 4
    Public Const COURIER_NO_SETTINGS As Long = 5
    Public Const COURIER_NO_PASSWORD As Long = 6
    Public Const COURIER_LOCAL As Long = 7
    Public Const COURIER_OK_CHANGE As Long = 8
    Public Const COURIER_INVALID_CMD As Long = 9
    Public Const COURIER_INVALID_CTX As Long = 10
    Public Const COURIER_PASSWORD_BLOCKED As Long = 11
    Public Const COURIER_OK_NOCOMPLIANCE As Long = 12
    Public Const COURIER_READONLY As Long = 13
    Public Const COURIER_GENERAL As Long = 255

    ''' <summary>
    ''' Running totals for one instance. The statistics event passes it by value, so each handler
    ''' gets a copy that later updates do not change.
    ''' </summary>
    Public Structure c32cs_stats : Implements ICloneable

        Public Messages_queued As Long
        Public Messages_aborted As Long
        Public Messages_processed As Long
        Public Messages_failed As Long

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Returning a structure as Object boxes a copy, so the clone is independent of the
            ' original counters.
            Return Me
        End Function

    End Structure

    Public Interface Ic32cs_Progress
        Event Progress(ByVal pOwner As Object, ByVal pProgressData As c32cs_progress_data)
    End Interface

    ''' <summary>
    ''' Execute does the work on the shared engine. Abort is called by Abort_request on the request
    ''' that is executing. Name is the key Abort_request matches on. Response is what ExecuteRequest
    ''' listens to for its result.
    ''' </summary>
    Public Interface Ic32cs_Request
        Event Response(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)
        ReadOnly Property Name() As String
        Sub Execute(ByRef pEngine As C32CSLib.C32)
        Sub Abort(ByRef pEngine As C32CSLib.C32)
    End Interface

    ''' <summary>
    ''' Outstanding_reqs is the same synchronized list the worker uses, not a copy. The event is
    ''' raised on whichever thread changed the counters, often the worker.
    ''' </summary>
    Public Event statistics(ByVal Instance_name As String, ByVal Message_stats As c32cs_stats, ByVal Outstanding_reqs As ArrayList)
    Public Event Log_message(ByVal Instance_name As String, ByVal Message As String, ByVal Is_error As Boolean)

    Private mName As String
    ''' <summary>
    ''' One engine is shared by the worker, ExecuteRequest and the configuration methods. Every call
    ''' to it goes through a cast to IC32v2.
    ''' </summary>
    Private WithEvents mEngine As C32CSLib.C32
    ''' <summary>
    ''' Kept by Configure_* so that Resume_comms can reopen with the same values. For Ethernet the
    ''' whole TNLC string is stored here and mPort_settings is empty.
    ''' </summary>
    Private mPort As String
    Private mPort_settings As String
    ''' <summary>
    ''' Stored so that each Configure_* call can send them to the engine again before opening. The
    ''' defaults come from New_common_initialise.
    ''' </summary>
    Private mBusy_hold_off As Integer
    Private mBusy_count As Integer
    Private mReset_resp_tm As Integer
    Private mResponse_tm As Integer
    Private mTry_count As Integer
    Private mTx_delay_tm As Integer
    Private mGlobal_tx_tm As Integer

    Private mTask As Thread

    ''' <summary>
    ''' Auto-reset: each Set releases one WaitOne, and several Sets made while the worker is busy
    ''' collapse into one wake-up. Nothing is lost, because the inner loop drains the whole queue.
    ''' </summary>
    Private mNew_msg_evt As EventWaitHandle
    Private mRunning As Boolean
    ''' <summary>
    ''' The wrapper makes single calls such as Add, Remove and Count thread-safe. Multi-step work,
    ''' like reading the head or searching by name, holds SyncRoot explicitly.
    ''' </summary>
    Private mRequests As ArrayList = ArrayList.Synchronized(New ArrayList)
    Private mConfiguring As Boolean
    Private mBusy As Boolean
    ''' <summary>
    ''' Nothing between requests. Abort_request uses this to choose between aborting the running
    ''' request and searching the queue.
    ''' </summary>
    Private mCurrent_req As Object
    Private mSuspend As Boolean
    Private mStats As c32cs_stats
    ''' <summary>
    ''' True only when a worker thread was started. It decides whether ExecuteRequest or
    ''' Add_request/Abort_request may be used.
    ''' </summary>
    Private mTaskBased As Boolean

    ''' <summary>
    ''' Filled by Request_Handler_Response while ExecuteRequest runs, then read straight after.
    ''' Every synchronous call on this instance shares these two fields.
    ''' </summary>
    Private m_RespData As c32cs_data = Nothing
    Private m_RespResult As Boolean = False


    ''' <summary>
    ''' Ethernet, with the port opened immediately and a worker thread started.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, ByVal pRPC_Tunnelling_dll As String, ByVal pIP_Address As String, _
                   ByVal pBay_address As Byte, ByVal pDevice_address As Byte)

        New_common_initialise(pInstance_ID)
        Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, True)
        New_commom_finalise(False, True)

    End Sub

    ''' <summary>
    ''' When pAuto_open_comms is False, the port is not opened and the instance starts suspended, so
    ''' queued requests wait until Resume_comms opens it.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, ByVal pRPC_Tunnelling_dll As String, ByVal pIP_Address As String, _
                   ByVal pBay_address As Byte, ByVal pDevice_address As Byte, _
                   ByVal pAuto_open_comms As Boolean)

        New_common_initialise(pInstance_ID)
        Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, pAuto_open_comms)
        New_commom_finalise(Not pAuto_open_comms, True)


    End Sub

    ''' <summary>
    ''' With pAsTask False no worker is started, and requests must go through ExecuteRequest.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, ByVal pRPC_Tunnelling_dll As String, ByVal pIP_Address As String, _
                   ByVal pBay_address As Byte, ByVal pDevice_address As Byte, _
                   ByVal pAuto_open_comms As Boolean, ByVal pAsTask As Boolean)

        New_common_initialise(pInstance_ID)
        Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, pAuto_open_comms)
        New_commom_finalise(Not pAuto_open_comms, pAsTask)

    End Sub

    ''' <summary>
    ''' Serial, with the port opened immediately and a worker thread started.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, ByVal pComm_port As String, ByVal pBaud_rate As Integer, ByVal pParity As Parity, ByVal pData_bits As Integer, ByVal pStop_bits As StopBits)

        New_common_initialise(pInstance_ID)
        Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, True)
        New_commom_finalise(False, True)

    End Sub

    ''' <summary>
    ''' Serial; when pAuto_open_comms is False the instance starts suspended with the port closed.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, ByVal pComm_port As String, ByVal pBaud_rate As Integer, ByVal pParity As Parity, ByVal pData_bits As Integer, ByVal pStop_bits As StopBits, ByVal pAuto_open_comms As Boolean)

        New_common_initialise(pInstance_ID)
        Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, pAuto_open_comms)
        New_commom_finalise(Not pAuto_open_comms, True)

    End Sub

    ''' <summary>
    ''' Serial; pAsTask False leaves the instance in synchronous mode.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, ByVal pComm_port As String, ByVal pBaud_rate As Integer, ByVal pParity As Parity, ByVal pData_bits As Integer, ByVal pStop_bits As StopBits, ByVal pAuto_open_comms As Boolean, ByVal pAsTask As Boolean)

        New_common_initialise(pInstance_ID)
        Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, pAuto_open_comms)
        New_commom_finalise(Not pAuto_open_comms, pAsTask)

    End Sub


    ''' <summary>
    ''' Sets the defaults before Configure_* reads them. For example, the engine first receives a
    ''' response time of 20000 and a try count of 3.
    ''' </summary>
    Private Sub New_common_initialise(ByVal pInstance_ID As String)

        mName = pInstance_ID
        mConfiguring = False
        mEngine = New C32CSLib.C32
        mBusy_hold_off = 0
        mBusy_count = 0
        mReset_resp_tm = 100
        mResponse_tm = 20000
        mTry_count = 3
        mTx_delay_tm = 0
        mGlobal_tx_tm = 15
        mCurrent_req = Nothing

    End Sub

    Private Sub New_commom_finalise(ByVal Comms_suspended As Boolean, ByVal LaunchAsTask As Boolean)

        ' Created before the thread starts, because taskMain waits on it at once.
        mNew_msg_evt = New EventWaitHandle(False, EventResetMode.AutoReset)
        mRunning = True
        mBusy = False
        ' True means the port was never opened, so the worker takes no requests until Resume_comms
        ' succeeds.
        mSuspend = Comms_suspended
        mStats.Messages_aborted = 0
        mStats.Messages_failed = 0
        mStats.Messages_processed = 0
        mStats.Messages_queued = 0

        If LaunchAsTask Then
            mTask = New Thread(AddressOf taskMain)
            mTask.Start()
        End If

        mTaskBased = LaunchAsTask

    End Sub

    ''' <summary>
    ''' Each wake-up either discards the queue, if a reconfiguration is in progress, or runs
    ''' requests from the head of the queue. mBusy stays true for the whole pass.
    ''' </summary>
    Private Sub taskMain()

        While mRunning
            mNew_msg_evt.WaitOne()
            mBusy = True
            If mConfiguring Then
                ' Discarded requests count as aborted. For example, three queued requests raise
                ' Messages_aborted by 3 before the list is cleared.
                Process_statistics(0, mRequests.Count, 0, 0)
                mRequests.Clear()
            Else
                ' A suspended worker leaves the remaining requests queued. Resume_comms signals
                ' the event again to restart them.
                While mRequests.Count > 0 AndAlso Not mConfiguring AndAlso Not mSuspend AndAlso _
                      Not (mTask.ThreadState = Threading.ThreadState.Aborted Or mTask.ThreadState = Threading.ThreadState.AbortRequested)
                    Try
                        SyncLock mRequests.SyncRoot
                            ' Reading index 0 under the lock stops Abort_request from removing the
                            ' head between the Count check and this read.
                            mCurrent_req = mRequests(0)
                        End SyncLock
                        With CType(mCurrent_req, c32cs_net_wrapper.c32cs.Ic32cs_Request)
                            ' Runs synchronously on the worker thread. Abort_request may call
                            ' Abort on this same request from another thread while it runs.
                            .Execute(mEngine)
                        End With
                        ' If reconfiguration began during Execute, the loop leaves without
                        ' removing or counting the request. The reconfiguring code clears the
                        ' queue itself. A reconfiguration that has already ended may have
                        ' cleared it and let new requests in, so the request is removed by
                        ' reference, not by position.
                        If mConfiguring Then Exit While
                        mRequests.Remove(mCurrent_req)
                        mCurrent_req = Nothing
                        Process_statistics(0, 0, 1, 0)
                    Catch ex As Exception
                        ' Guarded because the queue may have been emptied before a request
                        ' was taken from it.
                        If mCurrent_req IsNot Nothing Then
                            ' The request is logged and dropped, so one failing request does not
                            ' stop the rest of the queue.
                            RaiseEvent Log_message(mName, "Req. Name: " & CType(mCurrent_req, c32cs.Ic32cs_Request).Name & vbNewLine & "Raised Exception: " & ex.Message, True)
                            mRequests.Remove(mCurrent_req)
                            mCurrent_req = Nothing
                            Process_statistics(0, 0, 0, 1)
                        End If
                    End Try
                End While
            End If
            ' The port is closed here, on the worker, after the current request has finished. In
            ' task mode, Suspend_comms therefore never closes it in the middle of an Execute.
            If mSuspend Then CType(mEngine, C32CSLib.IC32v2).CloseComms()
            mBusy = False
        End While

    End Sub

    'Will NOT return until operation complete...
    Public Function ExecuteRequest(ByRef Request As c32cs_net_wrapper.c32cs.Ic32cs_Request, ByRef AdditionalReturnData As c32cs_data) As Boolean
        ' Execute runs on the caller's thread and shares the same engine.
        If mTaskBased Then Throw New Exception("Method is not supported for task based instances...")
        mBusy = True
        ' The handler is attached only for this call, so a Response raised during Execute is
        ' stored in m_RespData and m_RespResult. The Finally removes it even if Execute throws.
        AddHandler Request.Response, AddressOf Request_Handler_Response
        Try
            With Request
                .Execute(mEngine)
            End With
        Finally
            RemoveHandler Request.Response, AddressOf Request_Handler_Response
            mBusy = False
        End Try
        ' Returns a deep copy made through c32cs_data.Clone, which uses binary serialization, so
        ' the caller does not share the object the request raised.
        AdditionalReturnData = CType(m_RespData.Clone, c32cs_data)
        Return m_RespResult
    End Function

    Private Sub Request_Handler_Response(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)
        m_RespData = pData
        m_RespResult = pResult
    End Sub

    'Will return immediately if 'LaunchAsTask' was true...
    Public Sub Add_request(ByRef pOwner As Object)

        If Not mTaskBased Then Throw New Exception("Method is only supported for task based instances...")
        ' Once Dispose has cleared mRunning, new requests are silently ignored.
        If Not mRunning Then Exit Sub
        mRequests.Add(pOwner)
        ' The request is counted as queued before the worker is signalled.
        Process_statistics(1, 0, 0, 0)
        mNew_msg_evt.Set()

    End Sub

    Public Overridable Sub Abort_request(ByVal Request_name As String)

        Dim icount As Integer

        If Not mTaskBased Then Throw New Exception("Method is only supported for task based instances...")
        ' While a request is executing, only that request is compared, and the queued ones are
        ' not searched. Otherwise only the first queued match is removed. The queue is held
        ' meanwhile, so the worker neither takes nor removes a request during the search.
        SyncLock mRequests.SyncRoot
            If mCurrent_req IsNot Nothing Then
                If CType(mCurrent_req, c32cs.Ic32cs_Request).Name = Request_name Then
                    ' The request stays in the queue until Execute returns and the worker removes
                    ' it. The worker then also counts it as processed or failed, so it can appear
                    ' in two totals.
                    CType(mCurrent_req, c32cs.Ic32cs_Request).Abort(mEngine)
                    Process_statistics(0, 1, 0, 0)
                End If
            Else
                For icount = 0 To mRequests.Count - 1
                    If CType(mRequests.Item(icount), c32cs_net_wrapper.c32cs.Ic32cs_Request).Name = Request_name Then
                        mRequests.RemoveAt(icount)
                        Process_statistics(0, 1, 0, 0)
                        Exit Sub
                    End If
                Next
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' In task mode this only sets the flag and wakes the worker, which closes the port at the end
    ''' of its pass. Without a worker, the port is closed at once.
    ''' </summary>
    Public Sub Suspend_comms()

        mSuspend = True
        If mTaskBased Then
            mNew_msg_evt.Set()
        Else
            CType(mEngine, C32CSLib.IC32v2).CloseComms()
        End If

    End Sub

    ''' <summary>
    ''' Does nothing when the instance is not suspended. It reopens with the stored mPort and
    ''' mPort_settings. On failure it throws and the instance stays suspended.
    ''' </summary>
    Public Sub Resume_comms()

        Dim smsg As String

        If mSuspend Then
            smsg = Replace(My.Resources.C32CS_ENG_FAILED_TO_OPEN_PORT, "%NAME%", mName)
            If CLng(CType(mEngine, C32CSLib.IC32v2).OpenComms(mPort, mPort_settings)) <> 0 Then Throw New Exception(smsg)
            mSuspend = False
            ' The worker is woken only when something is waiting.
            If mRequests.Count > 0 Then mNew_msg_evt.Set()
        End If

    End Sub

    ''' <summary>
    ''' True while the worker handles a wake-up or while ExecuteRequest runs.
    ''' </summary>
    Public ReadOnly Property Is_busy() As Boolean
        Get
            Return mBusy
        End Get
    End Property

    Public ReadOnly Property Is_suspended() As Boolean
        Get
            Return mSuspend
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property


    ''' <summary>
    ''' Takes deltas. For example, Add_request passes (1, 0, 0, 0), which raises Messages_queued by
    ''' one. The event is raised after the lock is released, carrying a copy of the totals.
    ''' </summary>
    Private Sub Process_statistics(Optional ByVal Increment_queued As Long = 0, Optional ByVal Increment_aborted As Long = 0, _
                                   Optional ByVal Increment_processed As Long = 0, Optional ByVal Increment_failed As Long = 0)

        ' The caller's thread and the worker both count, so each update holds the queue.
        SyncLock mRequests.SyncRoot
            mStats.Messages_queued += Increment_queued
            mStats.Messages_aborted += Increment_aborted
            mStats.Messages_processed += Increment_processed
            mStats.Messages_failed += Increment_failed
        End SyncLock
        RaiseEvent statistics(mName, mStats, mRequests)

    End Sub

    Public Sub Set_transaction_values(ByVal Busy_hold_off As Integer, ByVal Busy_count As Integer, ByVal Reset_resp_tm As Integer, ByVal Response_tm As Integer, ByVal Try_count As Integer, ByVal Tx_delay_tm As Integer, ByVal Global_tx_tm As Integer)

        Dim vresp As Object

        ' Raising mConfiguring first makes the worker stop taking requests. Queued requests
        ' are then discarded without being counted. It is lowered again before a refusal is
        ' thrown, so later requests still run.
        mConfiguring = True
        mRequests.Clear()
        mBusy_hold_off = Busy_hold_off
        mBusy_count = Busy_count
        mReset_resp_tm = Reset_resp_tm
        mResponse_tm = Response_tm
        mTry_count = Try_count
        mTx_delay_tm = Tx_delay_tm
        mGlobal_tx_tm = Global_tx_tm
        ' The fields are written first so that later Configure_* calls, such as those in
        ' Reconfigure, send these same values again.
        vresp = CType(mEngine, C32CSLib.IC32v2).SetTransactionManagementValues(mBusy_hold_off, mBusy_count, mReset_resp_tm, mResponse_tm, mTry_count, mTx_delay_tm, mGlobal_tx_tm)
        mConfiguring = False
        If vresp <> 0 Then Throw New Exception("C32CS Instance '" & mName & "' Failed to set transaction values...")

    End Sub

    Public Overridable Sub Reconfigure(ByVal pRPC_Tunnelling_dll As String, ByVal pIP_Address As String, _
                                       ByVal pBay_address As Byte, ByVal pDevice_address As Byte)

        mConfiguring = True
        mRequests.Clear()
        ' Comms are always reopened afterwards, because Configure is called with auto-open set
        ' to True. If that fails, it throws with mConfiguring lowered again, so later requests
        ' still run (and fail on the closed port).
        CType(mEngine, C32CSLib.IC32v2).CloseComms()
        Try
            Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, True)
        Finally
            mConfiguring = False
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the Ethernet overload: stop intake, clear the queue, close the port, then
    ''' configure and reopen.
    ''' </summary>
    Public Overridable Sub Reconfigure(ByVal pComm_port As String, ByVal pBaud_rate As Integer, ByVal pParity As Parity, ByVal pData_bits As Integer, ByVal pStop_bits As StopBits)

        mConfiguring = True
        mRequests.Clear()
        CType(mEngine, C32CSLib.IC32v2).CloseComms()
        Try
            Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, True)
        Finally
            mConfiguring = False
        End Try

    End Sub

    ''' <summary>
    ''' Sends the current transaction values to the engine, then builds the tunnel port string, then
    ''' optionally opens it.
    ''' </summary>
    Private Sub Configure_Ethernet(ByVal pRPC_Tunnelling_dll As String, ByVal pIP_Address As String, _
                                   ByVal pBay_address As Byte, ByVal pDevice_address As Byte, _
                                   ByVal pAuto_open_comms As Boolean)

        Dim vresp As Object

        vresp = CType(mEngine, C32CSLib.IC32v2).SetTransactionManagementValues(mBusy_hold_off, mBusy_count, mReset_resp_tm, mResponse_tm, mTry_count, mTx_delay_tm, mGlobal_tx_tm)
        ' Each part is quoted, and the bytes are written as decimal text. For bay 1 and device 2,
        ' the string ends with ,"1","2".
        mPort = "TNLC=""" & pRPC_Tunnelling_dll & """,""" & pIP_Address & """,""" & pBay_address & """,""" & pDevice_address & """"
        mPort_settings = ""

        'Check the last command gave no indication of failure... 
        If CLng(vresp) <> 0 Then
            Throw New Exception("C32CS Instance '" & mName & "' Failed to initialise...")
        End If

        ' mPort is stored even when the port is not opened, so that Resume_comms can open it
        ' later.
        If pAuto_open_comms Then
            If CLng(CType(mEngine, C32CSLib.IC32v2).OpenComms(mPort, mPort_settings)) <> 0 Then
                Throw New Exception("C32CS Instance '" & mName & "' Failed to open port...")
            End If
        End If

    End Sub

    Private Sub Configure_Serial(ByVal pComm_port As String, ByVal pBaud_rate As Integer, ByVal pParity As Parity, _
                                 ByVal pData_bits As Integer, ByVal pStop_bits As StopBits, _
                                 ByVal pAuto_open_comms As Boolean)

        Dim vresp As Object
        Dim smsg As String

        vresp = CType(mEngine, C32CSLib.IC32v2).SetTransactionManagementValues(mBusy_hold_off, mBusy_count, mReset_resp_tm, mResponse_tm, mTry_count, mTx_delay_tm, mGlobal_tx_tm)
        mPort = pComm_port
        ' For example, 9600 baud, Parity.None, 8 data bits and StopBits.One give "9600,n,8,1". Any
        ' parity other than Even or None is written as o.
        mPort_settings = CStr(pBaud_rate) & "," & IIf(pParity = Parity.Even, "e,", IIf(pParity = Parity.None, "n,", "o,")) & CStr(pData_bits) & "," & CStr(pStop_bits)

        If CLng(vresp) <> 0 Then
            smsg = Replace(My.Resources.C32CS_ENG_FAILED_TO_INITIALISE, "%NAME%", mName)
            Throw New Exception(smsg)
        End If

        ' The message is taken from resources with %NAME% replaced by the instance name, and is
        ' used only if opening fails.
        smsg = Replace(My.Resources.C32CS_ENG_FAILED_TO_OPEN_PORT, "%NAME%", mName)

        If pAuto_open_comms Then
            If CLng(CType(mEngine, C32CSLib.IC32v2).OpenComms(mPort, mPort_settings)) <> 0 Then
                Throw New Exception(smsg)
            End If
        End If

    End Sub


#Region " IDisposable implementation "

    Private disposedValue As Boolean = False    ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Clearing mRunning ends the outer loop once the worker next checks it.
                mRunning = False
                If mTaskBased Then
                    mTask.Abort()
                    ' The event is set so that a worker blocked in WaitOne wakes and sees mRunning
                    ' False.
                    mNew_msg_evt.Set()
                    ' Waits in 1 ms sleeps until the worker has ended, so the engine is closed
                    ' only after no Execute is still running on it.
                    While mTask.IsAlive
                        Thread.Sleep(1)
                    End While
                End If
                CType(mEngine, C32CSLib.IC32v2).CloseComms()
                mEngine = Nothing
                mNew_msg_evt.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


End Class
