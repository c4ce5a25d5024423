' Drives a relay's block transfer through one column of cells. xfer_initialise reads the column
' number from cell BF06, and every other method ORs a fixed row offset into it: &H04 domain, &H08
' sub-domain, &H0C version, &H18 reference, &H1C command and &H20 data. Each protected step
' returns False until initialisation has succeeded. Prepare and finalise write a command code to
' the command cell and then poll that cell for an acknowledgement. Downloads block on a wait
' handle that the engine's DataCollectionFinished event releases, and engine progress is re-raised
' as this object's Progress event.
Imports C32CSLib

Public MustInherit Class c32cs_block_transfer
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Progress

    ''' <summary>
    ''' Fixed cell whose decoded value becomes mCol, the column that every other transfer cell
    ''' reference is built from.
    ''' </summary>
    Private Const CELL_REF_BLOCK_XFER As Integer = &HBF06

    Private WithEvents mEngine As C32
    Private mAddress As Byte
    Private mCol As Integer
    ''' <summary>
    ''' Gate checked by every step. It is set only after BF06 is read and the handlers and wait
    ''' handle exist, and it is cleared by xfer_dispose.
    ''' </summary>
    Private mInit As Boolean

    ''' <summary>
    ''' Written by xfer_handler_data_collection before it signals mData_wait, and read by
    ''' xfer_Download_data only after its wait returns.
    ''' </summary>
    Private mData_status As Long
    Private mData_wait As Threading.EventWaitHandle

    Public Enum Transfer_mode As Integer
        Generic = 0
        DNP3 = 1
    End Enum

    Public Sub New()
        mInit = False
    End Sub

    ''' <summary>
    ''' Keeps the engine and address, reads the block transfer column from BF06 into mCol and
    ''' attaches the engine's progress and data collection events. Gives False, and leaves every
    ''' step disabled, when BF06 cannot be read.
    ''' </summary>
    Protected Function xfer_initialise(ByRef Engine As C32, ByVal Address As Byte) As Boolean
        Dim pCourier_data() As Byte = {}, pCopier As New cdStdValue

        ' Re-initialising first detaches the handlers from the previous engine and closes the old
        ' wait handle, so the handlers are not left attached twice.
        If mInit Then xfer_dispose()
        mEngine = Engine
        mAddress = Address
        If Read_cell_value(mEngine, mAddress, CELL_REF_BLOCK_XFER, pCourier_data) Then
            mCol = CInt(pCopier.Decode_value(pCourier_data))
            ' AutoReset means each Set releases one WaitOne and then the handle resets itself, so
            ' one collection signal completes one download.
            mData_wait = New Threading.EventWaitHandle(False, Threading.EventResetMode.AutoReset)
            AddHandler mEngine.Progress, AddressOf xfer_handler_Progress
            AddHandler mEngine.DataCollectionFinished, AddressOf xfer_handler_data_collection
            mInit = True
        End If
        Return mInit
    End Function

    ''' <summary>
    ''' Undoes xfer_initialise: detaches the engine events and disables every step.
    ''' </summary>
    Protected Sub xfer_dispose()
        If mInit Then
            RemoveHandler mEngine.Progress, AddressOf xfer_handler_Progress
            RemoveHandler mEngine.DataCollectionFinished, AddressOf xfer_handler_data_collection
            mData_wait.Close()
            mInit = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the option strings of the domain cell and uses Domain as an index into them. A failed
    ''' read, an index at or past the end, or an entry starting with "Not Available" gives False.
    ''' For example, with three strings and Domain = 3 the result is False without looking at any
    ''' entry.
    ''' </summary>
    Protected Function xfer_Is_domain_supported(ByVal Domain As UInt32) As Boolean
        Dim pCell_strings As ArrayList, Cell_ref As Integer

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H4S
        pCell_strings = New ArrayList

        'Get Cell Strings
        If Read_cell_strings(mEngine, mAddress, Cell_ref, pCell_strings) Then
            'Check
            If Domain < pCell_strings.Count Then
                If pCell_strings(CInt(Domain)).ToString.StartsWith("Not Available") Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converts the engine's Object step counts with Convert.ToInt64 and re-raises them, with empty
    ''' text and Me as sender, as this object's Progress event. It is attached only between
    ''' xfer_initialise and xfer_dispose.
    ''' </summary>
    Protected Sub xfer_handler_Progress(ByVal CurrentStep As Object, ByVal TotalStep As Object)
        Dim Interim As c32cs_progress_data

        'Create data
        Interim = New c32cs_progress_data(String.Empty, Convert.ToInt64(CurrentStep), Convert.ToInt64(TotalStep))

        'Raise event
        RaiseEvent Progress(Me, Interim)
    End Sub

    ''' <summary>
    ''' Stores the status before signalling, so xfer_Download_data reads the value for this
    ''' collection once its WaitOne returns.
    ''' </summary>
    Private Sub xfer_handler_data_collection(ByVal Status As Object)
        mData_status = CLng(Status)
        mData_wait.Set()
    End Sub

    ''' <summary>
    ''' Reads the domain cell's limits and takes the current setting bytes (the first entry). It
    ''' passes their first two bytes with Domain to ceStdValue.Encode_value and writes the resulting
    ''' payload to the cell. The setting data must hold at least two bytes, or the indexing throws.
    ''' If the limits cannot be read, nothing is written and the function falls through to the
    ''' Boolean default, False.
    ''' </summary>
    Protected Function xfer_Set_domain(ByVal Domain As UInt32) As Boolean
        Dim pCourier_data As ArrayList, Setting_val() As Byte, Payload_val() As Byte, Cell_ref As Integer
        Dim pEncoder As ceStdValue, Response As Long

        'Setting
        pCourier_data = New ArrayList
        Setting_val = {}
        Payload_val = {}
        pEncoder = New ceStdValue

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H4S

        'Get Cell Limits
        If Read_cell_limits(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Get relevant information
            Setting_val = pCourier_data(0)

            'Encode data
            Payload_val = pEncoder.Encode_value(Setting_val(0), Setting_val(1), Domain)

            'Write cell data
            Return Write_cell_value(mEngine, mAddress, Cell_ref, Payload_val, Response)
        End If
    End Function

    ''' <summary>
    ''' Same read-limits, encode and write sequence as xfer_Set_domain, on the sub-domain cell at
    ''' offset &amp;H08.
    ''' </summary>
    Protected Function xfer_Set_sub_domain(ByVal Sub_domain As UInt32) As Boolean
        Dim pCourier_data As ArrayList, Setting_val() As Byte, Payload_val() As Byte, Cell_ref As Integer
        Dim pEncoder As ceStdValue, Response As Long

        'Setting
        pCourier_data = New ArrayList
        Setting_val = {}
        Payload_val = {}
        pEncoder = New ceStdValue

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H8S

        'Get Cell Limits
        If Read_cell_limits(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Get relevant information
            Setting_val = pCourier_data(0)

            'Encode data
            Payload_val = pEncoder.Encode_value(Setting_val(0), Setting_val(1), Sub_domain)

            'Write cell data
            Return Write_cell_value(mEngine, mAddress, Cell_ref, Payload_val, Response)
        End If
    End Function

    ''' <summary>
    ''' Same sequence as xfer_Set_domain, on the version cell at offset &amp;H0C, which
    ''' xfer_Read_version reads back.
    ''' </summary>
    Protected Function xfer_Set_version(ByVal Version As UInt32) As Boolean
        Dim pCourier_data As ArrayList, Setting_val() As Byte, Payload_val() As Byte, Cell_ref As Integer
        Dim pEncoder As ceStdValue, Response As Long

        'Setting
        pCourier_data = New ArrayList
        Setting_val = {}
        Payload_val = {}
        pEncoder = New ceStdValue

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &HCS

        'Get Cell Limits
        If Read_cell_limits(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Get relevant information
            Setting_val = pCourier_data(0)

            'Encode data
            Payload_val = pEncoder.Encode_value(Setting_val(0), Setting_val(1), Version)

            'Write cell data
            Return Write_cell_value(mEngine, mAddress, Cell_ref, Payload_val, Response)
        End If
    End Function

    ''' <summary>
    ''' Same sequence as xfer_Set_domain, with a String value, on the reference cell at offset
    ''' &amp;H18, which xfer_Read_reference reads back.
    ''' </summary>
    Protected Function xfer_Set_reference(ByVal Reference As String) As Boolean
        Dim pCourier_data As ArrayList, Setting_val() As Byte, Payload_val() As Byte, Cell_ref As Integer
        Dim pEncoder As ceStdValue, Response As Long

        'Setting
        pCourier_data = New ArrayList
        Setting_val = {}
        Payload_val = {}
        pEncoder = New ceStdValue

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H18S

        'Get Cell Limits
        If Read_cell_limits(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Get relevant information
            Setting_val = pCourier_data(0)

            'Encode data
            Payload_val = pEncoder.Encode_value(Setting_val(0), Setting_val(1), Reference)

            'Write cell data
            Return Write_cell_value(mEngine, mAddress, Cell_ref, Payload_val, Response)
        End If
    End Function

    ''' <summary>
    ''' Sends command 0 and succeeds when the command cell reads back 4.
    ''' </summary>
    Protected Function xfer_Prepare_for_download() As Boolean
        Return xfer_Prepare_for_transfer(0, 4)
    End Function

    ''' <summary>
    ''' Sends command 2 and succeeds when the command cell reads back 5.
    ''' </summary>
    Protected Function xfer_Prepare_for_upload() As Boolean
        Return xfer_Prepare_for_transfer(2, 5)
    End Function

    ''' <summary>
    ''' Writes Command to the command cell (offset &amp;H1C) through the same limits-and-encode path
    ''' as the setters, then polls that cell. The result is True only when a read returns
    ''' Acknowledgement.
    ''' </summary>
    Private Function xfer_Prepare_for_transfer(ByVal Command As Object, ByVal Acknowledgement As Object) As Boolean
        Dim pCourier_data As ArrayList, Setting_val() As Byte, Payload_val() As Byte, Cell_ref As Integer
        Dim pEncoder As ceStdValue, Response As Long, pCopier As cdStdValue, Command_reply As Object

        'Setting
        pCourier_data = New ArrayList
        Setting_val = {}
        Payload_val = {}
        pEncoder = New ceStdValue

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H1CS

        'Get Cell Limits
        If Read_cell_limits(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Get relevant information
            Setting_val = pCourier_data(0)

            'Encode data
            Payload_val = pEncoder.Encode_value(Setting_val(0), Setting_val(1), Command)

            'Write cell data
            If Write_cell_value(mEngine, mAddress, Cell_ref, Payload_val, Response) Then

                ' Starting at 1 makes the loop read at least once. Polling stops on
                ' Acknowledgement, on any value of 7 or more, or with False on a failed read. With
                ' Acknowledgement 4, readings of 1, 1, 4 give True, while a reading of 7 stops and
                ' gives False. Setting_val is reused as the read buffer.
                Command_reply = 1
                pCopier = New cdStdValue
                While Command_reply <> Acknowledgement And Command_reply < 7
                    If Read_cell_value(mEngine, mAddress, Cell_ref, Setting_val) Then
                        Command_reply = pCopier.Decode_value(Setting_val)
                    Else
                        Return False
                    End If
                End While

                Return IIf(Command_reply = Acknowledgement, True, False)
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends Data to the data cell with IC32v2.SetBlockedValue, putting its return in mLast_Status,
    ''' then blocks until DataCollectionFinished signals. A non-zero engine result takes precedence,
    ''' and only when it is 0 does the collection status replace it. For example, engine 0 and
    ''' collection status 5 leave mLast_Status = 5 and return False.
    ''' </summary>
    Protected Function xfer_Download_data(ByVal Data() As Byte) As Boolean
        Dim Cell_ref As Integer

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H20S

        'Actual transfer
        mLast_Status = CType(mEngine, IC32v2).SetBlockedValue(mAddress, Cell_ref, Data)

        'xfer is managed by slave, so wait
        mData_wait.WaitOne()

        'If response from engine is OK, but error in courier data then use that
        If mLast_Status = 0 Then
            If mData_status <> 0 Then mLast_Status = mData_status
        End If

        'Success to return
        Return IIf(mLast_Status = 0, True, False)
    End Function

    ''' <summary>
    ''' Fills Data from the data cell through IC32v2.GetValue, with Address and Response as empty
    ''' Object slots; a return of 0 means success. No wait is involved, and mLast_Status is not
    ''' updated here.
    ''' </summary>
    Protected Function xfer_Upload_data(ByRef Data() As Byte) As Boolean
        Dim Cell_ref As Integer, Address As Object, Response As Object

        'Setting
        Address = Nothing
        Response = Nothing

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H20S

        'Actual transfer
        Return IIf(CType(mEngine, IC32v2).GetValue(mAddress, Cell_ref, Address, Response, Data) = 0, True, False)
    End Function

    ''' <summary>
    ''' Decodes the version cell with cdStdValue; Version is left untouched when the read fails.
    ''' </summary>
    Protected Function xfer_Read_version(ByRef Version As Object) As Boolean
        Dim pCourier_data() As Byte, Cell_ref As Integer, pCopier As cdStdValue

        'Setting
        pCourier_data = {}

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &HCS

        'Get Cell Type
        If Read_cell_value(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Process data
            pCopier = New cdStdValue
            Version = pCopier.Decode_value(pCourier_data)

            'Data returned
            Return True
        Else
            'No data
            Return False
        End If
    End Function

    ''' <summary>
    ''' Decodes the reference cell with cdStdValue; on a failed read the status decides between an
    ''' empty reference and failure.
    ''' </summary>
    Protected Function xfer_Read_reference(ByRef Reference As Object) As Boolean
        Dim pCourier_data() As Byte, Cell_ref As Integer, pCopier As cdStdValue

        'Setting
        pCourier_data = {}

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H18S

        'Get Cell Type
        If Read_cell_value(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Process data
            pCopier = New cdStdValue
            Reference = pCopier.Decode_value(pCourier_data)

            'Data returned
            Return True
        Else
            'Check for no reference
            If mLast_Status = C32CS_NO_DATA Then
                ' A read that fails with C32CS_NO_DATA is reported as an empty reference and
                ' success rather than an error.
                Reference = String.Empty
                Return True
            End If

            'No data
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends command 1 and succeeds when the command cell reads back 6.
    ''' </summary>
    Protected Function xfer_Finalise_download() As Boolean
        Return xfer_Finalise_transfer(1, 6)
    End Function

    ''' <summary>
    ''' Sends command 3, which shares acknowledgement 6 with download finalisation.
    ''' </summary>
    Protected Function xfer_Finalise_upload() As Boolean
        Return xfer_Finalise_transfer(3, 6)
    End Function

    ''' <summary>
    ''' Same write-and-poll sequence on the command cell as xfer_Prepare_for_transfer; only the
    ''' command and acknowledgement codes differ.
    ''' </summary>
    Private Function xfer_Finalise_transfer(ByVal Command As Object, ByVal Acknowledgement As Object) As Boolean
        Dim pCourier_data As ArrayList, Setting_val() As Byte, Payload_val() As Byte, Cell_ref As Integer
        Dim pEncoder As ceStdValue, Response As Long, pCopier As cdStdValue, Command_reply As Object

        'Setting
        pCourier_data = New ArrayList
        Setting_val = {}
        Payload_val = {}
        pEncoder = New ceStdValue

        'Check
        If mInit = False Then Return False

        'Cell ref
        Cell_ref = mCol Or &H1CS

        'Get Cell Limits
        If Read_cell_limits(mEngine, mAddress, Cell_ref, pCourier_data) Then
            'Get relevant information
            Setting_val = pCourier_data(0)

            'Encode data
            Payload_val = pEncoder.Encode_value(Setting_val(0), Setting_val(1), Command)

            'Write cell data
            If Write_cell_value(mEngine, mAddress, Cell_ref, Payload_val, Response) Then
                Command_reply = 1
                pCopier = New cdStdValue
                While Command_reply <> Acknowledgement And Command_reply < 7
                    If Read_cell_value(mEngine, mAddress, Cell_ref, Setting_val) Then
                        Command_reply = pCopier.Decode_value(Setting_val)
                    Else
                        Return False
                    End If
                End While

                Return IIf(Command_reply = Acknowledgement, True, False)
            Else
                Return False
            End If
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Raised only from xfer_handler_Progress, so it fires only while initialised.
    ''' </summary>
    Public Event Progress As c32cs.Ic32cs_Progress.ProgressEventHandler Implements c32cs.Ic32cs_Progress.Progress


End Class
