using System;
using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The standard sizes of a window set or window.</summary>
    public class StandardList : ZALDETIAArrayList3
    {
    }
}
