using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>Which window sets a stacking inclusion allows.</summary>
    public class StackingInclusionFilterList : List<StackingInclusionFilter>
    {
    }
}
