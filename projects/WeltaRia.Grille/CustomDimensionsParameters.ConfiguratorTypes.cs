using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>What the PK library fills with a window set's custom dimensions for PK testing.</summary>
    public class CustomDimensionsParameters
    {
        public DimensionList Dimensions { get; set; }
        public AWindowset Windowset { get; set; }
    }

    /// <summary>What the PK library fills with the dimension answers PK testing needs before the custom dimensions are applied.</summary>
    public class CustomDimensionRequiredAnswersParameters
    {
        public Dictionary<Dimension, Answer> RequiredWindowDimensionAnswers { get; set; }
        public Dictionary<Dimension, Answer> RequiredWindowsetDimensionAnswers { get; set; }
        public Dictionary<string, string> CustomDimensionsAndAnswers { get; set; }
        public AWindowset Windowset { get; set; }
    }

    /// <summary>The groups and mulls a series change syncs, handed to the PK library before and after it syncs a mull.</summary>
    public class SeriesChangeSyncMullDataParameters
    {
        public SeriesChangeSyncMullDataParameters(AWindowGroup existingWindowGroup, AWindowGroup newWindowGroup, Mull existingMull, Mull newMull, bool fromSeriesChange)
        {
            ExistingWindowGroup = existingWindowGroup;
            NewWindowGroup = newWindowGroup;
            ExistingMull = existingMull;
            NewMull = newMull;
            FromSeriesChange = fromSeriesChange;
        }

        public AWindowGroup ExistingWindowGroup { get; private set; }
        public AWindowGroup NewWindowGroup { get; private set; }
        public Mull ExistingMull { get; private set; }
        public Mull NewMull { get; private set; }
        public bool FromSeriesChange { get; private set; }
    }
}
