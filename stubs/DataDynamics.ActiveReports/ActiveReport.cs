// Stand-in for the report engine's report (no package serves it; the engine is a renderer, so this is
// a plain stand-in): a layout of sections read from XML, run over the XML data source into pages of text lines.
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Xml;

namespace DataDynamics.ActiveReports
{
    /// <summary>
    /// The layout is an element holding Section elements in print order; a Section of Type "Detail"
    /// prints once for each record the data source's RecordsetPattern selects, the others once. Each
    /// section gives one line: its Label (Text) and TextBox children joined by two spaces, a TextBox
    /// giving its DataField, an XPath read from the record (from the data document outside Detail),
    /// else its Text. A SubReport child (ReportName) prints the lines of the report set in its Report
    /// instead, over the same data file.
    /// </summary>
    public class ActiveReport : System.IDisposable
    {
        /// <summary>The lines a page holds.</summary>
        private const int LinesPerPage = 60;

        private XmlElement m_oLayout;
        private volatile bool m_bCancelled;

        public ActiveReport()
        {
            Document = new Document.Document();
            SubReports = new List<SubReport>();
        }

        public DataSources.XMLDataSource DataSource { get; set; }
        public Document.Document Document { get; private set; }
        public List<SubReport> SubReports { get; private set; }

        public void LoadLayout(XmlReader reader)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(reader);
            m_oLayout = doc.DocumentElement;
            SubReports.Clear();
            foreach (XmlElement e in m_oLayout.SelectNodes("Section/SubReport"))
                SubReports.Add(new SubReport { Name = e.GetAttribute("Name"), ReportName = e.GetAttribute("ReportName") });
        }

        /// <summary>Stops a run under way; Run then throws ThreadInterruptedException.</summary>
        public void Cancel()
        {
            m_bCancelled = true;
        }

        /// <summary>Runs the report into Document; an XPath that does not parse throws XPathException.</summary>
        public void Run()
        {
            m_bCancelled = false;
            Document.Pages.Clear();
            List<string> lines = Lines();
            for (int i = 0; i < lines.Count || i == 0; i += LinesPerPage)
                Document.Pages.Add(new Document.Page(lines.Skip(i).Take(LinesPerPage)));
        }

        private List<string> Lines()
        {
            List<string> lines = new List<string>();
            XmlNodeList records = DataSource == null ? null : DataSource.Records();
            XmlNode document = records == null || records.Count == 0 ? null : records[0].OwnerDocument ?? records[0];
            foreach (XmlElement section in m_oLayout.SelectNodes("Section"))
            {
                if (section.GetAttribute("Type") != "Detail")
                    lines.AddRange(SectionLines(section, document));
                else if (records != null)
                    foreach (XmlNode record in records)
                        lines.AddRange(SectionLines(section, record));
            }
            return lines;
        }

        private IEnumerable<string> SectionLines(XmlElement section, XmlNode record)
        {
            List<string> texts = new List<string>();
            foreach (XmlElement control in section.ChildNodes.OfType<XmlElement>())
            {
                if (m_bCancelled)
                    throw new ThreadInterruptedException();
                if (control.Name == "SubReport")
                {
                    SubReport sub = SubReports.First(s => s.Name == control.GetAttribute("Name"));
                    if (sub.Report != null)
                    {
                        sub.Report.DataSource = new DataSources.XMLDataSource { FileURL = DataSource.FileURL, RecordsetPattern = sub.Report.DataSource?.RecordsetPattern };
                        return sub.Report.Lines();
                    }
                }
                else if (control.HasAttribute("DataField") && record != null)
                    texts.Add(record.SelectSingleNode(control.GetAttribute("DataField"))?.InnerText ?? "");
                else
                    texts.Add(control.GetAttribute("Text"));
            }
            return new[] { string.Join("  ", texts) };
        }

        public void Dispose()
        {
            Document.Pages.Clear();
        }
    }

    /// <summary>A subreport control: the report named ReportName, once one is set in Report.</summary>
    public class SubReport
    {
        public string Name { get; set; }
        public string ReportName { get; set; }
        public ActiveReport Report { get; set; }
    }
}
