using System.Diagnostics;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. Each interval (or on ForceRun) sends the
    /// performance records that the client's AddPerformanceData wrote to the trace listeners on to
    /// their destination (Trace.Flush).
    /// </summary>
    public class PerformanceDataThread : MessageManagerThread
    {
        public PerformanceDataThread(int Interval, string AppPath, clsApplicationObject AppObject)
            : base(Interval, AppObject, AppPath)
        {
        }

        protected override void DoWork()
        {
            Trace.Flush();
        }
    }
}
