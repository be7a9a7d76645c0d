namespace ZALDETIA.ApplicationPrefs
{
    /// <summary>
    /// The user's application preferences. The namespace is declared by no part; only the members
    /// its callers use are here.
    /// </summary>
    public partial class ApplicationPrefs
    {
        /// <summary>Folder the order integration writes its export file to; empty for the default.</summary>
        public string OrderIntegrationExportPath { get; set; }

        private const string FILENAME = "ApplicationPrefs.xml";

        /// <summary>
        /// The folder the preferences file (and ZALDETIA.CallOldParadigm's PKCacheMRU.dat) is kept in, with its trailing separator: the
        /// program's folder, where the local database is, unless a terminal-server login sets the user's profile folder (ZALDETIA.ApplicationObject).
        /// </summary>
        public static string PreferencesDirectory { get; set; } = System.AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>Each report's last chosen options XML, by report ID; null until one is saved.</summary>
        public ReportSettingsList SelectedReportSettings { get; set; }

        /// <summary>Reads the preferences file, if there is one; values it lacks keep theirs.</summary>
        public void Load()
        {
            string path = PreferencesDirectory + FILENAME;
            if (!System.IO.File.Exists(path))
                return;
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.XmlResolver = null;
            doc.Load(path);
            System.Xml.XmlNode exportPath = doc.DocumentElement.SelectSingleNode("OrderIntegrationExportPath");
            if (exportPath != null)
                OrderIntegrationExportPath = exportPath.InnerText;
            System.Xml.XmlNode reports = doc.DocumentElement.SelectSingleNode("SelectedReportSettings");
            if (reports != null)
            {
                SelectedReportSettings = new ReportSettingsList();
                foreach (System.Xml.XmlNode report in reports.SelectNodes("Report"))
                    SelectedReportSettings.SetReportSettings(new System.Guid(report.Attributes["ID"].Value), report.InnerText);
            }
        }

        /// <summary>Writes the preferences file, to be read by Load at the next start.</summary>
        public void Save()
        {
            using (System.Xml.XmlWriter writer = System.Xml.XmlWriter.Create(PreferencesDirectory + FILENAME))
            {
                writer.WriteStartElement("ApplicationPrefs");
                if (OrderIntegrationExportPath != null)
                    writer.WriteElementString("OrderIntegrationExportPath", OrderIntegrationExportPath);
                if (SelectedReportSettings != null)
                {
                    writer.WriteStartElement("SelectedReportSettings");
                    foreach (var report in SelectedReportSettings)
                    {
                        writer.WriteStartElement("Report");
                        writer.WriteAttributeString("ID", report.Key.ToString());
                        writer.WriteString(report.Value);
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
        }
    }
}
