using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The standard sizes a look recommends.</summary>
    public interface IStandardSizeRecommendationCollection
    {
    }
}
