''' <summary>Constructs a Courier_Date_Time packet</summary>
Public Class ceDateTime
    Inherits ceStandard
    ' Offsets within the data buffer to load data.

    ''' <summary>Constructs a Courier_DateTime object using the values from
    ''' a System.DateTime and Boolean to indicate if Daylight Savings is supported.</summary>
    Public Overridable Function Encode_DateTime(ByVal The_date As Date, _
                                                ByVal Summer_time As Boolean) As Byte()

        ' Nine bytes in total: type, length 7, then seven data bytes.
        Dim nDate(8) As Byte
        Dim bSummer As Byte = IIf(Summer_time, &H80, &H0)

        nDate(0) = DT_DATE_TIME
        nDate(1) = 7
        ' Converts date and time from frames of time to Courier
        ' DateTime representation.
        Dim mSeconds As Integer = The_date.Second * 1000 + The_date.Millisecond
        nDate(2) = CByte(mSeconds >> 0 And &HFF)
        nDate(3) = CByte(mSeconds >> 8 And &HFF)
        nDate(4) = The_date.Minute And &H3F
        ' Bit 7 of the hour byte flags summer time.
        nDate(5) = CByte(The_date.Hour And &H1F) Or bSummer
        nDate(6) = CByte(The_date.Day And &H1F) Or CByte((The_date.DayOfWeek << 5) And &HE0)
        nDate(7) = CByte(The_date.Month And &HF)
        ' The year is stored as an offset from 2000, so 2024 becomes 24.
        nDate(8) = CByte((The_date.Year - 2000) And &HFF)
        Return nDate
    End Function

    ''' <summary>Constructs a Courier_DateTime object using the values from
    ''' a System.DateTime and indicating that Daylight Savings is NOT supported.</summary>
    Public Overridable Function Encode_DateTime(ByVal The_date As Date) As Byte()
        ' Same layout as above, with the summer-time bit always clear.
        Dim nDate(8) As Byte

        nDate(0) = DT_DATE_TIME
        nDate(1) = 7
        Dim mSeconds = The_date.Second * 1000 + The_date.Millisecond
        nDate(2) = CByte(mSeconds >> 0 And &HFF)
        nDate(3) = CByte(mSeconds >> 8 And &HFF)
        nDate(4) = The_date.Minute And &H3F
        nDate(5) = CByte(The_date.Hour And &H1F)
        nDate(6) = CByte(The_date.Day And &H1F) Or CByte((The_date.DayOfWeek << 5) And &HE0)
        nDate(7) = CByte(The_date.Month And &HF)
        nDate(8) = CByte((The_date.Year - 2000) And &HFF)
        Return nDate
    End Function
End Class
