/*
 * Adds report metadata to XML report data sources and saves them as timestamped files.
 * AddDataSourceInfo parses the XML, inserts user, report and optional schedule name elements at a
 * spot chosen by report type, and hands the re-serialized text back through its ref argument.
 * SaveReportDataSourceAndAddDataSourceInfo reads an existing file, runs that step, then writes the
 * result under a new name built from the report name and current time. GenerateShipmentInfo writes
 * shipment fields as sibling elements into a writer the caller has already positioned. Two shared
 * regexes, built once from the platform's invalid characters, strip those characters before paths
 * are formed.
 */
namespace ReportingShared
{
    using ZALDETIA.SchedulerNET;
    using System;
    using System.CodeDom;
    using System.CodeDom.Compiler;
    using System.IO;
    using System.Resources;
    using System.Text.RegularExpressions;
    using System.Xml;

    public partial class ReportingHelper
    {
        /// <summary>
        /// A single bracketed character class of every invalid path character; as static readonly
        /// fields, both regexes are built once and shared by all calls.
        /// </summary>
        private static readonly Regex m_InvalidPathRegex = new Regex(string.Format("[{0}]", Regex.Escape(new string(Path.GetInvalidPathChars()))));
        private static readonly Regex m_InvalidFileNameRegex = new Regex(string.Format("[{0}]", Regex.Escape(new string(Path.GetInvalidFileNameChars()))));

        public static void AddDataSourceInfo(ref string xml, SchedulerActiveReport report, string userName, BaseDataAccess oDA)
        {
            XmlDocument document = new XmlDocument();
            // With no resolver, the document does not fetch external DTDs or entities that the
            // loaded XML refers to.
            document.XmlResolver = null;
            document.LoadXml(xml);
            XmlElement documentElement = document.DocumentElement;
            // Report types not listed here leave the tree unchanged, though the XML is still
            // re-serialized at the end.
            switch (report.ReportType)
            {
                case SchedulerActiveReportTypes.pAllCurrentWorkOrdersWithGroups:
                case SchedulerActiveReportTypes.pDispatchSchedule:
                case SchedulerActiveReportTypes.rptCriticalComponents:
                {
                    // The first Description element found anywhere below the root is used, and
                    // InsertAfter requires it to be a direct child of the root element.
                    XmlNode node = documentElement.GetElementsByTagName("Description")[0];
                    XmlElement newChild = document.CreateElement("UserName");
                    newChild.InnerText = userName;
                    XmlElement element = document.CreateElement("ReportName");
                    element.InnerText = report.Name;
                    // Each insert goes directly after Description, so later inserts land ahead of
                    // earlier ones: with a schedule the order becomes Description, ScheduleName,
                    // ReportName, UserName.
                    documentElement.InsertAfter(newChild, node);
                    documentElement.InsertAfter(element, node);
                    // The schedule name is looked up only when both an ID and a data-access object
                    // are supplied; otherwise no ScheduleName element is added.
                    if ((report.ScheduleID != null) && (oDA != null))
                    {
                        string scheduleName = oDA.GetScheduleName(report.ScheduleID);
                        XmlElement element3 = document.CreateElement("ScheduleName");
                        element3.InnerText = scheduleName;
                        documentElement.InsertAfter(element3, node);
                    }
                    break;
                }
                case SchedulerActiveReportTypes.rptTagOutSheetWithResourceTotals:
                case SchedulerActiveReportTypes.rptConstraintsOptimizationResults:
                case SchedulerActiveReportTypes.sbwPrintTagOutSheetForResourceTotals:
                {
                    // These types require a Header element; the names are appended as its last
                    // children, ReportName before UserName.
                    XmlNode node2 = documentElement.GetElementsByTagName("Header")[0];
                    XmlElement element4 = document.CreateElement("ReportName");
                    element4.InnerText = report.Name;
                    node2.AppendChild(element4);
                    XmlElement element5 = document.CreateElement("UserName");
                    element5.InnerText = userName;
                    node2.AppendChild(element5);
                    break;
                }
                case SchedulerActiveReportTypes.rptWorkOrderDetail:
                case SchedulerActiveReportTypes.rptShipment:
                case SchedulerActiveReportTypes.FilteredReport:
                {
                    // Here the elements become the last children of the root itself.
                    XmlElement element6 = document.CreateElement("ReportName");
                    element6.InnerText = report.Name;
                    documentElement.AppendChild(element6);
                    XmlElement element7 = document.CreateElement("UserName");
                    element7.InnerText = userName;
                    documentElement.AppendChild(element7);
                    break;
                }
            }
            // InnerXml serializes the whole document, XML declaration included, and replaces the
            // caller's string.
            xml = document.InnerXml;
        }

