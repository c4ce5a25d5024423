/*
 * Runs password entry for a device reached through a courier connection. Execute gives the
 * address, connection, device information and an optional user list to a new
 * DeviceAuthenticationProvider, then turns the provider's outcome into an eResponseCode stored in
 * PasswordEntryResult. CyberCellExists, CSVersion and IsCSEd3WithoutSAT must be set before
 * Execute, because they are copied into the provider on each call.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using CCTCommunicationsLib;

namespace CommunicationsLib
{
    public class cHandlePasswordEntry : cCommand
    {
        private Dictionary<string, string> m_DeviceInfo = new Dictionary<string, string>();
        private List<string> m_UsersList = new List<string>();
        private int m_IEDAddress;
        private cCourierInstance m_CourierInstance;
        private Form mOwnerForm;
        /// <summary>
        /// Only the constructor that takes a user list sets this flag, and it decides which
        /// provider constructor Execute uses.
        /// </summary>
        private bool m_CSP40Rejuv;

        public bool CyberCellExists { get; set; }
        public int CSVersion { get; set; }
        public bool IsCSEd3WithoutSAT { get; set; }
        public eResponseCode PasswordEntryResult { get; set; }

        /// <summary>
        /// A null deviceInfo replaces the field's empty dictionary with null, and that null is
        /// passed on to the provider unchanged.
        /// </summary>
        public cHandlePasswordEntry(cCourierInstance CourierInstance, int IEDAddress, Form ownerForm, Dictionary<string, string> deviceInfo = null)
        {
            m_IEDAddress = IEDAddress;
            m_CourierInstance = CourierInstance;
            mOwnerForm = ownerForm;
            m_DeviceInfo = deviceInfo;
            PasswordEntryResult = eResponseCode.Unknown;
            CyberCellExists = false;
            CSVersion = 0;
            IsCSEd3WithoutSAT = false;
        }
        public cHandlePasswordEntry(cCourierInstance CourierInstance, int IEDAddress, Form ownerForm, Dictionary<string, string> deviceInfo, List<string> userList)
        {
            m_IEDAddress = IEDAddress;
            m_CourierInstance = CourierInstance;
            mOwnerForm = ownerForm;
            m_CSP40Rejuv = true;
            PasswordEntryResult = eResponseCode.Unknown;
            CyberCellExists = false;
            CSVersion = 0;
            IsCSEd3WithoutSAT = false;
            m_DeviceInfo = deviceInfo;
            m_UsersList = userList;
        }
        public void Execute()
        {
            // With no argument, Execute asks for access in Init mode.
            Execute(false);
        }

        /// <summary>
        /// passwordAccepted chooses the access mode: true asks in Insufficient mode and false in
        /// Init mode. PasswordEntryResult is reset to Unknown at the start of every call, so no
        /// result from an earlier call carries over.
        /// </summary>
        public void Execute(bool passwordAccepted)
        {
            PasswordEntryResult = eResponseCode.Unknown;
            
            DeviceAuthenticationProvider authenticationProvider = null;
            // With no courier instance there is no device to ask, so the result says so.
            if (m_CourierInstance != null)
            {
                if (m_CSP40Rejuv)
                {
                    authenticationProvider = new DeviceAuthenticationProvider(m_IEDAddress, m_CourierInstance, m_DeviceInfo, m_UsersList);
                }
                else
                {
                    authenticationProvider = new DeviceAuthenticationProvider(m_IEDAddress, m_CourierInstance, m_DeviceInfo);
                }

                authenticationProvider.IsCyberSecurityExist = CyberCellExists;
                authenticationProvider.CSVersion = CSVersion;
                authenticationProvider.IsCSEd3WithoutSAT = IsCSEd3WithoutSAT;
            }
            else
            {
                PasswordEntryResult = eResponseCode.NoDeviceConnection;
                return;
            }
            // If pre-processing returns false, no password is requested and the result is OK. If
            // it returns true but no device was found, the result is NoDeviceConnection.
            if (authenticationProvider.PerformPreProcessing())
            {
                if (authenticationProvider.DeviceFoundResult)
                {
                    if (passwordAccepted)
                    {
                        authenticationProvider.AskForAccess(AuthenticationMode.Insufficient);
                    }
                    else
                    {
                        authenticationProvider.AskForAccess(AuthenticationMode.Init);
                    }
                    SetupPasswordEntryResult(authenticationProvider.PasswordEntryResult);
                }
                else
                {
                    PasswordEntryResult = eResponseCode.NoDeviceConnection;
                }
            }
            else
            {
                PasswordEntryResult = eResponseCode.OK;
            }
        }

        /// <summary>
        /// Ok, a cancelled entry and a blocked password map to OK, OperationCanceled and
        /// RelayBlocked. InvalidPasswordLevel and PasswordRejected leave the result at the Unknown
        /// set when Execute began, and any other value becomes Error.
        /// </summary>
        private void SetupPasswordEntryResult(ePasswordEntryResult passwordEntryResult)
        {
            switch (passwordEntryResult)
            {
                case ePasswordEntryResult.Ok:
                    PasswordEntryResult = eResponseCode.OK;
                    break;
                case ePasswordEntryResult.EnteringPasswordCanceled:
                    PasswordEntryResult = eResponseCode.OperationCanceled;
                    break;
                case ePasswordEntryResult.PasswordBlocked:
                    PasswordEntryResult = eResponseCode.RelayBlocked;
                    break;
                case ePasswordEntryResult.InvalidPasswordLevel:
                    break;
                case ePasswordEntryResult.PasswordRejected:
                    break;
                default:
                    PasswordEntryResult = eResponseCode.Error;
                    break;
            }
        }
    }
}
