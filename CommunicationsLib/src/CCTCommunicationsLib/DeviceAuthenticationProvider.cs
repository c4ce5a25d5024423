/*
 * Runs the password or user name and password login against one device over the c32cs link,
 * prompting the user and checking each answer on the device. AskForAccess loops: it shows the
 * dialog that matches IsCyberSecurityExist and CSVersion, queues the matching write requests, then
 * blocks on a static auto-reset event until a response handler stores an outcome in
 * resultAuthentication and releases it. The handlers chain further requests (user name, salt,
 * final hash, then column-reference, attempts and block-time reads) and only the last step of a
 * chain releases the wait. Outcomes other than OK and error feed back into the next prompt as
 * warning text. PerformPreProcessing does the same wait for a default-password try before any
 * prompt.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using c32cs_net_wrapper;
using CommunicationsLib;
using UserCurveTool.Languages;

namespace CCTCommunicationsLib
{
    /// <summary>
    /// Each instance keeps the state of one login exchange in fields shared by the prompt code and
    /// the response handlers, so the handlers pass data forward (salt, final hash, attempts, block
    /// minutes) only through these fields.
    /// </summary>
    public class DeviceAuthenticationProvider
    {
        #region Fields

        /// <summary>
        /// Sent by PerformPreProcessing when the device has no cyber security, before any prompt is
        /// shown.
        /// </summary>
        public const string DEFAULT_PASSWORD = "AAAA";
        /// <summary>
        /// Response code that PasswordResultHandler treats as a blocked password entry, starting
        /// the block-time read instead of a plain rejection.
        /// </summary>
        private const int ERR_PASSWORD_BLOCKED = 0xB11;
        /// <summary>
        /// Static and auto-reset, so every provider in the process shares one signal and each Set
        /// lets exactly one WaitOne through; a Set with no waiter stays pending until the next
        /// wait, which then returns at once.
        /// </summary>
        private static EventWaitHandle m_Wait = new EventWaitHandle(false, EventResetMode.AutoReset);
        /// <summary>
        /// Destination address on every request; it comes from the constructor's int through
        /// Convert.ToByte, so the value has to lie in 0 to 255 or construction throws
        /// OverflowException.
        /// </summary>
        private byte iedAddress;
        /// <summary>
        /// Its C32CSInstance queues every request; when it is null AskForAccess shows the prompt
        /// but sends nothing and waits for nothing.
        /// </summary>
        private CommunicationsLib.cCourierInstance instance;
        /// <summary>
        /// Last password taken from a dialog, set to an empty string when the dialog is cancelled.
        /// </summary>
        private string password;
        /// <summary>
        /// Name from the user name dialogs; the hashed chain uses it as the first salt and writes
        /// it to the user name cell.
        /// </summary>
        private string userName;
        /// <summary>
        /// Starts at 0 and is updated from the dialog's selection, then passed back into the next
        /// dialog so a retry opens on the same user.
        /// </summary>
        private int userNameIndex;
        /// <summary>
        /// True only when the last dialog shown was confirmed; it starts false and keeps its old
        /// value when the warning lookup returns null and no dialog is shown.
        /// </summary>
        private bool status;
        /// <summary>
        /// Holds the decoded role cell as text, set only by ReadRoleHandler.
        /// </summary>
        private string UserRole;
        /// <summary>
        /// Device details handed to every dialog; replaced by the constructor's dictionary.
        /// </summary>
        private Dictionary<string, string> deviceInfo = new Dictionary<string, string>();
        /// <summary>
        /// Random salt built during hashing, kept so WriteUserNameHandler can write it after the
        /// user name write succeeds.
        /// </summary>
        private string msalt;
        /// <summary>
        /// -1 means the count is unknown; the warning builders add the attempts line only for other
        /// values.
        /// </summary>
        private int RemainingAttempts = -1;
        /// <summary>
        /// Minutes of blocking read from the device, shown in the temporary-block warning.
        /// </summary>
        private int BlockedMinute = -1;
        /// <summary>
        /// Second-stage hash, kept so WriteSaltHandler can send it once the salt write succeeds.
        /// </summary>
        private string mFinalHash;
        /// <summary>
        /// Names offered in the user name dialogs; empty unless the four-argument constructor is
        /// used.
        /// </summary>
        private List<string> userList = new List<string>();

        /// <summary>
        /// Outcome stored by whichever handler ends a request chain, just before it releases the
        /// wait; AskForAccess reads it right after WaitForResults returns.
        /// </summary>
        private AuthenticationMode resultAuthentication;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Together with CSVersion this picks the dialog and request chain in AskForAccess; when
        /// false, PerformPreProcessing tries the default password, and the plain dialog allows
        /// exempt access.
        /// </summary>
        public bool IsCyberSecurityExist { get; set; }

        /// <summary>
        /// Read only when IsCyberSecurityExist is true: 3 or more takes the edition 3 dialog, 2 the
        /// edition 2 dialog, both with the hashed user name chain; 1 takes the plain dialog with
        /// Try_encrypt_pw_Courier; other values take the plain path.
        /// </summary>
        public Int32 CSVersion { get; set; }

        /// <summary>
        /// Passed only to the edition 3 dialog.
        /// </summary>
        public bool IsCSEd3WithoutSAT { get; set; }

        /// <summary>
        /// Fix issue 2.9 (CR) - Should ask user name each time user connects to IED when AICE is enable
        /// </summary>
        public bool IsUserNameRequired { get; set; }

        /// <summary>
        /// True from construction; set false by any handler that gets a communication error, and
        /// nothing shown sets it back.
        /// </summary>
        public bool DeviceFoundResult { get; set; }

        /// <summary>
        /// Final answer for callers; handlers write intermediate values, and AskForAccess
        /// overwrites it from resultAuthentication after each wait.
        /// </summary>
        public ePasswordEntryResult PasswordEntryResult { get; protected set; }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Starts as a device without cyber security and with the device counted as found.
        /// </summary>
        public DeviceAuthenticationProvider()
        {
            IsCyberSecurityExist = false;
            CSVersion = 0;
            DeviceFoundResult = true;
        }

        /// <summary>
        /// Convert.ToByte throws if deviceAddress is outside 0 to 255.
        /// </summary>
        public DeviceAuthenticationProvider(Int32 deviceAddress, cCourierInstance cInstance, Dictionary<string, string> infoDevice)
            : this()
        {
            iedAddress = Convert.ToByte(deviceAddress);
            instance = cInstance;
            deviceInfo = infoDevice;
        }

        /// <summary>
        /// Supplying a user list also marks the user name as required.
        /// </summary>
        public DeviceAuthenticationProvider(Int32 deviceAddress, cCourierInstance cInstance, Dictionary<string, string> infoDevice, List<string> users)
            : this(deviceAddress, cInstance, infoDevice)
        {
            userList = users;
            IsUserNameRequired = true;
        }
        #endregion Constructors

        #region Pre-process

        /// <summary>
        /// Asks user to enter password. This method should be called before any pre-processing of the results.
        /// Method is based upon "CCT Authentication.302.125"
        /// </summary>
        public void AskForAccess(AuthenticationMode mode)
        {
            // Each pass prompts once and sends once; only the retry outcomes in the switch below
            // loop again, and they carry the outcome back in as mode so the next prompt shows the
            // matching warning.
            while (true)
            {
                // The first call is normally made with AuthenticationMode.Init, which gives an
                // empty warning and so shows the dialog with no message.
                if (IsCyberSecurityExist && CSVersion >= 3)
                {
                    AskForLoginAndPasswordCSEd3(mode);
                }
                else if (IsCyberSecurityExist && CSVersion == 2)
                {
                    AskForLoginAndPasswordCSEd2(mode);
                }
                else
                {
                    AskForPassword(mode);
                }

                // Requests go out only after a confirmed dialog and with a link; WaitForResults
                // then blocks this thread until a handler calls SemaphoreRelease, so those
                // handlers have to run on another thread.
                if (instance != null &&
                    status)
                {
                    // Edition 2 and 3 both use the user name and hash chain; they differ only in
                    // the dialog shown before it.
                    if (IsCyberSecurityExist && CSVersion >= 3)
                    {
                        this.Try_encrypt_Rejuv_pw_Courier(userName, password);
                        WaitForResults();
                    }
                    else if (IsCyberSecurityExist && CSVersion == 2)
                    {
                        this.Try_encrypt_Rejuv_pw_Courier(userName, password);
                        WaitForResults();
                    }
                    else if (IsCyberSecurityExist && CSVersion == 1)
                    {
                        Try_encrypt_pw_Courier("Try User Password Entry", password);
                        WaitForResults();

                    }
                    else
                    {
                        Try_pw_Courier("Try User Password Entry", password);
                        WaitForResults();
                    }
                    // Example: a wrong password on a cyber-security device with 2 tries left gives
                    // InvalidCyberSecurity, which sets PasswordRejected and loops, and the next
                    // prompt then shows the invalid text plus the attempts line with 2.
                    switch (resultAuthentication)
                    {
                        case AuthenticationMode.BlockedCyberSecurityTemporarily:
                            PasswordEntryResult = ePasswordEntryResult.PasswordBlocked;
                            mode = AuthenticationMode.BlockedCyberSecurityTemporarily;
                            continue;
                        case AuthenticationMode.BlockedCyberSecurityPermanently:
                            PasswordEntryResult = ePasswordEntryResult.PasswordBlocked;
                            mode = AuthenticationMode.BlockedCyberSecurityPermanently;
                            continue;
                        case AuthenticationMode.Invalid:
                            PasswordEntryResult = ePasswordEntryResult.PasswordRejected;
                            mode = AuthenticationMode.Invalid;
                            continue;
                        case AuthenticationMode.InvalidCyberSecurity:
                            PasswordEntryResult = ePasswordEntryResult.PasswordRejected;
                            mode = AuthenticationMode.InvalidCyberSecurity;
                            continue;
                        // OK is the only outcome that leaves the loop as success.
                        case AuthenticationMode.OK:
                            PasswordEntryResult = ePasswordEntryResult.Ok;
                            return;
                        case AuthenticationMode.Insufficient:
                            PasswordEntryResult = ePasswordEntryResult.InvalidPasswordLevel;
                            mode = AuthenticationMode.Insufficient;
                            continue;
                        case AuthenticationMode.InvalidUsername:
                            PasswordEntryResult = ePasswordEntryResult.PasswordRejected;
                            mode = AuthenticationMode.InvalidUsername;
                            continue;
                    }
                    // All other cases
                    PasswordEntryResult = ePasswordEntryResult.Error;
                    // Reached for outcomes the switch does not list, such as NoDeviceConnection or
                    // UnknownError.
                    return;
                }

                // A cancelled or unshown dialog ends here as cancelled; with a confirmed dialog
                // but no link the method returns and leaves PasswordEntryResult as it was.
                if (!status)
                {
                    PasswordEntryResult = ePasswordEntryResult.EnteringPasswordCanceled;
                }
                return;
            }
        }

        /// <summary>
        /// Plain password prompt used without cyber security and for edition 1.
        /// </summary>
        private void AskForPassword(AuthenticationMode mode)
        {
            // A null warning means the mode has no message and the dialog is skipped.
            string warning = GetPasswordWarning(mode);

            // Exempt access is offered only when cyber security is absent, through the last
            // argument.
            if (warning != null)
            {
                // The prompt should not be shown if cyber security is active
                // and thus should not be able to select exempt access and will
                // always request a password.
                status = ShowPasswordDialog(deviceInfo, warning, !IsCyberSecurityExist);
            }
        }

        /// <summary>
        /// Edition 2 prompt with a user list; like the other prompts it only updates status,
        /// password and user name fields.
        /// </summary>
        private void AskForLoginAndPasswordCSEd2(AuthenticationMode mode)
        {
            // Null for modes outside the edition 2 table, in which case no dialog is shown.
            string warning = GetWarningForCSEd2(mode);
            if (warning != null)
            {
                // The prompt should not be shown if cyber security is active
                // and thus should not be able to select exempt access and will
                // always request a password.
                status = ShowUsernameAndPasswordDialogCSEd2(userList,
                                                userNameIndex,
                                                deviceInfo,
                                                warning);
            }
        }

        /// <summary>
        /// Edition 3 prompt; its dialog also gets the previous user name and the without-SAT flag.
        /// </summary>
        private void AskForLoginAndPasswordCSEd3(AuthenticationMode mode)
        {
            string warning = GetWarningForCSEd3(mode);
            if (warning != null)
            {
                // The prompt should not be shown if cyber security is active
                // and thus should not be able to select exempt access and will
                // always request a password.
                status = ShowUsernameAndPasswordDialogCSEd3(userList,
                                                            userNameIndex,
                                                            deviceInfo,
                                                            warning);
            }
        }

        /// <summary>
        /// get warning message according to result of entering password
        /// </summary>
        private string GetPasswordWarning(AuthenticationMode mode)
        {
            // Stays null for any mode not listed below, including InvalidUsername, UnknownError
            // and NoDeviceConnection; callers treat null as "show no dialog".
            string warning = null;

            switch (mode)
            {
                // Empty but not null, so the dialog still opens, only without a warning.
                case AuthenticationMode.Init:
                    warning = string.Empty;
                    break;
                case AuthenticationMode.Insufficient:
                    warning = LanguageResources.GetString("HigherLevelPasswordIsRequired");
                    break;

                case AuthenticationMode.Invalid:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    break;

                case AuthenticationMode.InvalidCyberSecurity:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    // Example: RemainingAttempts of 2 gives the invalid-password text, a line
                    // break, then the attempts text formatted with 2; at -1 only the first line
                    // appears.
                    if (this.RemainingAttempts != -1)
                    {
                        warning += Environment.NewLine +
                            string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), this.RemainingAttempts);
                    }
                    break;

                case AuthenticationMode.BlockedCyberSecurityTemporarily:
                    // Example: BlockedMinute of 5 formats the second line with 5.
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine +
                        string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), this.BlockedMinute);
                    break;

                case AuthenticationMode.BlockedCyberSecurityPermanently:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine +
                        LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
            }

            return warning;
        }

        /// <summary>
        /// get warning message according to result of entering password
        /// </summary>
        private string GetWarningForCSEd2(AuthenticationMode mode)
        {
            // Same table as the plain prompt, except that Insufficient uses the access-rights text
            // and InvalidUsername has its own entry.
            string warning = null;

            switch (mode)
            {
                case AuthenticationMode.Init:
                    warning = string.Empty;
                    break;
                case AuthenticationMode.Insufficient:
                    warning = LanguageResources.GetString("InsufficientAccessRights");
                    break;

                case AuthenticationMode.Invalid:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    break;

                case AuthenticationMode.InvalidCyberSecurity:
                    warning = LanguageResources.GetString("ThePasswordYouHaveEnteredIsNotValid");
                    if (this.RemainingAttempts != -1)
                    {
                        warning += Environment.NewLine +
                            string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), this.RemainingAttempts);
                    }
                    break;

                case AuthenticationMode.BlockedCyberSecurityTemporarily:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine +
                        string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), this.BlockedMinute);
                    break;

                case AuthenticationMode.BlockedCyberSecurityPermanently:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine +
                        LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
                case AuthenticationMode.InvalidUsername:
                    warning = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    break;
            }

            return warning;
        }

        /// <summary>
        /// get warning message according to result of entering password CSEd3
        /// </summary>
        private string GetWarningForCSEd3(AuthenticationMode mode)
        {
            // Unlike edition 2, Invalid and InvalidCyberSecurity here also use the
            // password-or-username text.
            string warning = null;

            switch (mode)
            {
                case AuthenticationMode.Init:
                    warning = string.Empty;
                    break;
                case AuthenticationMode.Insufficient:
                    warning = LanguageResources.GetString("InsufficientAccessRights");
                    break;

                case AuthenticationMode.Invalid:
                    warning = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    break;

                case AuthenticationMode.InvalidCyberSecurity:
                    warning = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    if (this.RemainingAttempts != -1)
                    {
                        warning += Environment.NewLine +
                            string.Format(LanguageResources.GetString("ThereAreXAttemptsRemaining"), this.RemainingAttempts);
                    }
                    break;

                case AuthenticationMode.BlockedCyberSecurityTemporarily:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine +
                        string.Format(LanguageResources.GetString("EntryOfPasswordsIsBlockedForXMinutes"), this.BlockedMinute);
                    break;

                case AuthenticationMode.BlockedCyberSecurityPermanently:
                    warning = LanguageResources.GetString("TheNumberOfAllowablePasswordAttemptsHasBeenReached") + Environment.NewLine +
                        LanguageResources.GetString("EntryOfPasswordsIsBlockedForThisUser");
                    break;
                case AuthenticationMode.InvalidUsername:
                    warning = LanguageResources.GetString("ThePasswordOrUsernameYouHaveEnteredIsNotValid");
                    break;
            }

            return warning;
        }

        /// <summary>
        /// Display form enter password
        /// </summary>
        /// <param name="warning">text display in text box warning field</param>
        private bool ShowPasswordDialog(Dictionary<string, string> deviceData, string warning, bool allowOnlyAlphaCharacters)
        {
            // The dialog is disposed when the using block ends, so its values are copied into
            // fields first.
            using (DeviceAuthenticationDialog dialog = new DeviceAuthenticationDialog(deviceData, warning, allowOnlyAlphaCharacters))
            {
                // The first open form is the owner, so at least one form has to be open when this
                // is called.
                if (dialog.ShowDialog(Application.OpenForms[0]) == DialogResult.OK)
                {
                    password = dialog.Password;
                    return true;
                }
                else
                {
                    // Cancel clears the password and returns false, which AskForAccess reports as
                    // EnteringPasswordCanceled.
                    password = string.Empty;
                    return false;
                }
            }
        }

        private bool ShowUsernameAndPasswordDialogCSEd2(List<string> availableUsername, int userIndex, Dictionary<string, string> deviceData, string warning)
        {
            // The saved index preselects the user in the list.
            using (DeviceAuthenticationDialog dialog = new DeviceAuthenticationDialog(availableUsername, deviceData, warning, userIndex))
            {
                if (dialog.ShowDialog(Application.OpenForms[0]) == DialogResult.OK)
                {
                    password = dialog.Password;
                    userName = dialog.CurrentUsername;
                    // Stored so a retry opens on the same user.
                    userNameIndex = dialog.SelectedUserIndex;
                    return true;
                }
                else
                {
                    password = string.Empty;
                    userName = string.Empty;
                    return false;
                }
            }
        }

        private bool ShowUsernameAndPasswordDialogCSEd3(List<string> availableUsername, int userIndex, Dictionary<string, string> deviceData, string warning)
        {
            // Passes the last entered user name, which is empty after a cancel.
            using (DeviceAuthenticationDialog dialog = new DeviceAuthenticationDialog(availableUsername, deviceData, warning, userIndex, userName, IsCSEd3WithoutSAT))
            {
                if (dialog.ShowDialog(Application.OpenForms[0]) == DialogResult.OK)
                {
                    password = dialog.Password;
                    userName = dialog.CurrentUsername;
                    userNameIndex = dialog.SelectedUserIndex;
                    return true;
                }
                else
                {
                    password = string.Empty;
                    userName = string.Empty;
                    return false;
                }
            }
        }
        #endregion Pre-process

        /// <summary>
        /// Perform processing that handles the non-gui part of password entry
        /// Method is based upon "CCT Authentication.302.125";
        /// Returns true if we get 'invalid password' or 'no device connection'
        /// </summary>
        public bool PerformPreProcessing()
        {
            // Without cyber security the default password is tried first; with it, no request is
            // sent and no wait happens.
            if (!IsCyberSecurityExist)
            {
                Try_default_pw_Courier();
            }
            else
            {
                // Any value other than Ok makes the method return true, so cyber-security devices
                // always report that a prompt is needed.
                PasswordEntryResult = ePasswordEntryResult.CyberSecurityRelay;
            }

            // Waits only when a request was queued above; PasswordResultHandler releases it after
            // the default-password answer.
            if (!IsCyberSecurityExist)
                SemaphoreSet();

            // Example: the device rejects the default password, the handler sets PasswordRejected,
            // so this returns true and the caller goes on to prompt.
            if (PasswordEntryResult != ePasswordEntryResult.Ok)
                return true;
            return false;
        }

        /// <summary>
        /// 302.618 : User Authentication - CCT
        /// </summary>
        private void Try_default_pw_Courier()
        {
            // The request name marks the answer as a default-password try in
            // PasswordResultHandler.
            Try_pw_Courier("Try Default Password", DEFAULT_PASSWORD);
        }

        /// <summary>
        /// 302.618 : User Authentication - CCT
        /// </summary>
        private void Try_encrypt_pw_Courier(string reqName, string password)
        {
            // Uses the same encoded single-cell write as the plain password path.
            Try_pw_Courier(reqName, password);
        }

        /// <summary>
        /// 302.618 : User Authentication - CCT
        /// </summary>
        private void Try_pw_Courier(string reqName, string password)
        {
            // The password is encoded and written to cell 0x02 of the device; the answer arrives
            // in PasswordResultHandler, which looks at the request name.
            cePassword encoder = new cePassword();
            byte[] value = encoder.Encode_password(password);
            c32cs_std_write_cell request = new c32cs_std_write_cell(reqName, iedAddress, 0x02, value);
            request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(PasswordResultHandler);
            Object req = request;
            instance.C32CSInstance.Add_request(ref req);
        }

        /// <summary>
        /// P34x_V4.16_A2_Cyber_Security_TD_4_1_Access_Level_and_Password_Entry_TC.docx
        /// 5. Test Table IED username and password upload (Admin)
        /// </summary>
        private void Try_encrypt_Rejuv_pw_Courier(string user, string password)
        {
            // The password goes in as the text to hash and the user name as the salt, so the first
            // hash depends on both.
            StringBuilder userPassword = new StringBuilder(password);                       
            // The user name serves as the salt for the first hash.
            StringBuilder userSalt = new StringBuilder(user);                               
            // Output buffers for the two hash stages.
            StringBuilder hash = new StringBuilder(100);                                    
            StringBuilder hmesg = new StringBuilder(100);                                   

            // A non-zero return from any hash step stores UnknownError and releases at once, so
            // the following WaitForResults returns without any request being sent.
            if (HashedPassword.Encrypt(userPassword, (uint)userPassword.Length, userSalt, hash) != 0)
            {
                resultAuthentication = AuthenticationMode.UnknownError;
                SemaphoreRelease();
                return;
            }

            // temp = AAA ((((apesw+username)W)+W)sha256) - have to remove username
            userSalt.Remove(0, user.Length);

            // The salt buffer has just been emptied of the user name, so this fills it with a
            // random string of 0x10 (16) requested length, which becomes the second salt.
            if (HashedPassword.GenerateRandomAlphaString(userSalt, 0x10) != 0)
            {
                resultAuthentication = AuthenticationMode.UnknownError;
                SemaphoreRelease();
                return;
            }

            // Saved only to write it later to the salt cell, so it matches IED
            msalt = userSalt.ToString();

            // Second stage: the first hash is hashed again with the random salt; the result is
            // written last in the chain.
            if (HashedPassword.Encrypt(hash, (uint)hash.Length, userSalt, hmesg) != 0)
            {
                resultAuthentication = AuthenticationMode.UnknownError;
                SemaphoreRelease();
                return;
            }

            // Saved only to write it in the request
            mFinalHash = hmesg.ToString();

            /* Username writing */
            {
                // Starts the chain: user name write, then WriteUserNameHandler writes the salt,
                // then WriteSaltHandler writes the final hash, and WriteFinalHandler decides the
                // outcome.
                Byte[] value = new ceStdValue().Encode_value(cdTypes.TYPE_ASCII_TEXT, (byte)user.Length, user);
                c32cs_std_write_cell request = new c32cs_std_write_cell("Write User Name Cell", iedAddress, 0xF1, value);
                request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(WriteUserNameHandler);
                Object req = request;
                instance.C32CSInstance.Add_request(ref req);
            }
        }

        /// <summary>
        /// Handler -> password entry result
        /// 302.617 V4.10 - A2 : User Authentication -P14x
        /// </summary>
        private void PasswordResultHandler(object owner, c32cs_data data, bool result)
        {
            // Set before any check, so a default-password rejection leaves PasswordRejected here
            // for PerformPreProcessing.
            PasswordEntryResult = result ? ePasswordEntryResult.Ok : ePasswordEntryResult.PasswordRejected;
            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            // Without a request object the name cannot be checked, so the wait is released with
            // the outcome unchanged.
            if (response == null)
            {
                result = false;
                SemaphoreRelease();
                return;
            }

            if (result)
            {
                //Access Granted
                resultAuthentication = AuthenticationMode.OK;
                SemaphoreRelease();
                return;
            }

            // A communication error on either password try releases with NoDeviceConnection; on
            // any other request name the handler throws instead of releasing.
            if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
            {
                DeviceFoundResult = false;
                resultAuthentication = AuthenticationMode.NoDeviceConnection;
                if (response.Name == "Try User Password Entry" || response.Name == "Try Default Password")
                {
                    SemaphoreRelease();
                    return;
                }
                throw new NotSupportedException("Request not supported.");
            }

            // A failed user password goes to one of three paths below, while a failed default
            // password only releases, leaving PasswordRejected set above.
            if (response.Name == "Try User Password Entry")
            {
                // Reads the column reference at 0xBF12 first; ReadColumnRefHandler then reads the
                // block-time cell in that column.
                if (ERR_PASSWORD_BLOCKED == data.c32cs_response_code)
                {
                    // Blocked
                    c32cs_std_read_cell request = new c32cs_std_read_cell("Read Block Time Remaining", iedAddress, 0xBF12);
                    request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(ReadColumnRefHandler);
                    Object req = request;
                    instance.C32CSInstance.Add_request(ref req);
                    // No release happens here. The waiter stays blocked until
                    // BlockedTimeRemainingHandler, or a failed read in the chain, ends it.
                    return;
                }
                else if (data.c32cs_response_code == c32cs.C32CS_NO_VERIFY && IsCyberSecurityExist)
                {
                    // Same reference read but with the attempts request name, which is how
                    // ReadColumnRefHandler picks the attempts cell.
                    c32cs_std_read_cell request = new c32cs_std_read_cell("Read Attempts Remaining", iedAddress, 0xBF12);
                    request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(ReadColumnRefHandler);
                    Object req = request;
                    instance.C32CSInstance.Add_request(ref req);
                    // No release happens here. The waiter stays blocked until
                    // AttemptsRemainingHandler, BlockedTimeRemainingHandler, or a failed read in
                    // the chain, ends it.
                    return;
                }
                // Invalid
                else
                {
                    // Without cyber security, or for other codes, the answer is a plain rejection.
                    PasswordEntryResult = ePasswordEntryResult.PasswordRejected;
                    resultAuthentication = AuthenticationMode.Invalid;
                    SemaphoreRelease();
                    return;
                }
            }
            else if (response.Name == "Try Default Password")
            {
                //Try EOI and EOI processing
                SemaphoreRelease();
            }
        }

        /// <summary>
        /// Write User Name Handler
        /// 302.617 V4.10 - A2 : User Authentication -P14x
        /// </summary>
        private void WriteUserNameHandler(object owner, c32cs_data data, bool result)
        {
            // Any failed user name write ends the chain here, so no salt or hash is written.
            if (!result)
            {
                if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
                {
                    DeviceFoundResult = false;
                    resultAuthentication = AuthenticationMode.NoDeviceConnection;
                }
                else
                    resultAuthentication = AuthenticationMode.UnknownError;
                SemaphoreRelease();
                return;
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            ceStdValue STencoderSA = new ceStdValue();

            // On a clean answer the salt write is queued; no release happens here, so the final
            // hash handler or a failure further on ends the wait.
            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                if (response.Name == "Write User Name Cell")
                {
                    // Writes the random salt saved during hashing to cell 0xE5.
                    var value = STencoderSA.Encode_value(cdTypes.TYPE_ASCII_TEXT, (byte)msalt.Length, msalt);
                    c32cs_std_write_cell request = new c32cs_std_write_cell("Write Salt", iedAddress, 0xE5, value);
                    request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(WriteSaltHandler);
                    Object req = request;
                    instance.C32CSInstance.Add_request(ref req);
                }
            }
        }

        /// <summary>
        /// Write Salt Handler
        /// 302.617 V4.10 - A2 : User Authentication -P14x
        /// </summary>
        private void WriteSaltHandler(object owner, c32cs_data data, bool result)
        {
            // Any failed salt write ends the chain with NoDeviceConnection or UnknownError.
            if (!result)
            {
                if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
                {
                    DeviceFoundResult = false;
                    resultAuthentication = AuthenticationMode.NoDeviceConnection;
                }
                else
                    resultAuthentication = AuthenticationMode.UnknownError;
                SemaphoreRelease();
                return;
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;

            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                if (response.Name == "Write Salt")
                {
                    // The final hash is encoded like a password and written to cell 0xE1; its
                    // answer decides the login.
                    cePassword PWencoder = new cePassword();
                    Byte[] value = PWencoder.Encode_password(mFinalHash);
                    c32cs_std_write_cell request = new c32cs_std_write_cell("Write Final Hash", iedAddress, 0xE1, value);
                    request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(WriteFinalHandler);
                    Object req = request;
                    instance.C32CSInstance.Add_request(ref req);
                }
            }
        }

        /// <summary>
        /// Write Final Hash Handler
        /// 302.617 V4.10 - A2 : User Authentication -P14x
        /// </summary>
        private void WriteFinalHandler(object owner, c32cs_data data, bool result)
        {
            // Failures split by response code: communication error, an unknown user name (3601), a
            // wrong password (no verify), or anything else.
            if (!result)
            {
                if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
                {
                    DeviceFoundResult = false;
                    resultAuthentication = AuthenticationMode.NoDeviceConnection;
                    SemaphoreRelease();
                    return;
                }
                // Code 3601 becomes InvalidUsername, which AskForAccess reports as
                // PasswordRejected and retries.
                if (data.c32cs_response_code == 3601) //3601
                {
                    resultAuthentication = AuthenticationMode.InvalidUsername;
                    SemaphoreRelease();
                    return;
                }
                else if (data.c32cs_response_code == c32cs.C32CS_NO_VERIFY)
                {
                    // A wrong password starts the attempts-remaining chain through the
                    // column-reference read, without releasing here.
                    c32cs_std_read_cell requestA = new c32cs_std_read_cell("Read Attempts Remaining", iedAddress, 0xBF12);
                    requestA.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(ReadColumnRefHandler);
                    Object reqB = requestA;
                    instance.C32CSInstance.Add_request(ref reqB);
                    return;
                }
                else
                {
                    // Any other failure code ends as UnknownError, which AskForAccess reports as
                    // Error.
                    resultAuthentication = AuthenticationMode.UnknownError;
                    SemaphoreRelease();
                    return;
                }
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                if (response.Name == "Write Final Hash")
                {
                    // Success on the final hash is the only place the hashed chain sets OK.
                    PasswordEntryResult = ePasswordEntryResult.Ok;
                    resultAuthentication = AuthenticationMode.OK;
                    SemaphoreRelease();
                }
            }
        }

        /// <summary>
        /// Reads the role cell: a communication error releases with NoDeviceConnection, a no-verify
        /// answer starts the attempts chain, and other failures return without releasing.
        /// </summary>
        private void ReadRoleHandler(object owner, c32cs_data data, bool result)
        {
            if (!result)
            {
                if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
                {
                    DeviceFoundResult = false;
                    resultAuthentication = AuthenticationMode.NoDeviceConnection;
                    SemaphoreRelease();
                    return;
                }
                else if (data.c32cs_response_code == c32cs.C32CS_NO_VERIFY)
                {
                    c32cs_std_read_cell requestA = new c32cs_std_read_cell("Read Attempts Remaining", iedAddress, 0xBF12);
                    requestA.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(ReadColumnRefHandler);
                    Object reqB = requestA;
                    instance.C32CSInstance.Add_request(ref reqB);
                    return;
                }
                return;
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            cdStdValue STdecoder = new cdStdValue();

            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                // Stores the decoded role text when the read succeeded, then releases and sets Ok.
                if (response.Name == "Read User Role")
                {
                    c32cs_std_read_cell cellResponse = response as c32cs_std_read_cell;
                    if (cellResponse != null)
                    {
                        if (cellResponse.Request_Successful)
                        {
                            Byte[] query = cellResponse.Courier_data;
                            UserRole = STdecoder.Decode_value(ref query).ToString();
                        }
                    }
                    SemaphoreRelease();
                    PasswordEntryResult = ePasswordEntryResult.Ok;
                }
            }
        }

        /// <summary>
        /// Second step of the attempts and block-time chains: decodes the column reference and
        /// reads the matching cell in that column, picked by the incoming request name.
        /// </summary>
        private void ReadColumnRefHandler(object owner, c32cs_data data, bool result)
        {
            if (result)
            {
                c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
                if (response != null)
                {
                    // Returns -1 when the read failed or the value is not a whole number.
                    Int32 colRefResult = DecodeColumnRefMenu(response);
                    // A failed or undecodable reference read ends the exchange below.
                    if (colRefResult != -1)
                    {
                        if (response.Name == "Read Attempts Remaining")
                        {
                            // Example: a reference of 0x2300 gives a read of 0x2311; the OR places
                            // the low byte of the cell address.
                            c32cs_std_read_cell request = new c32cs_std_read_cell("Read Attempts Remaining", iedAddress, colRefResult | 0x11); //col 11 is # attepmts cell for cyberSecurity
                            request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(AttemptsRemainingHandler);
                            Object req = request;
                            instance.C32CSInstance.Add_request(ref req);
                            return;
                        }
                        else if (response.Name == "Read Block Time Remaining")
                        {
                            // Example: a reference of 0x2300 gives a read of 0x2312.
                            c32cs_std_read_cell request = new c32cs_std_read_cell("Read Block Time Remaining", iedAddress, colRefResult | 0x12); //col 12 is the min die count for cyberSecurity
                            request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(BlockedTimeRemainingHandler);
                            Object req = request;
                            instance.C32CSInstance.Add_request(ref req);
                            return;
                        }
                    }
                }
            }
            // Reached on a failed answer, a missing request object, a -1 reference or an unknown
            // request name; all release with UnknownError.
            resultAuthentication = AuthenticationMode.UnknownError;
            SemaphoreRelease();
        }

        /// <summary>
        /// Last step of the attempts chain: a count above zero, or an unreadable one, releases with
        /// InvalidCyberSecurity so the next prompt can show the count.
        /// </summary>
        private void AttemptsRemainingHandler(object owner, c32cs_data data, bool result)
        {
            if (!result)
            {
                if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
                {
                    DeviceFoundResult = false;
                    resultAuthentication = AuthenticationMode.NoDeviceConnection;
                }
                else
                    resultAuthentication = AuthenticationMode.UnknownError;
                SemaphoreRelease();
                return;
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            cdStdValue STdecoder = new cdStdValue();

            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                if (response.Name == "Read Attempts Remaining")
                {
                    // Stays -1 when the cell read did not succeed, which the warning then leaves
                    // out.
                    int attempts = -1;
                    c32cs_std_read_cell cellResponse = response as c32cs_std_read_cell;
                    if (cellResponse != null)
                    {
                        if (cellResponse.Request_Successful)
                        {
                            Byte[] query = cellResponse.Courier_data;
                            attempts = Int32.Parse(STdecoder.Decode_value(ref query).ToString());
                        }
                    }

                    //0 attempts remaining -> there is not entering, but the pw is still wrong
                    if (0 == attempts)
                    {
                        // Zero attempts left means entry is blocked, so the chain goes on to the
                        // block-time read instead of releasing.
                        c32cs_std_read_cell request = new c32cs_std_read_cell("Read Block Time Remaining", iedAddress, 0xBF12);
                        request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(ReadColumnRefHandler);
                        Object req = request;
                        instance.C32CSInstance.Add_request(ref req);
                        return;
                    }
                    // Example: attempts 3 stores 3 and InvalidCyberSecurity, and the next warning
                    // ends with the attempts line for 3.
                    resultAuthentication = AuthenticationMode.InvalidCyberSecurity;
                    RemainingAttempts = attempts;
                    SemaphoreRelease();
                }
            }
        }

        /// <summary>
        /// Last step of the block chains: success gives a temporary block with its minutes, and a
        /// no-code failure gives a permanent block.
        /// </summary>
        private void BlockedTimeRemainingHandler(object owner, c32cs_data data, bool result)
        {
            if (!result)
            {
                Int64 error = data.c32cs_response_code;
                switch (error)
                {
                    case c32cs.C32CS_COMM_ERROR:
                        DeviceFoundResult = false;
                        resultAuthentication = AuthenticationMode.NoDeviceConnection;
                        break;
                    // No-code is the only failure read as a permanent block; other codes other
                    // than a communication error are UnknownError.
                    case c32cs.C32CS_NO_CODE:
                        resultAuthentication = AuthenticationMode.BlockedCyberSecurityPermanently;
                        break;
                    default:
                        resultAuthentication = AuthenticationMode.UnknownError;
                        break;
                }
                SemaphoreRelease();
                return;
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            cdStdValue STdecoder = new cdStdValue();

            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                if (response.Name == "Read Block Time Remaining")
                {
                    // Only a successful read gives the block time. Any other answer ends the
                    // exchange below with an unknown error.
                    Int32 minutes = 0;
                    // Example: a decoded value of 10 stores BlockedMinute 10 and
                    // BlockedCyberSecurityTemporarily, so AskForAccess loops and the warning names
                    // 10 minutes.
                    c32cs_std_read_cell cellResponse = response as c32cs_std_read_cell;
                    if (cellResponse != null)
                    {
                        if (cellResponse.Request_Successful)
                        {
                            Byte[] query = cellResponse.Courier_data;
                            minutes = Int32.Parse(STdecoder.Decode_value(ref query).ToString());
                            resultAuthentication = AuthenticationMode.BlockedCyberSecurityTemporarily;
                            BlockedMinute = minutes;
                            SemaphoreRelease();
                            return;
                        }
                    }
                }
            }
            // Reached when the answer had an error number, another request name or an unsuccessful
            // read.
            resultAuthentication = AuthenticationMode.UnknownError;
            SemaphoreRelease();
        }

        /// <summary>
        /// Handles an access-level read: only a communication error releases the wait; other
        /// failures and all successful reads return without releasing.
        /// </summary>
        private void AccessLevelHandler(object owner, c32cs_data data, bool result)
        {
            if (!result)
            {
                if (data.c32cs_response_code == c32cs.C32CS_COMM_ERROR)
                {
                    DeviceFoundResult = false;
                    resultAuthentication = AuthenticationMode.NoDeviceConnection;
                    SemaphoreRelease();
                    return;
                }
                return;
            }

            c32cs.Ic32cs_Request response = owner as c32cs.Ic32cs_Request;
            cdStdValue STdecoder = new cdStdValue();

            if (data.Error_number == c32cs_data.c32cs_data_ERROR.ERR_NONE)
            {
                // The request name has to match this exact text for the cell to be decoded.
                if (response.Name == "Read Acces Level Cell Value")
                {
                    c32cs_std_read_cell cellResponse = response as c32cs_std_read_cell;
                    if (cellResponse != null)
                    {
                        if (cellResponse.Request_Successful)
                        {
                            Byte[] query = cellResponse.Courier_data;
                            Int32 al = Int32.Parse(STdecoder.Decode_value(ref query).ToString());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Decodes the column reference from a cell read; returns -1 when the response is not a
        /// cell read or the read did not succeed, and callers treat -1 as the end of the chain.
        /// </summary>
        private int DecodeColumnRefMenu(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell cellResponse = response as c32cs_std_read_cell;

            if (cellResponse != null)
            {
                if (cellResponse.Request_Successful)
                {
                    cdStdValue STdecoder = new cdStdValue();
                    Byte[] query = cellResponse.Courier_data;
                    // Text that is not an integer reads as -1, like a failed read.
                    return Int32.TryParse(Convert.ToString(STdecoder.Decode_value(ref query)), out Int32 colRef) ? colRef : -1;
                }
            }
            return -1;
        }

        /// <summary>
        /// Waits here until action will be done
        /// </summary>
        internal void WaitForResults()
        {
            // Blocks the calling thread on the shared event until a handler releases it, with no
            // timeout, so every chain that reaches a device answer has to end in SemaphoreRelease
            // for this call to return.
            SemaphoreSet();
        }

        /// <summary>
        /// Called by each handler that ends a chain, after storing resultAuthentication, so the
        /// waiter reads the new outcome.
        /// </summary>
        private void SemaphoreRelease()
        {
            m_Wait.Set();
        }

        /// <summary>
        /// Waits for one release and consumes it, since the event resets itself.
        /// </summary>
        private void SemaphoreSet()
        {
            m_Wait.WaitOne();
        }
    }
}
