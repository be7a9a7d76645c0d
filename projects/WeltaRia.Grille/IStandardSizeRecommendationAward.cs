namespace WeltaRia
{
    /// <summary>An award a standard size recommendation can carry.</summary>
    public interface IStandardSizeRecommendationAward
    {
    }
}
