using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The call sizes of a unit: each call width with its call heights.</summary>
    public class CallWidthToCallHeightList : List<CallWidthToCallHeight>
    {
    }
}
