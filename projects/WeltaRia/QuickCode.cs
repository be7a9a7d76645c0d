namespace WeltaRia
{
    /// <summary>A quick code: a saved set of answers offered in the product tree.</summary>
    public class QuickCode
    {
    }
}
