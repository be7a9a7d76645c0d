using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>Which window sets a stacking inclusion allows.</summary>
    public class StackingInclusionFilterList : List<StackingInclusionFilter>
    {
    }
}
