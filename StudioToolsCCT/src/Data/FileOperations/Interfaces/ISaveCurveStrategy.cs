namespace Studio.Tools.CCT.Data.FileOperations.Interfaces
{
    /// <summary>
    /// Writes a curve to the file given by its FileDir and FileName; 0 on success.
    /// </summary>
    public interface ISaveCurveStrategy
    {
        int SaveCurve(Curve cv);
    }
}
