' Extracts one disturbance record from a relay through the C32 engine and saves it in an upload
' directory as a COMTRADE-style .cfg/.dat file pair. The extraction method requests the record
' configuration and then its sample values. For each request it polls the data call while the
' engine reports another function in progress, then blocks on an auto-reset wait handle until the
' data-collection handler stores a completion status and signals it. The decoded data goes into a
' DR_data structure, from which a unique filename is built and both files are written; optionally
' a reset-cell request then marks the record as extracted. mSuccess gates every step and also
' decides whether the filename properties return a path, so the files can only be written while it
' is True.
Imports C32CSLib
Imports c32cs

''' <summary>
''' This command extracts a record from the selected relay
''' </summary>
''' <remarks></remarks>
Partial Public Class c32cs_extract_DistRec
    Inherits c32cs_records
    Implements Ic32cs_Request
    Implements Ic32cs_Progress

    'Local storage of device data
    Private mName As String
    Private mAddress As Byte

    'local storage of request progress
    Private mComplete As Boolean
    Private mSuccess As Boolean
    ''' <summary>
    ''' Completion status delivered by the data-collection handler; read after each wait to override
    ''' an otherwise successful response code.
    ''' </summary>
    Private mData_status As Long

    Private mRecord As Integer  'File number of record to be extracted
    ''' <summary>
    ''' Auto-reset handle: one Set releases exactly one WaitOne, so each data request needs its own
    ''' completion signal.
    ''' </summary>
    Private mData_wait As System.Threading.EventWaitHandle
    Private mRecord_data As DR_data
    Private mUpload_dir As String 'Upload directory on where to upload the record files
    Private mRecordFilename As String 'Record filename
    ''' <summary>
    ''' Stage text (configuration or data extraction) attached to every Progress event.
    ''' </summary>
    Private mStatus As String
    Private mExtract_record As Boolean
    Private mType As Byte

    'Default constructor
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Record_number As Integer, ByVal Upload_dir As String, ByVal Mark_as_extracted As Boolean, ByVal Record_type As Byte)
        mName = Name
        mAddress = Relay_address
        mRecord = Record_number
        mUpload_dir = Upload_dir
        mExtract_record = Mark_as_extracted
        mType = Record_type

        ' Guarantees a trailing separator so directory & filename & extension forms a path; a
        ' Nothing Upload_dir throws here.
        If Not (mUpload_dir.EndsWith("\")) Then
            mUpload_dir = mUpload_dir & "\"
        End If

        mRecordFilename = ""
        ' Created unsignalled so the first WaitOne blocks until the collection handler runs.
        mData_wait = New System.Threading.EventWaitHandle(False, Threading.EventResetMode.AutoReset)

        'set command progress flags
        mComplete = False
        mSuccess = False
    End Sub

    ''' <summary>
    ''' Request name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String Implements Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property


    ''' <summary>
    ''' The address, unique identifier of the request
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    ''' <summary>
    ''' Flag indicating the request is complete
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property

    ''' <summary>
    ''' Flag indicating successful execution of request
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property

    ''' <summary>
    ''' Record number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Record_number() As Integer
        Get
            Return mRecord
        End Get
    End Property

    ''' <summary>
    ''' Configuration filename
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Cfg_filename() As String
        Get
            ' Only returns a path while mSuccess is True; otherwise the empty string is returned,
            ' and the save routines would fail to open it.
            If mSuccess Then
                Return mUpload_dir & mRecordFilename & ".cfg"
            End If

            Return (String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Data filename
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Dat_filename() As String
        Get
            If mSuccess Then
                Return mUpload_dir & mRecordFilename & ".dat"
            End If

            Return (String.Empty)
        End Get
    End Property


    ''' <summary>
    ''' Progress handler for the record extraction
    ''' </summary>
    ''' <param name="CurrentStep"></param>
    ''' <param name="TotalStep"></param>
    ''' <remarks></remarks>
    Private Sub _handler_Progress(ByVal CurrentStep As Object, ByVal TotalStep As Object)
        ' Wraps the current stage text and the step counts, converted to Long, into the event
        ' arguments.
        Dim args As New c32cs_progress_data(mStatus, Convert.ToInt64(CurrentStep), Convert.ToInt64(TotalStep))

        RaiseEvent Progress(Me, args)
    End Sub

    ''' <summary>
    ''' Event handler that handles completed data collection
    ''' </summary>
    ''' <param name="Status">Represents data collection job completion status</param>
    ''' <remarks></remarks>
    Private Sub _handler_data_collection(ByVal Status As Object)
        ' Store the status before signalling so the waiting thread reads the new value after
        ' WaitOne returns.
        mData_status = Status
        mData_wait.Set()
    End Sub

    Private Sub Extract_comressed_record(ByRef pEngine As C32, ByRef Req_data As c32cs_data, ByVal Record_number As Byte())
        Dim i As Integer
        Dim filename As String
        Dim reset_bit As c32cs_std_reset_cell

        mStatus = My.Resources.C32CS_DR_EXTRACTING_CFG

        ' Set first so the first line of the .cfg file carries the relay address.
        mRecord_data.Device_address = mAddress

        ' The engine must also implement IC32v2, otherwise this cast throws InvalidCastException.
        Req_data.c32cs_response_code = CType(pEngine, IC32v2).GetDisturbanceRecordConfiguration(mAddress, Record_number)

        mSuccess = IIf(Req_data.c32cs_response_code = 0, True, False)

        'Extract record configuration
        If mSuccess Then
            ' Seeding with the busy code forces the polling loop to run at least once.
            Req_data.c32cs_response_code = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
            'If request has to be resubmitted - retry with request resubmission
            While (Req_data.c32cs_response_code = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS)
                ' Fills the channel and reference arrays of mRecord_data; it is retried every 5 ms
                ' for as long as the engine is busy.
                Req_data.c32cs_response_code = CType(pEngine, IC32v2).GetDisturbanceRecordConfigurationData(mRecord_data.Generic_refs, mRecord_data.Generic_data, mRecord_data.Analogue_channels, mRecord_data.Binary_channels)
                'Request submission delay
                If (Req_data.c32cs_response_code = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS) Then
                    System.Threading.Thread.Sleep(5)
                End If
            End While

            ' Blocks until the data-collection handler signals, with no timeout.
            mData_wait.WaitOne()

            ' A zero response code only means the data request was accepted, so a non-zero
            ' collection status takes precedence.
            If (Req_data.c32cs_response_code = 0) AndAlso (mData_status <> 0) Then
                Req_data.c32cs_response_code = mData_status
            End If

            mSuccess = IIf(Req_data.c32cs_response_code = 0, True, False)
        End If

        'Request record values
        If mSuccess Then
            mStatus = My.Resources.C32CS_DR_EXTRACTING_DAT

            Req_data.c32cs_response_code = CType(pEngine, IC32v2).GetDisturbanceRecordValues(mAddress)

            mSuccess = IIf(Req_data.c32cs_response_code = 0, True, False)
        End If


        'Extract record values
        If mSuccess Then
            Req_data.c32cs_response_code = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS
            'If request has to be resubmitted - retry with request resubmission
            While (Req_data.c32cs_response_code = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS)
                ' Same busy-retry pattern as for the configuration, filling the per-channel sample
                ' data.
                Req_data.c32cs_response_code = CType(pEngine, IC32v2).GetDisturbanceRecordValuesData(mRecord_data.Channel_refs, mRecord_data.Channel_data)
                'Request submission delay
                If (Req_data.c32cs_response_code = LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS) Then
                    System.Threading.Thread.Sleep(5)
                End If
            End While

            mData_wait.WaitOne()

            If (Req_data.c32cs_response_code = 0) AndAlso (mData_status <> 0) Then
                Req_data.c32cs_response_code = mData_status
            End If

            mSuccess = IIf(Req_data.c32cs_response_code = 0, True, False)
        End If

        If mSuccess Then
            ' Builds the base name as address_plantreference_starttime; for example "a:b/c,d"
            ' becomes "abc_d" after the replacements below remove path and drive separators and
            ' turn commas into underscores.
            mRecordFilename = mAddress.ToString & "_" & mRecord_data.Device_plant_reference.Trim & "_" & mRecord_data.Start_time

            mRecordFilename = mRecordFilename.Replace("/", "")
            mRecordFilename = mRecordFilename.Replace("\", "")
            mRecordFilename = mRecordFilename.Replace(":", "")
            mRecordFilename = mRecordFilename.Replace(",", "_")

            i = 1
            filename = mRecordFilename
            ' Only the .cfg name is checked; if it exists, suffixes _1, _2 and so on are tried on
            ' the original base name until a free one is found.
            While System.IO.File.Exists(Cfg_filename)
                mRecordFilename = filename & "_" & i.ToString
                i = i + 1
            End While

            ' Returns the base name only, without the directory or extension.
            Req_data.Data = mRecordFilename
        End If

        If mSuccess Then
            ' The .cfg is written before the .dat; if it fails, no .dat file is produced.
            mSuccess = Save_Comtrade_cfg_file(mRecord_data)
        End If

        If mSuccess Then
            mSuccess = Save_Comtrade_dat_file(mRecord_data)
        End If

        If mSuccess AndAlso mExtract_record Then
            ' Runs synchronously here, and its success flag is read as soon as Execute returns; a
            ' failed reset marks the whole extraction unsuccessful even though both files were
            ' saved.
            reset_bit = New c32cs_std_reset_cell("Reset_DR", mAddress, mRecord_data.Record_selection_cell)

            reset_bit.Execute(pEngine)

            mSuccess = reset_bit.Request_Successful
        End If
    End Sub

    Private Function Save_Comtrade_cfg_file(ByRef Record_data As DR_data) As Boolean
        Dim Ch As Integer = 0

        Try
            Using writer As New System.IO.StreamWriter(Cfg_filename)
                ' Header line: plant reference, device address and the COMTRADE revision year.
                writer.WriteLine(Record_data.Device_plant_reference & "," & Record_data.Device_address.ToString & ",1997")

                With Record_data
                    Dim Totalchannels As Integer = Record_data.Analogue_channels.Length + Record_data.Binary_channels.Length
                    ' Channel count line, e.g. 8 analogue and 32 binary channels give "40,8A,32D".
                    writer.WriteLine(Totalchannels.ToString & "," & Record_data.Analogue_channels.Length & "A," & Record_data.Binary_channels.Length.ToString & "D")

                    For Ch = 0 To Record_data.Analogue_channels.GetUpperBound(0)
                        ' One line per analogue channel: a 1-based index, the value from DR_data's
                        ' default indexer, units, multiplier, a fixed offset of 0, skew, min and
                        ' max, and then fixed primary/secondary ratios of 1 with the S flag.
                        writer.WriteLine((Ch + 1).ToString() & "," & _
                                         Record_data(Ch) & ",,," & _
                                         Record_data.Ana_channel_units(Ch) & "," & _
                                         Record_data.Ana_channel_multiplier(Ch) & "," & _
                                         "0," & _
                                         Record_data.Ana_channel_skew(Ch) & "," & _
                                         Record_data.Ana_channel_min(Ch) & "," & _
                                         Record_data.Ana_channel_max(Ch) & "," & _
                                         "1,1,S")
                    Next

                    For Ch = 0 To Record_data.Binary_channels.GetUpperBound(0)
                        ' Binary channel lines carry a 1-based index, the channel text and a
                        ' normal state of 0.
                        writer.WriteLine((Ch + 1).ToString() & "," & _
                                         Record_data.Binary_channels(Ch).ToString & _
                                         ",,,0")
                    Next

                    ' Trailer: system frequency, zero sample rates, "0,Record_length", start and
                    ' trigger times, ASCII file type and a time multiplier of 1.
                    writer.WriteLine(Record_data.System_frequency)
                    writer.WriteLine("0")
                    writer.WriteLine("0," & Record_data.Record_length)
                    writer.WriteLine(Record_data.Start_time)
                    writer.WriteLine(Record_data.Trigger_time)
                    writer.WriteLine("ASCII")
                    writer.WriteLine("1")
                End With

                writer.Close()
            End Using

            Return True
        Catch ex As Exception
            ' Any I/O exception is swallowed; a partly written file may remain on disk.
            Return False
        End Try
    End Function

    Private Function Save_Comtrade_dat_file(ByRef Record_data As DR_data) As Boolean
        Dim strData As String

        Dim i As Integer = 0
        Dim y As Integer = 0
        Dim z As Integer = 0
        Dim totalTime As Integer = 0

        Try
            Using datWriter As New System.IO.StreamWriter(Dat_filename)
                ' One output row per sample, numbered from 1.
                For i = 0 To (Record_data.Record_length - 1)
                    ' The timestamp is the sum of the sample times of all earlier rows, so with
                    ' 1000 per sample the rows read 0, 1000 and 2000.
                    strData = Convert.ToString(i + 1).PadLeft(6) & "," & Convert.ToString(totalTime).PadLeft(9) & ","

                    For y = 0 To Record_data.Analogue_channels.GetUpperBound(0)
                        strData += Record_data.Channel_Ana_sample(y, i).ToString.PadLeft(6) & ","
                    Next

                    ' Each packed word expands into 16 binary columns, least significant bit
                    ' first; for example 5 gives 1,0,1 followed by thirteen zeros.
                    For y = 0 To (Record_data.Bin_channel_packed_count - 1)
                        For z = 0 To 15
                            If (Record_data.Channel_Bin_packed_samples(y, i) And 2 ^ z) Then
                                strData += "1"
                            Else
                                strData += "0"
                            End If

                            If (z < 15) Then strData += ","
                        Next

                        If (y < Record_data.Bin_channel_packed_count - 1) Then
                            strData += ","
                        End If
                    Next

                    datWriter.WriteLine(strData)

                    ' Advanced after the row is written, so sample i uses the time accumulated
                    ' from samples 0 to i-1.
                    totalTime = totalTime + Record_data.Channel_sample_time(i)

                Next

                ' Writes a trailing 0x1A character line after the last sample row.
                datWriter.WriteLine(Chr(&H1A))
                datWriter.Close()
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does nothing; an extraction in progress cannot be cancelled through this call.
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    ''' <summary>
    ''' Raised with the request outcome and the c32cs_data that holds the response code and record
    ''' filename.
    ''' </summary>
    Public Event Response As Ic32cs_Request.ResponseEventHandler Implements Ic32cs_Request.Response
    ''' <summary>
    ''' Record extraction progress event
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Progress As Ic32cs_Progress.ProgressEventHandler Implements Ic32cs_Progress.Progress
End Class
