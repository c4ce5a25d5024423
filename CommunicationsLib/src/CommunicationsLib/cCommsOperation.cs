/*
 * Defines the enums and constants that name a communications operation, an upload buffer source
 * and a product type, and the Courier domain number with its active (0) and inactive (1) bank
 * subdomains.
 */
namespace CommunicationsLib
{
    public class cCommsOperation
    {
        public enum eOperation
        {
            NONE = 0,
            comms_EXPORT,
            comms_IMPORT,
            SWITCH_BANK,
            EXTRACT_BANK_DETAILS
        }

        public enum eUploadBufferSource
        {
            ipsc_BUFFER_ADVERT = 0,
            ipsc_BUFFER_EEPROM
        }

        public enum PRODUCT_TYPE
        {
            UNKNOWN = 0,
            COURIER = 1,
            Px30 = 2
        }

        public const int COURIER_DOMAIN = 5;
        public const int COURIER_SUBDOMAIN_ACTIVE_BANK = 0;
        public const int COURIER_SUBDOMAIN_INACTIVE_BANK = 1;
    }
}
