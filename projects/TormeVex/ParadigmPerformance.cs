using System.Diagnostics;

namespace TormeVex
{
    /// <summary>A named timer the program and the PK libraries start and stop around a piece of work.</summary>
    public partial class ParadigmPerformance
    {
        private readonly Stopwatch m_Watch = new Stopwatch();

        public string Name { get; set; }
        public string Description { get; set; }

        /// <summary>The time counted so far, in milliseconds.</summary>
        public long ElapsedMilliseconds { get { return m_Watch.ElapsedMilliseconds; } }

        public bool IsRunning { get { return m_Watch.IsRunning; } }

        public void Start()
        {
            m_Watch.Start();
        }

        public void Stop()
        {
            m_Watch.Stop();
        }
    }
}
