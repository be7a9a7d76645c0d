namespace WeltaRia
{
    /// <summary>The dimensions a unit test picks for a new line made from a window set (NewLineItemMasterFromWSID).</summary>
    public class SelectUnitTestDimensionsParameters
    {
    }
}
