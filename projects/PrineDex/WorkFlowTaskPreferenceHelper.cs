/*
 * Saves and loads a WorkFlowTaskPreference as a small XML file. SaveData writes a WorkflowField
 * root with GroupTaskBy, SortOrder and Columns elements, and LoadData reads the same element names
 * back into a new object. Both share one lock, so a save and a load in this process never
 * interleave, and both swallow every exception. The file sits beside the application in a normal
 * session and one folder above the user's application data path in a terminal session.
 */
using System;
using System.Xml;
using System.Windows.Forms;
using System.IO;
using TormeVex.TerminalServer;
using TormeVex;

namespace PrineDex
{
    public static class WorkFlowTaskPreferenceHelper
    {
        public const string WORKFLOW_TASK_PREFERENCE_FILE = "WorkflowTaskPreference.xml";
        /// <summary>
        /// This static lock is shared by SaveData and LoadData within this process only; it does
        /// not coordinate with other processes using the file.
        /// </summary>
        static object m_oLockObject = new Object();

        public static void SaveData(WorkFlowTaskPreference workFlowTaskPreference)
        {
            lock (m_oLockObject)
            {
                string WorkflowTaskPreferencePath = GetWorkflowTaskPreferencePath(WORKFLOW_TASK_PREFERENCE_FILE);
                if (!string.IsNullOrEmpty(WorkflowTaskPreferencePath))
                {
                    try
                    {
                        XmlWriterSettings settings = new XmlWriterSettings();
                        settings.Indent = true;

                        // XmlWriter.Create replaces any existing file at the path. A null property
                        // is written as an empty element, so it loads back as an empty string
                        // rather than null.
                        using (XmlWriter xmlWriter = XmlWriter.Create(WorkflowTaskPreferencePath, settings))
                        {
                            xmlWriter.WriteStartDocument();
                            xmlWriter.WriteStartElement("WorkflowField");
                            xmlWriter.WriteElementString("GroupTaskBy", workFlowTaskPreference.GroupTaskBy);
                            xmlWriter.WriteElementString("SortOrder", workFlowTaskPreference.SortOrder);
                            xmlWriter.WriteElementString("Columns", workFlowTaskPreference.Columns);
                            xmlWriter.WriteEndElement();
                            xmlWriter.WriteEndDocument();
                        }
                    }
                    catch
                    {
                        // Don't do anything here because we don't care
                    }
                }
            }
        }

        public static WorkFlowTaskPreference LoadData()
        {
            lock (m_oLockObject)
            {
                // The result starts with all three properties null. It is returned as is when the
                // path is empty or the file is missing or unreadable, and any element not found
                // stays null.
                WorkFlowTaskPreference workFlowTaskPreference = new WorkFlowTaskPreference();

                string WorkflowTaskPreferencePath = GetWorkflowTaskPreferencePath(WORKFLOW_TASK_PREFERENCE_FILE);
                try
                {
                    if (!string.IsNullOrEmpty(WorkflowTaskPreferencePath))
                    {
                        if (File.Exists(WorkflowTaskPreferencePath))
                        {
                            XmlDocument xmlDoc = new XmlDocument();
                            xmlDoc.Load(WorkflowTaskPreferencePath);

                            XmlElement xmlRoot = xmlDoc.DocumentElement;
                            // Elements are looked up as direct children of the root, whatever the
                            // root element's name.
                            XmlNode xmlNode = xmlRoot.SelectSingleNode("GroupTaskBy");
                            if (xmlNode != null)
                                workFlowTaskPreference.GroupTaskBy = xmlNode.InnerText;

                            xmlNode = xmlRoot.SelectSingleNode("SortOrder");
                            if (xmlNode != null)
                                workFlowTaskPreference.SortOrder = xmlNode.InnerText;

                            xmlNode = xmlRoot.SelectSingleNode("Columns");
                            if (xmlNode != null)
                                workFlowTaskPreference.Columns = xmlNode.InnerText;
                        }
                    }
                }
                catch
                {
                    // Don't do anything here because we don't care
                }

                return workFlowTaskPreference;
            }
        }

        private static string GetWorkflowTaskPreferencePath(string workflowTaskPreferenceFile)
        {
            string WorkflowTaskPreferencePath = string.Empty;
            if (!string.IsNullOrEmpty(workflowTaskPreferenceFile))
            {
                // Outside a terminal session the file sits next to the executable. In a session it
                // goes one folder above Application.UserAppDataPath, so each user has their own
                // file. The path is empty only when the file name is empty.
                if (!TerminalServer.IsTerminalSession())
                {
                    WorkflowTaskPreferencePath = Path.Combine(Application.StartupPath, workflowTaskPreferenceFile);
                }
                else
                {
                    WorkflowTaskPreferencePath = Path.Combine(Application.UserAppDataPath + @"\..", workflowTaskPreferenceFile);
                }
            }

            return WorkflowTaskPreferencePath;
        }
    }
}
