/*
 * Finds install directories through registry keys under HKLM and reads or writes single values in
 * a config.xml below them. The three static directory properties look up their value once and keep
 * it in static fields shared by all instances, creating the registry key when it is absent.
 * GetChartConfiguration streams through the file and returns the text of the first non-empty
 * element whose name matches the key. SetChartConfiguration loads the whole document and changes
 * only an existing node under configuration/<mode>. Both choose the web or Windows install
 * directory from the webMode flag.
 */
using System;
using System.Xml;
using Microsoft.Win32;

namespace Valdezo.Glib.Design.Configuration {
    public class ConfigurationManager {
        /// <summary>
        /// Null or empty means not yet found, so a failed lookup is retried on the next access.
        /// </summary>
        private static string winInstallDirectory = string.Empty;
        private static string webInstallDirectory = string.Empty;
        private static string webTempDirectory = string.Empty;

        public ConfigurationManager() {
        }

        public static string WinInstallDirectory {
            get {
                if (string.IsNullOrEmpty(winInstallDirectory)) {
                    RegistryKey RegObjLOC = Registry.LocalMachine;// get a handle to HKLM
                    RegistryKey RegObjMC = RegObjLOC.OpenSubKey("SOFTWARE\\Valdezo Technologies\\ValdezoChartWin");
                    // A newly created key has no values, so GetValue below returns null and the
                    // error is logged.
                    if (RegObjMC == null) RegObjMC = RegObjLOC.CreateSubKey("SOFTWARE\\Valdezo Technologies\\ValdezoChartWin");
                    // The cast requires the registry value to be a string.
                    winInstallDirectory = (string)RegObjMC.GetValue("Install_Directory");
                    RegObjMC.Close();
                    if (winInstallDirectory == null)
                        Valdezo.Utils.Debug.MDebug.Log("Registry Entry could not find/generate an Install Directory", Utils.Debug.MDebug.Level.Red);

                }
                return winInstallDirectory;
            }
        }

        public static string WebInstallDirectory {
            get {
                if (string.IsNullOrEmpty(webInstallDirectory)) {
                    RegistryKey RegObjLOC = Registry.LocalMachine;// get a handle to HKLM
                    // The web install and web temp directories share this key, while the Windows
                    // directory uses its own key.
                    RegistryKey RegObjMC = RegObjLOC.OpenSubKey("SOFTWARE\\Valdezo Technologies\\ValdezoChart");
                    if (RegObjMC == null) RegObjMC = RegObjLOC.CreateSubKey("SOFTWARE\\Valdezo Technologies\\ValdezoChart");
                    webInstallDirectory = (string)RegObjMC.GetValue("Install_Directory");
                    RegObjMC.Close();
                    if (webInstallDirectory == null)
                        Valdezo.Utils.Debug.MDebug.Log("Registry Entry could not find/generate an Install Directory", Utils.Debug.MDebug.Level.Red);

                }
                return webInstallDirectory;
            }
        }
        public static string WebTempDirectory {
            get {
                if (string.IsNullOrEmpty(webTempDirectory)) {
                    RegistryKey RegObjLOC = Registry.LocalMachine;// get a handle to HKLM
                    RegistryKey RegObjMC = RegObjLOC.OpenSubKey("SOFTWARE\\Valdezo Technologies\\ValdezoChart");
                    if (RegObjMC == null) RegObjMC = RegObjLOC.CreateSubKey("SOFTWARE\\Valdezo Technologies\\ValdezoChart");
                    webTempDirectory = (string)RegObjMC.GetValue("WebTemp_Directory");
                    RegObjMC.Close();
                    if (webTempDirectory == null)
                        Valdezo.Utils.Debug.MDebug.Log("Registry Entry could not find/generate a Web Temp Directory", Utils.Debug.MDebug.Level.Red);

                }
                return webTempDirectory;
            }
        }

        /// <summary>
        /// Method to read the key of the configuration.xml file
        /// </summary>
        public string GetChartConfiguration(bool webMode, string key) {
            string file = string.Empty;

            // For example, a directory of C:\App gives the path C:\App\config\config.xml.
            if (webMode) file = WebInstallDirectory + "\\config\\config.xml";
            else file = WinInstallDirectory + "\\config\\config.xml";

            System.IO.FileInfo info = new System.IO.FileInfo(file);
            // A missing file yields an empty string instead of an exception.
            if (!info.Exists) return string.Empty;

            XmlTextReader xmlTextReader = null;
            string value = string.Empty;

            try {
                xmlTextReader = new XmlTextReader(file);
                // With no resolver, external entities and DTDs referenced by the file are not
                // fetched.
                xmlTextReader.XmlResolver = null;
                xmlTextReader.MoveToContent();
                while (xmlTextReader.Read()) {
                    // The first element with this name anywhere in the file wins, whatever section
                    // it sits in; self-closing elements such as <key/> are skipped.
                    if (!xmlTextReader.IsEmptyElement && xmlTextReader.Name.Equals(key)) {
                        value = xmlTextReader.ReadString();
                        break;
                    }
                }
            } finally {
                // The reader is closed even when parsing throws; the exception still reaches the
                // caller.
                if (xmlTextReader != null) xmlTextReader.Close();
            }

            return value;
        }

        /// <summary>
        /// Writes value.ToString() into configuration/&lt;mode in lower case&gt;/&lt;key&gt;. For
        /// example, DesignTime and "filter-nexttime-show" select
        /// configuration/designtime/filter-nexttime-show. When that node does not exist, the file
        /// is left untouched.
        /// </summary>
        public void SetChartConfiguration(bool webMode, ConfigutionMode mode, string key, object value) {
            string file = string.Empty;
            if (webMode) file = WebInstallDirectory + "\\config\\config.xml";
            else file = WinInstallDirectory + "\\config\\config.xml";
            XmlDocument doc = null;
            try {
                doc = new XmlDocument();
                doc.XmlResolver = null;
                doc.Load(file);
                XmlNode node = doc.SelectSingleNode("configuration/" + mode.ToString().ToLower() + "/" + key);
                if (node != null) {

                    // InnerXml parses the text as markup, so the value must be well-formed XML
                    // content; a boolean true is written as "True".
                    node.InnerXml = value.ToString();
                    doc.Save(file);
                }
            } finally {
                if (doc != null) doc = null;
            }
        }    
    }
}
