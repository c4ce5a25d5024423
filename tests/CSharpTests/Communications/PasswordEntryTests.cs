using System.Collections.Generic;
using System.Windows.Forms;
using CCTCommunicationsLib;
using CommunicationsLib;
using CSharpTests.Start;
using Xunit;

namespace CSharpTests.Communications
{
    /// <summary>
    /// The password entry of the send and extract jobs: cHandlePasswordEntry as
    /// CommsOperationAsIEDTool calls it on the started program's UI thread, with the user
    /// answering DeviceAuthenticationDialog.
    /// </summary>
    [Collection("Communications")]
    public class PasswordEntryTests
    {
        /// <summary>
        /// Runs the entry; each answer is typed into the next prompt (null presses Cancel), and a
        /// prompt beyond them is cancelled. Gives the result and the warnings the prompts showed.
        /// </summary>
        private static eResponseCode Enter(string relayPassword, List<string> warnings, params string[] answers)
        {
            TestRelay.Load(relayPassword);
            var prompts = new List<Form>();
            var steps = new List<System.Func<bool>>();
            foreach (string answer in new List<string>(answers) { null })
            {
                steps.Add(() =>
                {
                    var dialog = ModalDriver.OpenDialog<DeviceAuthenticationDialog>(prompts);
                    if (dialog == null)
                        return false;
                    prompts.Add(dialog);
                    warnings.Add(ModalDriver.Field<Label>(dialog, "labelWarning").Text);
                    ModalDriver.Field<TextBox>(dialog, "textBoxPassword").Text = answer ?? string.Empty;
                    ModalDriver.Field<Button>(dialog, answer == null ? "buttonCancel" : "buttonOK").PerformClick();
                    return true;
                });
            }
            return ProgramHost.Invoke(() =>
            {
                using (var courier = TestRelay.Open())
                using (new ModalDriver(steps.ToArray()))
                {
                    var entry = new cHandlePasswordEntry(courier, 1, ProgramHost.EnsureStarted());
                    entry.Execute();
                    return entry.PasswordEntryResult;
                }
            });
        }

        [Fact]
        public void DefaultPassword_IsAcceptedWithoutPrompt()
        {
            var warnings = new List<string>();
            Assert.Equal(eResponseCode.OK, Enter("AAAA", warnings));
            Assert.Empty(warnings);
        }

        [Fact]
        public void OtherPassword_WrongIsRefusedAndAskedAgain_RightGivesOk()
        {
            var warnings = new List<string>();
            Assert.Equal(eResponseCode.OK, Enter("ABCD", warnings, "WXYZ", "ABCD"));
            Assert.Equal(2, warnings.Count);
            Assert.Equal(string.Empty, warnings[0]);
            Assert.Equal(UserCurveTool.Languages.LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid"), warnings[1]);
        }

        [Fact]
        public void Cancel_GivesOperationCanceled()
        {
            var warnings = new List<string>();
            Assert.Equal(eResponseCode.OperationCanceled, Enter("ABCD", warnings, (string)null));
            Assert.Single(warnings);
        }
    }
}
