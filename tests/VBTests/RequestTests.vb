Imports c32cs_net_wrapper

''' <summary>
''' The cell, column, status, address and clock requests against the simulated relay, and the
''' error paths they check.
''' </summary>
Public Class RequestTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new RequestTests for each test, so this constructor reloads the simulated
    ''' relay from the unedited relay.txt and every test starts from the same cells and address. The
    ''' module's two instances are shared state, which is why the assembly disables parallel test
    ''' runs.
    ''' </summary>
    Public Sub New()
        Reset_relay()
    End Sub

    ''' <summary>
    ''' Disposes both instances and clears the module fields, so a leftover instance from one test
    ''' cannot answer requests in the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Close_relay()
    End Sub

    <Fact>
    Public Sub Change_address_moves_the_relay_and_needs_its_serial_number()
        Dim ok As Boolean
        ' A serial number that is not the relay's is refused: Success is False and the wrapper
        ' sets Error_number to ERR_ADDR_CHANGE_FAILED. The retry below still addresses the relay
        ' at 1, which shows that it did not move.
        Dim data As c32cs_data = Queue(New c32cs_Change_address("Address", "999", 1, 7), ok)
        Assert.False(ok)
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_ADDR_CHANGE_FAILED, data.Error_number)

        Queue(New c32cs_Change_address("Address", "4321987", 1, 7), ok)

        Assert.True(ok)
        ' Reading cell &H6 at the new address 7 proves the move. Text cells come back padded with
        ' spaces, hence Trim.
        Assert.Equal("SIM100A1", CStr(Read(&H6, 7)).Trim())
        ' The old address 1 no longer gives a normal reply; the read returns response code 8.
        Assert.Equal(8L, Queue(New c32cs_std_read_cell("Read", 1, &H6)).c32cs_response_code)
    End Sub

    <Fact>
    Public Sub Time_synch_sets_the_relay_clock()
        Dim ok As Boolean
        Dim request As New c32cs_Time_synch("Time", 1, False)
        ' Fixing the time instead of using the current clock makes the read-back exact.
        request.Forced_date_and_time = New Date(2024, 3, 7, 10, 15, 30, 250)

        Queue(request, ok)

        Assert.True(ok)
        ' Cell &H801 decodes to an ArrayList of two Integer arrays: day, month and two-digit year,
        ' giving {7, 3, 24}, then hour, minute, second and milliseconds, giving {10, 15, 30, 250}.
        Dim clock As ArrayList = CType(Read(&H801), ArrayList)
        Assert.Equal(New Integer() {7, 3, 24}, CType(clock(0), Integer()))
        Assert.Equal(New Integer() {10, 15, 30, 250}, CType(clock(1), Integer()))
    End Sub

    <Fact>
    Public Sub Change_cell_is_refused_without_the_password_and_taken_with_it()
        Dim ok As Boolean
        Dim value() As Byte = New ceStdValue().Encode_value(&H2C, 4, New ArrayList From {2.5, "A"})
        ' Without the password the relay refuses the change with response code &H611, and Success
        ' is False.
        Dim data As c32cs_data = Queue(New c32cs_std_change_cell("Change", 1, &H3002, value), ok)
        Assert.False(ok)
        Assert.Equal(&H611L, data.c32cs_response_code)

        ' Enter_password writes the password through both instances, so the same queued change is
        ' now accepted.
        Enter_password()
        Queue(New c32cs_std_change_cell("Change", 1, &H3002, value), ok)

        Assert.True(ok)
        ' This value type decodes to an ArrayList of number and unit, so item 0 holds the 2.5 that
        ' was written.
        Assert.Equal(2.5, CDbl(CType(Read(&H3002), ArrayList)(0)))
    End Sub

    <Fact>
    Public Sub Reset_cell_clears_a_counter_and_refuses_a_setting()
        Dim ok As Boolean
        Queue(New c32cs_std_reset_cell("Reset", 1, &H3004), ok)
        Assert.True(ok)
        ' After the reset the counter reads back as an unsigned 32-bit zero, so the comparison
        ' uses 0UI and not 0.
        Assert.Equal(0UI, Read(&H3004))

        Dim data As c32cs_data = Queue(New c32cs_std_reset_cell("Reset", 1, &H5), ok)
        Assert.False(ok)
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_NOT_RESETABLE, data.Error_number)
    End Sub

    <Fact>
    Public Sub Limits_read_gives_value_minimum_maximum_step_and_strings()
        Dim ok As Boolean
        ' Items 0 to 3 of Data are still encoded and go through Decode one by one; item 4 is
        ' already a list of setting strings.
        Dim data As c32cs_data = Queue(New c32cs_std_read_cell_limits("Limits", 1, &H3001), ok)

        Assert.True(ok)
        Dim limits As ArrayList = CType(data.Data, ArrayList)
        Assert.Equal(New Object() {1UI, 0UI, 2UI, 1UI}, Enumerable.Range(0, 4).Select(Function(i) Decode(limits(i))).ToArray())
        Assert.Equal(New Object() {"Disabled", "IDMT", "DT"}, CType(limits(4), ArrayList).ToArray())
    End Sub

    <Fact>
    Public Sub Strings_read_fails_with_14_for_a_cell_without_strings()
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_std_read_cell_strings("Strings", 1, &H9), ok)
        Assert.True(ok)
        Assert.Equal(New Object() {"50 Hz", "60 Hz"}, CType(data.Data, ArrayList).ToArray())

        ' Cell &H5, which has no setting strings, fails with response code 14.
        data = Queue(New c32cs_std_read_cell_strings("Strings", 1, &H5), ok)
        Assert.False(ok)
        Assert.Equal(14L, data.c32cs_response_code)
    End Sub

    <Fact>
    Public Sub Column_headings_give_each_column_and_its_title()
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_Get_column_headings("Headings", 1), ok)

        Assert.True(ok)
        Dim headings As ArrayList = CType(data.Data, ArrayList)
        ' headings(0) holds the column numbers and headings(1) their encoded titles in the same
        ' order, so index 4 is the title of column &H30.
        Assert.Equal(New Byte() {&H0, &H1, &H2, &H8, &H30}, CType(headings(0), Byte()))
        Assert.Equal("OVERCURRENT", CStr(Decode(CType(headings(1), Array)(4))).Trim())
    End Sub

    <Fact>
    Public Sub Column_values_give_each_cell_of_the_column()
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_Get_column_values("Values", 1, &H30), ok)

        Assert.True(ok)
        Dim column As ArrayList = CType(data.Data, ArrayList)
        ' column(0) holds the cell references and column(1) the encoded values in the same order,
        ' so index 2 is the value of &H3002.
        Assert.Equal(New Short() {&H3000, &H3001, &H3002, &H3003, &H3004}, CType(column(0), Short()))
        Assert.Equal(1.0, CDbl(CType(Decode(CType(column(1), Array)(2)), ArrayList)(0)))
    End Sub

    <Fact>
    Public Sub Column_cells_give_texts_and_values()
        Dim ok As Boolean
        Dim data As c32cs_data = Queue(New c32cs_Get_column_cells("Cells", 1, &H0), ok)

        Assert.True(ok)
        Dim column As ArrayList = CType(data.Data, ArrayList)
        ' Column cells come as parallel arrays of references, texts and values. The row is found
        ' by reference, so the order of the cells in relay.txt does not matter.
        Dim row As Integer = Array.IndexOf(CType(column(0), Short()), CShort(&H5))
        Assert.Equal("Plant Reference", CStr(Decode(CType(column(1), Array)(row))).Trim())
        Assert.Equal("Substation A", CStr(Decode(CType(column(2), Array)(row))).Trim())
    End Sub

    <Fact>
    Public Sub Poll_status_flags_new_events_and_records()
        Dim ok As Boolean
        Assert.Equal(CByte(&H21), Queue(New c32cs_Poll_status("Status", 1), ok).Data)
        Assert.True(ok)

        Queue(New c32cs_extract_events("Events", 1))

        ' The status falls from &H21 to &H1 once events are extracted, so only bit &H20 changes.
        Assert.Equal(CByte(&H1), Queue(New c32cs_Poll_status("Status", 1)).Data)
    End Sub

    <Fact>
    Public Sub Read_requests_run_through_ExecuteRequest_as_well()
        Dim ok As Boolean
        ' Each request goes to the direct instance through ExecuteRequest, not the queue.
        ' request.Name is the assert message, so a failure names the request that failed.
        For Each request As c32cs.Ic32cs_Request In New c32cs.Ic32cs_Request() {
                New c32cs_Identify_device("Identify", 1), New c32cs_std_read_cell_limits("Limits", 1, &H3001),
                New c32cs_Get_column_headings("Headings", 1), New c32cs_Get_column_cells("Cells", 1, &H30),
                New c32cs_Poll_status("Status", 1), New c32cs_upload_events("Events", 1)}
            Execute(request, ok)
            Assert.True(ok, request.Name)
        Next
    End Sub

    <Fact>
    Public Sub Courier_number_exponent_keeps_its_digits()
        Dim formatter As New Courier_formatter("")

        ' Type 44 gives three decimals, an exponent with all its digits and then the unit; both 15
        ' and -15 are checked.
        Assert.Equal("1.500e15", formatter.Format_value(New ArrayList From {1.5E+15, ""}, 44))
        Assert.Equal("1.500e-15PU", formatter.Format_value(New ArrayList From {1.5E-15, "PU"}, 44))
    End Sub

    <Fact>
    Public Sub Courier_unsigned_integer_above_the_signed_maximum_is_formatted()
        ' 3000000000 is above Integer.MaxValue (2147483647), so the UInteger must print as
        ' unsigned and not wrap to a negative number.
        Assert.Equal("3000000000", New Courier_formatter("").Format_value(3000000000UI, 36))
    End Sub

    <Fact>
    Public Sub Encrypted_password_takes_non_ASCII_characters()
        Assert.Equal(New Byte() {&H6C, &H8, &H1D, &H6D, &H44, &HE9, &HC5, &HA6, &H4D, &H55},
                     New cePassword().Encode_encrypted_password("Größe".ToCharArray(), "0123456789ABCDEF".ToCharArray()))
    End Sub

End Class
