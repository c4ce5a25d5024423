''' <summary>
''' Class to convert status byte into various formats - hex, string, structure
''' </summary>
''' <remarks>
''' Created            : 24/08/2009
''' </remarks>
''' <history>
''' 18/11/2009 Changes made for the fault record, and to bring the object into line
'''            with standards.
''' 21/02/2010 Added decode can defect run flag
''' </history>
<Serializable()> Public Class cdStatusByte

#Region "Status Byte Contants "

    ''' <summary>
    ''' One bit per flag, so several flags can be set in the same byte.
    ''' </summary>
    Private Const STATUS_NEW_DIST As Byte = &H1
    Private Const STATUS_PLANT As Byte = &H2
    Private Const STATUS_CONTROL As Byte = &H4
    Private Const STATUS_BUSY As Byte = &H8
    Private Const STATUS_OOS As Byte = &H10
    Private Const STATUS_EVENT As Byte = &H20
    Private Const STATUS_ALARM As Byte = &H40
    Private Const STATUS_TRIP As Byte = &H80

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Decodes the status byte into a text format
    ''' </summary>
    ''' <param name="pStatus_byte"></param>
    ''' <returns>Cell value data </returns>
    ''' <remarks></remarks>
    Public Function Decode_as_text(ByVal pStatus_byte As Byte) As String

        Dim status_text As String = ""

        ' Output follows this order: trip, busy, plant, alarm, control, OOS, event, disturbance.
        ' This is not bit order, and each name gets three leading spaces. For example, &H84 gives
        ' "   'Trip'   'Control'", and zero gives an empty string.
        If (pStatus_byte And STATUS_TRIP) Then status_text = "   'Trip'"
        If (pStatus_byte And STATUS_BUSY) Then status_text += "   'Busy'"
        If (pStatus_byte And STATUS_PLANT) Then status_text += "   'Plant'"
        If (pStatus_byte And STATUS_ALARM) Then status_text += "   'Alarm'"
        If (pStatus_byte And STATUS_CONTROL) Then status_text += "   'Control'"
        If (pStatus_byte And STATUS_OOS) Then status_text += "   'OOS'"
        If (pStatus_byte And STATUS_EVENT) Then status_text += "   'Events'"
        If (pStatus_byte And STATUS_NEW_DIST) Then status_text += "   'Disturbance'"

        Return status_text

    End Function

    ''' <summary>
    ''' convert status byte to a short text format
    ''' </summary>
    ''' <param name="pStatus_byte"></param>
    ''' <returns>String containign a single character for each flag</returns>
    ''' <remarks></remarks>
    Public Function Decode_as_short_text(ByVal pStatus_byte As Byte) As String

        Dim status_text As String = ""

        ' Same order as Decode_as_text, one letter per flag: &H84 gives "TC", &H0A gives "BP",
        ' zero gives "".
        If (pStatus_byte And STATUS_TRIP) Then status_text = "T"
        If (pStatus_byte And STATUS_BUSY) Then status_text += "B"
        If (pStatus_byte And STATUS_PLANT) Then status_text += "P"
        If (pStatus_byte And STATUS_ALARM) Then status_text += "A"
        If (pStatus_byte And STATUS_CONTROL) Then status_text += "C"
        If (pStatus_byte And STATUS_OOS) Then status_text += "O"
        If (pStatus_byte And STATUS_EVENT) Then status_text += "E"
        If (pStatus_byte And STATUS_NEW_DIST) Then status_text += "D"

        Return status_text

    End Function

    ''' <summary>
    ''' Decodes Status byte into a boolean event flag
    ''' </summary>
    ''' <param name="pStatus_byte"></param>
    ''' <returns>True if an event, false if not</returns>
    ''' <remarks></remarks>
    Public Function Decode_event_flag(ByVal pStatus_byte As Byte) As Boolean
        ' The masked Byte converts to Boolean, so any nonzero result is True.
        Return pStatus_byte And STATUS_EVENT
    End Function

    ''' <summary>
    ''' Decodes Status byte into a boolean disturbance flag
    ''' </summary>
    ''' <param name="pStatus_byte"></param>
    ''' <returns>True if a disturbance, false if not (or completed)</returns>
    ''' <remarks></remarks>
    Public Function Decode_dr_flag(ByVal pStatus_byte As Byte) As Boolean
        ' True while bit &H01 is set.
        Return pStatus_byte And STATUS_NEW_DIST
    End Function

#End Region

End Class
