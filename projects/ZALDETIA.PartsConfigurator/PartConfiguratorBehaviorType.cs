namespace ZALDETIA.PartsConfigurator
{
    /// <summary>The kind of configurator the parts configurator acts as (the ConfiguratorType setting).</summary>
    public enum PartConfiguratorBehaviorType
    {
        Parts,
        StockUnit,
        BASIC,
        Catalog,
    }
}
