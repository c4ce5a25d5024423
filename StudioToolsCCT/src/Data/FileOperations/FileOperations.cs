namespace Studio.Tools.CCT.Data.FileOperations
{
    /// <summary>
    /// File operation modes shared by the views.
    /// </summary>
    public class FileOperations
    {
        /// <summary>
        /// Which view of a curve a save writes.
        /// </summary>
        public enum eSaveMode
        {
            eNone,
            eAsUserCurve,
            eAsProductCurve,
            eAsDccFile
        }
    }
}
