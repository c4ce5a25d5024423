Imports c32cs
Imports C32CSLib


Partial Public MustInherit Class c32cs_settings_transfer
    Inherits c32cs_std_read_write

    Implements Ic32cs_Progress

    ''' <summary>
    ''' The loader sets CELL_TYPE_SETTING for cells that have a minimum field and CELL_TYPE_DATA for
    ''' the rest.
    ''' </summary>
    Protected Const CELL_TYPE_SETTING = 1
    Protected Const CELL_TYPE_DATA = 2

    Private WithEvents mEngine As C32
    ' Relay Courier address
    Private mAddress As Byte
    ' Engine established flag
    Private mInit As Boolean = False
    ' Last response from RC32
    Protected mSettings_last_c32_code As Long
    ' Last data status from RC32
    Private mData_status As Long
    ' Event for signalling data
    Private mData_wait As System.Threading.EventWaitHandle
    ' Transfer Setting on error
    Protected mTransfer_err_mode As Settings_transfer_mode
    ''' <summary>
    ''' Attached to every Progress event until Set_progress_text changes it.
    ''' </summary>
    Protected m_Progress_text As String = String.Empty

    Public Event Progress As Ic32cs_Progress.ProgressEventHandler Implements Ic32cs_Progress.Progress

    ' ****************************************************************************************************
    ' PRIVATE PROCEDURES
    ' ****************************************************************************************************
    Private Sub settings_handler_data_collection(ByVal Status As Object)
        ' Flag data receipt and set the received data
        mData_status = Status
        ' The status is stored before Set so the thread released from WaitOne reads this status.
        mData_wait.Set()
    End Sub

    ' ****************************************************************************************************
    ' PROTECTED PROCEDURES
    ' ****************************************************************************************************
    ''' <summary>
    ''' Keeps the engine and address, makes the data wait handle and attaches the engine's progress
    ''' and data collection events. Gives False when there is no engine.
    ''' </summary>
    Protected Function settings_initialise(ByRef Engine As C32, ByVal Address As Byte) As Boolean
        If mInit Then settings_dispose()
        If Engine Is Nothing Then Return False
        mEngine = Engine
        mAddress = Address
        mData_wait = New System.Threading.EventWaitHandle(False, Threading.EventResetMode.AutoReset)
        AddHandler mEngine.Progress, AddressOf settings_handler_Progress
        AddHandler mEngine.DataCollectionFinished, AddressOf settings_handler_data_collection
        mInit = True
        Return mInit
    End Function

    ''' <summary>
    ''' Undoes settings_initialise: detaches the engine events and disables the engine steps.
    ''' </summary>
    Protected Sub settings_dispose()
        If mInit Then
            RemoveHandler mEngine.Progress, AddressOf settings_handler_Progress
            RemoveHandler mEngine.DataCollectionFinished, AddressOf settings_handler_data_collection
            mData_wait.Close()
            mInit = False
        End If
    End Sub

    Protected Sub settings_handler_Progress(ByVal CurrentStep As Object, ByVal TotalStep As Object)
        ' Raise the progress event
        Dim Progress_data As New c32cs_progress_data(m_Progress_text, Convert.ToInt64(CurrentStep), Convert.ToInt64(TotalStep))
        ' The text comes from the last Set_progress_text call, so it must be set before the engine
        ' starts reporting.
        RaiseEvent Progress(Me, Progress_data)
    End Sub

    Private Sub Extract_models_from_header(ByVal Header As String, ByRef Models As ArrayList)
        ' Find the model strings in the header
        Dim Model_match As Text.RegularExpressions.Match
        ' Only uppercase letters, digits, spaces and '?' are matched, so each match ends at the CR
        ' of its line. A '?' marks a wildcard position used by Execute.
        Model_match = Text.RegularExpressions.Regex.Match(Header, "MODEL:[?0-9A-Z ]+")

        ' Grab the models
        Do While Model_match.Success
            ' Substring(7) drops "MODEL:" and the one character after it, and LTrim removes any
            ' further spaces, so "MODEL: AB?12" yields "AB?12".
            Models.Add(LTrim(Model_match.Value.Substring(7)))
            Model_match = Model_match.NextMatch
        Loop
    End Sub

    Protected Function settings_load_from_file(ByVal Setting_file As String, ByRef Models As ArrayList, ByRef Cell_data As Setting_file_data) As Boolean

        Dim Settings_data(-1) As Byte
        Dim Ascii As New System.Text.ASCIIEncoding
        Dim Start_index As Integer
        Dim Data_length As Integer
        Dim Last_cell_id As UInt32
        Dim Last_type As Short
        Dim Last_min As Short
        Dim Last_max As Short
        Dim Temp_data() As Byte
        Dim Temp_val() As Byte, Temp_min() As Byte, Temp_max() As Byte, Temp_step() As Byte, Temp_mult() As Byte
        Dim Last_value_string As String

        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        ' File pre-requisites to progressing the settings transfer
        ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        Try
            ' Read in the file
            Settings_data = IO.File.ReadAllBytes(Setting_file)

            ' Check that the settings file is a courier settings file type
            If Ascii.GetString(Settings_data, 0, 12) <> "APP: Courier" Then Return False

            ' Check that the settings file is a setting type
            If Ascii.GetString(Settings_data, 14, 13) <> "TYPE: Setting" Then Return False

            ' Check that the settings file is the correct format version
            If Ascii.GetString(Settings_data, 29, 11) <> "FORMAT: 1.0" Then Return False

            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            ' Extract model numbers
            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            ' Find the end of the header - denoted by a 1A char
            For Start_index = 0 To Settings_data.GetUpperBound(0)
                ' If no 0x1A byte exists, the loop leaves Start_index one past the end. The whole
                ' file is then read as header and no cells are parsed.
                If Settings_data(Start_index) = 26 Then Exit For
            Next Start_index

            ' Extract the models
            Extract_models_from_header(Ascii.GetString(Settings_data, 0, Start_index), Models)

            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            ' Extract settings info from the body
            ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            Start_index += 1
            Do While Start_index <= Settings_data.GetUpperBound(0)
                ' Act on the potential end of file having been reached
                If Start_index > Settings_data.GetUpperBound(0) Then Exit Do

                ' Extract the current cell reference
                Last_cell_id = CType(CInt(Settings_data(Start_index + 1)) << 8, UInt32) + Settings_data(Start_index)
                ' Lists left as Nothing in Cell_data are skipped. The caller chooses which fields
                ' are kept by creating only those lists.
                If Cell_data.Cell_refs IsNot Nothing Then Cell_data.Cell_refs.Add(Last_cell_id)
                Start_index += 2 ' Move past the reference

                ' Get current cell data lengths
                Last_type = BitConverter.ToInt16(Settings_data, Start_index)
                Last_min = BitConverter.ToInt16(Settings_data, Start_index + 2)
                Last_max = BitConverter.ToInt16(Settings_data, Start_index + 4)
                Start_index += 6 ' Move past the length blocks

                ' Extract the text - make space for the length byte and then a CR terminator
                Data_length = Settings_data(Start_index + 1)
                ReDim Temp_data(Data_length + 1)
                Array.Copy(Settings_data, Start_index, Temp_data, 0, Data_length + 2)
                Start_index += Data_length + 2
                If Cell_data.Cell_text IsNot Nothing Then Cell_data.Cell_text.Add(Temp_data)

                ' Check to see whether a value is present - store value data including the length byte
                If (Settings_data(Start_index) <> 255) AndAlso (Settings_data(Start_index + 1) <> 0) Then
                    Data_length = Settings_data(Start_index + 1)
                    ReDim Temp_val(Data_length + 1)
                    Array.Copy(Settings_data, Start_index, Temp_val, 0, Data_length + 2)
                    If Cell_data.Cell_vals IsNot Nothing Then Cell_data.Cell_vals.Add(Temp_val)
                Else
                    Data_length = 0
                    ' Nothing is added for an empty field so that every collected list keeps one
                    ' entry per cell. The same index then addresses the same cell across all
                    ' lists.
                    If Cell_data.Cell_vals IsNot Nothing Then Cell_data.Cell_vals.Add(Nothing)
                End If

                Start_index += Data_length + 2

                ' Check for a minimum value
                If (Settings_data(Start_index) <> 255) AndAlso (Settings_data(Start_index + 1) <> 0) Then
                    Data_length = Settings_data(Start_index + 1)
                    ReDim Temp_min(Data_length + 1)
                    Array.Copy(Settings_data, Start_index, Temp_min, 0, Data_length + 2)
                    If Cell_data.Cell_min IsNot Nothing Then Cell_data.Cell_min.Add(Temp_min)
                    ' Only a cell with a minimum field counts as a setting cell; the rest become
                    ' data cells. Execute later sends only setting cells.
                    If Cell_data.Cell_type IsNot Nothing Then Cell_data.Cell_type.Add(CELL_TYPE_SETTING)
                Else
                    Data_length = 0
                    If Cell_data.Cell_min IsNot Nothing Then Cell_data.Cell_min.Add(Nothing)
                    If Cell_data.Cell_type IsNot Nothing Then Cell_data.Cell_type.Add(CELL_TYPE_DATA)
                End If

                Start_index += Data_length + 2

                ' Check for a maximum value
                If (Settings_data(Start_index) <> 255) AndAlso (Settings_data(Start_index + 1) <> 0) Then
                    Data_length = Settings_data(Start_index + 1)
                    ReDim Temp_max(Data_length + 1)
                    Array.Copy(Settings_data, Start_index, Temp_max, 0, Data_length + 2)
                    If Cell_data.Cell_max IsNot Nothing Then Cell_data.Cell_max.Add(Temp_max)
                Else
                    Data_length = 0
                    If Cell_data.Cell_max IsNot Nothing Then Cell_data.Cell_max.Add(Nothing)
                End If

                Start_index += Data_length + 2

                ' Check for a step value
                If (Settings_data(Start_index) <> 255) AndAlso (Settings_data(Start_index + 1) <> 0) Then
                    Data_length = Settings_data(Start_index + 1)
                    ReDim Temp_step(Data_length + 1)
                    Array.Copy(Settings_data, Start_index, Temp_step, 0, Data_length + 2)
                    If Cell_data.Cell_step IsNot Nothing Then Cell_data.Cell_step.Add(Temp_step)
                Else
                    Data_length = 0
                    If Cell_data.Cell_step IsNot Nothing Then Cell_data.Cell_step.Add(Nothing)
                End If

                Start_index += Data_length + 2

                ' Check for a multiplier value
                If (Settings_data(Start_index) <> 255) AndAlso (Settings_data(Start_index + 1) <> 0) Then
                    Data_length = Settings_data(Start_index + 1)
                    ReDim Temp_mult(Data_length + 1)
                    Array.Copy(Settings_data, Start_index, Temp_mult, 0, Data_length + 2)
                    If Cell_data.Cell_mult IsNot Nothing Then Cell_data.Cell_mult.Add(Temp_mult)
                Else
                    Data_length = 0
                    If Cell_data.Cell_mult IsNot Nothing Then Cell_data.Cell_mult.Add(Nothing)
                End If

                Start_index += Data_length + 2

                ' Extract the number of strings
                Dim Str_len As Short
                Dim Num_str As Short
                Str_len = BitConverter.ToInt16(Settings_data, Start_index)
                Num_str = BitConverter.ToInt16(Settings_data, Start_index + 2)
                ' Moves past the pair of words that settings_save_to_file writes as 255, 255 after
                ' the multiplier field.
                Start_index += 4
                If Last_min <> 0 Then
                    Dim Val_array_list As New ArrayList

                    ' Extract the last value string
                    Last_value_string = ""

                    ' Only strings ended by a zero byte inside the Last_min bytes are kept.
                    ' Trailing bytes with no terminator are dropped.
                    For J As Integer = 0 To Last_min - 1
                        ' Read the value string
                        If Settings_data(Start_index + J) <> 0 Then ' A string terminator
                            Last_value_string &= Chr(Settings_data(Start_index + J))
                        Else
                            ' Add the value string to the array list
                            Val_array_list.Add(Last_value_string)
                            ' Clear the value string for fresh use
                            Last_value_string = ""
                        End If
                    Next J

                    If Cell_data.Cell_strings IsNot Nothing Then Cell_data.Cell_strings.Add(Val_array_list)
                Else
                    If Cell_data.Cell_strings IsNot Nothing Then Cell_data.Cell_strings.Add(Nothing)
                End If

                Start_index += Last_min
                ' Skip down the list if required
                Start_index += Last_max

            Loop
        Catch ex As Exception
            ' Any exception, including reading past the end of a truncated file, returns False.
            ' Lists in Cell_data may already hold entries for the cells read before it.
            Return False
        End Try

        Return True

    End Function 'settings_load_from_file

    Protected Function settings_save_to_file(ByVal Setting_file As String, ByRef Model_number As String, ByVal Cell_data As Setting_file_data) As Boolean
        Dim I As Integer, J As Integer
        Dim Str_fmt_val As String
        Dim Writer As IO.BinaryWriter
        Dim Cell_ref_lo As Byte, Cell_ref_hi As Byte
        Dim Data_len As UInt16, String_len As UInt16, Num_strings As UInt16
        Dim Null_string_len As UInt16, Null_num_strings As UInt16
        Dim Append_strings As Boolean
        Dim String_array_list As ArrayList
        Dim No_of_string_len As Byte
        Dim String_bytes() As Byte
        Dim Return_value As Boolean = True

        Writer = Nothing

        Try
            ' Written as UInt16 this is FF 00, the two-byte empty field the loader recognises.
            Dim Empty_value As UInt16 = 255

            ' Open the output file
            Writer = New IO.BinaryWriter(IO.File.Open(Setting_file, IO.FileMode.Create))

            ' Assign the top line of the file
            Str_fmt_val = "APP: Courier" & Chr(13) & Chr(10) & "TYPE: Setting" & Chr(13) & Chr(10) & "FORMAT: 1.0" & Chr(13) & Chr(10) & "MODEL: " & Model_number & Chr(13) & Chr(10) & Chr(13) & Chr(10) & Chr(13) & Chr(10) & Chr(&H1A)

            ' Write the beginning of the file
            Writer.Write(Str_fmt_val.ToCharArray)

            ' --------------------------------------------------------
            ' Write out the data
            ' --------------------------------------------------------
            For I = 0 To Cell_data.Cell_refs.Count - 1
                ' Write the cell reference LSB then MSB
                Cell_ref_hi = CByte((Cell_data.Cell_refs.Item(I) >> 8) And &HFF)
                Cell_ref_lo = CByte(Cell_data.Cell_refs.Item(I) And &HFF)
                Writer.Write(Cell_ref_lo)
                Writer.Write(Cell_ref_hi)

                ' Calculate the length of the cell_data
                Data_len = 0
                ' Each empty field is 2 bytes, so a data cell adds 8 for its four empty fields and
                ' a command prompt adds 10 for five. Example: a data cell with a 5-byte text and a
                ' 4-byte value gives 5 + 4 + 8 + 4 = 21.
                Data_len += CType(Cell_data.Cell_text.Item(I), Byte()).Length

                ' Setting cells need Cell_def_val, Cell_min, Cell_max, Cell_step and Cell_mult
                ' filled at this index; a Nothing entry throws and the method returns False. Their
                ' value is taken from Cell_def_val, not Cell_vals.
                If Cell_data.Cell_type.Item(I) = CELL_TYPE_SETTING Then
                    ' SETTING CELL
                    Data_len += CType(Cell_data.Cell_def_val.Item(I), Byte()).Length
                    Data_len += CType(Cell_data.Cell_min.Item(I), Byte()).Length
                    Data_len += CType(Cell_data.Cell_max.Item(I), Byte()).Length
                    Data_len += CType(Cell_data.Cell_step.Item(I), Byte()).Length
                    Data_len += CType(Cell_data.Cell_mult.Item(I), Byte()).Length
                Else
                    If Cell_data.Cell_vals.Item(I) IsNot Nothing Then
                        ' DATA CELL
                        Data_len += CType(Cell_data.Cell_vals.Item(I), Byte()).Length
                        ' Empty minimum, maximum, step and multiplier
                        Data_len += 8
                    Else
                        ' COMMAND PROMPT
                        ' Empty value, minimum, maximum, step and multiplier
                        Data_len += 10
                    End If
                End If

                ' Empty number of strings
                Data_len += 4

                ' Write out the data length
                Writer.Write(Data_len)

                ' Write any string lists 
                String_array_list = Nothing
                String_len = 0
                Append_strings = False

                If Cell_data.Cell_strings.Item(I) IsNot Nothing Then
                    String_array_list = CType(Cell_data.Cell_strings.Item(I), ArrayList)
                Else
                    String_array_list = New ArrayList
                End If

                If Cell_data.Cell_type.Item(I) = CELL_TYPE_SETTING Then
                    Append_strings = True
                Else
                    ' If this is a DATA cell and has a values list then grab it
                    If Cell_data.Cell_vals.Item(I) IsNot Nothing AndAlso CType(Cell_data.Cell_vals.Item(I), Byte())(0) <> cdTypes.TYPE_ASCII_TEXT Then
                        Append_strings = True
                    End If
                End If

                If Append_strings Then
                    ' Calculate the length of the string list
                    For J = 0 To String_array_list.Count - 1
                        ' Include the extra null terminator on the string
                        String_len += String_array_list.Item(J).ToString.Length + 1
                    Next J
                End If

                ' Write the string list length
                Writer.Write(String_len)

                ' Write the number of strings - both bytes at zero
                Num_strings = 0
                ' The loader skips this many bytes after the string list, so 0 keeps the next cell
                ' aligned.
                Writer.Write(Num_strings)

                ' Write the descriptive text
                Writer.Write(CType(Cell_data.Cell_text.Item(I), Byte()))

                ' Write the value
                If Cell_data.Cell_type.Item(I) = CELL_TYPE_SETTING Then
                    ' SETTINGS CELL
                    Writer.Write(CType(Cell_data.Cell_def_val.Item(I), Byte()))
                ElseIf Cell_data.Cell_vals.Item(I) IsNot Nothing Then
                    ' DATA CELL
                    Writer.Write(CType(Cell_data.Cell_vals.Item(I), Byte()))
                Else
                    ' COMMAND PROMPT
                    ' Write empty data for a command prompt cell, which has no value
                    Writer.Write(Empty_value)
                End If

                ' Write the minimum, maximum, step and multiplier
                If Cell_data.Cell_type.Item(I) = CELL_TYPE_SETTING Then
                    Writer.Write(CType(Cell_data.Cell_min.Item(I), Byte()))
                    Writer.Write(CType(Cell_data.Cell_max.Item(I), Byte()))
                    Writer.Write(CType(Cell_data.Cell_step.Item(I), Byte()))
                    Writer.Write(CType(Cell_data.Cell_mult.Item(I), Byte()))
                Else
                    Writer.Write(Empty_value)
                    Writer.Write(Empty_value)
                    Writer.Write(Empty_value)
                    Writer.Write(Empty_value)
                End If

                ' Write a sequence of null length numbers
                Null_string_len = Empty_value
                Null_num_strings = Empty_value
                Writer.Write(Null_string_len)
                Writer.Write(Null_num_strings)

                ' Write the strings at the end
                If Append_strings Then
                    ' Write each of the null terminated string array
                    No_of_string_len = 0

                    For J = 0 To String_array_list.Count - 1
                        ' Convert string to byte array and write it out
                        String_bytes = get_string_as_byte_array(String_array_list.Item(J).ToString)
                        Writer.Write(String_bytes)

                        ' Write a null to terminate the string
                        Writer.Write(No_of_string_len)

                    Next J
                End If
            Next I

            ' The Finally block still closes the writer after either return.
            Return True

        Catch ex As Exception
            Return False

        Finally
            ' Ensure that we close the file.
            If Writer IsNot Nothing Then Writer.Close()
        End Try

    End Function 'settings_save_to_file

    Private Function get_string_as_byte_array(ByVal The_string As String) As Byte()
        ' Convert a string to a byte array

        Dim byte_array() As Byte
        Dim char_array() As Char = The_string.ToCharArray

        ' For an empty string GetUpperBound is -1, so ReDim gives an empty array.
        ReDim byte_array(char_array.GetUpperBound(0))

        For I As Integer = 0 To char_array.Length - 1
            byte_array(I) = CByte(Asc(char_array(I)))
        Next I

        Return byte_array

    End Function 'get_string_as_byte_array

    ''' <summary>
    ''' Declared without a return type, so it returns a Boolean boxed as Object; Execute converts it
    ''' with CType. It returns False before any engine call when mInit is False.
    ''' </summary>
    Protected Function settings_Configure_bf03(ByVal State As Boolean)

        Dim Cell_ref As Integer = &HBF03
        ' The first entry from Read_cell_limits is the template passed to Encode_value, with 1 for
        ' True and 0 for False.
        Dim List_of_min As New ArrayList
        Dim Default_cell_state As Byte() = {}
        Dim Set_cell_state As Byte() = {}
        Dim Current_val As New ceStdValue

        If mInit = False Then Return False

        ' Grab the value data
        If Read_cell_limits(mEngine, mAddress, Cell_ref, List_of_min) = False Then Return False

        ' Grab the minimum for commissioning (which contains the default disabled state)
        Default_cell_state = CType(List_of_min.Item(0), Byte())

        ' Encode the requested state
        Set_cell_state = Current_val.Encode_value(Default_cell_state, IIf(State, 1, 0))

        ' Write the encoded state to the cell
        Return Write_cell_value(mEngine, mAddress, Cell_ref, Set_cell_state, mSettings_last_c32_code)
    End Function

    ''' <summary>
    ''' A code of 10 returns at once. Any other code waits on mData_wait with no timeout, so the
    ''' call returns only after settings_handler_data_collection signals. Reply_codes is assigned
    ''' only when the final code is 0.
    ''' </summary>
    Protected Function settings_download_data(ByVal Cell_refs() As Int16, ByVal Cell_values As Object, ByRef Reply_codes As Object) As Boolean
        ' Purpose : Download settings data to the relay

        If mInit = False Then Return False

        ' Send the values to the engine
        mSettings_last_c32_code = CType(mEngine, IC32v2).SetValues(mAddress, Cell_refs, Cell_values)

        ' See whether the engine has timed-out
        If mSettings_last_c32_code = 10 Then Return False

        ' Wait for the engine to DC
        mData_wait.WaitOne()

        ' A nonzero status from the data event replaces a zero SetValues code, and the reply data
        ' is then not fetched. In every other case, including a nonzero SetValues code, the
        ' SetValuesData code replaces the earlier one.
        If mSettings_last_c32_code = 0 AndAlso mData_status <> 0 Then
            mSettings_last_c32_code = mData_status

        Else
            ' Grab the data
            Dim Data As Object = Nothing
            mSettings_last_c32_code = CType(mEngine, IC32v2).SetValuesData(Data)
            If mSettings_last_c32_code = 0 Then Reply_codes = Data

        End If

        Return IIf(mSettings_last_c32_code = 0, True, False)

    End Function

    Protected Sub Set_progress_text(ByVal Status_text As String)
        m_Progress_text = Status_text
    End Sub

    Public Enum Settings_transfer_mode
        Ignore_all_errors
        Warn_for_model_number_mismatch
        Abort_for_model_number_mismatch
    End Enum

    <Serializable()> _
    Public Structure Settings_report
        Implements ICloneable
        Public Positive_result As Boolean
        Public Cell_reference As String
        Public Text As String
        Public Additional_data As Object

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure


    ''' <summary>
    ''' Each list holds one entry per cell at the same index. settings_load_from_file fills only the
    ''' lists that are not Nothing.
    ''' </summary>
    Protected Structure Setting_file_data
        Implements ICloneable

        Public Cell_refs As ArrayList
        Public Cell_text As ArrayList
        Public Cell_type As ArrayList
        Public Cell_vals As ArrayList
        Public Cell_def_val As ArrayList
        Public Cell_min As ArrayList
        Public Cell_max As ArrayList
        Public Cell_step As ArrayList
        Public Cell_mult As ArrayList
        Public Cell_strings As ArrayList

        ''' <summary>
        ''' Return Me copies the structure, but the ArrayList fields are references, so the clone
        ''' shares its lists with the original.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me
        End Function
    End Structure
