namespace WeltaRia
{
    /// <summary>Whether, and how, a configurator session runs as an assessment.</summary>
    public enum AssessmentModes
    {
        None,
        False,
        NotApplicable,
        Off,
        On,
        Purchase,
        Regular,
        NewLineAllProducts,
        EditExistingLine,
        CopyLine,
    }
}
