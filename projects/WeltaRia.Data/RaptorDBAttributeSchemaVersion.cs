namespace WeltaRia.Data
{
    /// <summary>The layout of the attribute tables in a brand's RaptorDB store.</summary>
    public enum RaptorDBAttributeSchemaVersion
    {
        None,
        Original,
        SimpleDate
    }
}
