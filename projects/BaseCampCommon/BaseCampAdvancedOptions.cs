/*
 * Fills the public fields of an instance from an XML file by matching each child element's name to
 * a field through reflection, so a new option needs only a new public field and its default. Until
 * LoadFromConfig runs, and for any field the file omits or fails to parse, the initializers hold.
 * Each element is handled on its own: a failure goes to the error log and the loop moves on. Load
 * is outside the try, so a missing or malformed file throws to the caller.
 */
using System;
using System.Globalization;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>
    /// The options of BaseCampAdvancedOptions.xml (plain XML, one element per option named as the field,
    /// times as HH:mm:ss); an option that the file leaves out keeps its default.
    /// </summary>
    public class BaseCampAdvancedOptions
    {
        public int StartupDelayMinutes = 1;

        public bool DisableAutoloaderProcess = false;
        public bool DisableAutoFindProcess = false;
        public bool DisablePerformanceProcess = false;
        public bool DisableIntegrationProcess = false;
        public bool DisableDatabaseSyncForAllUsers = false;
        public bool RunAutoloaderEvenIfWebServicesDown = false;

        /// <summary>The Autoloader runs only between these times of day (the window may wrap past midnight).</summary>
        public DateTime AutoloaderStartTime = DateTime.MinValue;
        /// <summary>
        /// 23:59:59 on the first day, so the default window covers the whole day.
        /// </summary>
        public DateTime AutoloaderEndTime = DateTime.MinValue.AddDays(1).AddSeconds(-1);
        public int AutoloaderFrequencyHours = 3;

        public bool EnableAutoSearchRunningProcesses = true;
        public bool EnableAutoSearchFileSystem = false;
        public int AutoSearchFrequencyDays = 7;
        public DateTime AutoSearchStartTime = DateTime.MinValue;

        public bool RunningOnTerminalServer = false;
        public bool ForceTerminalServicesShutdown = false;
        public DateTime ForceTerminalServicesShutdownStartTime = DateTime.MinValue;
        public DateTime ForceTerminalServicesShutdownEndTime = DateTime.MinValue;
        public bool EnsureNGENServiceStarted = false;

        public string EmailAddressesToSendError = string.Empty;
        public int EmailQueueMaxSendAttempts = 5;
        public string BackgroundTaskConfiguration = string.Empty;

        public void LoadFromConfig(string FilePath, LogFile ErrorLog)
        {
            XmlDocument oDoc = new XmlDocument();
            oDoc.Load(FilePath);

            foreach (XmlNode oNode in oDoc.DocumentElement.ChildNodes)
            {
                // Skips comments and text, whose node names such as #comment would otherwise be
                // logged as unknown options.
                if (oNode.NodeType != XmlNodeType.Element) continue;
                try
                {
                    System.Reflection.FieldInfo oField = GetType().GetField(oNode.Name);
                    if (oField == null)
                    {
                        ErrorLog.Write("Unknown advanced option: " + oNode.Name);
                    }
                    else if (oField.FieldType == typeof(DateTime))
                    {
                        // Example: 02:30:00 gives 0001-01-01 02:30, so only the time of day is
                        // kept in the DateTime.
                        oField.SetValue(this, DateTime.MinValue.Add(TimeSpan.Parse(oNode.InnerText, CultureInfo.InvariantCulture)));
                    }
                    else if (oField.FieldType == typeof(string))
                    {
                        // Content that begins with a child element keeps its markup as the string;
                        // otherwise only the element's text is kept.
                        oField.SetValue(this, oNode.InnerXml.Trim().StartsWith("<") ? oNode.InnerXml : oNode.InnerText);
                    }
                    else
                    {
                        // Covers int and bool; a bool must read true or false in any case, and
                        // anything else throws and is logged.
                        oField.SetValue(this, Convert.ChangeType(oNode.InnerText, oField.FieldType, CultureInfo.InvariantCulture));
                    }
                }
                catch (Exception ex)
                {
                    ErrorLog.Write("Advanced option " + oNode.Name + ": " + ex.Message);
                }
            }
        }
    }
}
