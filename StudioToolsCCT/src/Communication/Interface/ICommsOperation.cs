using CommunicationsLib;

namespace Studio.Tools.CCT.Communication.Interface
{
    /// <summary>
    /// A device operation: initialise the connection, then execute it.
    /// </summary>
    public interface ICommsOperation
    {
        bool Initialise();
        void Execute();
        eResponseCode OperationResult { get; }
    }

    /// <summary>
    /// A device operation that may ask the user for the device's password.
    /// </summary>
    public interface ICommsOperationExtended
    {
        eResponseCode Enter_Password();
    }
}
