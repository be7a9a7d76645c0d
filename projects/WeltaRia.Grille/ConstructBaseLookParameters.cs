using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>What a PK library builds a base look from.</summary>
    public class ConstructBaseLookParameters
    {

        public List<Ratio> PossibleRatios { get; set; }

        public int BaseLookId { get; set; }

        public int UnitCount { get; set; }

        public string Name { get; set; }

        public LookConfigurations Configuration { get; set; }
    }
}
