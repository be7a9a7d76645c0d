namespace TormeVex
{
    /// <summary>The quotes that have screens to release.</summary>
    public class QuoteWithReleasableScreensList : ZALDETIAArrayList
    {
    }
}
