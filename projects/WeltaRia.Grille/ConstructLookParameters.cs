/*
 * Carries what a PK library builds a look from: the ratios it may use, the look's ID and
 * configuration, optional minimum and maximum widths and heights, and the base looks it combines.
 */
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>What a PK library builds a look from.</summary>
    public class ConstructLookParameters
    {

        public List<Ratio> PossibleRatios { get; set; }

        public int LookId { get; set; }

        public LookConfigurations Configuration { get; set; }

        public float? MinWidth { get; set; }

        public float? MaxWidth { get; set; }

        public float? MinHeight { get; set; }

        public float? MaxHeight { get; set; }

        public List<ABaseLook> BaseLooks { get; set; }
    }
}
