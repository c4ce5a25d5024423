namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// Characteristic of a curve; its number is stored in formula files.
    /// </summary>
    public enum eCurveCharacteristicType
    {
        eUnknown = 0,
        eReset = 1,
        eOperate = 2
    }

    /// <summary>
    /// Kind of change to the document's curve list.
    /// </summary>
    public enum eChangeMode
    {
        eAdd,
        eRemove,
        eModify,
        eShowPoints,
        eShowView,
        eCurveColorChanged
    }

    /// <summary>
    /// Kind of update to a single curve.
    /// </summary>
    public enum eCurveUpdateMode
    {
        ePointsChanged,
        eTemplateChanged
    }
}
