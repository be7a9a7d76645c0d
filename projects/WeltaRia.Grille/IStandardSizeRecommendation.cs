namespace WeltaRia
{
    /// <summary>A standard size a look recommends.</summary>
    public interface IStandardSizeRecommendation
    {
    }
}
