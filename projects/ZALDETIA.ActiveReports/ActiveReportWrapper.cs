using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Xml;
using System.Xml.XPath;
using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.DataSources;
using TormeVex;

namespace ZALDETIA.ActiveReports
{
    /// <summary>
    /// A report of the engine: its layout (the report's XML definition) bound to the XML data file at
    /// Path, whose records RecordSetPattern selects.
    /// </summary>
    public class ActiveReportWrapper : IDisposable
    {
        private readonly DataDynamics.ActiveReports.ActiveReport m_oReport = new DataDynamics.ActiveReports.ActiveReport();
        private readonly string m_sPath;
        private readonly bool m_bInBackground;

        public ActiveReportWrapper(ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, string XMLDefinition, string RecordSetPattern, string Path)
        {
            this.LayoutType = LayoutType;
            this.ScriptReferences = ScriptReferences;
            m_sPath = Path;
            using (XmlReader reader = XmlReader.Create(new StringReader(XMLDefinition)))
            {
                m_oReport.LoadLayout(reader);
            }
            m_oReport.DataSource = new XMLDataSource { FileURL = Path, RecordsetPattern = RecordSetPattern };
        }

        /// <summary>As above; with DefinitionIsFile the definition names the layout's file.</summary>
        public ActiveReportWrapper(ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, string XMLDefinition, bool DefinitionIsFile, string RecordSetPattern, string Path)
            : this(LayoutType, ScriptReferences, DefinitionIsFile ? File.ReadAllText(XMLDefinition) : XMLDefinition, RecordSetPattern, Path)
        {
        }

        /// <summary>As above, for a report made and run off the screen (the scheduler's print thread): its run's failures are thrown.</summary>
        public ActiveReportWrapper(ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, string XMLDefinition, bool DefinitionIsFile, string RecordSetPattern, string Path, bool InBackground)
            : this(LayoutType, ScriptReferences, XMLDefinition, DefinitionIsFile, RecordSetPattern, Path)
        {
            m_bInBackground = InBackground;
        }

        /// <summary>A report with no layout yet; LoadLayoutFromXML gives it one.</summary>
        public ActiveReportWrapper(ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences)
        {
            this.LayoutType = LayoutType;
            this.ScriptReferences = ScriptReferences;
            PageSettings = new ActiveReportPageSettings(LayoutType);
        }

        /// <summary>Loads the layout; its root's PaperWidth and PaperHeight attributes (inches) size the page.</summary>
        public void LoadLayoutFromXML(string XMLDefinition)
        {
            XmlDocument layout = new XmlDocument { XmlResolver = null };
            layout.LoadXml(XMLDefinition);
            using (XmlReader reader = new XmlNodeReader(layout))
                m_oReport.LoadLayout(reader);
            float size;
            if (float.TryParse(layout.DocumentElement.GetAttribute("PaperWidth"), NumberStyles.Float, CultureInfo.InvariantCulture, out size))
                PageSettings.PaperWidth = size;
            if (float.TryParse(layout.DocumentElement.GetAttribute("PaperHeight"), NumberStyles.Float, CultureInfo.InvariantCulture, out size))
                PageSettings.PaperHeight = size;
        }

        /// <summary>The page size of the report.</summary>
        public ActiveReportPageSettings PageSettings { get; private set; } = new ActiveReportPageSettings(ActiveReportLayoutType.ActiveReportsTwo);

        public ActiveReportLayoutType LayoutType { get; private set; }
        public List<ScriptReference> ScriptReferences { get; private set; }

        /// <summary>Why the last run did not complete (an expression that failed, or the timeout); null when it did.</summary>
        public string ExpressionErrorMessage { get; private set; }

        internal DataDynamics.ActiveReports.ActiveReport Report { get { return m_oReport; } }

        /// <summary>Sets each subreport of the layout to the report of AllActiveReports with its name, with its own subreports.</summary>
        public void LoadSubReports(ActiveReportList AllActiveReports)
        {
            foreach (SubReport oSubReport in m_oReport.SubReports)
            {
                TormeVex.ActiveReport oDefinition = AllActiveReports.Find(r => r.Name == oSubReport.ReportName);
                if (oDefinition != null)
                {
                    ActiveReportWrapper oSub = new ActiveReportWrapper(oDefinition.LayoutType, oDefinition.ScriptReferences, oDefinition.Definition, oDefinition.RecordSetPattern, m_sPath);
                    oSub.LoadSubReports(AllActiveReports);
                    oSubReport.Report = oSub.Report;
                }
            }
        }

        /// <summary>
        /// Sets each subreport of the layout to the report of Reports (IActiveReport) with its name,
        /// on the data file at Path; with Recursive, their own subreports too.
        /// </summary>
        public void LoadSubReports(string Path, bool Recursive, System.Collections.ArrayList Reports)
        {
            foreach (SubReport oSubReport in m_oReport.SubReports)
            {
                foreach (IActiveReport oDefinition in Reports)
                {
                    if (oDefinition.Name != oSubReport.ReportName)
                        continue;
                    ActiveReportWrapper oSub = new ActiveReportWrapper(oDefinition.LayoutType, ScriptReferences, oDefinition.Definition, oDefinition.RecordSetPattern, Path);
                    if (Recursive)
                        oSub.LoadSubReports(Path, true, Reports);
                    oSubReport.Report = oSub.Report;
                    break;
                }
            }
        }

        /// <summary>The names of the layout's subreports, each put into the format ("Name = '{0}'").</summary>
        public List<string> GetSubReportNames(string Format)
        {
            List<string> names = new List<string>();
            foreach (SubReport oSubReport in m_oReport.SubReports)
                names.Add(string.Format(Format, oSubReport.ReportName));
            return names;
        }

        public void RunReport(bool InBackground)
        {
            RunReport(null, InBackground);
        }

        /// <summary>
        /// Runs the report, for at most TimeoutMilliseconds when that is above 0 (the configurations'
        /// ActiveReportsTimeout: the scheduler's is 30000 by default). A run that times out is
        /// cancelled, and one whose expression fails stops; ExpressionErrorMessage then tells why, unless
        /// InBackground (or the report was made to run in the background), where the failure is thrown.
        /// </summary>
        public void RunReport(int? TimeoutMilliseconds, bool InBackground)
        {
            ExpressionErrorMessage = null;
            Exception oFailure = null;
            Thread oRun = new Thread(() =>
            {
                try { m_oReport.Run(); }
                catch (Exception e) { oFailure = e; }
            }) { IsBackground = true };
            oRun.Start();
            if (TimeoutMilliseconds > 0 && !oRun.Join(TimeoutMilliseconds.Value))
            {
                m_oReport.Cancel();
                oRun.Join();
                oFailure = new TimeoutException(string.Format("The report did not finish within {0} ms.", TimeoutMilliseconds));
            }
            oRun.Join();
            if (oFailure is XPathException || oFailure is TimeoutException)
            {
                if (InBackground || m_bInBackground)
                    throw oFailure;
                ExpressionErrorMessage = oFailure.Message;
            }
            else if (oFailure != null)
            {
                throw new ApplicationException(oFailure.Message, oFailure);
            }
        }

        public ActiveReportDocument GetDocument()
        {
            return new ActiveReportDocument(m_oReport.Document, LayoutType);
        }

        public void Dispose()
        {
            m_oReport.Dispose();
        }
    }
}
