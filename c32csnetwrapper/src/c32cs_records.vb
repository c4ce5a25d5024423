Public MustInherit Class c32cs_records
    Inherits c32cs_std_read_write

    'Cell reference constants for Event records
    Public Const CELL_REF_SELECT_EVT = &H101
    Public Const CELL_REF_EVT_TYPE = &H102
    Public Const CELL_REF_EVT_TIME = &H103
    Public Const CELL_REF_EVT_TEXT = &H104
    Public Const CELL_REF_EVT_VALUE = &H105

    'Cell reference constants for Disturbance Recorder data
    Public Const CELL_REF_DR_EXT_COL = &HBF02

    'Event data types as defined in Courier specification
    Public Const c32cs_event_type_standard = 0
    Public Const c32cs_event_type_short_fault = 1
    Public Const c32cs_event_type_long_fault = 2
    Public Const c32cs_event_type_complex_fault = 3
    Public Const c32cs_std_event_data_count = 4
    Public Const c32cs_complex_event_data_count = 6
    'Disturbance record data types
    Public Const c32c2_dr_none As Byte = 0
    Public Const c32c2_dr_uncompressed As Byte = 1
    Public Const c32c2_dr_compressed As Byte = 2

    '********************************************************************************
    'Event data structures
    '********************************************************************************
    <Serializable()> _
    Public Structure Event_data
        Implements ICloneable

        Public eSource As EVENT_SOURCE  'Source of the event
        Public eType As Object   'eventType object
        Public eData As Object    'Data object
        Public eFault_data As Object  'Fault condition data object

        Public Enum EVENT_SOURCE
            SOURCE_EXTRACTION
            SOURCE_UPLOAD
        End Enum

        'Allows the object to be used within an array list
        Public Function Clone() As Object Implements ICloneable.Clone
            ' Returning Me from a Structure boxes a copy of its fields. Any objects those fields
            ' refer to are shared, not duplicated.
            Return Me
        End Function
    End Structure
    '********************************************************************************

    '********************************************************************************
    'Disturbance recorded data object
    '  NOTE: The Generic_refs Cells used here are referenced as follows:-
    '        0 - Plant Reference
    '        1 - System Frequency
    '        3 - Record Selection Cell (only used for extraction)
    '        4 - Trigger Time
    '        5 - Channel Mask (SRD) or OR of Analogue and Binary Channel Masks
    '        6 - Channel Type (clone, compressed, uncompressed)
    '        7 - Record Length (no samples)
    '        8 - Record Trigger Position
    '        9 - Disturbance Record Time Base (fundamental sampling period)
    '       10 - Sample Time Data Delta
    '********************************************************************************
    Public Structure DR_data
        Implements ICloneable

        'Index values for Generic_refs and Generic_data arrays
        Private Const CELL_PLANT_REF_IDX As Integer = 0
        Private Const CELL_SYS_FRQ_IDX As Integer = 1
        Private Const CELL_RECORD_NUM_IDX As Integer = 3
        Private Const CELL_TRIG_TIME_IDX As Integer = 4
        Private Const CELL_CHANNEL_MASK_IDX As Integer = 5
        Private Const CELL_CHANNEL_TYPE_IDX As Integer = 6
        Private Const CELL_DR_RECORD_LEN_IDX As Integer = 7
        Private Const CELL_DR_TRIG_POS_IDX As Integer = 8
        Private Const CELL_DR_TIME_BASE_IDX As Integer = 9
        Private Const CELL_DR_SAMPLE_DT_IDX As Integer = 10
        'Array of generic references for DR Data
        Public Generic_refs As System.Array
        Public Generic_data As System.Array
        'Array of Analogue channel data for DR Data
        Public Analogue_channels As System.Array
        Public Binary_channels As System.Array
        Public Device_address As Byte
        'Definitions to allow array to be packed and unpacked correctly
        Private Const ANA_CHANNEL_NAME_OFFSET As Integer = 0
        Private Const ANA_CHANNEL_SCALING_OFFSET As Integer = 2
        Private Const ANA_CHANNEL_SKEW_OFFSET As Integer = 3
        Private Const ANA_CHANNEL_MIN_OFFSET As Integer = 4
        Private Const ANA_CHANNEL_MAX_OFFSET As Integer = 5
        Private Const ANA_CHANNEL_UNITS_OFFSET As Integer = 6

        'Disturbance record channel reference and data
        Public Channel_refs As System.Array 'Array of cell refs for channels in each record
        Public Channel_data As System.Array 'Records per DR channel

        'Definitions to allow array to be packed and unpacked correctly
        Private Const CHN_DATA_SAMPLE_TMR_IDX As Integer = 0
        Private Const CHN_DATA_ANA_SAMPLES_START As Integer = 1


        'Method to decode and return a device plant reference for DR recorded data
        Public ReadOnly Property Device_plant_reference() As String
            Get
                Return Decode_generic_data(CELL_PLANT_REF_IDX).ToString
            End Get
        End Property
        'Method to decode and return a string for the frequency of a DR
        Public ReadOnly Property System_frequency() As String
            Get
                Return Decode_generic_data(CELL_SYS_FRQ_IDX).ToString
            End Get
        End Property
        'Method to decode and return a string for the waveform record length (no samples)
        Public ReadOnly Property Record_length() As String
            Get
                Return Decode_generic_data(CELL_DR_RECORD_LEN_IDX).ToString
            End Get
        End Property
        'Method to decode and return a string representing the waveform date
        Public ReadOnly Property Trigger_time() As String
            Get
                Dim date_array() As Integer
                Dim time_array() As Integer

                With CType(Decode_generic_data(CELL_TRIG_TIME_IDX), ArrayList)
                    date_array = CType(.Item(0), Integer())
                    time_array = CType(.Item(1), Integer())
                End With
                ' The date is built from day, month and year (the byte counts years from 2000) and
                ' printed day/month/year as Start_time prints it, whatever the machine's culture.
                ' The fourth time element is zero-padded to three digits and then right-padded to
                ' six, so 7 prints as "007000".
                Return New Date(2000 + date_array(2), date_array(1), date_array(0)).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & _
                        "," & time_array(0).ToString("D2") & ":" & time_array(1).ToString("D2") & _
                        ":" & time_array(2).ToString("D2") & "." & time_array(3).ToString("D3").PadRight(6, "0"c)
            End Get
        End Property
        'Method to decode and return a string representing the start of the waveform
        Public ReadOnly Property Start_time() As String
            Get
                Dim date_array() As Integer
                Dim time_array() As Integer

                Dim total_time As Double = 0
                Dim i As Integer
                Dim trigger_position As Integer = CType(Decode_generic_data(CELL_DR_TRIG_POS_IDX), Integer)
                ' Only the first item of the decoded time base list is used as the sampling
                ' period. The later multiply by 1000 to get ms treats it as seconds.
                Dim delta_t As Double = (CType(Decode_generic_data(CELL_DR_TIME_BASE_IDX), ArrayList)).Item(0)

                'Step back in time from the record trigger position in order to derive the start time
                For i = 0 To (trigger_position - 1)
                    ' When the sample delta cell decodes to a value, every sample returns that
                    ' same value. The sum is then trigger_position * value * delta_t.
                    total_time = total_time + Get_sample_timer_value(i) * delta_t
                Next
                ' Fix truncates toward zero, so any part of a millisecond is dropped before the
                ' subtraction.
                total_time = Fix(total_time * 1000)   'Workout start time in mS

                'Workout trigger time
                With CType(Decode_generic_data(CELL_TRIG_TIME_IDX), ArrayList)
                    date_array = CType(.Item(0), Integer())
                    time_array = CType(.Item(1), Integer())
                End With
                ' The trigger date and time are built from their parts, the year counted from 2000.
                Dim return_date As New Date(2000 + date_array(2), date_array(1), date_array(0), _
                        time_array(0), time_array(1), time_array(2), time_array(3))
                Dim return_time As Date = return_date.AddMilliseconds(-total_time)
                ' Only whole milliseconds survive. They are padded to six digits, so 45 ms prints
                ' as "045000". The date prints day/month/year whatever the machine's culture.
                Return return_time.ToString("dd/MM/yyyy,HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "." & _
                           return_time.Millisecond.ToString("D3").PadRight(6, "0"c)
            End Get
        End Property

        'Method to decode and return a string representing the analogue channel name
        Default Public ReadOnly Property Ana_channel_name(ByVal Channel_number As Integer) As String
            Get
                ' Only the upper bound is checked, so Channel_number must not be negative. Out of
                ' range this returns Nothing, whereas the other channel properties return
                ' String.Empty.
                If Channel_number < Analogue_channels.Length Then
                    Dim cd_value As New cdStdValue
                    Return CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_NAME_OFFSET)), String)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        'Method to decode and return a string representing the analogue channel units
        Public ReadOnly Property Ana_channel_units(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim null_value As New cdNull_values
                    Dim cd_value As New cdStdValue
                    Dim value_list As ArrayList
                    If (null_value.Is_null_value(CType(Analogue_channels(Channel_number)(ANA_CHANNEL_UNITS_OFFSET), Byte()))) Then
                        'ANA-UNITS Cell is not supported, take the units from the scaling cell where it holds them
                        If cd_value.Get_Courier_data_type(CType(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET), Byte())) = cdTypes.TYPE_COURIER_NUMBER Then
                            value_list = CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)), ArrayList)
                            Return CStr(value_list.Item(1))
                        End If
                        'Otherwise return a zero length string
                        Return String.Empty

                    End If
                    Return CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_UNITS_OFFSET)), String)
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        'Method to decode and return a string representing the analogue channel multiplier
        Public ReadOnly Property Ana_channel_multiplier(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim cd_value As New cdStdValue
                    Dim value_list As ArrayList
                    ' For a type 44 cell only the numeric item 0 is used. Any other type is
                    ' converted whole.
                    If cd_value.Get_Courier_data_type(CType(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET), Byte())) = cdTypes.TYPE_COURIER_NUMBER Then
                        value_list = CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)), ArrayList)
                        Return Convert_number_to_string(value_list.Item(0))
                    End If
                    Return Convert_number_to_string(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)))
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        'Method to decode and return a string representing the analogue channel skew
        Public ReadOnly Property Ana_channel_skew(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim cd_value As New cdStdValue
                    Dim value_list As ArrayList
                    If cd_value.Get_Courier_data_type(CType(Analogue_channels(Channel_number)(ANA_CHANNEL_SKEW_OFFSET), Byte())) = cdTypes.TYPE_COURIER_NUMBER Then
                        value_list = CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SKEW_OFFSET)), ArrayList)
                        Return Convert_number_to_string(value_list.Item(0))
                    End If
                    Return Convert_number_to_string(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SKEW_OFFSET)))
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        'Method to decode and return a string representing the analogue channel minimum
        Public ReadOnly Property Ana_channel_min(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim cd_value As New cdStdValue
                    Dim value_list As ArrayList
                    If cd_value.Get_Courier_data_type(CType(Analogue_channels(Channel_number)(ANA_CHANNEL_MIN_OFFSET), Byte())) = cdTypes.TYPE_COURIER_NUMBER Then
                        value_list = CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MIN_OFFSET)), ArrayList)
                        Return Convert_number_to_string(value_list.Item(0))
                    End If
                    Return Convert_number_to_string(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MIN_OFFSET)))
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        'Method to decode and return a string representing the analogue channel maximum
        Public ReadOnly Property Ana_channel_max(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim cd_value As New cdStdValue
                    Dim value_list As ArrayList
                    If cd_value.Get_Courier_data_type(CType(Analogue_channels(Channel_number)(ANA_CHANNEL_MAX_OFFSET), Byte())) = cdTypes.TYPE_COURIER_NUMBER Then
                        value_list = CType(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MAX_OFFSET)), ArrayList)
                        Return Convert_number_to_string(value_list.Item(0))
                    End If
                    Return Convert_number_to_string(cd_value.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MAX_OFFSET)))
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        'Number of packed binary channels
        Public ReadOnly Property Bin_channel_packed_count() As Integer
            Get
                Dim ana_channel_offset As Integer
                Dim packed_channel_count As Integer

                ' The timer entry plus the analogue entries come before the packed binary entries.
                ' For example, 8 analogue channels and a Channel_data length of 11 give 2 packed
                ' channels. If Channel_data has fewer entries than that, the result is negative.
                ana_channel_offset = 1 + Analogue_channels.Length
                packed_channel_count = Channel_data.Length
                Return packed_channel_count - ana_channel_offset
            End Get
        End Property
        'Method to decode and return the time value for the sample number
        Public ReadOnly Property Channel_sample_time(ByVal Sample_number As Integer) As Integer
            Get
                Return Convert.ToInt32(Get_sample_timer_value(Sample_number))
            End Get
        End Property
        'Method to decode and return the Analogue sample value for the sample number
        Public ReadOnly Property Channel_Ana_sample(ByVal Channel As Integer, ByVal Sample_number As Integer) As Integer
            Get
                Dim channel_offset As Integer

                If Channel < Analogue_channels.Length Then
                    ' Adds 1 to skip the sample timer entry at Channel_data(0).
                    channel_offset = 1 + Channel
                    Return Get_sample_value(channel_offset, Sample_number)
                Else
                    Return 0
                End If
            End Get
        End Property
        'Method to decode and return the Binary packed sample values for the sample number
        Public ReadOnly Property Channel_Bin_packed_samples(ByVal Packed_channel As Integer, ByVal Sample_number As Integer) As Integer
            Get
                Dim channel_offset As Integer

                'Ensure that we have not exhausted the analogue samples first
                If Packed_channel < (Channel_data.Length - Analogue_channels.Length - 1) Then
                    ' Packed binary channels start after the timer entry and every analogue entry.
                    channel_offset = 1 + Analogue_channels.Length + Packed_channel
                    Return Get_sample_value(channel_offset, Sample_number)
                Else
                    Return 0
                End If
            End Get
        End Property
        Public ReadOnly Property Record_selection_cell() As Integer
            Get
                ' Returns the stored cell reference from Generic_refs, not decoded data from
                ' Generic_data.
                Return Convert.ToInt32(Generic_refs(CELL_RECORD_NUM_IDX))
            End Get
        End Property

