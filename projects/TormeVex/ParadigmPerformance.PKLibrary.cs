using System;

namespace TormeVex
{
    public partial class ParadigmPerformance
    {
        /// <summary>When the counter was made (the pricing's performance report writes it beside the time).</summary>
        public DateTime Created { get; } = DateTime.Now;

        /// <summary>The time counted so far, in seconds.</summary>
        public double Time { get { return m_Watch.Elapsed.TotalSeconds; } }
    }
}
