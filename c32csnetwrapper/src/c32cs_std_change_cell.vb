' Defines request objects that each perform one cell operation on a relay address when Execute is
' called with an engine. The constructors only store the name, address and cell reference, so no
' engine work happens until Execute. Execute clears the flags, runs the operation and fills a
' c32cs_data with the response code, error number, description and any payload. It then marks the
' request complete and raises Response. Three classes use the c32cs_std_read_write helpers and
' their mLast_Status, while the reset request calls the engine directly; Abort does nothing in all
' four.
Imports C32CSLib

Public Class c32cs_std_change_cell
    Inherits c32cs_std_read_write

    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer

    Private mValue() As Byte = {}

    Private mComplete As Boolean
    Private mSuccess As Boolean

    ''' <summary>
    ''' Data is kept by reference, so later changes to the caller's array, or a new array set
    ''' through Courier_data, change what Execute writes.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Cell_reference As Integer, ByVal Data() As Byte)
        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mValue = Data

        mComplete = False
        mSuccess = False
    End Sub

    Public ReadOnly Property Name() As System.String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    ''' <summary>
    ''' Writable, so the same request can be pointed at another cell before Execute runs again.
    ''' </summary>
    Public Property CellReference() As Integer
        Get
            Return mCell_ref
        End Get
        Set(value As Integer)
            mCell_ref = value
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

    Public Property Courier_data() As Byte()
        Get
            Return mValue
        End Get
        Set(value As Byte())
            mValue = value
        End Set
    End Property


    ''' <summary>
    ''' Clears both flags, calls Change_cell_value with the stored bytes, and reports mLast_Status
    ''' as the response code with Data as payload. Success maps to ERR_OK and any failure to
    ''' ERR_GENERAL; no status gets a more specific error here.
    ''' </summary>
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim Data As Long, Data_arr As c32cs_data

        'Clear everything
        Data_arr = New c32cs_data
        mSuccess = False
        mComplete = False

        'Get Change Cell Data
        mSuccess = Change_cell_value(pEngine, mAddress, mCell_ref, mValue, Data)
        Data_arr.c32cs_response_code = mLast_Status
        Data_arr.Data = Data

        'Did we get any data
        If mSuccess = True Then
            Data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        'OK, Response
        mComplete = True
        ' mComplete is set before raising Response, so handlers already see Request_complete as
        ' True.
        RaiseEvent Response(Me, Data_arr, mSuccess)
    End Sub

    ''' <summary>
    ''' Empty, so calling Abort has no effect on a request.
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class

''' <summary>
''' Reads a cell's setting, minimum, maximum and step data together with its option strings in one
''' Execute.
''' </summary>
Public Class c32cs_std_read_cell_limits
    Inherits c32cs_std_read_write

    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    Private mSetting_val() As Byte = {}
    Private mMax_val() As Byte = {}
    Private mMin_val() As Byte = {}
    Private mStep_val() As Byte = {}
    Private mStrings As ArrayList

    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Cell_reference As Integer)
        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mStrings = New ArrayList

        mComplete = False
        mSuccess = False
    End Sub

    Public ReadOnly Property Name() As System.String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    ReadOnly Property Cell_reference() As Integer
        Get
            Return mCell_ref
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

    Public ReadOnly Property Value_Courier_data() As Byte()
        Get
            Return mSetting_val
        End Get
    End Property

    Public ReadOnly Property Min_Courier_data() As Byte()
        Get
            Return mMin_val
        End Get
    End Property

    Public ReadOnly Property Max_Courier_data() As Byte()
        Get
            Return mMax_val
        End Get
    End Property

    Public ReadOnly Property Step_Courier_data() As Byte()
        Get
            Return mStep_val
        End Get
    End Property

    ''' <summary>
    ''' Read_cell_limits fills indexes 0 to 3 with setting, min, max and step; each is kept for its
    ''' property and added to String_data in that order. The strings are then read and added as a
    ''' fifth entry only when that read succeeds.
    ''' </summary>
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim pCourier_data As ArrayList, data_arr As c32cs_data, String_data As ArrayList

        'Clear everything
        pCourier_data = New ArrayList
        String_data = New ArrayList
        data_arr = New c32cs_data

        'Get Cell Data
        mSuccess = Read_cell_limits(pEngine, mAddress, mCell_ref, pCourier_data)
        data_arr.c32cs_response_code = mLast_Status

        'Did we get any data
        If mSuccess = True Then
            'Seting data
            mSetting_val = pCourier_data(0)
            String_data.Add(mSetting_val)
            mMin_val = pCourier_data(1)
            String_data.Add(mMin_val)
            mMax_val = pCourier_data(2)
            String_data.Add(mMax_val)
            mStep_val = pCourier_data(3)
            String_data.Add(mStep_val)

            'Get Strings
            mSuccess = Read_cell_strings(pEngine, mAddress, mCell_ref, mStrings)
            If mSuccess = False Then
                ' A strings read that fails with LAYER_F_DATA_NOT_READY still counts as success. A
                ' cell with limits but no strings therefore yields the four-entry payload
                ' [setting, min, max, step].
                If mLast_Status = LAYER_F_DATA_NOT_READY Then mSuccess = True
            Else
                String_data.Add(mStrings)
            End If

            ' Data is assigned only when the limits were read, so on failure the payload stays as
            ' the new c32cs_data left it.
            data_arr.Data = String_data
        End If

        'Status
        If mSuccess Then
            data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            ' A password-required status gets its own error number and description; every other
            ' failure is ERR_GENERAL.
            If mLast_Status = LAYER_F_PASSWORD_REQUIRED Then
                data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_PASSWORD_REQUIRED
                data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NEED_PW
            Else
                data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If

        mComplete = True
        RaiseEvent Response(Me, data_arr, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class

''' <summary>
''' Reads a cell's option strings into an ArrayList that is kept for the Strings property.
''' </summary>
Public Class c32cs_std_read_cell_strings
    Inherits c32cs_std_read_write

    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    Private mStrings As ArrayList

    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Cell_reference As Integer)
        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mStrings = New ArrayList

        mComplete = False
        mSuccess = False
    End Sub

    Public ReadOnly Property Name() As System.String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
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

    Public ReadOnly Property Strings() As ArrayList
        Get
            Return mStrings
        End Get
    End Property

    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim data_arr As c32cs_data

        'Clear everything
        data_arr = New c32cs_data

        'Get Cell Strings
        mSuccess = Read_cell_strings(pEngine, mAddress, mCell_ref, mStrings)
        data_arr.c32cs_response_code = mLast_Status
        ' The payload is the same ArrayList exposed by Strings, not a copy, so a change through
        ' one is seen through the other.
        data_arr.Data = mStrings

        'Status
        If mSuccess Then
            data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        RaiseEvent Response(Me, data_arr, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class

''' <summary>
''' Does not inherit c32cs_std_read_write. It calls ResetCell on the engine directly and classifies
''' the returned code itself.
''' </summary>
Public Class c32cs_std_reset_cell
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer

    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Cell_reference As Integer)
        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference

        mComplete = False
        mSuccess = False
    End Sub

    Public ReadOnly Property Name() As System.String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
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

    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim data_arr As c32cs_data

        'Clear everything
        data_arr = New c32cs_data

        'Reset Cell
        data_arr.c32cs_response_code = CType(pEngine, IC32v2).ResetCell(mAddress, mCell_ref)
        ' Codes 0 and 1 both count as success.
        mSuccess = IIf(data_arr.c32cs_response_code = 0 Or data_arr.c32cs_response_code = 1, True, False)

        'Status
        If data_arr.c32cs_response_code = C32CS_ANOTHER_IN_PROGRESS Then
            ' This code is tested first, so its error number wins over both the success and the
            ' not-resettable branches.
            data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_ANOTHER_IN_PROGRESS
            data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        ElseIf mSuccess Then
            data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            If data_arr.c32cs_response_code = C32CS_NO_SETTING Then
                ' C32CS_NO_SETTING is reported as ERR_NOT_RESETABLE with its own description.
                data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NOT_RESETABLE
                data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NOT_RESETABLE
            Else
                data_arr.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                data_arr.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If

        mComplete = True
        RaiseEvent Response(Me, data_arr, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