#Region " Private method to decode generic DR channel raw data "
        Private Function Decode_generic_data(ByVal Data_idx As Integer) As Object
            Dim cd_value As New cdStdValue

            ' An index past the end of Generic_data returns Nothing instead of throwing.
            If Data_idx < Generic_data.Length Then
                Return cd_value.Decode_value(Generic_data(Data_idx))
            Else
                Return Nothing
            End If
        End Function
#End Region
#Region " Method to convert a decoded number to a string, using the first non digit as the decimal place "
        Private Function Convert_number_to_string(ByVal Value As Object) As String
            If TypeOf Value Is Double Then
                'Return the slice
                Dim temp_Double As String = "A" & CDbl(Value).ToString("0.00000000000000")

                'Remove the trailing zeros that result from additional padding, these are not
                'required for Doubles
                Dim result_string As String = temp_Double.Trim("0"c)

                'Add the slice delimeter as the decimal place
                Dim pos As Integer
                Dim char_array() As Char
                char_array = result_string.Trim("A"c).ToCharArray
                ' Only the first non-digit after any minus sign is swapped for ".", so a decimal
                ' comma from the current culture comes out as a point. Values that are not Double
                ' fall through to ToString unchanged.
                For pos = 0 To char_array.Length - 1
                    If Not Char.IsDigit(char_array(pos)) AndAlso char_array(pos) <> "-"c Then
                        char_array(pos) = "."c
                        Exit For
                    End If
                Next
                Return New String(char_array)
            End If
            Return Value.ToString
        End Function
