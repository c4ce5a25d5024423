/*
 * Drives the Connection Configuration dialog end to end on the program's UI thread and checks what
 * comes back through ConnectionManager. Each test builds a DialogConnections inside
 * ProgramHost.Invoke and hands ModalDriver the steps to run against the open dialog. Controls are
 * reached by field name through ModalDriver.Field, so renaming a field in the dialog breaks these
 * tests. The first test stores the chosen connection and reads it back as the preferred one.
 */
using System.Windows.Forms;
using CCTCommunicationsLib;
using CSharpTests.Start;
using Studio.Tools.CCT.Communication;
using Xunit;
using ConnectionType = Studio.Tools.CCT.Communication.ConnectionParametersAsSettings.ConnectionType;

namespace CSharpTests.Communications
{
    /// <summary>
    /// Device > Connection Configuration as CurveGraphForm runs it: DialogConnections on the
    /// preferred connection, then on OK the parameters of the chosen scheme are filled from the
    /// dialog and stored. The dialogs run on the started program's UI thread (its language packs).
    /// </summary>
    [Collection("Communications")]
    public class ConnectionTests
    {
        /// <summary>
        /// Picks the scheme, edits it, checks Restore default brings back the factory value, edits
        /// again and presses OK; the stored connection comes back with the values typed.
        /// </summary>
        [Theory]
        [InlineData(ConnectionType.FrontSerial)]
        [InlineData(ConnectionType.RearSerial)]
        [InlineData(ConnectionType.Ethernet)]
        public void Dialog_PickEditRestoreOk_IsStoredAndReadBack(ConnectionType type)
        {
            string restoredResponse = null;
            bool editable = false;
            DialogResult result = DialogResult.None;
            ConnectionParametersAsSettings chosen = null;
            ProgramHost.Invoke(() =>
            {
                using (var dialog = new DialogConnections(ConnectionManager.GetPreferedConnectionParams(), 0, false))
                {
                    TextBox response = ModalDriver.Field<TextBox>(dialog, "boxResponseTime");
                    // ShowDialog blocks until the dialog closes, so the edits and the OK click are
                    // handed to ModalDriver beforehand rather than made after the call.
                    using (new ModalDriver(
                        () =>
                        {
                            // The enum value is used as the index, so this relies on the combo
                            // listing the schemes in ConnectionType order.
                            ModalDriver.Field<ComboBox>(dialog, "comboBox_Schemas").SelectedIndex = (int)type;
                            response.Text = "1234";
                            ModalDriver.Field<Button>(dialog, "button_ResetSchemaParameters").PerformClick();
                            // Read right after the reset: the assert below expects the factory
                            // response time of 20000 to replace the 1234 typed.
                            restoredResponse = response.Text;

                            // Checks one scheme-specific field: the IP control for Ethernet, the
                            // framing combo for the serial schemes.
                            editable = response.Enabled && ModalDriver.Field<Control>(dialog,
                                type == ConnectionType.Ethernet ? "mIPAddress" : "boxFraming").Enabled;
                            response.Text = "15000";
                            ModalDriver.Field<TextBox>(dialog, "boxTryCount").Text = "4";
                            if (type == ConnectionType.Ethernet)
                            {
                                ModalDriver.Field<NumericUpDown>(dialog, "boxRelayAddressEth").Value = 9;
                                // Set through Control.Text; Text is virtual, so the IP control's
                                // override still parses the dotted quad, and text that isn't four
                                // numbers 0-255 would give 0.0.0.0.
                                ModalDriver.Field<Control>(dialog, "mIPAddress").Text = "127.0.0.2";
                                ModalDriver.Field<CheckBox>(dialog, "mCBFixedPort").Checked = true;
                                ModalDriver.Field<TextBox>(dialog, "mFixedPort").Text = "50000";
                            }
                            else
                            {
                                ModalDriver.Field<NumericUpDown>(dialog, "boxRelayAddress").Value = 9;
                                ModalDriver.Field<ComboBox>(dialog, "boxFraming").SelectedIndex = 0;
                            }
                            ModalDriver.Field<Button>(dialog, "buttonOK").PerformClick();
                            return true;
                        }))
                    {
                        result = dialog.ShowDialog();
                    }
                    // The dialog is closed but not yet disposed, so its fields can still be copied
                    // into the parameters of the scheme it ends on.
                    chosen = ConnectionManager.GetConnectionParameters(dialog.ConnectionType);
                    dialog.GetConnectionFromMembers(chosen);
                }
                // Invoke takes a function with a result; the values wanted are set in the captured
                // locals.
                return 0;
            });
            ConnectionManager.StoreConnection(chosen);

            Assert.Equal(DialogResult.OK, result);
            Assert.Equal("20000", restoredResponse);
            Assert.True(editable);
            ConnectionParametersAsSettings back = ConnectionManager.GetPreferedConnectionParams();
            // The connection read back as preferred must carry the type just stored.
            Assert.Equal(type, back.Type);
            Assert.Equal(9, back.DeviceAddress);
            Assert.Equal(15000, back.ResponseTime);
            Assert.Equal(4, back.TryCount);
            if (type == ConnectionType.Ethernet)
            {
                // For Ethernet the address and the fixed port are stored together in ComPort as
                // address:port.
                Assert.Equal("127.0.0.2:50000", back.ComPort);
            }
            else
            {
                // Framing index 0 should store framing 10 with no parity, 8 data bits and 1 stop
                // bit.
                Assert.Equal(10, back.Framing);
                Assert.Equal((int)System.IO.Ports.Parity.None, back.Parity);
                Assert.Equal(8, back.DataBits);
                Assert.Equal(1, back.StopBits);
            }
        }

