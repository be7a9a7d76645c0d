namespace TormeVex.Recommendation.PreProcessors
{
    /// <summary>Base of the recommendation pre-processors of recommendable changes.</summary>
    public class RecommendableChangesRecommendationPreProcessor
    {
    }
}
