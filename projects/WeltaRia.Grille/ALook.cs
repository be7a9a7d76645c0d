using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A look of a layout answer: its base looks, ratios and recommendations.</summary>
    public class ALook<TBaseLook, TRecommendation, TAward, TCollection>
    {
    }
}
