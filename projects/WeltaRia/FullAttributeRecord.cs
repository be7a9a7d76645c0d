namespace WeltaRia
{
    /// <summary>One attribute record of a product group: its three keys, value and dates.</summary>
    public class FullAttributeRecord
    {
    }
}
