namespace WeltaRia
{
    /// <summary>A look of a layout answer: its base looks, ratios and recommendations.</summary>
    public class ALook<TBaseLook, TRecommendation, TAward, TCollection>
    {
    }
}
