/*
 * Loads task classes from plug-in assemblies named in an XML fragment and runs each one on its own
 * thread-pool timer. Start creates one timer per Task element and keeps it in m_oTimers. Stop and
 * Dispose dispose every timer and empty the list. A Task whose element or assembly fails to load
 * is logged and skipped, so the others still start.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using BaseCampCommon;

namespace BaseCampService.BackgroundTask
{
    /// <summary>
    /// Runs the background task plug-ins that the advanced option BackgroundTaskConfiguration names:
    /// &lt;Task Assembly="file.dll" Type="Namespace.Class" IntervalMinutes="n" /&gt; elements; each class
    /// implements IBaseCampBackgroundTask and runs on its own timer until Stop.
    /// </summary>
    public class BaseCampBackgroundTaskManager : IDisposable
    {
        private LogFile m_oDebugLog;
        private LogFile m_oErrorLog;
        private string m_sConfiguration;
        private List<System.Threading.Timer> m_oTimers = new List<System.Threading.Timer>();

        public BaseCampBackgroundTaskManager(LogFile DebugLog, LogFile ErrorLog, string Configuration)
        {
            m_oDebugLog = DebugLog;
            m_oErrorLog = ErrorLog;
            m_sConfiguration = Configuration;
        }

        public void Start()
        {
            XmlDocument oDoc = new XmlDocument();
            // The configuration is a run of sibling elements, so it is wrapped in one root before
            // parsing. Malformed XML throws from Start itself, outside the per-task catch.
            oDoc.LoadXml("<Tasks>" + m_sConfiguration + "</Tasks>");
            foreach (XmlElement oNode in oDoc.DocumentElement.SelectNodes("//Task"))
            {
                try
                {
                    // Assembly file names are resolved against the program's own folder.
                    string sAssembly = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, oNode.GetAttribute("Assembly"));
                    // A type that does not implement the interface makes this cast throw
                    // InvalidCastException, which the catch below logs.
                    IBaseCampBackgroundTask oTask = (IBaseCampBackgroundTask)System.Reflection.Assembly.LoadFrom(sAssembly)
                        .CreateInstance(oNode.GetAttribute("Type"), false);
                    // Minutes are turned into milliseconds, so 5 gives 300000. A due time of 0
                    // runs the task at once.
                    int iIntervalMS = Convert.ToInt32(oNode.GetAttribute("IntervalMinutes")) * 60000;
                    m_oTimers.Add(new System.Threading.Timer(RunTask, oTask, 0, iIntervalMS));
                    m_oDebugLog.Write("Background task started: " + oNode.GetAttribute("Type"));
                }
                catch (Exception ex)
                {
                    m_oErrorLog.Write(ex);
                }
            }
        }

        public void Stop()
        {
            foreach (System.Threading.Timer oTimer in m_oTimers)
                oTimer.Dispose();
            m_oTimers.Clear();
        }

        public void Dispose()
        {
            Stop();
        }

        private void RunTask(object Task)
        {
            IBaseCampBackgroundTask oTask = (IBaseCampBackgroundTask)Task;
            // The lock stops one task from running twice at the same time when a run outlasts its
            // interval, so a later tick waits for it.
            lock (oTask)
            {
                try
                {
                    oTask.Run();
                }
                catch (Exception ex)
                {
                    m_oErrorLog.Write(ex);
                }
            }
        }
    }
}
