namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// Result of the last command run by CommunicationPresenter.Execute.
    /// </summary>
    public enum OperationResultTag
    {
        Ok = 0,
        Failed,
        InvalidParameter,
        InitializationFailed,
        NoDeviceConnection,
        OperationCanceled,
        OperationNotSupported,
        PasswordEntered,
        PasswordRequired,
        RelayBlocked
    }

    /// <summary>
    /// Commands that CommunicationPresenter.Execute runs.
    /// </summary>
    public enum ExecuteCommandTag
    {
        OpenConnection,
        CloseConnection,
        ReceiveBlockFrom,
        ReceiveCellFrom,
        SendCellTo,
        SendBlockTo,
        ChangeDomainValue,
        ChangeSubDomainValue,
        ChangeVersionValue,
        ChangeReferenceRecord
    }
}
