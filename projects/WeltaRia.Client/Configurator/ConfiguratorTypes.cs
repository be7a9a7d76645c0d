namespace WeltaRia
{
    /// <summary>Which configurator a window and door configurator is (172's WindowAndDoorConfiguratorType).</summary>
    public enum WindowAndDoorConfiguratorTypes
    {
        Standard,
        Sunroom,
        Single,
        SunRoom,
    }

    /// <summary>A new line made from name/value pairs (NewLineItemMasterFromNameValuePairs).</summary>
    public partial class ConfiguratorLineItemMasterFromNameValuesParams
    {
    }
}
