namespace WeltaRia
{
    /// <summary>The standard sizes a look recommends.</summary>
    public interface IStandardSizeRecommendationCollection
    {
    }
}
