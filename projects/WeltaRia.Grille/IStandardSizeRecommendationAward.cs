using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>An award a standard size recommendation can carry.</summary>
    public interface IStandardSizeRecommendationAward
    {
    }
}
