Imports System.IO.Ports
Imports System.Threading
Imports c32cs_net_wrapper

''' <summary>
''' The relay's identity and a cell written then read back, each through c32cs.Add_request.
''' </summary>
Public Class C32csTests
    Implements IDisposable

    Public Sub New()
        Reset_relay()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close_relay()
    End Sub

    <Fact>
    Public Sub Identify_device_gives_description_plant_reference_and_model()
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_Identify_device("Identify", 1), ok)

        Assert.True(ok)
        Dim cells As ArrayList = CType(data.Data, ArrayList)
        Assert.Equal("Simulated Relay", CStr(Decode(cells(0))).Trim())
        Assert.Equal("Substation A", CStr(Decode(cells(1))).Trim())
        Assert.Equal("SIM100A1", CStr(Decode(cells(2))).Trim())
    End Sub

    <Fact>
    Public Sub A_written_cell_reads_back_the_new_value()
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_std_write_cell("Write", 1, &H5, Text("Substation B")), ok)

        Assert.True(ok)
        Assert.Equal(0L, data.c32cs_response_code)
        Assert.Equal("Substation B", Read(&H5))
    End Sub

    <Fact>
    Public Sub Requests_still_run_after_transaction_values_are_refused()
        Assert.ThrowsAny(Of Exception)(Sub() Tasks.Set_transaction_values(-1, 0, 100, 20000, 3, 0, 15))

        Assert.Equal("SIM100A1", CStr(Read(&H6)).Trim())
    End Sub

    <Fact>
    Public Sub Requests_are_still_answered_after_a_reconfigure_fails_to_open_the_port()
        Assert.ThrowsAny(Of Exception)(Sub() Tasks.Reconfigure("", 19200, Parity.Even, 8, StopBits.One))

        Assert.Equal(8L, Queue(New c32cs_std_read_cell("Read", 1, &H6)).c32cs_response_code)
    End Sub

    <Fact>
    Public Sub A_request_added_after_a_reconfigure_during_another_request_still_runs()
        Dim held As New Held_request, answered As New ManualResetEvent(False)
        Dim read As Object = New c32cs_std_read_cell("Read", 1, &H6)
        AddHandler CType(read, c32cs.Ic32cs_Request).Response, Sub(owner As Object, data As c32cs_data, r As Boolean) answered.Set()
        Tasks.Add_request(held)
        Assert.True(held.Started.WaitOne(10000))
        Tasks.Set_transaction_values(0, 0, 100, 20000, 3, 0, 15)

        Tasks.Add_request(read)
        held.Release.Set()

        Assert.True(answered.WaitOne(10000), "no response")
    End Sub

    ''' <summary>
    ''' A request that runs until the test releases it.
    ''' </summary>
    Private Class Held_request
        Implements c32cs.Ic32cs_Request
        Public ReadOnly Started As New ManualResetEvent(False), Release As New ManualResetEvent(False)
        Public Event Response(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean) Implements c32cs.Ic32cs_Request.Response

        Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
            Get
                Return "Held"
            End Get
        End Property

        Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
            Started.Set()
            Release.WaitOne()
            RaiseEvent Response(Me, New c32cs_data, True)
        End Sub

        Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort
        End Sub
    End Class

End Class