        public static void GenerateShipmentInfo(XmlTextWriter myXmlTextWriter, Shipment shipment)
        {
            // A null writer or shipment writes nothing. Otherwise the elements go at the writer's
            // current position, and the enclosing element stays the caller's to open and close.
            if ((myXmlTextWriter != null) && (shipment != null))
            {
                myXmlTextWriter.WriteStartElement("Number");
                myXmlTextWriter.WriteString(shipment.ShipmentNumber.ToString());
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("Name");
                myXmlTextWriter.WriteString(shipment.Name);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ShipZone");
                myXmlTextWriter.WriteString(shipment.ShippingZone);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ShipMethod");
                myXmlTextWriter.WriteString(shipment.ShippingMethod);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("TrackingNumber");
                myXmlTextWriter.WriteString(shipment.TrackingNumber);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ShippingBranch");
                myXmlTextWriter.WriteString(shipment.ShippingBranchName);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ReceivingBranch");
                myXmlTextWriter.WriteString(shipment.ReceivingBranchName);
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ShipmentStatus");
                // Enum.GetName returns null for a value the enum does not define, and WriteString
                // writes no content for null, so the element comes out empty.
                myXmlTextWriter.WriteString(Enum.GetName(typeof(ShipmentStatus), shipment.Status));
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("InternalShipmentStatus");
                myXmlTextWriter.WriteString(Enum.GetName(typeof(InternalShipmentStatus), shipment.InternalShipmentStatus));
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("CreationDate");
                // DateTime.MinValue marks an unset date and yields an empty element; set dates use
                // the current culture's short date format.
                if (shipment.CreationDate != DateTime.MinValue)
                {
                    myXmlTextWriter.WriteString(shipment.CreationDate.ToShortDateString());
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ShipDate");
                if (shipment.ShipDate != DateTime.MinValue)
                {
                    myXmlTextWriter.WriteString(shipment.ShipDate.ToShortDateString());
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("LoadDate");
                if (shipment.LoadDate != DateTime.MinValue)
                {
                    myXmlTextWriter.WriteString(shipment.LoadDate.ToShortDateString());
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("ReturnDate");
                if (shipment.ReturnDate != DateTime.MinValue)
                {
                    myXmlTextWriter.WriteString(shipment.ReturnDate.ToShortDateString());
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("TotalWOCount");
                // Numbers are formatted with the current culture, so decimal separators in the
                // totals can differ between machines.
                myXmlTextWriter.WriteString(shipment.TotalWOCount.ToString());
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("TotalWOCapacity");
                myXmlTextWriter.WriteString(shipment.TotalWOCapacity.ToString());
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("TotalWOWeight");
                myXmlTextWriter.WriteString(shipment.TotalWOWeight.ToString());
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("WeightType");
                myXmlTextWriter.WriteString(Enum.GetName(typeof(WeightType), shipment.WeightType));
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("Notes");
                myXmlTextWriter.WriteString(shipment.Notes);
                myXmlTextWriter.WriteEndElement();
            }
        }

        public static string RemoveInvalidFileNameChars(string fileName)
        {
            // Every invalid character is deleted rather than replaced; on Windows "Q1/Report:A"
            // becomes "Q1ReportA". A null argument makes Regex.Replace throw.
            return m_InvalidFileNameRegex.Replace(fileName, "");
        }

        public static string RemoveInvalidPathChars(string path)
        {
            // Directory separators are not invalid path characters, so the folder structure of the
            // path survives.
            return m_InvalidPathRegex.Replace(path, "");
        }

        public static void SaveReportDataSourceAndAddDataSourceInfo(SchedulerActiveReport report, string reportDataSourcePath, string existingFilePath, string userName, BaseDataAccess oDA)
        {
            string xml = string.Empty;
            // The whole file is read into memory, and it must already exist.
            using (StreamReader reader = new StreamReader(existingFilePath))
            {
                xml = reader.ReadToEnd();
            }
            // "hh" is a 12-hour clock, so "tt" is what tells morning from afternoon; 14:05:09.123
            // gives a time part of "02-05-09.123-PM".
            string fileName = string.Format("{0}_{1}.xml", report.Name, DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss.fff-tt"));
            // Directory and file name are cleaned separately, so a '/' in the report name is
            // dropped instead of creating a subfolder.
            string path = Path.Combine(RemoveInvalidPathChars(reportDataSourcePath), RemoveInvalidFileNameChars(fileName));
            AddDataSourceInfo(ref xml, report, userName, oDA);
            // The path passes through RemoveInvalidPathChars again inside SaveXMLToPath, which
            // leaves an already cleaned path unchanged.
            SaveXMLToPath(xml, path);
        }

        public static void SaveReportDataSourceToFileSystem(string xml, string reportName, string saveDirectory)
        {
            // Milliseconds keep two saves of the same report in one second from sharing a name.
            string fileName = string.Format("{0}_{1}.xml", reportName, DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss.fff-tt"));
            string path = Path.Combine(RemoveInvalidPathChars(saveDirectory), RemoveInvalidFileNameChars(fileName));
            // This StreamWriter constructor writes UTF-8 and overwrites any file already at the
            // path.
            using (StreamWriter writer = new StreamWriter(path))
            {
                writer.Write(xml);
            }
        }

        public static void SaveXMLToPath(string xml, string path)
        {
            // Only invalid path characters are stripped, which keeps separators so callers can
            // pass a full file path.
            path = RemoveInvalidPathChars(path);
            using (StreamWriter writer = new StreamWriter(path))
            {
                writer.Write(xml);
            }
        }
    }
}
