namespace Studio.Tools.CCT.Data.Interface
{
    /// <summary>
    /// An element that tracks whether it has changed since it was last saved.
    /// </summary>
    public interface IModifiedElement
    {
        bool Modified { get; set; }
    }
}
