namespace WeltaRia
{
    /// <summary>Which configurator a window and door configurator is (WeltaRia.Client's WindowAndDoorConfiguratorType; the harness names Standard Single and Sunroom SunRoom).</summary>
    public enum WindowAndDoorConfiguratorTypes
    {
        Standard,
        Sunroom,
        Single = Standard,
        SunRoom = Sunroom,
    }

    /// <summary>A new line made from name/value pairs (NewLineItemMasterFromNameValuePairs).</summary>
    public partial class ConfiguratorLineItemMasterFromNameValuesParams
    {
    }
}
