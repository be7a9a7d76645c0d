using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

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
