Imports C32CSLib
Imports c32cs

''' <summary>
''' This class implements Get list of available records command
''' </summary>
''' <remarks></remarks>
Public Class c32cs_DistRec_List_available
    Inherits c32cs_records
    Implements Ic32cs_Request

    'Local storage of device data
    Private mName As String
    Private mAddress As Byte

    'local storage of request progress
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mRecords As ArrayList


    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <param name="Relay_address"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address

        mRecords = New ArrayList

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
    ''' available records
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Available_records() As ArrayList
        Get
            Return mRecords
        End Get
    End Property

    ''' <summary>
    ''' Execute command
    ''' </summary>
    ''' <param name="pEngine"></param>
    ''' <remarks></remarks>
    Public Sub Execute(ByRef pEngine As C32) Implements Ic32cs_Request.Execute
        Dim Extraction_col As Integer
        Dim Min As Integer
        Dim Max As Integer
        Dim i As Integer
        Dim Req_data As New c32cs_data
        Dim record As String

        'Read Record extraction column to retrieve record information from
        Dim Extr_col_db As Byte() = {}
        ' This cell holds a cell reference to the record extraction column, not record data.
        mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_DR_EXT_COL, Extr_col_db)

        If mSuccess Then
            Dim limits As New ArrayList
            Dim celref As New cdCell_reference

            ' Or 1 sets the low bits of the decoded reference. The limits of that cell give
            ' the range of record numbers.
            Extraction_col = celref.Decode_cell_reference(Extr_col_db) Or 1

            'read cell limits for Record extraction column
            mSuccess = Read_cell_limits(pEngine, mAddress, Extraction_col, limits)


            If mSuccess Then
                Dim stand_value As New cdStdValue

                ' Items 1 and 2 of the limits are taken as min and max; item 0 is not used.
                Min = stand_value.Decode_value(limits.Item(1))

                Max = stand_value.Decode_value(limits.Item(2))


                ' The range is inclusive. If Max is below Min no record is read and an empty
                ' list is reported as success.
                For i = Min To Max
                    record = Compile_record_info(pEngine, celref.Decode_cell_reference(Extr_col_db), i)

                    ' The first failed record ends the loop. Records added before it stay in
                    ' mRecords, but Data is set only on success.
                    If String.IsNullOrEmpty(record) Then
                        mSuccess = False
                        Req_data.c32cs_response_code = mLast_Status

                        Exit For
                    Else
                        mRecords.Add(record)
                    End If
                Next
            Else
                Req_data.c32cs_response_code = mLast_Status
            End If
        Else
            Req_data.c32cs_response_code = mLast_Status
        End If

        If mSuccess Then
            Req_data.Data = mRecords
            Req_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Req_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Req_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Req_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        'set command flags reflecting that the request is complete
        mComplete = True
        ' Response is raised exactly once per execution, after mComplete is set, whether or
        ' not the request succeeded.
        RaiseEvent Response(Me, Req_data, mSuccess)
    End Sub

    ''' <summary>
    ''' Builds "index,details,number+1". For example, index 3 with disturbance number 11 gives
    ''' "3,&lt;details&gt;,12".
    ''' </summary>
    Private Function Compile_record_info(ByRef pEngine As C32, ByVal Extraction_col As Integer, ByVal Record_number As Integer) As String
        Dim Disturbance_rec_no_cell As Integer
        Dim Disturbance_rec_no As Integer
        Dim write_status As Long

        Dim initial_record As String = Record_number.ToString & ","
        Dim stand_value As New ceStdValue
        Dim data As Byte() = {}
        Dim record_no_cell As Integer
        Dim record_details As ArrayList
        Dim record_no As Integer


        'Generate the addresses of the cells that need to be read
        record_no_cell = Extraction_col Or 1
        record_no = Extraction_col Or 2
        Disturbance_rec_no_cell = Extraction_col Or 10

        'Write the record id number to read
        data = stand_value.Encode_value(cdTypes.TYPE_SIGNED_INT, 2, Record_number)

        ' The write selects which record the following reads describe, so it must precede
        ' them. A failed write yields an empty string, which stops the listing.
        If Not Write_cell_value(pEngine, mAddress, record_no_cell, data, write_status) Then
            Return String.Empty
        End If

        'Now read the record details and the disturbance record number
        Dim record_no_db As Byte() = {}
        Dim record_no_res As Byte() = {}

        ' Both reads must succeed; either failure returns an empty string.
        If Read_cell_value(pEngine, mAddress, record_no, record_no_db) AndAlso Read_cell_value(pEngine, mAddress, Disturbance_rec_no_cell, record_no_res) Then
            Dim stdValue As New cdStdValue

            'decode the record information
            record_details = stdValue.Decode_value(record_no_db)
            Disturbance_rec_no = stdValue.Decode_value(record_no_res)

            'Form record informationn
            Dim format As New Courier_formatter("")
            initial_record = initial_record & format.Format_value(record_details, stdValue.Get_Courier_data_type(record_no_db)) & "," & (Disturbance_rec_no + 1).ToString
        Else
            Return String.Empty
        End If

        Return (initial_record)

    End Function

    Public Sub Abort(ByRef pEngine As C32) Implements Ic32cs_Request.Abort

    End Sub

    ''' <summary>
    ''' Get list of available records response event
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Response As Ic32cs_Request.ResponseEventHandler Implements Ic32cs_Request.Response
End Class
