using System;
using System.Diagnostics;

namespace ZALDETIA.View
{
    /// <summary>Times a block (using ... { }): on Dispose it writes the method, message and elapsed
    /// milliseconds to the trace.</summary>
    public class ViewPerformanceTimer : IDisposable
    {
        private readonly Stopwatch m_oWatch = Stopwatch.StartNew();

        public ViewPerformanceTimer(string MethodName, string Message)
        {
            this.MethodName = MethodName;
            this.Message = Message;
        }

        /// <summary>As the first, for a block that fills the view handed in (the shipping module's packing slip hands it before it is made).</summary>
        public ViewPerformanceTimer(string MethodName, string Message, IView View)
            : this(MethodName, Message)
        {
        }

        /// <summary>As above, for a block that works on the view (null before the capacity screen's first search: no items); the message counts its items, and names the details when there are any.</summary>
        public ViewPerformanceTimer(string MethodName, string Message, IView View, object Details)
            : this(MethodName, Message + " (" + (View == null ? 0 : View.ViewItems.Count) + " items" + (Details == null ? string.Empty : ", " + Details) + ")")
        {
        }

        public string MethodName { get; private set; }

        public string Message { get; private set; }

        public long ElapsedMilliseconds
        {
            get { return m_oWatch.ElapsedMilliseconds; }
        }

        public void Dispose()
        {
            m_oWatch.Stop();
            Trace.WriteLine(MethodName + ": " + Message + " (" + m_oWatch.ElapsedMilliseconds + " ms)");
        }
    }
}
