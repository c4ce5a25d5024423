/*
 * Builds and persists connection parameter objects for a communications link.
 * GetPreferedConnectionParams reads the preferred connection type from application settings, has
 * GetConnectionParameters create the matching parameters object, then loads that object's stored
 * values. StoreConnection writes values back, but only for parameters that support settings.
 */
using Studio.Tools.CCT.Communication;
using CCTCommunicationsLib.Properties;

namespace CCTCommunicationsLib
{
    public static class ConnectionManager
    {
        public static ConnectionParametersAsSettings GetPreferedConnectionParams()
        {
            ConnectionParametersAsSettings ret = null;
            // The stored setting is cast straight to the enum, so an unrecognised number still
            // reaches the switch below.
            ret = GetConnectionParameters((ConnectionParametersAsSettings.ConnectionType)Settings.Default.Options_ConnectionTypePreferred);
            if (ret != null)
                ret.LoadSettings();
            return ret;
        }

        public static ConnectionParametersAsSettings GetConnectionParameters(ConnectionParametersAsSettings.ConnectionType type)
        {
            ConnectionParametersAsSettings ret = null;
            switch (type)
            {
                case ConnectionParametersAsSettings.ConnectionType.Ethernet:
                    ret = new EthernetConnectionParameters();
                    break;
                case ConnectionParametersAsSettings.ConnectionType.RearSerial:
                    ret = new RearSerial_ConnectionParameters();
                    break;
                case ConnectionParametersAsSettings.ConnectionType.FrontSerial:
                // Any other value, including an out-of-range stored number, falls through to front
                // serial parameters.
                default:
                    ret = new FrontSerial_ConnectionParameters();
                    break;
            }

            return ret;
        }

        public static void StoreConnection(ConnectionParameters conn)
        {
            // Null or plain ConnectionParameters fail this test and are skipped without saving.
            if (conn is ConnectionParametersAsSettings)
            {
                ConnectionParametersAsSettings cnf = conn as ConnectionParametersAsSettings;
                if (cnf != null)
                {
                    cnf.SaveSettings();
                }
            }
        }
    }
}
