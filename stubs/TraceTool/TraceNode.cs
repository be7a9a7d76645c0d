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

        /// <summary>Sends the message and indents the traces that follow.</summary>
        public void Indent(string leftMsg)
        {
            System.Diagnostics.Trace.WriteLine(leftMsg, m_sCategory);
            System.Diagnostics.Trace.Indent();
        }

        /// <summary>Ends an indent and sends the message.</summary>
        public void UnIndent(string leftMsg)
        {
            System.Diagnostics.Trace.Unindent();
            System.Diagnostics.Trace.WriteLine(leftMsg, m_sCategory);
        }

        /// <summary>Sends the method that called, level frames up.</summary>
        public void SendCaller(string leftMsg, int level)
        {
            Send(leftMsg, new System.Diagnostics.StackFrame(level).GetMethod()?.ToString());
        }

        /// <summary>Sends the call stack from level frames up.</summary>
        public void SendStack(string leftMsg, int level)
        {
            Send(leftMsg, new System.Diagnostics.StackTrace(level).ToString());
        }

        /// <summary>Sends an object as its text.</summary>
        public void SendObject(string leftMsg, object data)
        {
            Send(leftMsg, data == null ? "null" : data.ToString());
        }
    }
}
