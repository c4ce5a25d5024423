Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports c32cs_net_wrapper

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs requests through c32cs, as a caller does, against a fresh simulated relay (stubs/C32CSLib)
''' loaded from relay.txt or from an edited copy of it: one task-based instance (Add_request) and
''' one direct instance (ExecuteRequest), both on the same relay.
''' </summary>
Public Module Relay

    Public ReadOnly Default_file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "relay.txt")
    Private mTasks, mDirect As c32cs

    Public Sub Reset_relay(Optional ByVal Edit As Func(Of String, String) = Nothing)
        Dim file_name As String = Default_file
        Close_relay()
        If Edit IsNot Nothing Then
            file_name = Path.Combine(Path.GetTempPath(), "relay-vbtests.txt")
            File.WriteAllText(file_name, Edit(File.ReadAllText(Default_file)))
        End If
        C32CSLib.C32.RelayFile = file_name
        mTasks = New c32cs("Tasks", "COM1", 19200, Parity.Even, 8, StopBits.One)
        mDirect = New c32cs("Direct", "COM2", 19200, Parity.Even, 8, StopBits.One, True, False)
    End Sub

    ''' <summary>
    ''' The task-based instance, for calls on c32cs itself.
    ''' </summary>
    Public ReadOnly Property Tasks() As c32cs
        Get
            Return mTasks
        End Get
    End Property

    Public Sub Close_relay()
        If mTasks IsNot Nothing Then mTasks.Dispose()
        If mDirect IsNot Nothing Then mDirect.Dispose()
        mTasks = Nothing
        mDirect = Nothing
    End Sub

    ''' <summary>
    ''' Queues the request (Add_request) and waits for its one Response.
    ''' </summary>
    Public Function Queue(ByVal Request As c32cs.Ic32cs_Request, Optional ByRef Success As Boolean = False) As c32cs_data
        Dim result As c32cs_data = Nothing, ok As Boolean, count As Integer
        Dim done As New ManualResetEvent(False)
        AddHandler Request.Response, Sub(owner As Object, data As c32cs_data, r As Boolean)
                                         result = data : ok = r : count += 1 : done.Set()
                                     End Sub
        mTasks.Add_request(Request)
        Assert.True(done.WaitOne(10000), "no response")
        While mTasks.Is_busy
            Thread.Sleep(1)
        End While
        Assert.Equal(1, count)
        Success = ok
        Return result
    End Function

    ''' <summary>
    ''' Runs the request at once (ExecuteRequest), which hands back a clone of its data.
    ''' </summary>
    Public Function Execute(ByVal Request As c32cs.Ic32cs_Request, Optional ByRef Success As Boolean = False) As c32cs_data
        Dim result As c32cs_data = Nothing
        Success = mDirect.ExecuteRequest(Request, result)
        Return result
    End Function

    Public Sub Enter_password()
        Dim value() As Byte = New cePassword().Encode_password("AAAA")
        Assert.True(Queue(New c32cs_std_write_cell("Password", 1, 2, value)).c32cs_response_code = 0)
        Assert.True(Execute(New c32cs_std_write_cell("Password", 1, 2, value)).c32cs_response_code = 0)
    End Sub

    Public Function Text(ByVal Value As String) As Byte()
        Return New ceStdValue().Encode_value(cdTypes.TYPE_ASCII_TEXT, CByte(Value.Length), Value)
    End Function

    Public Function Decode(ByVal Courier_value As Object) As Object
        Return New cdStdValue().Decode_value(CType(Courier_value, Byte()))
    End Function

    ''' <summary>
    ''' Reads one cell through c32cs_std_read_cell and decodes it.
    ''' </summary>
    Public Function Read(ByVal Cell As Integer, Optional ByVal Address As Byte = 1) As Object
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_std_read_cell("Read", Address, Cell), ok)
        Assert.True(ok, "read " & Hex(Cell) & " gave " & data.c32cs_response_code)
        Return Decode(data.Data)
    End Function

End Module
