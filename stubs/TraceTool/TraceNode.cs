// Stand-in for the TraceTool library (TraceTool.dll), which no package serves: only the members
// the built code calls. Messages go to System.Diagnostics.Trace instead of the trace viewer.
namespace TraceTool
{
    /// <summary>One trace: sends a message in two columns, written as one line to the trace listeners.</summary>
    public class TraceNode
    {
        private readonly string m_sCategory;

        public TraceNode(string sCategory)
        {
            m_sCategory = sCategory;
        }

        public void Send(string leftMsg, string rightMsg)
        {
            System.Diagnostics.Trace.WriteLine(leftMsg + "\t" + rightMsg, m_sCategory);
        }
    }
}
