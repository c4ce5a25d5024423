Imports System.IO
Imports c32cs_net_wrapper

''' <summary>
''' Block transfer (domain check, slot to file) and settings transfer (relay to .set file and back)
''' against the simulated relay.
''' </summary>
Public Class TransferTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates an empty file for each test instance, which lets tests check for
    ''' zero length; Dispose deletes it. There is no constructor reset, because some tests load an
    ''' edited relay file.
    ''' </summary>
    Private ReadOnly mFile As String = Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        Close_relay()
        File.Delete(mFile)
    End Sub

    <Fact>
    Public Sub Block_transfer_domain_6_is_supported_and_domain_5_is_not()
        Reset_relay()

        ' Data converts to a Boolean: True for domain 6 and False for domain 5.
        Assert.True(CBool(Queue(New c32cs_Block_transfer_domain_supported("Domain", 1, 6)).Data))
        Assert.False(CBool(Queue(New c32cs_Block_transfer_domain_supported("Domain", 1, 5)).Data))
    End Sub

    <Fact>
    Public Sub Block_transfer_upload_saves_the_slot_as_a_Courier_binary_file()
        Dim ok As Boolean
        ' The edit adds a reference and four data bytes under the "[slot 6 2]" heading. It depends
        ' on that heading being followed by LF in relay.txt; otherwise Replace changes nothing and
        ' the slot stays empty.
        Reset_relay(Function(t) t.Replace("[slot 6 2]" & vbLf, "[slot 6 2]" & vbLf & "reference = Curve Three" & vbLf & "data = 01 02 FE FF" & vbLf))
        Enter_password()

        Execute(New c32cs_Block_transfer_upload("Upload", 1, mFile, 6, 2, c32cs_block_transfer.Transfer_mode.Generic), ok)

        Assert.True(ok)
        ' The header is made of LF-terminated "KEY: value" lines, with model and reference padded
        ' with spaces to 16 characters, for example "Curve Three" plus five spaces. A CR LF line
        ' and Chr(26) end it, and then come the raw slot bytes 01 02 FE FF.
        Dim expected As String = "APP: Courier" & vbLf & "TYPE: Binary" & vbLf & "FORMAT: 1.0" & vbLf & "MODEL: SIM100A1        " & vbLf &
            "VERSION: 2.0" & vbLf & "DOMAIN: 6" & vbLf & "SUBDOMAIN: 2" & vbLf & "REFERENCE: Curve Three     " & vbLf & vbCrLf & Chr(26)
        Assert.Equal(System.Text.Encoding.ASCII.GetBytes(expected).Concat(New Byte() {1, 2, &HFE, &HFF}), File.ReadAllBytes(mFile))
    End Sub

    <Fact>
    Public Sub Block_transfer_upload_reports_a_file_it_does_not_save()
        Dim ok As Boolean
        Reset_relay()
        Enter_password()

        ' In DNP3 mode this upload fails with ERR_COULD_NOT_SAVE and leaves the temp file at zero
        ' length.
        Dim data As c32cs_data = Execute(New c32cs_Block_transfer_upload("Upload", 1, mFile, 6, 2, c32cs_block_transfer.Transfer_mode.DNP3), ok)
        Assert.False(ok)
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_COULD_NOT_SAVE, data.Error_number)
        Assert.Equal(0L, New FileInfo(mFile).Length)

        ' A path inside a directory that does not exist gives the same error number rather than an
        ' exception.
        data = Execute(New c32cs_Block_transfer_upload("Upload", 1, Path.Combine(mFile & "-missing", "curve.bin"), 6, 2, c32cs_block_transfer.Transfer_mode.Generic), ok)
        Assert.False(ok)
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_COULD_NOT_SAVE, data.Error_number)
    End Sub

    <Fact>
    Public Sub Settings_file_written_then_read_back_into_a_changed_relay()
        Dim ok As Boolean
        Reset_relay()
        Enter_password()
        Queue(New c32cs_Settings_transfer_upload("Upload", 1, mFile, True, c32cs_settings_transfer.Settings_transfer_mode.Abort_for_model_number_mismatch), ok)
        Assert.True(ok)
        ' Changing &H3002 to 2.5 after the upload makes the relay differ from the saved file, so
        ' the download has a value to restore.
        Queue(New c32cs_std_change_cell("Change", 1, &H3002, New ceStdValue().Encode_value(&H2C, 4, New ArrayList From {2.5, "A"})), ok)
        Assert.True(ok)

        ' The download puts back the saved 1.0. Data is an ArrayList of Settings_report, each with
        ' a bracketed hex cell reference, and every entry must be positive.
        Dim data As c32cs_data = Execute(New c32cs_Settings_transfer_download("Download", 1, mFile, True, True, c32cs_settings_transfer.Settings_transfer_mode.Abort_for_model_number_mismatch), ok)

        Assert.True(ok)
        Assert.Equal(1.0, CDbl(CType(Read(&H3002), ArrayList)(0)))
        Dim report = CType(data.Data, ArrayList).Cast(Of c32cs_settings_transfer.Settings_report)().ToList()
        Assert.Contains("[3002]", report.Select(Function(r) r.Cell_reference))
        Assert.All(report, Sub(r) Assert.True(r.Positive_result, r.Cell_reference & r.Text))
    End Sub

    <Fact>
    Public Sub Settings_download_reports_cells_refused_without_the_password()
        Dim ok As Boolean
        Reset_relay()
        ' Success is not checked here; the upload only supplies the file for the download below.
        Queue(New c32cs_Settings_transfer_upload("Upload", 1, mFile, False, c32cs_settings_transfer.Settings_transfer_mode.Abort_for_model_number_mismatch), ok)

        Dim data As c32cs_data = Queue(New c32cs_Settings_transfer_download("Download", 1, mFile, False, True, c32cs_settings_transfer.Settings_transfer_mode.Abort_for_model_number_mismatch), ok)

        ' Without the password the download finishes with ERR_SETTINGS_TRANSFER_WARNINGS. The
        ' refused cells are listed in order, each with the text " - Failed with Courier reply
        ' 0x6".
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_SETTINGS_TRANSFER_WARNINGS, data.Error_number)
        Dim refused = CType(data.Data, ArrayList).Cast(Of c32cs_settings_transfer.Settings_report)().Where(Function(r) Not r.Positive_result)
        Assert.Equal(New String() {"[0009]", "[3001]", "[3002]", "[3003]"}, refused.Select(Function(r) r.Cell_reference).ToArray())
        Assert.All(refused, Sub(r) Assert.Equal(" - Failed with Courier reply 0x6", r.Text))
    End Sub

    <Fact>
    Public Sub Settings_download_of_a_truncated_file_fails_even_when_ignoring_errors()
        Dim ok As Boolean
        Reset_relay()
        Enter_password()
        Queue(New c32cs_Settings_transfer_upload("Upload", 1, mFile, True, c32cs_settings_transfer.Settings_transfer_mode.Abort_for_model_number_mismatch), ok)
        Dim bytes() As Byte = File.ReadAllBytes(mFile)
        ' Dropping the last three bytes truncates the file, and even Ignore_all_errors then ends
        ' in ERR_GENERAL.
        File.WriteAllBytes(mFile, bytes.Take(bytes.Length - 3).ToArray())

        Dim data As c32cs_data = Execute(New c32cs_Settings_transfer_download("Download", 1, mFile, True, True, c32cs_settings_transfer.Settings_transfer_mode.Ignore_all_errors), ok)

        Assert.False(ok)
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_GENERAL, data.Error_number)
    End Sub

End Class
