namespace WeltaRia
{
    /// <summary>The generic common PK object of a brand, made when the PK has none.</summary>
    public class VSACommon : AVSACommon
    {
    }
}
