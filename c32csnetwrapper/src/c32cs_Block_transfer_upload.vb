Option Explicit On 
Option Strict Off

Imports c32cs_net_wrapper.c32cs_data
Imports c32cs.Ic32cs_Request


''' <summary>
''' Request that reads the model number, opens a block transfer, selects the domain and sub-domain,
''' reads the version and reference, uploads the data and finalises. It can then save the data to a
''' file, and it always finishes by raising Response.
''' </summary>
Public Class c32cs_Block_transfer_upload
    Inherits c32cs_block_transfer
    Implements c32cs.Ic32cs_Request


#Region "Member variables"

    Private mName As String
    Private mAddress As Byte
    Private mFile As String
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mDomain As UInt32
    Private mSub_domain As UInt32
    Private mMode As Transfer_mode
    ''' <summary>
    ''' Starts as an empty array so GetUpperBound(0) gives -1 rather than failing when nothing was
    ''' uploaded.
    ''' </summary>
    Private mFile_data() As Byte = New Byte() {}
    Private mModel_number As String
    Private mVersion As UInt32
    Private mReference As String

#End Region


#Region "Public fields"

    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    Public Property File_name() As String
        Get
            Return mFile
        End Get
        Set(ByVal value As String)
            mFile = value
        End Set
    End Property

    Public ReadOnly Property Data() As Byte()
        Get
            ' Returns Nothing until the request has both completed and succeeded, so a handler can
            ' tell a failed upload from an empty one.
            If (mSuccess And mComplete) = True Then
                Return mFile_data
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Model_number() As String
        Get
            If (mSuccess And mComplete) = True Then
                Return mModel_number
            Else
                Return ""
            End If
        End Get
    End Property

    Public WriteOnly Property Save_data() As Boolean
        Set(ByVal value As Boolean)
            ' Does nothing before a successful completion. In Generic mode the save result
            ' replaces mSuccess, so an empty or unwritable File_name gives False.
            If mSuccess And mComplete Then
                Select Case mMode
                    Case Transfer_mode.Generic
                        mSuccess = Save_Generic_binary_file()
                    Case Transfer_mode.DNP3
                        mSuccess = False
                    Case Else
                        Dim error_message As String
                        error_message = "c32cs_Block_transfer_upload::Save_data() - " & My.Resources.C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE
                        Throw New Exception(error_message)
                End Select
            End If
        End Set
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

#End Region


#Region "Public methods"

    ''' <summary>
    ''' c32cs_Block_transfer_upload Class constructor
    ''' </summary>
    ''' <param name="Name">Variable to set the name of request for identification on response event</param>
    ''' <param name="Relay_address">Variable to set the device address when accessing the device</param>
    ''' <param name="File">Variable to set the path to save the file to the local hard drive - if blank then no file will be written</param> 
    ''' <param name="Domain">Is the top level description of the functions in the unit</param>
    ''' <param name="Sub_domain">Generally corresponds to the element of the numbering scheme of the device</param>
    ''' <param name="Mode">Is the transfer mode, what type of file is to be uploaded Generic or DNP3</param>
    ''' <remarks>The local storage drive is write protected, windows security may not allow the application executable to write a file to the installed directory if you decide not to specify a path</remarks>
    Sub New(ByVal Name As String, _
            ByVal Relay_address As Byte, _
            ByVal File As String, _
            ByVal Domain As UInt32, _
            ByVal Sub_domain As UInt32, _
            ByVal Mode As Transfer_mode)

        mName = Name
        mAddress = Relay_address
        mFile = File
        mDomain = Domain
        mSub_domain = Sub_domain
        mMode = Mode
        mModel_number = ""
        mVersion = 0
        mReference = ""

        mComplete = False
        mSuccess = False

    End Sub

    ''' <summary>
    ''' The Execute function needs to contain the code to initiate the request athread it will run in the background until it completes and it will need to contain the call to the response event to deliver the results to the GUI thread, it must also set the Request_complete flag so the engine object will free this request instance from memory, i.e. must be done after the response event delegate call
    ''' </summary>
    ''' <param name="pEngine">Variable reference to the C32CS enine class</param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute

        ' Empty array; Read_cell_value fills it with the raw cell bytes.
        Dim cell_data(-1) As Byte
        Dim value_type As cdStdValue = New cdStdValue()
        Dim read_list As ArrayList = New ArrayList()
        Dim status As Integer = 0
        Dim error_msg As String = ""

        Dim redData As c32cs_net_wrapper.c32cs_data = New c32cs_net_wrapper.c32cs_data()

        ' Progress runs from 1 to 9 across the nine calls in this method. The IIf clamp stops the
        ' count from passing 9. Option Strict Off lets CInt take the Object that IIf returns.
        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Read model number from unit
        mSuccess = Read_cell_value(pEngine, mAddress, &H6I, cell_data)
        ' On failure mModel_number stays "", which also ends up in any saved header.
        If mSuccess = True Then
            mModel_number = CStr(value_type.Decode_value(cell_data))
        End If

        ' Every step below runs only if all earlier steps succeeded. The error fields are filled
        ' only while error_msg is empty, so the reported message names the first step that failed.
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_READING_MODEL_NUM
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Initialise block transfer
        If mSuccess = True Then
            mSuccess = xfer_initialise(pEngine, mAddress)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Set the dataset to upload from
        If mSuccess = True Then
            mSuccess = xfer_Set_domain(mDomain)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_DOMAIN
            End If
        End If
        If mSuccess = True Then
            mSuccess = xfer_Set_sub_domain(mSub_domain)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_SUBDOMAIN
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Read the file version
        If mSuccess = True Then
            mSuccess = xfer_Read_version(mVersion)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_READ_VER
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Read the text reference of the file to be uploaded
        If mSuccess = True Then
            mSuccess = xfer_Read_reference(mReference)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_READ_REF
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Set the relay up ready for an upload from the selected domain and subdomain
        If mSuccess = True Then
            mSuccess = xfer_Prepare_for_upload()
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_UPLOAD
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Upload the data
        If mSuccess = True Then
            mSuccess = xfer_Upload_data(mFile_data)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_UPLOAD
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Finialise the upload
        If mSuccess = True Then
            mSuccess = xfer_Finalise_upload()
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_FINALISE_TRANSFER
            End If
        End If

        If mSuccess = True Then
            ' Clean up the block transfer progress data
            xfer_dispose()
        End If

        If (mSuccess = True) Then
            ' VB treats Nothing as equal to "", so both a null and an empty file name skip the
            ' save and leave the data available only through Data.
            If mFile <> "" Then
                'Save the binary file to disk
                Select Case mMode
                    Case Transfer_mode.Generic
                        mSuccess = Save_Generic_binary_file()
                    Case Transfer_mode.DNP3
                        mSuccess = False
                    Case Else
                        Dim error_message As String
                        error_message = "c32cs_Block_transfer_upload::Execute() - " & My.Resources.C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE
                        Throw New Exception(error_message)
                End Select
            End If
        End If
        ' Reaching here with no message means every relay step passed, so the failure came from
        ' the save step.
        If ((mSuccess = False) And (error_msg = "")) Then
            redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_COULD_NOT_SAVE
            redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_FAILED_SAVING_FILE
            error_msg = My.Resources.C32CS_DATA_ERR_ENG_FAILED_SAVING_FILE
        End If

        ' Success overwrites any earlier error fields with the no-error values.
        If mSuccess = True Then
            redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            error_msg = My.Resources.C32CS_ENG_BLK_XFER_NO_PROBS
        End If

        redData.c32cs_response_code = mLast_Status
        redData.Data = error_msg
        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Fire the response event
        mComplete = True
        ' mComplete is set before raising the event so that handlers reading Data or Model_number
        ' get the results instead of Nothing or "".
        RaiseEvent Response(Me, redData, mSuccess)

    End Sub

    ''' <summary>
    ''' Provide a method to use in the application to stop a transfer mid process
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort
        Dim status As Long
        status = pEngine.AbortCommand()
    End Sub

#End Region


#Region "Private methods"

    Private Function Save_Generic_binary_file() As Boolean

        Dim binary_output() As Byte
        Dim bin_encoding As System.Text.Encoding
        Dim binary_file As String = ""
        bin_encoding = System.Text.Encoding.ASCII
        binary_output = New Byte() {}
        Dim str_index As Integer

        ' The version is split into two bytes, high then low. For example, &H0203 is written as
        ' "2.3". Bits above the low 16 are dropped.
        Dim rev As UInt32 = (mVersion >> 8) And &HFFUI
        Dim vers As UInt32 = mVersion And &HFFUI

        ' Header lines end with a bare LF. Encoding.ASCII turns any non-ASCII character in the
        ' model number or reference into '?'.
        binary_file = "APP: Courier" & vbLf & _
                      "TYPE: Binary" & vbLf & _
                      "FORMAT: 1.0" & vbLf & _
                      "MODEL: " & mModel_number & vbLf & _
                      "VERSION: " & rev.ToString & "." & vers.ToString & vbLf & _
                      "DOMAIN: " & mDomain.ToString & vbLf & _
                      "SUBDOMAIN: " & mSub_domain.ToString & vbLf

        If (String.IsNullOrEmpty(mReference) = False) Then
            ' The header always ends with a CRLF followed by the character with code 26, and the
            ' raw data follows directly after it. The REFERENCE line is left out when the
            ' reference is null or empty.
            binary_file = binary_file & "REFERENCE: " & mReference & vbLf & _
                          vbCrLf & Chr(26)
        Else
            binary_file = binary_file & vbCrLf & Chr(26)
        End If

        binary_output = bin_encoding.GetBytes(binary_file)
        ' The array grows to hold header plus data. For example, a 100-byte header and 50 data
        ' bytes give upper bound 99 + 49 + 1 = 149, that is 150 bytes. With no data the upper
        ' bound stays at 99.
        ReDim Preserve binary_output(binary_output.GetUpperBound(0) + mFile_data.GetUpperBound(0) + 1)
        For str_index = 0 To mFile_data.GetUpperBound(0)
            ' The data starts right after the header. ASCII uses one byte per character, so the
            ' byte count equals the header length.
            binary_output(bin_encoding.GetByteCount(binary_file) + str_index) = mFile_data(str_index)
        Next

        ' Overwrites any existing file. A file that cannot be written gives False, which the
        ' caller reports as a failed save.
        Try
            System.IO.File.WriteAllBytes(mFile, binary_output)
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

#End Region


#Region "Events"

    ''' <summary>
    ''' Response event is fired when a response string is received from the device communications
    ''' is passed a c32cs_net_wrapper.C32CS_Data system object along with the object instance that requested it and finally a boolean value to indicate if the request was successful
    ''' </summary>
    Public Event Response(ByVal sender As Object, _
                          ByVal Data As C32CS_net_wrapper.c32cs_data, _
                          ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region


End Class
