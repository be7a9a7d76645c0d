// Stand-in for the TraceTool library (TraceTool.dll), which no package serves: only the members
// the built code calls. Messages go to System.Diagnostics.Trace instead of the trace viewer.
namespace TraceTool
{
    /// <summary>The trace entry points.</summary>
    public static class TTrace
    {
        private static readonly TraceNode m_oDebug = new TraceNode("Debug");

        /// <summary>The warning trace.</summary>
        public static TraceNode Warning { get; } = new TraceNode("Warning");

        /// <summary>The error trace.</summary>
        public static TraceNode Error { get; } = new TraceNode("Error");

        /// <summary>The debug trace.</summary>
        public static TraceNode Debug
        {
            get { return m_oDebug; }
        }
    }
}
