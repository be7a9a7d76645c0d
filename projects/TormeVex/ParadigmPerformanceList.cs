using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex.ProductGroups;

namespace TormeVex
{
    /// <summary>The performance entries a data access collects while it loads.</summary>
    public class ParadigmPerformanceList : System.Collections.Generic.List<string>
    {
    }
}
