using System;

namespace TormeVex
{
    /// <summary>Counts the time of a block in a performance list: a counter of that name is added and started, and stops when the block ends.</summary>
    public class ParadigmPerformanceDisposable : IDisposable
    {
        private readonly ParadigmPerformance _counter;

        public ParadigmPerformanceDisposable(ParadigmPerformanceList performanceList, string name, string description)
        {
            if (performanceList != null)
            {
                _counter = performanceList.AddCounter(name, description);
                _counter.Start();
            }
        }

        public void Dispose()
        {
            if (_counter != null)
            {
                _counter.Stop();
            }
        }
    }
}