End Class


Public Class c32cs_Settings_transfer_download
    Inherits c32cs_settings_transfer

    Implements Ic32cs_Request

    ' Relay name
    Private mName As String
    ' Relay Courier address
    Private mAddress As Byte
    ' Setting file
    Private mFile As String
    ' Set BF03 during settings transfer
    Private mSet_BF03 As Boolean
    ' Whether to validate the model types in the bin file with those reported from the relay
    Private mValidate_model As Boolean
    ' Completion flag
    Private mComplete As Boolean
    ' Success flag
    Private mSuccess As Boolean
    ' Cell data
    Private mCell_data As Setting_file_data

    Public Event Response As Ic32cs_Request.ResponseEventHandler Implements Ic32cs_Request.Response

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal File As String, ByVal BF03_Transfer As Boolean, ByVal Validate_model As Boolean, ByVal Error_mode As Settings_transfer_mode)
        ' Write the passed params
        mName = Name
        ' This sets the class's own mAddress, separate from the private field of the same name in
        ' c32cs_settings_transfer.
        mAddress = Relay_address
        mFile = File
        mSet_BF03 = BF03_Transfer
        mTransfer_err_mode = Error_mode
        mValidate_model = Validate_model

        ' Setup the structure items to avoid null referencing
        mCell_data.Cell_refs = New ArrayList
        mCell_data.Cell_vals = New ArrayList
        mCell_data.Cell_type = New ArrayList

        ' Initialise the completion and success flags
        mComplete = False
        mSuccess = False
    End Sub


    ' ****************************************************************************************************
    ' PUBLIC PROPERTIES
    ' ****************************************************************************************************
    Public ReadOnly Property Name() As String Implements Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    Public Property Setting_file() As String
        Get
            Return mFile
        End Get
        Set(ByVal Value As String)
            mFile = Value
        End Set
    End Property
    Public Property BF03_transfer() As Boolean
        Get
            Return mSet_BF03
        End Get
        Set(ByVal Value As Boolean)
            mSet_BF03 = Value
        End Set
    End Property
    Public ReadOnly Property Cell_references() As ArrayList
        Get
            Return mCell_data.Cell_refs
        End Get
    End Property
    Public ReadOnly Property Cell_values() As ArrayList
        Get
            Return mCell_data.Cell_vals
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

    ' ****************************************************************************************************
    ' PUBLIC PROCEDURES
    ' ****************************************************************************************************
    Public Sub Execute(ByRef pEngine As C32) Implements Ic32cs_Request.Execute
        Dim Models As New ArrayList
        Dim Result As c32cs_data


        ' Setup the data object
        Result = New c32cs_data
        Dim Return_data As ArrayList = New ArrayList
        Dim Courier_format As New Courier_formatter("")
        Dim Print_progress As Boolean = False
        Dim Cell_refs(-1) As Short
        Dim Cell_ind(-1) As Integer
        Dim Cell_vals(-1) As Object
        Dim Reply_codes As Object = Nothing
        Dim i As Integer
        Dim Unset_result As Boolean

        Result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK

        ' Read in the file into the transfer packet, dropping the cells of any earlier run
        Set_progress_text("Downloading settings...")

        mCell_data.Cell_refs.Clear()
        mCell_data.Cell_vals.Clear()
        mCell_data.Cell_type.Clear()
        mSuccess = settings_load_from_file(mFile, Models, mCell_data)

        ' No model check is made when the file header names no model.
        If mValidate_model = True AndAlso Models.Count > 0 Then
            Dim Model_number() As Byte = {}
            Dim Model_compared As Boolean = False

            ' Read the model number
            If mSuccess = True Then mSuccess = Read_cell_value(pEngine, mAddress, 6, Model_number)

            ' If success then check the model
            If mSuccess = True Then
                Dim Model_index As Integer = 0
                Dim model_data As New cdStdValue

                ' Cleared so that only a match with one of the file's models sets it again.
                mSuccess = False
                Model_compared = True

                While Model_index < Models.Count
                    Dim Modified_device As String = CType(Models.Item(Model_index), String)

                    ' Grab the model reported by the relay
                    ' Resize the model number string to equal the comparator string length
                    Dim Relay_reported As String = model_data.Decode_value(Model_number)

                    ' Example: with file model "AB?12" and relay "AB712X", the relay string is cut
                    ' to "AB712". The '?' position is copied over to give "AB?12", and the two
                    ' match. A relay string shorter than the file model never matches, since the
                    ' lengths differ.
                    Relay_reported = Left(Relay_reported, Modified_device.Length)

                    ' Modify 1 of the 2 models where a ? has been set, so as to get a direct match
                    Dim Device_chars() As Char = Modified_device.ToCharArray
                    Dim Reported_chars() As Char = Relay_reported.ToCharArray

                    For J As Integer = 0 To Reported_chars.GetUpperBound(0)
                        If Device_chars(J) = "?"c Then Reported_chars(J) = "?"c
                    Next J

                    Relay_reported = New String(Reported_chars)

                    If Relay_reported = Modified_device Then
                        mSuccess = True
                        Exit While
                    End If
                    Model_index = Model_index + 1
                End While


            End If


            ' Ignore_all_errors continues without asking. Warn asks with a modal message box and
            ' continues on Yes, and Abort leaves the transfer stopped. The unsupported-model error
            ' survives only if the transfer later fails. A file that failed to load or a model that
            ' could not be read is no mismatch and stops the transfer in every mode.
            If mSuccess = False AndAlso Model_compared Then
                ' Set the result data object to an error
                Result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_UNSUPPORTED_MODEL
                Result.Error_description = My.Resources.C32CS_ENG_MODEL_NOT_SUPPORTED_IN_BIN_FILE

                ' Continue with the transfer if any errors are represented within the file
                If mTransfer_err_mode = Settings_transfer_mode.Ignore_all_errors Then
                    mSuccess = True

                ElseIf mTransfer_err_mode = Settings_transfer_mode.Warn_for_model_number_mismatch Then
                    If MsgBox(My.Resources.C32CS_ENG_BAD_MODEL_CONTINUE, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then mSuccess = True
                End If


            End If

        End If


        ' Sort the values and references into arrays
        If mSuccess = True Then

            For i = 0 To mCell_data.Cell_vals.Count - 1
                ' Only include setting cells that hold a value
                If mCell_data.Cell_vals.Item(i) Is Nothing Or mCell_data.Cell_type.Item(i) = CELL_TYPE_DATA Then Continue For

                Array.Resize(Cell_refs, Cell_refs.Length + 1)
                Array.Resize(Cell_vals, Cell_vals.Length + 1)
                Array.Resize(Cell_ind, Cell_ind.Length + 1)

                ' Convert references above the short capacity to their negative equivalent
                If (mCell_data.Cell_refs(i) And &H8000) <> 0 Then
                    ' References from 0x8000 up map to the negative Int16 with the same 16 bits,
                    ' so 0xBF03 (48899) becomes -16637.
                    Cell_refs(Cell_refs.Length - 1) = -CShort(((Not mCell_data.Cell_refs(i)) And &H7FFF) + 1)
                Else
                    Cell_refs(Cell_refs.Length - 1) = CType(mCell_data.Cell_refs(i), Short)
                End If

                Cell_vals(Cell_vals.Length - 1) = CType(mCell_data.Cell_vals(i), Byte())
                ' Keeps the unsigned reference at the same index as Cell_refs for the per-cell
                ' report.
                Cell_ind(Cell_ind.Length - 1) = CType(mCell_data.Cell_refs(i), Integer)
            Next i

        End If

        If mSuccess = True Then
            ' SETUP THE ENGINE
            ' Initialise the engine process
            If mSuccess = True Then mSuccess = settings_initialise(pEngine, mAddress)

            ' SET CELL EXTENDED TO SETUP MODE
            If mSuccess = True AndAlso mSet_BF03 = True Then mSuccess = CType(settings_Configure_bf03(True), Boolean)

            ' Download the settings
            If mSuccess = True Then mSuccess = settings_download_data(Cell_refs, Cell_vals, Reply_codes)

            ' UNSET CELL EXTENDED TO DISABLE SETUP MODE
            If mSet_BF03 = True Then
                ' BF03 is cleared even after a failed download; the result of that clear is
                ' ignored, so mSuccess stays False.
                If mSuccess = True Then
                    mSuccess = CType(settings_Configure_bf03(False), Boolean)
                Else
                    ' Ignore the outcome
                    Unset_result = CType(settings_Configure_bf03(False), Boolean)
                End If
            End If

            ' DISPOSE OF THE ENGINE MECHANISM
            settings_dispose()
        End If

        ' FORMAT THE DATA AND PASS IT BACK TO CALLER
        If mSuccess = True Then

            ' Reply i is reported against Cell_ind(i), so the replies must follow the order of
            ' Cell_refs as sent.
            Dim Reply_array As Array = CType(Reply_codes, Array)

            For i = 0 To Reply_array.Length - 1

                Dim Return_value As Long = Reply_array(i)
                Dim Current_data As New Settings_report

                Current_data.Cell_reference = Courier_format.Format_value(Cell_ind(i), c32cs_data.FORMAT_TYPE.UINT_0x000D)
                Current_data.Positive_result = False

                ' OK
                If Return_value = 0 Or Return_value = 8 Then
                    ' Codes 0 and 8 count as changed. Any failing cell sets Print_progress, which
                    ' turns the overall result into a warning without clearing mSuccess.
                    Current_data.Text = " - Setting changed ok."
                    Current_data.Positive_result = True

                    ' DOES NOT EXIST
                ElseIf Return_value = 2 Then
                    Current_data.Text = " - Failed (Cell reference not present in device)."
                    Print_progress = True

                    ' OTHER
                Else
                    Current_data.Text = " - Failed with Courier reply 0x" & Hex(Return_value)
                    Print_progress = True

                End If

                Return_data.Add(Current_data)

            Next i

        End If

        ' Format the result data object
        If mSuccess = True Then
            Result.c32cs_response_code = mSettings_last_c32_code
            Result.Data = Return_data

            If Print_progress = True Then
                Result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_SETTINGS_TRANSFER_WARNINGS
                Result.Error_description = My.Resources.C32CS_ENG_SETTINGS_WARNINGS
            Else
                Result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
                Result.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            End If
        Else
            ' An earlier response code is kept; otherwise the last engine code is reported.
            If Result.c32cs_response_code = 0 Then Result.c32cs_response_code = mSettings_last_c32_code

            ' Keeps the unsupported-model error from validation instead of replacing it with the
            ' general one.
            If Result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK Then
                Result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                Result.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If

        ' Set the completion flag
        mComplete = True

        ' Present the result
        RaiseEvent Response(Me, Result, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements Ic32cs_Request.Abort

    End Sub

End Class