#End Region

#Region " Private methods to decode disturbance record samples "
        'Method to decode the sample timer value for the sample number
        Private Function Get_sample_timer_value(ByVal Sample_number As Integer) As Double
            Dim sample_time_value As Object
            Dim sample_array As Array

            ' An empty result, including an index past the end of Generic_data, means timing comes
            ' per sample from the delta array at Channel_data(0).
            sample_time_value = Decode_generic_data(CELL_DR_SAMPLE_DT_IDX)
            If sample_time_value Is Nothing Then
                'Retrieve samples if the data is deltas.
                sample_array = CType(Channel_data(CHN_DATA_SAMPLE_TMR_IDX), Array)
                If Sample_number < sample_array.Length Then
                    Dim cd_value As New cdStdValue

                    sample_time_value = cd_value.Decode_value(sample_array(Sample_number))
                    Return Convert.ToDouble(sample_time_value)
                Else
                    ' A sample number past the end of the delta array adds zero time rather than
                    ' failing.
                    Return 0
                End If
            Else
                Return Convert.ToDouble(sample_time_value)
            End If
        End Function
        Private Function Get_sample_value(ByVal Channel_number As Integer, ByVal Sample_number As Integer) As Integer
            Dim channel_samples As Array

            ' Out-of-range channel or sample numbers return 0, which looks the same as a real zero
            ' sample.
            If Channel_number < Channel_data.Length Then
                channel_samples = CType(Channel_data(Channel_number), Array)
                If Sample_number < channel_samples.Length Then
                    Dim cd_value As New cdStdValue
                    Dim sample_value As Object

                    sample_value = cd_value.Decode_value(channel_samples(Sample_number))
                    Return Convert.ToInt32(sample_value)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function
#End Region

        'Allows the object to be used within an array list
        Public Function Clone() As Object Implements ICloneable.Clone
            ' Returning Me from a Structure boxes a copy of its fields. The arrays it holds are
            ' shared with the original, not duplicated.
            Return Me
        End Function
    End Structure
    'End of Disturbance record data object
End Class
