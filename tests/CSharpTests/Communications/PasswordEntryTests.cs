/*
 * Tests the password entry that precedes the send and extract jobs, against a simulated relay
 * whose password and cyber security cells each test sets. Enter reloads the relay and queues one
 * ModalDriver step per scripted answer, plus a final cancel. It then runs cHandlePasswordEntry on
 * the started program's UI thread, where each step answers the next DeviceAuthenticationDialog and
 * records its warning label. Results are the entry's eResponseCode and the list of warnings shown.
 */
using System;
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
        /// With cyber lines (added to the relay's data), the relay has the cyber security cell.
        /// </summary>
        private static eResponseCode Enter(string relayPassword, string cyberLines, List<string> warnings, params string[] answers)
        {
            // Load copies relay.txt with its default password replaced, so "AAAA" leaves the
            // password unchanged; the cyber lines are appended only to that copy.
            TestRelay.Load(relayPassword, cyberLines);
            var prompts = new List<Form>();
            var steps = new List<System.Func<bool>>();
            // The appended null becomes one more Cancel step, so a prompt beyond the scripted
            // answers ends the entry instead of waiting forever.
            foreach (string answer in new List<string>(answers) { null })
            {
                steps.Add(() =>
                {
                    // Dialogs already in prompts are skipped, so a dialog that stays visible after
                    // being answered is not answered twice. Returning false lets the driver try
                    // this step again on its next tick.
                    var dialog = ModalDriver.OpenDialog<DeviceAuthenticationDialog>(prompts);
                    if (dialog == null)
                        return false;
                    prompts.Add(dialog);
                    // The warning is read before the answer is typed, so it is the text the prompt
                    // opened with, such as an empty label on the first prompt.
                    warnings.Add(ModalDriver.Field<Label>(dialog, "labelWarning").Text);
                    ModalDriver.Field<TextBox>(dialog, "textBoxPassword").Text = answer ?? string.Empty;
                    ModalDriver.Field<Button>(dialog, answer == null ? "buttonCancel" : "buttonOK").PerformClick();
                    return true;
                });
            }
            // The entry shows its dialogs modally, so it runs on the program's UI thread, and this
            // test thread waits on the returned IAsyncResult.
            IAsyncResult call = ProgramHost.EnsureStarted().BeginInvoke((Func<eResponseCode>)(() =>
            {
                using (var courier = TestRelay.Open())
                using (new ModalDriver(steps.ToArray()))
                {
                    var entry = new cHandlePasswordEntry(courier, 1, ProgramHost.EnsureStarted());
                    // Any non-null cyberLines value, including an empty string, marks the cyber
                    // cell as present, whether or not the relay data holds it.
                    entry.CyberCellExists = cyberLines != null;
                    entry.Execute();
                    return entry.PasswordEntryResult;
                }
            }));
            // Bounds the wait at one minute, so a prompt that no step answers fails the test
            // instead of hanging it.
            Assert.True(call.AsyncWaitHandle.WaitOne(TimeSpan.FromMinutes(1)), "The password entry did not end.");
            // EndInvoke returns object, so the boxed result is cast back.
            return (eResponseCode)ProgramHost.EnsureStarted().EndInvoke(call);
        }

        /// <summary>
        /// The cyber security column (BF12 points to 2500): attempts left in 2511, minutes blocked
        /// in 2512.
        /// </summary>
        private const string CyberColumn = "\n[cells]\nBF12 | Cyber Column | m:2500\n2511 | Attempts Left | u1:2\n2512 | Minutes Blocked | u1:5\n";

        [Fact]
        public void DefaultPassword_IsAcceptedWithoutPrompt()
        {
            var warnings = new List<string>();
            // The relay keeps its default password here, so the entry succeeds without showing a
            // prompt, and the queued cancel step never runs.
            Assert.Equal(eResponseCode.OK, Enter("AAAA", null, warnings));
            Assert.Empty(warnings);
        }

        [Fact]
        public void OtherPassword_WrongIsRefusedAndAskedAgain_RightGivesOk()
        {
            var warnings = new List<string>();
            // The first prompt opens with an empty warning. "WXYZ" is refused, so a second prompt
            // shows the invalid-password text, and "ABCD" then succeeds.
            Assert.Equal(eResponseCode.OK, Enter("ABCD", null, warnings, "WXYZ", "ABCD"));
            Assert.Equal(2, warnings.Count);
            Assert.Equal(string.Empty, warnings[0]);
            Assert.Equal(UserCurveTool.Languages.LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid"), warnings[1]);
        }

        [Fact]
        public void Cancel_GivesOperationCanceled()
        {
            var warnings = new List<string>();
            // The cast makes the null one answer rather than a null array: the answers become
            // [null, null], and the first prompt is already cancelled.
            Assert.Equal(eResponseCode.OperationCanceled, Enter("ABCD", null, warnings, (string)null));
            Assert.Single(warnings);
        }

        [Fact]
        public void CyberSecurity_Blocked_ShowsMinutesAndAsksAgain()
        {
            var warnings = new List<string>();
            // With blocked set in the relay section, the typed password does not end the entry.
            // The next prompt shows the 5 minutes from cell 2512, and the extra cancel step then
            // gives OperationCanceled.
            Assert.Equal(eResponseCode.OperationCanceled, Enter("ABCD", CyberColumn + "[relay]\nblocked = yes\n", warnings, "ABCD"));
            Assert.Equal(2, warnings.Count);
            Assert.EndsWith(string.Format(UserCurveTool.Languages.LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), 5), warnings[1]);
        }

        [Fact]
        public void CyberSecurity_WrongPassword_AttemptsLeftShown_NoCyberColumnEndsInError()
        {
            var warnings = new List<string>();
            // After "WXYZ" the second prompt reports the 2 attempts from cell 2511, and "ABCD"
            // then succeeds.
            Assert.Equal(eResponseCode.OK, Enter("ABCD", CyberColumn, warnings, "WXYZ", "ABCD"));
            Assert.EndsWith(string.Format(UserCurveTool.Languages.LanguageResources.GetString("ThereAreXAttemptsRemaining"), 2), warnings[1]);
            // An empty cyberLines still sets CyberCellExists, but the relay data has no cyber
            // column, so a wrong password ends in Error. The warnings list is reused and only
            // grows.
            Assert.Equal(eResponseCode.Error, Enter("ABCD", string.Empty, warnings, "WXYZ"));
        }

        [Fact]
        public void NoCourierInstance_GivesNoDeviceConnection()
        {
            // With no courier instance the entry returns NoDeviceConnection before any prompt, so
            // no owner form or UI thread is needed.
            var entry = new cHandlePasswordEntry(null, 1, null);
            entry.Execute();
            Assert.Equal(eResponseCode.NoDeviceConnection, entry.PasswordEntryResult);
        }
    }
}