        [Fact]
        public void Dialog_EmptyTransactionField_RefusesOk()
        {
            // The second step sets this, so it holds whether the dialog was still open after OK
            // was pressed with an empty try count.
            bool openAfterOk = false;
            DialogResult result = DialogResult.None;
            ProgramHost.Invoke(() =>
            {
                using (var dialog = new DialogConnections(ConnectionManager.GetPreferedConnectionParams(), 0, false))
                {
                    using (new ModalDriver(
                        () =>
                        {
                            ModalDriver.Field<TextBox>(dialog, "boxTryCount").Text = string.Empty;
                            ModalDriver.Field<Button>(dialog, "buttonOK").PerformClick();
                            return true;
                        },
                        () =>
                        {
                            // Runs after the first step; with OK refused the dialog stays visible
                            // and only Cancel closes it.
                            openAfterOk = dialog.Visible;
                            ModalDriver.Field<Button>(dialog, "buttonCancel").PerformClick();
                            return true;
                        }))
                    {
                        result = dialog.ShowDialog();
                    }
                }
                return 0;
            });
            Assert.Equal(DialogResult.Cancel, result);
            Assert.True(openAfterOk);
        }

        /// <summary>
        /// RTS and RTS-on-send both on come back from the dialog as they went in; text pasted into
        /// the fixed port box that is no number empties it, like a 0.
        /// </summary>
        [Fact]
        public void Dialog_RtsWithRtsOnSendKept_PastedTextInFixedPortCleared()
        {
            var conn = ConnectionManager.GetConnectionParameters(ConnectionType.FrontSerial);
            // Both flags on together; the asserts check GetConnectionFromMembers returns them
            // unchanged.
            conn.ActiveRTS = conn.ActiveRTSOnSend = true;
            var back = ConnectionManager.GetConnectionParameters(ConnectionType.FrontSerial);
            string fixedPort = ProgramHost.Invoke(() =>
            {
                using (var dialog = new DialogConnections(conn, 0, false))
                {
                    // Called without ShowDialog, so the copy reflects only what the constructor
                    // loaded from conn.
                    dialog.GetConnectionFromMembers(back);
                    TextBox box = ModalDriver.Field<TextBox>(dialog, "mFixedPort");
                    // Text that is no number, set as a paste would set it, leaves the box empty.
                    box.Text = "port";
                    return box.Text;
                }
            });
            Assert.True(back.ActiveRTS);
            Assert.True(back.ActiveRTSOnSend);
            Assert.Equal(string.Empty, fixedPort);
        }

        [Fact]
        public void Dialog_WithoutScheme_Opens()
        {
            // The parameterless constructor still fills the scheme combo with three schemes.
            Assert.Equal(3, ProgramHost.Invoke(() =>
            {
                using (var dialog = new DialogConnections())
                    return ModalDriver.Field<ComboBox>(dialog, "comboBox_Schemas").Items.Count;
            }));
        }
    }
}
