namespace CCTCommunicationsLib
{
    /// <summary>
    /// Outcome of the password entry. Ok is not zero, so a value never set is not taken for a
    /// success.
    /// </summary>
    public enum ePasswordEntryResult
    {
        Error = 0,
        Ok,
        EnteringPasswordCanceled,
        PasswordBlocked,
        InvalidPasswordLevel,
        PasswordRejected,
        CyberSecurityRelay
    }
}
