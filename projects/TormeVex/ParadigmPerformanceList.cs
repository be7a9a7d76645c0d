using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The performance counters a data access collects while it loads.</summary>
    public partial class ParadigmPerformanceList : List<ParadigmPerformance>
    {
        /// <summary>Adds a counter, not yet started, with this name and description.</summary>
        public ParadigmPerformance AddCounter(string Name, string Description)
        {
            ParadigmPerformance counter = new ParadigmPerformance { Name = Name, Description = Description };
            Add(counter);
            return counter;
        }
    }
}
