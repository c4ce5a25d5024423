using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CCTCommunicationsLib;
using CSharpTests.Communications;
using Studio.Tools.CCT.Communication;
using Studio.Tools.CCT.Data;
using UserCurveTool.Languages;
using Xunit;
using ZedGraph;
using Label = System.Windows.Forms.Label;
using static CSharpTests.Curves.CurveUi;

namespace CSharpTests.Device
{
    /// <summary>
    /// The Device menu jobs of the started program against the simulated relay: Connection
    /// Configuration, Send Curve through SendCurveForm, Extract Curve, the password prompt, and
    /// the refusals of the connection (no response, no user curve domain).
    /// </summary>
    [Collection("Communications")]
    public class DeviceTests : IDisposable
    {
        public DeviceTests()
        {
            TestRelay.Load();
            Configure(1);
        }

        public void Dispose()
        {
            CloseAll();
        }

        /// <summary>
        /// Starts the simulated relay again from one of the data files beside these tests.
        /// </summary>
        private static void UseRelay(string file)
        {
            C32CSLib.C32.RelayFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Device", file);
        }

        /// <summary>
        /// Device > Connection Configuration: the Ethernet scheme with this relay address, OK.
        /// </summary>
        private static void Configure(int address)
        {
            Click("menuItem_Device_ConnectionConfig", OnForm<DialogConnections>(d =>
            {
                Field<ComboBox>(d, "comboBox_Schemas").SelectedIndex = (int)ConnectionParametersAsSettings.ConnectionType.Ethernet;
                Field<Control>(d, "mIPAddress").Text = "127.0.0.1";
                Field<NumericUpDown>(d, "boxRelayAddressEth").Value = address;
                Field<Button>(d, "buttonOK").PerformClick();
                return true;
            }));
        }

        /// <summary>
        /// Opens the connection on the stored settings and writes the curve domain to the relay, as
        /// Get Curve Ref starts, while the steps answer what it shows; gives the result.
        /// </summary>
        private static OperationResultTag Open(params Func<bool>[] steps)
        {
            return Run(() =>
            {
                var presenter = CommunicationPresenter.Instance(Graph);
                presenter.Curve = Document.NewCurve();
                presenter.CommSettings = ConnectionManager.GetPreferedConnectionParams();
                presenter.Execute(ExecuteCommandTag.OpenConnection);
                if (OperationResultTag.Ok == presenter.TransferResult)
                    presenter.Execute(ExecuteCommandTag.ChangeDomainValue);
                OperationResultTag result = presenter.TransferResult;
                presenter.Dispose();
                return result;
            }, steps);
        }

        /// <summary>
        /// A curve generated from 2/Q on the template of this version, selected.
        /// </summary>
        private static Curve NewCurve(string name, string template)
        {
            return Run(() =>
            {
                Formula formula = Document.NewFormula();
                formula.Expression = "2/Q";
                formula.Parse();
                Document.GenerateCurve(formula, Document.TemplateAdapter.Templates.Single(t => t.Id == template), name);
                return Document.CurrentSelection;
            });
        }

        /// <summary>
        /// Step: the next password prompt gets the answer typed and OK pressed (null: Cancel).
        /// </summary>
        private static Func<bool> Password(string answer, List<string> warnings)
        {
            return OnForm<DeviceAuthenticationDialog>(d =>
            {
                warnings.Add(Field<Label>(d, "labelWarning").Text);
                Field<TextBox>(d, "textBoxPassword").Text = answer ?? string.Empty;
                Field<Button>(d, null == answer ? "buttonCancel" : "buttonOK").PerformClick();
                return true;
            });
        }

        /// <summary>
        /// Step on SendCurveForm: picks Curve n and presses Get Curve Ref.
        /// </summary>
        private static Func<bool> GetCurveRef(int n)
        {
            return OnForm<SendCurveForm>(f =>
            {
                Field<ComboBox>(f, "comboBoxCurveCharacteristic").SelectedIndex = n;
                Later(() => Field<Button>(f, "buttonUpload").PerformClick());
                return true;
            });
        }

