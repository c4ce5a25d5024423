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

End Class
