namespace WeltaRia
{
    /// <summary>Which configurator a window and door configurator is (172's WindowAndDoorConfiguratorType).</summary>
    public enum WindowAndDoorConfiguratorTypes
    {
        Standard,
        Sunroom
    }

    /// <summary>What the node last chosen in the configurator's product tree held.</summary>
    public enum TreeNodeDataTypes
    {
        Unit,
        Room
    }

    /// <summary>The dimensions a unit test picks for a new line made from a window set (NewLineItemMasterFromWSID).</summary>
    public class SelectUnitTestDimensionsParameters
    {
    }

    /// <summary>A new line made from name/value pairs (NewLineItemMasterFromNameValuePairs).</summary>
    public partial class ConfiguratorLineItemMasterFromNameValuesParams
    {
    }
}
