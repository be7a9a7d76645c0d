using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The performance entries a data access collects while it loads.</summary>
    public class ParadigmPerformanceList : System.Collections.Generic.List<string>
    {
    }
}
