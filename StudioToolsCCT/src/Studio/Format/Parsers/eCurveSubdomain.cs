namespace Studio.Format.Parsers
{
    /// <summary>
    /// The four user curve slots of the device's curve domain.
    /// </summary>
    public enum eCurveSubdomain
    {
        eCurve1 = 0,
        eCurve2 = 1,
        eCurve3 = 2,
        eCurve4 = 3
    }
}
