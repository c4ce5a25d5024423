' Base class of the helpers the request classes use to read and write device cells through the C32
' engine. Each reader calls the engine again after a 5 ms pause for as long as it reports another
' function in progress. Each writer retries up to three times on a communications error. Every
' helper ends with the engine status in mLast_Status, which derived classes copy into their
' responses right after the call returns.
Imports C32CSLib

Public MustInherit Class c32cs_std_read_write
    ''' <summary>
    ''' Shared by all helpers. Each call overwrites it, so it holds only the most recent engine
    ''' status.
    ''' </summary>
    Protected mLast_Status As Long

    Public Const LAYER_F_DATA_NOT_READY As Long = &HE
    Public Const LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS As Long = &H7
    Public Const LAYER_F_PASSWORD_REQUIRED As Long = &H611

    Protected Function Read_cell_value(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_data() As Byte) As Boolean
        Dim l_ref As Object = Nothing
        Dim l_length As Object = Nothing
        Dim l_value As Object = Nothing
        Dim i As Integer
        Dim l_success As Boolean

        ' Seeded with the in-progress code so the loop runs at least once.
        mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
        Do While mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
            mLast_Status = pEngine.GetValue(Relay_address, Cell_ref, l_ref, l_length, l_value)
            If mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS Then
                ' Pauses 5 ms before retrying so the loop does not spin while the engine is busy.
                System.Threading.Thread.Sleep(5)
            End If
        Loop
        l_success = IIf(mLast_Status = 0, True, False)
        If l_success Then
            ' Resizes to length + 2 entries: reference byte, length byte, then the values.
            ' Example: a length of 3 gives indices 0 to 4, with values at 2, 3 and 4. On failure
            ' the caller's array is left as passed.
            ReDim Cell_data(l_length + 1)
            Cell_data(0) = CByte(l_ref)
            Cell_data(1) = CByte(l_length)
            For i = 0 To l_length - 1
                Cell_data(2 + i) = l_value(i)
            Next
        End If

        Return l_success
    End Function

    Protected Function Read_cell_text(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_text() As Byte) As Boolean
        Dim l_ref As Object = Nothing
        Dim l_length As Object = Nothing
        Dim l_value As Object = Nothing
        Dim l_success As Boolean

        mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
        Do While mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
            ' The engine writes the text straight into the caller's ByRef array, and no reshaping
            ' is done here.
            mLast_Status = pEngine.GetText(Relay_address, Cell_ref, Cell_text)
            If mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS Then
                System.Threading.Thread.Sleep(5)
            End If
        Loop
        l_success = IIf(mLast_Status = 0, True, False)

        Return l_success
    End Function

    Protected Function Read_cell_limits(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_data As ArrayList) As Boolean
        Dim l_lower_limit As Object = Nothing
        Dim i As Integer
        Dim l_success As Boolean

        mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
        Do While mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
            mLast_Status = pEngine.GetSettingLimits(Relay_address, Cell_ref, l_lower_limit)
            If mLast_Status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS Then
                System.Threading.Thread.Sleep(5)
            End If
        Loop
        l_success = IIf(mLast_Status = 0, True, False)
        If l_success Then
            ' Appends each limit without clearing the caller's list, so any existing entries stay
            ' in front.
            For i = 0 To l_lower_limit.GetUpperBound(0)
                Cell_data.Add(l_lower_limit(i))
            Next
        End If

        Return l_success
    End Function

    Protected Function Read_cell_strings(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_strings As ArrayList) As Boolean
        Dim i As Integer
        Dim l_success As Boolean
        Dim l_status As Long
        Dim l_strings As Object = Nothing

        ' Works in two steps: GetStrings starts the request and GetStringsData polls for the
        ' result. A failed start skips polling, and its code becomes the final status.
        l_status = pEngine.GetStrings(Relay_address, Cell_ref)
        If l_status = 0 Then
            l_status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
            Do While l_status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
                l_status = pEngine.GetStringsData(l_strings)
                If l_status = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS Then
                    System.Threading.Thread.Sleep(5)
                End If
            Loop
        End If
        If l_status = 0 Then
            ' Appends to the caller's list without clearing it.
            For i = 0 To UBound(l_strings)
                Cell_strings.Add(l_strings(i))
            Next
            l_success = True
        Else
            l_success = False
        End If
        ' Assigned only here at the end, unlike the other readers, which update it inside their
        ' loops.
        mLast_Status = l_status

        Return l_success
    End Function

    Protected Function Write_cell_value(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByVal Cell_data() As Byte, ByRef Return_code As Long) As Boolean
        Dim keep_going As Boolean = True
        Dim try_count As Integer = 0
        Dim l_success As Boolean

        Do While keep_going
            mLast_Status = pEngine.SetValue(Relay_address, Cell_ref, Cell_data)
            try_count += 1
            ' Retries only on a communications error and stops after the third attempt. Any other
            ' status ends the loop at once. Example: two communications errors and then 0 give
            ' three calls and a result of true.
            If mLast_Status <> C32CS_COMM_ERROR Or try_count >= 3 Then
                keep_going = False
            End If
        Loop
        ' Statuses 1 and 3089 count as success as well as 0. Return_code passes the raw status
        ' back in every case.
        l_success = IIf(mLast_Status = 0 Or mLast_Status = 1 Or mLast_Status = 3089, True, False)
        Return_code = mLast_Status

        Return l_success
    End Function

    Protected Function Change_cell_value(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByVal Cell_data() As Byte, ByRef Return_code As Long) As Boolean
        Dim keep_going As Boolean = True
        Dim try_count As Integer = 0
        Dim l_success As Boolean

        Do While keep_going
            mLast_Status = pEngine.ChangeSetting(Relay_address, Cell_ref, Cell_data)
            try_count += 1
            If mLast_Status <> C32CS_COMM_ERROR Or try_count >= 3 Then
                keep_going = False
            End If
        Loop
        ' Only 0 and 1 count as success for ChangeSetting.
        l_success = IIf(mLast_Status = 0 Or mLast_Status = 1, True, False)
        Return_code = mLast_Status

        Return l_success
    End Function
End Class
