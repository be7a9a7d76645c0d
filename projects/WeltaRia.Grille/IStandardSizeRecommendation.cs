using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A standard size a look recommends.</summary>
    public interface IStandardSizeRecommendation
    {
    }
}
