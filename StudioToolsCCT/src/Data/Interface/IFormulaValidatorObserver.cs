namespace Studio.Tools.CCT.Data.Interface
{
    /// <summary>
    /// Kind of schema a formula file is validated against.
    /// </summary>
    public enum XMLSchemaType
    {
        eDTD,
        eSchema,
        eXDR
    }

    /// <summary>
    /// Validates a formula XML file and is notified of the outcome.
    /// </summary>
    public interface IFormulaValidatorObserver
    {
        void ValidateXml(string xmlFile, XMLSchemaType eSchema);
        void Notify();
    }
}
