namespace WeltaRia
{
    /// <summary>An award a standard size recommendation can carry: its title, image and kind.</summary>
    public class StandardSizeRecommendationAward : IStandardSizeRecommendationAward
    {
        public StandardSizeRecommendationAward(string title, string imageURL, int awardType)
        {
            Title = title;
            ImageURL = imageURL;
            AwardType = awardType;
        }

        public string Title { get; }
        public string ImageURL { get; }
        public int AwardType { get; }
    }
}
