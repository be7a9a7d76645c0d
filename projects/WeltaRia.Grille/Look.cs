namespace WeltaRia
{
    /// <summary>The look a layout answer builds when the PK library constructs none.</summary>
    public class Look : ALook<ABaseLook, IStandardSizeRecommendation, IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection>
    {
        public Look(ConstructLookParameters parameters)
        {
            Parameters = parameters;
        }

        public ConstructLookParameters Parameters { get; }
    }
}