        /// <summary>
        /// Step on SendCurveForm once the relay's records are read: notes Send's state and the
        /// online reference and version, then presses the button.
        /// </summary>
        private static Func<bool> Press(string button, List<string> seen)
        {
            return OnForm<SendCurveForm>(f =>
            {
                var grid = Field<DataGridView>(f, "dataGridViewRecordsPresenter");
                if (string.IsNullOrEmpty((string)grid[1, 1].Value))
                    return false;
                seen.Add(string.Format("{0} {1} {2}", Field<Button>(f, "buttonSend").Enabled, grid[1, 0].Value, grid[1, 1].Value));
                grid[1, 1].Value = null;
                Later(() => Field<Button>(f, button).PerformClick());
                return true;
            });
        }

        /// <summary>
        /// Device > Send Curve on a curve of the 1.0 template: Curve 3 holds version 2.0 and keeps
        /// Send disabled; Curve 2 holds 1.0, Send transfers the product view and the relay then
        /// shows the curve's name as the slot's reference. Device > Extract Curve > Curve 2 gives
        /// it back into the chosen .crv: loaded, named after the reference, drawn, product view
        /// saved, its points those sent.
        /// </summary>
        [Fact]
        public void SendCurveThenExtractIt_SlotHoldsTheCurve_ExtractedBackToTheSamePoints()
        {
            Curve sent = NewCurve("Sent", "1.0");
            var seen = new List<string>();
            var messages = new List<string>();
            Click("menuItem_Device_SendCurve", GetCurveRef(3), Press("buttonClose", seen));
            Click("menuItem_Device_SendCurve", GetCurveRef(2), Press("buttonSend", seen), Answer(DialogResult.OK, messages),
                Press("buttonClose", seen));
            Assert.Equal(new[] { "False  2.0", "True  1.0", "True Sent 1.0" }, seen);

            string file = Path.Combine(TempDir(), "extracted.crv");
            // Mono's file dialog opens in the folder it used last, even in an earlier run; that may
            // be gone (a test's temporary folder), so the dialog starts in this test's folder.
            Field<FileDialog>(Graph, "saveCurveDialogOnlyFileName").InitialDirectory = Path.GetDirectoryName(file);
            Click("menuItem_Device_ExtractCurve_Curve2", ChooseFile(file), Answer(DialogResult.OK, messages));
            Assert.Equal(Enumerable.Repeat(LanguageResources.GetString("OperationSuccess"), 2), messages);
            Curve extracted = Document.CurrentSelection;
            Assert.Equal("Sent", extracted.NameLow);
            Assert.Contains(Field<ZedGraphControl>(Graph, "zg1").GraphPane.CurveList, c => c.Tag == extracted);
            Assert.Contains("DESCRIPTION: " + LanguageResources.GetString("ExtractedFromRelay"), File.ReadAllText(file));
            Assert.Equal(sent.ShadowCurve.Points.Count, extracted.Points.Count);
            for (int i = 0; i < extracted.Points.Count; i++)
            {
                Assert.Equal(sent.ShadowCurve.Points[i].X, extracted.Points[i].X, 6);
                Assert.Equal(1, extracted.Points[i].Y / sent.ShadowCurve.Points[i].Y, 4);
            }
        }

