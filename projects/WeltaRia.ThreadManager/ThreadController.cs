using System;
using System.Globalization;
using System.Threading;

namespace WeltaRia.ThreadManager
{
    // Written from ThreadManager's calls (WeltaRia.ThreadManager).

    /// <summary>The job a ThreadController runs once, given the controller (to see Stopping) and its state object.</summary>
    public delegate void ControlledThreadStart(ThreadController controller, object state);

    public delegate void ExceptionHandler(object sender, Exception e);

    public delegate void ThreadProgress(object sender);

    /// <summary>
    /// Runs one job once on a thread of its own, with the priority, apartment, name and culture set
    /// before Start; a job that throws raises Exception, one that ends raises Finished. Abort asks
    /// the job to stop (Stopping) and ends its thread.
    /// </summary>
    public class ThreadController
    {
        private readonly ControlledThreadStart m_oStart;
        private readonly object m_oState;
        private Thread m_oThread;

        public ThreadController(ControlledThreadStart start, object state)
        {
            m_oStart = start;
            m_oState = state;
            ThreadPriority = ThreadPriority.Normal;
            ApartmentState = ApartmentState.MTA;
        }

        public event ExceptionHandler Exception;
        public event ThreadProgress Finished;

        public ThreadPriority ThreadPriority { get; set; }
        public ApartmentState ApartmentState { get; set; }
        public string ThreadName { get; set; }
        public CultureInfo ThreadCulture { get; set; }

        public bool Started { get { return m_oThread != null; } }
        public bool Stopping { get; private set; }

        public void Start()
        {
            m_oThread = new Thread(Run) { IsBackground = true, Name = ThreadName, Priority = ThreadPriority };
            m_oThread.SetApartmentState(ApartmentState);
            if (ThreadCulture != null)
                m_oThread.CurrentCulture = ThreadCulture;
            m_oThread.Start();
        }

        public void Abort()
        {
            Stopping = true;
            if (m_oThread != null && m_oThread.IsAlive)
            {
                m_oThread.Abort();
                m_oThread.Join();
            }
        }

        private void Run()
        {
            try
            {
                m_oStart(this, m_oState);
            }
            catch (ThreadAbortException)
            {
                return;
            }
            catch (Exception e)
            {
                if (Exception != null)
                    Exception(this, e);
                return;
            }
            if (Finished != null)
                Finished(this);
        }
    }
}
