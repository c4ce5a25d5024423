' Reads one column of cells from the device at a relay address through the C32 engine, getting
' each cell's reference, text and value, and reports the result through the Response event.
' Execute starts the read and then polls the engine for the data. The results are kept in fields
' that the read-only properties expose. The request is marked complete before the event is raised.
Imports C32CSLib

Public Class c32cs_Get_column_cells
    Implements c32cs.Ic32cs_Request
    Private mName As String
    Private mAddress As Byte
    Private mCol As Byte
    ''' <summary>
    ''' Starts as an empty array, so Cell_refs returns an empty array rather than Nothing before a
    ''' successful Execute. The ByRef data call replaces it.
    ''' </summary>
    Private mCell_refs() As Short = {}
    Private mCell_text, mCell_values As Object
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Column As Byte)
        mName = Name
        mAddress = Relay_address
        mCol = Column
        mComplete = False
        mSuccess = False
    End Sub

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

    Public ReadOnly Property Cell_refs() As Short()
        Get
            Return mCell_refs
        End Get
    End Property

    Public ReadOnly Property Cell_text() As Array
        Get
            Return mCell_text
        End Get
    End Property

    Public ReadOnly Property Cell_data() As Array
        Get
            Return mCell_values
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
        Dim data_array As New ArrayList
        Dim comms_response As New c32cs_data
        Dim l_return As Long = C32CS_ANOTHER_IN_PROGRESS
        Dim l_expected_length As Object = Nothing

        ' A nonzero code from the start call fails the request at once, with no polling, and that
        ' code stays as the response code.
        comms_response.c32cs_response_code = pEngine.GetColumnTextAndValues(mAddress, mCol)
        mSuccess = IIf(comms_response.c32cs_response_code = 0, True, False)
        If mSuccess Then
            ' Polls with no delay between calls. When the loop ends, mSuccess is true only if the
            ' final return is zero.
            Do While l_return = C32CS_ANOTHER_IN_PROGRESS
                l_return = pEngine.GetColumnTextAndValuesData(mCell_refs, mCell_text, mCell_values)
                mSuccess = IIf(l_return = 0, True, False)
            Loop
            ' The last poll result replaces the start code, so a successful response always
            ' carries zero.
            comms_response.c32cs_response_code = l_return

            If mSuccess Then
                ' Data is set only on success, as an ArrayList in a fixed order: index 0
                ' references, 1 text, 2 values.
                data_array.Add(mCell_refs)
                data_array.Add(mCell_text)
                data_array.Add(mCell_values)
                comms_response.Data = data_array
            End If
        End If

        If mSuccess Then
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            comms_response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            comms_response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Set before the event so handlers that check Request_complete see true.
        mComplete = True
        RaiseEvent Response(Me, comms_response, mSuccess)
    End Sub

    ''' <summary>
    ''' Does nothing, so once Execute starts it runs to completion.
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
