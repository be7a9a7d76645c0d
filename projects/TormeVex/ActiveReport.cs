/*
 * Holds a report definition with its print settings, and a list of such reports. A report can be
 * filled from a database reader row, from the versioned binary form of its base class, or from an
 * XML form with one element per property. The list's XML places each report's XML inside an
 * activereports root element and reads it back one child node at a time. The binary writer and
 * reader must handle the same fields in the same order. Sort order, work station and available
 * report options are left out of both serialized forms, so a round trip keeps whatever values the
 * receiving instance already has.
 */
using System;

using System.Xml;
using System.Xml.Serialization;

using System.Collections;
using System.Collections.Generic;

using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

using WeltaRia.WebCommon;
using TormeVex.Scheduling;
using System.IO;
using System.Text;
using System.Globalization;

namespace TormeVex
{
    /// <summary>
    /// A list of reports that can be written to, and read from, one XML document whose root holds
    /// one child per report.
    /// </summary>
    public class ActiveReportList : List<TormeVex.ActiveReport>
    {
        #region Constructors
        public ActiveReportList() { }

        public ActiveReportList(IEnumerable<ActiveReport> data)
        {
            this.AddRange(data);
        }

        public ActiveReportList(ActiveReport[] data)
        {
            this.AddRange(data);
        }

        /// <summary>
        /// Takes any one-dimensional array and casts each element to ActiveReport. An element of
        /// another type throws InvalidCastException partway through, and the elements before it
        /// stay added. Null elements pass the cast and are added as null.
        /// </summary>
        public ActiveReportList(System.Array data)
        {
            for (int i = 0; i < data.Length; ++i)
            {
                this.Add((ActiveReport)data.GetValue(i));
            }
        }

        #endregion //Constructors

        #region Methods
        /// <summary>
        /// Opens an activereports element and inserts each report's own XML string with WriteRaw,
        /// which copies the text without escaping. The result parses only if every report string is
        /// itself well-formed XML. An empty list gives just the root element.
        /// </summary>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings xmlSetting = XmlSettingHelper.GetSettings();
            XmlWriter xmlWriter = XmlWriter.Create(sb, xmlSetting);
            xmlWriter.WriteStartElement("activereports");

            foreach (TormeVex.ActiveReport ar in this)
            {
                xmlWriter.WriteRaw(ar.GetSerialization());
            }
            xmlWriter.WriteEndElement();

            // Flushing before ToString makes sure everything the writer buffered has reached the
            // StringBuilder.
            xmlWriter.Flush();
            xmlWriter.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Appends and does not replace: existing items stay, and one new report is added for each
        /// child node of the root, parsed from that node's OuterXml. If parsing fails partway
        /// through, the reports added before the failure remain in the list.
        /// </summary>
        public void LoadSerialization(string sXML)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(sXML);

            foreach (XmlNode n in xmlDoc.DocumentElement.ChildNodes)
            {
                var item = new TormeVex.ActiveReport();
                item.LoadSerialization(n.OuterXml);
                this.Add(item);
            }
        }

