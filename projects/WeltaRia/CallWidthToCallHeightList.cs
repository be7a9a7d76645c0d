using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The call sizes of a unit: each call width with its call heights.</summary>
    public class CallWidthToCallHeightList : List<CallWidthToCallHeight>
    {
    }
}
