namespace CCTSettingsLib
{
    /// <summary>
    /// Port kinds a connection can use. The values are the PortType numbers the connection
    /// parameters store: 4 for a serial port, 8 for an IP connection.
    /// </summary>
    public enum PortTypeEnum
    {
        RS232_Front_Port = 1,
        RS232_LIU_Port = 2,
        RS232_OS2_block = 3,
        RS232 = 4,
        VPN = 5,
        LIP = 6,
        AUTO_Phone_Connection = 7,
        IPv4 = 8
    }
}
