namespace Studio.Tools.CCT.Data.Interface
{
    /// <summary>
    /// An element kept in a file; window headers show its file name, or its name before it is
    /// saved, and a star while it is modified.
    /// </summary>
    public interface IStoredInFileElement
    {
        bool Modified { get; }
        string FileName { get; }
        string Name { get; }
    }
}
