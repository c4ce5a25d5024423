Option Explicit On 
Option Strict Off

Imports c32cs_net_wrapper.c32cs_data
Imports c32cs.Ic32cs_Request


''' <summary>
''' Request that sends a file to the device: it reads the file (a text header ended by the
''' character with code 26, then the raw data, as c32cs_Block_transfer_upload saves it), opens a
''' block transfer, selects the domain and sub-domain, writes the header's version and reference,
''' downloads the data and finalises. It always finishes by raising Response.
''' </summary>
Public Class c32cs_Block_transfer_download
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
    Private mFile_data() As Byte = New Byte() {}
    Private mVersion As UInt32
    Private mHas_version As Boolean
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
    ''' c32cs_Block_transfer_download Class constructor
    ''' </summary>
    ''' <param name="Name">Variable to set the name of request for identification on response event</param>
    ''' <param name="Relay_address">Variable to set the device address when accessing the device</param>
    ''' <param name="File">Variable to set the path of the file to send to the device</param> 
    ''' <param name="Domain">Is the top level description of the functions in the unit</param>
    ''' <param name="Sub_domain">Generally corresponds to the element of the numbering scheme of the device</param>
    ''' <param name="Mode">Is the transfer mode, what type of file is to be downloaded Generic or DNP3</param>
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
        mMode = Transfer_mode.Generic
        mVersion = 0
        mHas_version = False
        mReference = ""

        mComplete = False
        mSuccess = False

    End Sub

    ''' <summary>
    ''' Runs the whole download on the calling (worker) thread, raises Response and sets
    ''' Request_complete. Each step runs only if all earlier steps succeeded.
    ''' </summary>
    ''' <param name="pEngine">Variable reference to the C32CS enine class</param>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute

        Dim status As Integer = 0
        Dim error_msg As String = ""
        Dim initialised As Boolean = False

        Dim redData As c32cs_net_wrapper.c32cs_data = New c32cs_net_wrapper.c32cs_data()

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Read the file to send
        mSuccess = Read_Generic_binary_file()
        If (mSuccess = False) Then
            redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_BAD_FILE_FORMAT
            redData.Error_description = My.Resources.C32CS_ENG_BLK_XFER_FAILED_READING_FILE
            error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_READING_FILE
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Initialise block transfer
        If mSuccess = True Then
            mSuccess = xfer_initialise(pEngine, mAddress)
            initialised = mSuccess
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

        ' Set the dataset to download to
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

        ' Write the file version when the header has one
        If mSuccess = True And mHas_version = True Then
            mSuccess = xfer_Set_version(mVersion)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_VER
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Write the text reference of the file, when the header has one
        If mSuccess = True And mReference <> "" Then
            mSuccess = xfer_Set_reference(mReference)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_REF
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Set the relay up ready for a download to the selected domain and subdomain
        If mSuccess = True Then
            mSuccess = xfer_Prepare_for_download()
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_DOWNLOAD
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Download the data
        If mSuccess = True Then
            mSuccess = xfer_Download_data(mFile_data)
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_DOWNLOAD
            End If
        End If

        status = CInt(IIf(status < 9, status + 1, 9))
        xfer_handler_Progress(status, 9)

        ' Finalise the download
        If mSuccess = True Then
            mSuccess = xfer_Finalise_download()
        End If
        If (mSuccess = False) Then
            If error_msg = "" Then
                redData.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                redData.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                error_msg = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_FINALISE_TRANSFER
            End If
        End If

        ' Clean up the block transfer progress data, also after a failed step
        If initialised = True Then
            xfer_dispose()
        End If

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

    ''' <summary>
    ''' Splits the file at the first character with code 26: the data is what follows it. Of the
    ''' header before it the VERSION line ("high.low", kept as (high << 8) Or low, the inverse of
    ''' the upload's header) and the REFERENCE line are kept. False when the file cannot be read,
    ''' has no such character or a version that is not a number.
    ''' </summary>
    Private Function Read_Generic_binary_file() As Boolean

        Dim file_bytes() As Byte
        Dim header_end As Integer
        Dim line As String
        Dim parts() As String

        Try
            file_bytes = System.IO.File.ReadAllBytes(mFile)

            header_end = Array.IndexOf(file_bytes, CByte(26))
            If header_end < 0 Then Return False

            For Each line In System.Text.Encoding.ASCII.GetString(file_bytes, 0, header_end).Split(vbLf)
                line = line.TrimEnd(vbCr)
                If line.StartsWith("VERSION: ") And line.Trim().Length > 8 Then
                    parts = line.Substring(9).Trim().Split("."c)
                    mVersion = (CUInt(parts(0)) << 8) Or CUInt(IIf(parts.Length > 1, parts(parts.Length - 1), 0))
                    mHas_version = True
                End If
                If line.StartsWith("REFERENCE: ") Then mReference = line.Substring(11)
            Next

            mFile_data = New Byte(file_bytes.Length - header_end - 2) {}
            Array.Copy(file_bytes, header_end + 1, mFile_data, 0, mFile_data.Length)
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

#End Region


#Region "Events"

    ''' <summary>
    ''' Response event is fired when the download has finished, with a c32cs_net_wrapper.C32CS_Data
    ''' object, the request instance and a boolean value to indicate if the request was successful
    ''' </summary>
    Public Event Response(ByVal sender As Object, _
                          ByVal Data As C32CS_net_wrapper.c32cs_data, _
                          ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region


End Class
