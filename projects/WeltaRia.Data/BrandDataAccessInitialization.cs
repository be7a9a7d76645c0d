namespace WeltaRia.Data
{
    /// <summary>What a brand's data access is opened with.</summary>
    public class BrandDataAccessInitialization
    {
    }
}
