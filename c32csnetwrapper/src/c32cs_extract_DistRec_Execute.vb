Imports C32CSLib
Imports c32cs

Partial Public Class c32cs_extract_DistRec

    ''' <summary>
    ''' Attaches the engine's progress and data collection events, selects the record by its
    ''' number (a two-byte signed Courier integer, as c32cs_DistRec_List_available writes it),
    ''' extracts it into the COMTRADE .cfg and .dat files and raises Response once. On success
    ''' Data holds the files' base name.
    ''' </summary>
    Public Sub Execute(ByRef pEngine As C32) Implements Ic32cs_Request.Execute
        Dim Req_data As New c32cs_data
        Dim encoder As New ceStdValue

        mComplete = False
        mSuccess = False
        AddHandler pEngine.Progress, AddressOf _handler_Progress
        AddHandler pEngine.DataCollectionFinished, AddressOf _handler_data_collection

        Extract_comressed_record(pEngine, Req_data, encoder.Encode_value(cdTypes.TYPE_SIGNED_INT, 2, mRecord))

        RemoveHandler pEngine.Progress, AddressOf _handler_Progress
        RemoveHandler pEngine.DataCollectionFinished, AddressOf _handler_data_collection

        If mSuccess Then
            Req_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Req_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Req_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Req_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        RaiseEvent Response(Me, Req_data, mSuccess)
    End Sub

End Class
