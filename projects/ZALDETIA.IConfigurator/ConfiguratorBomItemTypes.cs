namespace WeltaRia
{
    /// <summary>The kinds of BOM item whose names a configurator lists.</summary>
    public enum ConfiguratorBomItemTypes
    {
    }
}
