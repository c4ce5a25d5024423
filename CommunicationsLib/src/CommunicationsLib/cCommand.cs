namespace CommunicationsLib
{
    /// <summary>
    /// Common base of the command classes (password entry, device address, the IED operations).
    /// Each command declares its own Execute.
    /// </summary>
    public class cCommand
    {
    }
}
