namespace Studio.Tools.CCT.View.Abstract
{
  /// <summary>
  /// What a DataChanged notification asks the window to do.
  /// </summary>
  public enum eDataModificationMode
  {
    eUpdateHeader
  }
}