        /// <summary>
        /// Get Curve Ref on a slot the relay does not hold, after one it does: the version read
        /// fails with its message and the online version is cleared, so Send stays disabled.
        /// </summary>
        [Fact]
        public void GetCurveRef_SlotTheRelayLacks_ClearsOnlineVersion_SendStaysDisabled()
        {
            UseRelay("relay-password.txt");
            NewCurve("Sent", "1.0");
            var seen = new List<string>();
            var messages = new List<string>();
            Func<bool> note = OnForm<SendCurveForm>(f =>
            {
                seen.Add(string.Format("{0} {1}", Field<Button>(f, "buttonSend").Enabled, Field<DataGridView>(f, "dataGridViewRecordsPresenter")[1, 1].Value));
                return true;
            });
            Click("menuItem_Device_SendCurve", GetCurveRef(1), Password("ABCD", new List<string>()), note, GetCurveRef(2),
                Answer(DialogResult.OK, messages), Answer(DialogResult.OK, messages), note,
                OnForm<SendCurveForm>(f => { Later(() => Field<Button>(f, "buttonClose").PerformClick()); return true; }));
            Assert.Equal(new[] { "True 1.0", "False " }, seen);
            Assert.Equal(LanguageResources.GetString("ErrorDuringReadingVersionRecord"), messages[0]);
        }

        /// <summary>
        /// A relay whose password is not the default one prompts; a wrong password is refused and
        /// asked again with its warning, the right one lets the job write to the relay; Cancel stops
        /// the job.
        /// </summary>
        [Fact]
        public void Password_WrongRefusedAndAskedAgain_RightGoesOn_CancelStops()
        {
            UseRelay("relay-password.txt");
            var warnings = new List<string>();
            Assert.Equal(OperationResultTag.Ok, Open(Password("WXYZ", warnings), Password("ABCD", warnings)));
            Assert.Equal(new[] { string.Empty, LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid") }, warnings);

            Assert.Equal(OperationResultTag.OperationCanceled, Open(Password(null, new List<string>())));
        }

        /// <summary>
        /// The next open uses the stored connection: a relay address the relay does not answer
        /// gives no device connection; back on its address, the connection opens.
        /// </summary>
        [Fact]
        public void ConnectionConfiguration_NextOpenUsesIt_NoResponseGivesNoDeviceConnection()
        {
            Configure(7);
            Assert.Equal(7, ConnectionManager.GetPreferedConnectionParams().DeviceAddress);
            Assert.Equal(OperationResultTag.NoDeviceConnection, Open());
            Configure(1);
            Assert.Equal(OperationResultTag.Ok, Open());
        }

        /// <summary>
        /// Writing the slot's reference through the presenter is reported Ok.
        /// </summary>
        [Fact]
        public void ChangeReferenceRecord_RelayAcceptsIt_ReportsOk()
        {
            Assert.Equal(OperationResultTag.Ok, Run(() =>
            {
                var presenter = CommunicationPresenter.Instance(Graph);
                presenter.Curve = Document.NewCurve();
                presenter.CommSettings = ConnectionManager.GetPreferedConnectionParams();
                presenter.Execute(ExecuteCommandTag.OpenConnection);
                presenter.SendValue = "Written         ";
                presenter.Execute(ExecuteCommandTag.ChangeReferenceRecord);
                OperationResultTag result = presenter.TransferResult;
                presenter.Dispose();
                return result;
            }));
        }

        /// <summary>
        /// An operation whose connection settings are missing does not initialise, and releasing
        /// it then throws nothing.
        /// </summary>
        [Fact]
        public void OperationWithoutSettings_DoesNotInitialise_ReleasesWithoutError()
        {
            using (var operation = new UpcCommunication(null, CommunicationsLib.cCommsOperation.PRODUCT_TYPE.COURIER))
            {
                Assert.False(operation.Initialise());
            }
        }

        /// <summary>
        /// A relay without the user curve domain is refused with its message.
        /// </summary>
        [Fact]
        public void RelayWithoutUserCurveDomain_IsRefusedWithItsMessage()
        {
            UseRelay("relay-no-curves.txt");
            var messages = new List<string>();
            Assert.Equal(OperationResultTag.InitializationFailed, Open(Answer(DialogResult.OK, messages)));
            Assert.Equal(new[] { LanguageResources.GetString("DeviceDoesNotSupportIEC61850Standard") }, messages);
        }
    }
}
