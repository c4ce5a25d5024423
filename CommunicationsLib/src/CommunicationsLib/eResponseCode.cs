namespace CommunicationsLib
{
    /// <summary>
    /// Result of a comms operation. Two name sets are in use for the same results, the short
    /// names of the password entry and the Courier style names of the IED operations; each pair
    /// has one value.
    /// </summary>
    public enum eResponseCode
    {
        ECOMMSOK = 0,
        EEXTERNAL_INITIALIZE_RESULT,
        EUSERABORT,
        EPASSWORD_ENTRY_CANCELLED,
        EPASSWORD_WAIT_AT_LEAST_60S,
        EUNSUPPORTED_IED,
        EPASSWORD_ERROR,

        OK = ECOMMSOK,
        Unknown = EEXTERNAL_INITIALIZE_RESULT,
        Error = EUSERABORT,
        OperationCanceled = EPASSWORD_ENTRY_CANCELLED,
        RelayBlocked = EPASSWORD_WAIT_AT_LEAST_60S,
        NoDeviceConnection = EUNSUPPORTED_IED
    }
}
