namespace CCTCommunicationsLib
{
    /// <summary>
    /// State of one password exchange with the device. Init is the first prompt; the others are
    /// the device's answer, which also selects the warning shown at the next prompt.
    /// </summary>
    public enum AuthenticationMode
    {
        Init = 0,
        OK,
        Insufficient,
        Invalid,
        InvalidCyberSecurity,
        InvalidUsername,
        BlockedCyberSecurityTemporarily,
        BlockedCyberSecurityPermanently,
        NoDeviceConnection,
        UnknownError
    }
}
