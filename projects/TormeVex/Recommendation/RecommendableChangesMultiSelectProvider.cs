namespace TormeVex.Recommendation
{
    /// <summary>Base of the multi-select providers of recommendable changes.</summary>
    public class RecommendableChangesMultiSelectProvider
    {
    }
}
