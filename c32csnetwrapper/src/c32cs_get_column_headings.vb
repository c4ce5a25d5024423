' Reads the column headings of the device at a relay address through the C32 engine: a cell
' reference and a text for each column. The result comes back through the Response event. Execute
' starts the read with the relay address alone, polls until the engine stops reporting another
' request in progress, and keeps the references and texts in fields behind read-only properties.
Imports C32CSLib

Public Class c32cs_Get_column_headings
    Implements c32cs.Ic32cs_Request
    Private mName As String
    Private mAddress As Byte
    ''' <summary>
    ''' Byte references here, unlike the Short references used by the column reads. The engine
    ''' replaces the array through the ByRef data call.
    ''' </summary>
    Private mCell_refs() As Byte = {}
    Private mCell_text As Object
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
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

    Public ReadOnly Property Column_cell_refs() As Byte()
        Get
            Return mCell_refs
        End Get
    End Property

    Public ReadOnly Property Column_cell_text() As Array
        Get
            Return mCell_text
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
        Dim l_cell_text As Object = Nothing

        ' A nonzero start code fails the request without polling and is kept as the response code.
        comms_response.c32cs_response_code = pEngine.GetColumnHeadings(mAddress)
        mSuccess = IIf(comms_response.c32cs_response_code = 0, True, False)
        If mSuccess Then
            ' Polls with no delay. mSuccess ends true only when the final return is zero.
            Do While l_return = C32CS_ANOTHER_IN_PROGRESS
                l_return = pEngine.GetColumnHeadingsData(mCell_refs, mCell_text)
                mSuccess = IIf(l_return = 0, True, False)
            Loop
            ' Replaces the start code, so a successful response carries zero.
            comms_response.c32cs_response_code = l_return

            If mSuccess Then
                ' Data, set only on success, holds references at index 0 and texts at index 1.
                data_array.Add(mCell_refs)
                data_array.Add(mCell_text)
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

        mComplete = True
        RaiseEvent Response(Me, comms_response, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
