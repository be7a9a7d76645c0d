namespace WeltaRiaEditor
{
    /// <summary>A bill-of-materials record a simple rule targets (its ID is kept beside it on the rule).</summary>
    public class BOMAssembly
    {
    }
}
