using TormeVex.Recommendation;

namespace TormeVex.Recommendation
{
    /// <summary>
    /// This class is obsolete, but retained for backwards compatibility in old PKs.
    /// </summary>
    [System.Obsolete("This class is obsolete, but retained for backwards compatibility in old PKs.", true)]
    public class clsEnableChangesMultiSelectProvider : RecommendableChangesMultiSelectProvider
    {

    }
}
namespace TormeVex.Recommendation.PreProcessors
{
    /// <summary>
    /// This class is obsolete, but retained for backwards compatibility in old PKs.
    /// </summary>
    [System.Obsolete("This class is obsolete, but retained for backwards compatibility in old PKs.", true)]
    public class clsEnableChangesRecommendationPreProcessor : RecommendableChangesRecommendationPreProcessor
    {

    }
}
