namespace ZALDETIA.EDMLCore.Elements.Value.FormulaVariable
{
    /// <summary>
    /// All standard Formula Variable Types.
    /// </summary>
    public enum FormulaVariableTypes
    {
        /// <summary>
        /// NotSpecified is the default. Only one concrete formula variable type exists.
        /// </summary>
        NotSpecified, 
        [EnumDescription("Standard Formula Variable")]StandardFormulaVariable
    };

}