        #endregion Methods
    }

    /// <summary>
    /// One report definition, whose properties can be set from a reader row, from the base class's
    /// binary stream or from the element-per-property XML below.
    /// </summary>
    public class ActiveReport : AWTSBinarySerialization, IActiveReport
    {
        /// <summary>
        /// Written as the first value of every binary stream and compared on load. Once the field
        /// list changes, streams that carry the same number would be misread field by field.
        /// </summary>
        private static readonly short m_iBinarySerializeVersion = 1;

        /// <summary>
        /// Gives each new report a fresh GUID string as ID, one copy to print, empty printer,
        /// security and settings text, and the ActiveReportsTwo layout. Name, Description,
        /// Definition, DataSourceFileName, RecordSetPattern and ViewName stay null.
        /// </summary>
        public ActiveReport()
        {
            ID = System.Guid.NewGuid().ToString();
            SortOrder = new ArrayList();
            WorkStation = new Scheduling.Workstation();
            ViewID = 0;
            PrinterName = String.Empty;
            QuantityToPrint = 1;
            DefaultPrinter = false;
            Security = "";
            ReportOptionsXml = "";
            ReportQuoteNumber = ReportQuoteNum.SingleQuote;
            ScheduleID = 0;
            AvailableReportOptions = new ReportOptions();
            ReportPrinterSettings = "";
            ReportPageSettings = "";
            LayoutType = ActiveReportLayoutType.ActiveReportsTwo;
            ScriptReferences = new List<ScriptReference>();
        }

        /// <summary>
        /// The columns read outside a try block (ReportID through SubReport) must exist. DBNull in
        /// one of their string columns becomes an empty string through Convert.ToString, while
        /// DBNull in ManufacturerOnly or SubReport makes Convert.ToInt32 throw. Columns read inside
        /// try blocks are optional: when one is missing or fails to convert, the exception is
        /// swallowed and the default from this() stays.
        /// </summary>
        public ActiveReport(DbDataReader myReader, out bool HasClientAssociations) : this()
        {
            // An out parameter has to be assigned on every path, and this value remains when the
            // column is absent, null or fails to convert.
            HasClientAssociations = false;

            ID = Convert.ToString(myReader["ReportID"]);
            Name = Convert.ToString(myReader["Name"]);
            Description = Convert.ToString(myReader["Description"]);
            Definition = Convert.ToString(myReader["XMLDefinition"]);
            RecordSetPattern = Convert.ToString(myReader["RecordSetPattern"]);

            // A null quote setting falls back to single quote, the same value the default
            // constructor sets.
            if (myReader["MultipleQuoteReport"] != DBNull.Value)
            {
                ReportQuoteNumber = (ReportQuoteNum)Convert.ToInt32(myReader["MultipleQuoteReport"]);
            }
            else
            {
                ReportQuoteNumber = ReportQuoteNum.SingleQuote;
            }

            ManufacturerOnly = (UserTypeForReports)Convert.ToInt32(myReader["ManufacturerOnly"]);
            SubReport = Convert.ToBoolean(Convert.ToInt32(myReader["SubReport"]));

            try
            {
                // Keeps the text only when it is non-blank, and stores it trimmed; otherwise the
                // empty string from this() stays.
                if (myReader["ReportOptionsXml"] != DBNull.Value && myReader["ReportOptionsXml"].ToString().Trim().Length > 0)
                {
                    ReportOptionsXml = myReader["ReportOptionsXml"].ToString().Trim();
                }
            }
            catch { }

            try
            {
                if (myReader["HasClientAssociations"] != DBNull.Value)
                {
                    HasClientAssociations = Convert.ToBoolean(Convert.ToInt32(myReader["HasClientAssociations"]));
                }
            }
            catch { }

            // The layout is settled here because the script-reference block below depends on it. A
            // null or failing LayoutType column gives ActiveReportsTwo.
            ActiveReportLayoutType tempLayout = ActiveReportLayoutType.ActiveReportsTwo;
            try
            {
                if (myReader["LayoutType"] != DBNull.Value)
                {
                    tempLayout = (ActiveReportLayoutType)Convert.ToInt32(myReader["LayoutType"]);
                }
            }
            catch { }
            LayoutType = tempLayout;

            try
            {
                // References are read only for ActiveReportsNine layouts. The list is rebuilt with
                // at most two entries, standard first, each added only when its column is not
                // null. If the custom column is missing, the exception comes after the standard
                // entry was added, so that entry stays. Example: Standard holds "std" and Custom
                // is null, which gives one Standard reference named "std".
                if (tempLayout == ActiveReportLayoutType.ActiveReportsNine)
                {
                    ScriptReferences = new List<ScriptReference>();
                    
                    if (myReader["ScriptReference_Standard"] != DBNull.Value)
                        ScriptReferences.Add(new ScriptReference { FileName = myReader["ScriptReference_Standard"].ToString(), ScriptReferenceType = ScriptReferenceType.Standard });
                    if (myReader["ScriptReference_Custom"] != DBNull.Value)
                        ScriptReferences.Add(new ScriptReference { FileName = myReader["ScriptReference_Custom"].ToString(), ScriptReferenceType = ScriptReferenceType.Custom });
                }
            }
            catch
            {
            }

            bool tempCanSign = false;
            try
            {
                // A value that Convert.ToBoolean cannot handle leaves CanSign false.
                if (myReader["CanSign"] != DBNull.Value)
                {
                    tempCanSign = Convert.ToBoolean(myReader["CanSign"]);
                }
            }
            catch { }
            CanSign = tempCanSign;
        }

        #region AWTSBinarySerialization Members
        /// <summary>
        /// Writes the version, then each field in alphabetical order by property name; enums are
        /// written as their int values. Each Write must meet a Read of the same kind in
        /// LoadBinarySerialization, and each WriteOptimized a ReadOptimized.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.WriteOptimized(m_iBinarySerializeVersion);
            
            writer.Write(CanSign);
            writer.Write(DataSourceFileName);
            writer.Write(DefaultPrinter);
            writer.Write(Definition);
            writer.Write(Description);
            writer.Write(ID);
            writer.WriteOptimized(Convert.ToInt32(LayoutType));
            writer.WriteOptimized(Convert.ToInt32(ManufacturerOnly));
            writer.Write(Name);
            writer.WriteOptimized(Order);
            writer.Write(PrinterName);
            writer.WriteOptimized(QuantityToPrint);
            writer.Write(RecordSetPattern);
            writer.Write(ReleaseDefault);
            writer.Write(ReportOptionsXml);
            writer.Write(ReportPageSettings);
            writer.Write(ReportPrinterSettings);
            writer.WriteOptimized(Convert.ToInt32(ReportQuoteNumber));
            writer.WriteOptimized(Convert.ToInt32(ReportType));
            writer.WriteOptimized(ScheduleID);
            // A boolean marker comes first, so an empty list costs one value. When it is true, the
            // count follows, and then each reference writes itself into the same writer.
            if (ScriptReferences.Count > 0)
            {
                writer.Write(true);
                writer.WriteOptimized(ScriptReferences.Count);
                foreach (ScriptReference File in ScriptReferences)
                {
                    File.GetBinarySerialization(writer);
                }
            }
            else
                writer.Write(false);
            writer.Write(Security);
            writer.Write(SubReport);
            writer.WriteOptimized(ViewID);
            writer.Write(ViewName);

            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// Mirrors GetBinarySerialization step by step. Any difference in order or value type
        /// between the two makes every later field read wrongly.
        /// </summary>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            short iBinarySerializeVersion = reader.ReadOptimizedInt16();
            
            // A stream with a different format number throws before any property changes.
            if (iBinarySerializeVersion != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }

            CanSign = reader.ReadBoolean();
            DataSourceFileName = reader.ReadString();
            DefaultPrinter = reader.ReadBoolean();
            Definition = reader.ReadString();
            Description = reader.ReadString();
            ID = reader.ReadString();
            LayoutType = (ActiveReportLayoutType)reader.ReadOptimizedInt32();
            ManufacturerOnly = (UserTypeForReports)reader.ReadOptimizedInt32();
            Name = reader.ReadString();
            Order = reader.ReadOptimizedInt32();
            PrinterName = reader.ReadString();
            QuantityToPrint = reader.ReadOptimizedInt32();
            RecordSetPattern = reader.ReadString();
            ReleaseDefault = reader.ReadBoolean();
            ReportOptionsXml = reader.ReadString();
            ReportPageSettings = reader.ReadString();
            ReportPrinterSettings = reader.ReadString();
            ReportQuoteNumber = (ReportQuoteNum)reader.ReadOptimizedInt32();
            ReportType = (Scheduling.ReportType)reader.ReadOptimizedInt32();
            ScheduleID = reader.ReadOptimizedInt32();
            // References are added to whatever ScriptReferences already holds. On a new instance,
            // the empty list from the constructor is the one that gets filled.
            if (reader.ReadBoolean())
            {
                int iCount = reader.ReadOptimizedInt32();
                for (int iIdx = 0; iIdx < iCount; iIdx++)
                {
                    ScriptReference temp = new ScriptReference();
                    temp.LoadBinarySerialization(reader);
                    ScriptReferences.Add(temp);
                }
            }
            Security = reader.ReadString();
            SubReport = reader.ReadBoolean();
            ViewID = reader.ReadOptimizedInt32();
            ViewName = reader.ReadString();

            // When the report is loaded as part of a parent object, the reader stays open so the
            // parent can read its remaining fields; a standalone load closes it.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
        #endregion

        #region XML Serialization
        /// <summary>
        /// Writes one child element per property under an activereport root, in the same
        /// alphabetical order as the binary form. Booleans become 0 or 1 (CanSign true gives "1")
        /// and enums become their int values. A null string produces an empty element, which
        /// LoadSerialization reads back as "" rather than null.
        /// </summary>
        public string GetSerialization()
		{
			IFormatProvider format = CultureInfo.InvariantCulture;

			StringBuilder sb           = new StringBuilder();
            XmlWriterSettings xmlSetting = XmlSettingHelper.GetSettings();
            XmlWriter xmlWriter = XmlWriter.Create(sb, xmlSetting);

            xmlWriter.WriteStartElement("activereport");
            
            xmlWriter.WriteStartElement("CanSign");
            xmlWriter.WriteString(Convert.ToInt32(CanSign).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("DataSourceFileName");
            xmlWriter.WriteString(DataSourceFileName);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("DefaultPrinter");
            xmlWriter.WriteString(Convert.ToInt32(DefaultPrinter).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Definition");
            xmlWriter.WriteString(Definition);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Description");
            xmlWriter.WriteString(Description);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ID");
            xmlWriter.WriteString(ID);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("LayoutType");
            xmlWriter.WriteString(Convert.ToInt32(LayoutType).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ManufacturerOnly");
            xmlWriter.WriteString(Convert.ToInt32(ManufacturerOnly).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Name");
            xmlWriter.WriteString(Name);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Order");
            xmlWriter.WriteString(Convert.ToInt32(Order).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("PrinterName");
            xmlWriter.WriteString(PrinterName);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("QuantityToPrint");
            xmlWriter.WriteString(Convert.ToInt32(QuantityToPrint).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("RecordSetPattern");
            xmlWriter.WriteString(RecordSetPattern);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ReleaseDefault");
            xmlWriter.WriteString(Convert.ToInt32(ReleaseDefault).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ReportOptionsXml");
            xmlWriter.WriteString(ReportOptionsXml);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ReportPageSettings");
            xmlWriter.WriteString(ReportPageSettings);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ReportPrinterSettings");
            xmlWriter.WriteString(ReportPrinterSettings);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ReportQuoteNumber");
            xmlWriter.WriteString(Convert.ToInt32(ReportQuoteNumber).ToString(format));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ReportType");
            xmlWriter.WriteString(Convert.ToInt32(ReportType).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ScheduleID");
            xmlWriter.WriteString(Convert.ToInt32(ScheduleID).ToString());
            xmlWriter.WriteEndElement();

            // ScriptReference.GetSerializationList turns the list into one string, which is
            // written as escaped text content rather than nested elements. Reading it back through
            // InnerText undoes the escaping.
            xmlWriter.WriteStartElement("ScriptReferences");
            xmlWriter.WriteString(ScriptReference.GetSerializationList(ScriptReferences));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Security");
            xmlWriter.WriteString(Security);
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("SubReport");
            xmlWriter.WriteString(Convert.ToInt32(SubReport).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ViewID");
            xmlWriter.WriteString(Convert.ToInt32(ViewID).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ViewName");
            xmlWriter.WriteString(ViewName);
            xmlWriter.WriteEndElement();
            // Closes the activereport root; the line above closes ViewName.
            xmlWriter.WriteEndElement();

            xmlWriter.Flush();
            xmlWriter.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Malformed XML throws from LoadXml before any property changes.
        /// </summary>
        public void LoadSerialization(string serialization)
		{
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            LoadSerialization(doc.DocumentElement);
		}

        /// <summary>
        /// Only the properties whose elements appear are set. Non-element nodes and unknown names
        /// are skipped, and properties without an element keep their current values. Number and
        /// boolean elements go through int.Parse, so an empty element or text such as "true" throws
        /// FormatException, and the properties set before it keep their new values. A boolean is
        /// true for any non-zero integer.
        /// </summary>
        public void LoadSerialization(XmlNode node)
		{
			var format = CultureInfo.InvariantCulture;

			foreach (XmlNode item in node.ChildNodes)
			{
				if (item.NodeType == XmlNodeType.Element)
				{
					string sValue = item.InnerText;

                    switch (item.Name)
                    {
                        case "CanSign":
                            CanSign = Convert.ToBoolean(int.Parse(sValue));
                            break;

                        case "DataSourceFileName":
                            DataSourceFileName = sValue;
                            break;

                        case "DefaultPrinter":
                            DefaultPrinter = Convert.ToBoolean(int.Parse(sValue));
                            break;

                        case "Definition":
                            Definition = sValue;
                            break;

                        case "Description":
                            Description = sValue;
                            break;

                        case "ID":
                            ID = sValue;
                            break;

                        case "LayoutType":
                            LayoutType = (ActiveReportLayoutType)int.Parse(sValue);
                            break;

                        case "ManufacturerOnly":
                            ManufacturerOnly = (UserTypeForReports)int.Parse(sValue);
                            break;

                        case "Name":
                            Name = sValue;
                            break;

                        case "Order":
                            Order = int.Parse(sValue);
                            break;

                        case "PrinterName":
                            PrinterName = sValue;
                            break;

                        case "QuantityToPrint":
                            QuantityToPrint = int.Parse(sValue);
                            break;

                        case "RecordSetPattern":
                            RecordSetPattern = sValue;
                            break;

                        case "ReleaseDefault":
                            ReleaseDefault = Convert.ToBoolean(int.Parse(sValue));
                            break;

                        case "ReportOptionsXml":
                            ReportOptionsXml = sValue;
                            break;

                        case "ReportPageSettings":
                            ReportPageSettings = sValue;
                            break;

                        case "ReportPrinterSettings":
                            ReportPrinterSettings = sValue;
                            break;

                        case "ReportQuoteNumber":
                            ReportQuoteNumber = (ReportQuoteNum)int.Parse(sValue);
                            break;

                        case "ReportType":
                            ReportType = (Scheduling.ReportType)int.Parse(sValue);
                            break;

                        case "ScheduleID":
                            ScheduleID = int.Parse(sValue);
                            break;

                        case "ScriptReferences":
                            // Replaces the whole list, whereas the binary loader adds to the
                            // existing one.
                            ScriptReferences = ScriptReference.LoadSerializationList(sValue);
                            break;

                        case "Security":
                            Security = sValue;
                            break;

                        case "SubReport":
                            SubReport = Convert.ToBoolean(int.Parse(sValue));
                            break;

                        case "ViewID":
                            ViewID = int.Parse(sValue);
                            break;

                        case "ViewName":
                            ViewName = sValue;
                            break;
                    }
				}
			}
		}
        #endregion //XMLSerialization

        /// <summary>
        /// Returns Name, which is null until it is set.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }

        #region Public Properties

        public string ID { get; set; }

        public bool DefaultPrinter { get; set; }

        public string Name { get; set; }

        public string ViewName { get; set; }

        public string Description { get; set; }

        [Serialization(true, false)]
		public string Definition { get; set; }

        public string DataSourceFileName { get; set; }

        public string RecordSetPattern { get; set; }

        public UserTypeForReports ManufacturerOnly { get; set; }

        public int Order { get; set; }

        public bool SubReport { get; set; }

        /// <summary>
        /// Neither serialized form contains this, so both loaders leave it as it was.
        /// </summary>
        public ArrayList SortOrder { get; set; }

        public Scheduling.ReportType ReportType { get; set; }

        /// <summary>
        /// Not written by either serializer; loading keeps the instance's existing workstation.
        /// </summary>
        [Serialization(false, false)]
        public Workstation WorkStation { get; set; }

        public int ViewID { get; set; }

        public string PrinterName { get; set; }

        public int QuantityToPrint { get; set; }

        public string Security { get; set; }

        public string ReportOptionsXml { get; set; }

        public ReportQuoteNum ReportQuoteNumber { get; set; }

        public int ScheduleID { get; set; }

        /// <summary>
        /// Not part of either serialized form; each new report starts with a fresh ReportOptions.
        /// </summary>
        [Serialization(false, false)]
        public ReportOptions AvailableReportOptions { get; set; }

        public string ReportPrinterSettings { get; set; }

        public string ReportPageSettings { get; set; }

        public bool ReleaseDefault { get; set; }

        public ActiveReportLayoutType LayoutType { get; set; }

        public List<ScriptReference> ScriptReferences { get; set; }

        public bool CanSign { get; set; }

        #endregion Public Properties
    }
}
