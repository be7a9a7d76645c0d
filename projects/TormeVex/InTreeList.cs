using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex.ProductGroups;

namespace TormeVex
{
    /// <summary>The product categories of a catalog level, as tree objects.</summary>
    public class InTreeList : System.Collections.Generic.List<object>
    {
    }
}
