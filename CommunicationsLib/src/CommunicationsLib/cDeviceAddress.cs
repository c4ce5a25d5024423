/*
 * Picks the Courier front-serial device address from application settings, using the default
 * address or the preferred one according to a settings flag, and exposes the address with its text
 * form.
 */
namespace CommunicationsLib
{
    public class cDeviceAddress : cCommand
    {
        /// <summary>
        /// Until Execute runs, the address is 1, the identifier is empty and AddressValid is false.
        /// </summary>
        private int m_IEDAddress = 1;
        private string m_IEDAddressIdentifier = string.Empty;
        private bool m_AddressValid = false;

        public int IEDAddress
        {
            get { return m_IEDAddress; }
        }

        public bool AddressValid
        {
            get { return m_AddressValid; }
        }

        public string IEDAddressIdentifier
        {
            get { return m_IEDAddressIdentifier; }
        }

        /// <summary>
        /// Both branches set AddressValid to true, so after any call the identifier is the decimal
        /// text of the chosen address; for example, address 12 gives "12".
        /// </summary>
        public void Execute()
        {
            m_AddressValid = false;
            if (CCTCommunicationsLib.Properties.Settings.Default.FrontSerial_Options_UseDefaultAddress_Courier)
            {
                m_IEDAddress = CCTCommunicationsLib.Properties.Settings.Default.FrontSerial_Options_AddressDefault_Courier;
                m_AddressValid = true;
            }
            else
            {
                m_IEDAddress = CCTCommunicationsLib.Properties.Settings.Default.FrontSerial_Options_AddressPreferred_Courier;
                m_AddressValid = true;
            }

            if (AddressValid)
            {
                m_IEDAddressIdentifier = m_IEDAddress.ToString();
            }
        }
    }
}
