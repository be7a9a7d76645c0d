using System;
using System.Collections.Generic;
using System.Threading;
using TormeVex.Quotation;
using WeltaRia.Log;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager (the calls it makes on each of its threads). The
    /// cycle the message manager's threads share, in the way of ZALDETIA.MessageManagement's MessageThread: the thread does
    /// its job, then waits its interval or a ForceRun; Stop ends it after the job at hand, Abort at
    /// once. A job that fails is written to the thread's log in the application folder, and the
    /// thread goes on to its next interval.
    /// </summary>
    public abstract class MessageManagerThread : IDisposable
    {
        protected readonly clsApplicationObject m_oAppObject;
        private readonly int m_iInterval;
        private readonly string m_sAppPath;
        private readonly AutoResetEvent m_oWake = new AutoResetEvent(false);
        private Thread m_oThread;
        private volatile bool m_bStop;

        /// <summary>The quotes the job at hand still has to go through; ClearQuoteList empties it.</summary>
        protected readonly List<Guid> m_lQuotes = new List<Guid>();

        protected MessageManagerThread(int Interval, clsApplicationObject AppObject, string AppPath)
        {
            m_iInterval = Interval;
            m_oAppObject = AppObject;
            m_sAppPath = AppPath;
        }

        /// <summary>The quote the user has open, which the threads leave to the user.</summary>
        public clsQuotation CurrentOpenQuote { get; set; }

        protected System.Globalization.CultureInfo ThreadCulture { get; set; }

        protected bool Stopping { get { return m_bStop; } }

        public void Start()
        {
            if (m_oThread != null)
                Stop();
            m_bStop = false;
            m_oThread = new Thread(Cycle) { IsBackground = true, Name = GetType().Name };
            if (ThreadCulture != null)
                m_oThread.CurrentCulture = ThreadCulture;
            m_oThread.Start();
        }

        public void Stop()
        {
            m_bStop = true;
            m_oWake.Set();
            if (m_oThread != null)
            {
                m_oThread.Join();
                m_oThread = null;
            }
        }

        public void Abort()
        {
            m_bStop = true;
            if (m_oThread != null)
            {
                m_oThread.Abort();
                m_oThread.Join();
                m_oThread = null;
            }
        }

        /// <summary>Runs the job now instead of at the end of the interval.</summary>
        public void ForceRun()
        {
            m_oWake.Set();
        }

        public void ClearQuoteList()
        {
            lock (m_lQuotes)
                m_lQuotes.Clear();
        }

        /// <summary>Makes the job's list the local quotes that Take accepts (all of them when it is null).</summary>
        protected void ListLocalQuotes(ZALDETIA.LocalDataAccess.clsDataAccess LocalDataAccess, Func<Guid, bool> Take)
        {
            lock (m_lQuotes)
            {
                m_lQuotes.Clear();
                foreach (TormeVex.QuoteInfo oQuote in LocalDataAccess.GetQuoteIDs())
                    if (Take == null || Take(oQuote.QuoteID))
                        m_lQuotes.Add(oQuote.QuoteID);
            }
        }

        /// <summary>Takes the next quote of the job's list; false when the list is empty or the thread is stopping.</summary>
        protected bool NextQuote(out Guid QuoteID)
        {
            QuoteID = Guid.Empty;
            lock (m_lQuotes)
            {
                if (m_bStop || m_lQuotes.Count == 0)
                    return false;
                QuoteID = m_lQuotes[0];
                m_lQuotes.RemoveAt(0);
                return true;
            }
        }

        protected bool IsOpenQuote(Guid QuoteID)
        {
            clsQuotation oOpen = CurrentOpenQuote;
            return oOpen != null && oOpen.QuotationID == QuoteID;
        }

        public virtual void Dispose()
        {
            Stop();
        }

        private void Cycle()
        {
            while (!m_bStop)
            {
                try
                {
                    DoWork();
                }
                catch (ThreadAbortException)
                {
                    return;
                }
                catch (Exception e)
                {
                    PostError(LogUtility.GetMessageFromException(e));
                }
                m_oWake.WaitOne(m_iInterval);
            }
        }

        /// <summary>The thread's job, run once each interval.</summary>
        protected abstract void DoWork();

        /// <summary>Writes a failure of the job to the thread's log (its name.log in the application folder).</summary>
        protected void PostError(string Message)
        {
            new LogUtility(m_sAppPath, GetType().Name + ".log", true).PostMessage(Message);
        }
    }
}
