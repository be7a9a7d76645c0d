namespace WeltaRia
{
    /// <summary>The kind of sub-unit a template stands for (the product database's numbering).</summary>
    public enum SubUnitTypes
    {
        NotSpecified
    }
}
