using System;
using System.Collections.Generic;
using System.Text;
using ZALDETIA.ActiveReports;
using TormeVex;
using System.Xml;
using System.Reflection;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A report that an export can use.
    /// </summary>
    public class SchedulerActiveReport : BaseSerialization, IActiveReport
    {
        /// <summary>
        /// ID is kept as a string and starts at "0"; it is the key used by
        /// ScheduledBatchChildScheduleInfo to dedupe reports.
        /// </summary>
        private string m_iID = "0";
        private SchedulerActiveReportTypes m_eReportType;
        private bool m_bDefaultPrinter;
        private bool m_bSubReport;
        private int m_iOrder;
        private int m_iQuantityToPrint = 0;
        private string m_sViewName = "Default";
        private int m_iDataProviderID;
        private string m_sName = string.Empty;
        private string m_sDescription = string.Empty;
        private string m_sRecordSetPattern = string.Empty;
        private string m_sDataSourceFileName = string.Empty;
        private bool m_bCannedReport = false;
        private int m_iViewID;
        private int m_iScheduleID;
        private string m_sPrinterName = string.Empty;
        private bool m_ShowInCP;
        private bool m_IsDefaultForType;
        private bool m_AllowForScanPrintLabel;
        /// <summary>
        /// Defaults to 1, the work order table, per the FromTable notes.
        /// </summary>
        private byte m_FromTable = 1;
        private bool m_ReleaseDefault = false;
        private string m_sReportPrinterSettings = string.Empty;
        private string m_sReportPageSettings = string.Empty;
        private List<ScriptReference> m_ScriptReferences = null;

        /// <summary>
        /// ECO 740
        /// The From_Table that this report is associated with -
        /// 0=Don't Care, for all script controls
        /// 1=WO, default
        /// 2=SO, currently not used but will be
        /// </summary>
        public byte FromTable
        {
            get { return m_FromTable; }
            set { m_FromTable = value; }
        }

        public SchedulerActiveReport()
        {
            m_iID = "0";
            m_iViewID = 0;

            DefaultPrinterName = string.Empty;
            DefaultViewID = 0;
            DefaultViewName = string.Empty;
        }

        public int QuantityToPrint
        {
            get { return m_iQuantityToPrint; }
            set { m_iQuantityToPrint = value; }
        }

        public string ViewName
        {
            get { return m_sViewName; }
            set { m_sViewName = value; }
        }

        public string PrinterName
        {
            get { return m_sPrinterName; }
            set { m_sPrinterName = value; }
        }

        public string Security { get; set; }

        //Default ToString display name to Report Name for display in combo boxes
        public override string ToString()
        {
            // Name is returned as is, so a report with a null Name shows as an empty entry in a
            // combo box.
            return Name;
        }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>The ID.</value>
        public string ID
        {
            get
            {
                return m_iID;
            }
            set
            {
                m_iID = value;
            }
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get
            {
                return m_sName;
            }
            set
            {
                m_sName = value;
            }
        }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
        {
            get
            {
                return m_sDescription;
            }

            set
            {
                m_sDescription = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the report layout.
        /// </summary>
        /// <value>The type of the layout.</value>
        public ActiveReportLayoutType LayoutType { get; set; }

        /// <summary>
        /// Gets or sets the definition.
        /// </summary>
        /// <value>The definition.</value>
        [SerializationAttribute(true, false)]
        public string Definition { get; set; }
        public void SetDefinition(string Definition, ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences)
        {
            this.Definition = Definition;
            this.LayoutType = LayoutType;
            // With a definition, page settings are taken from the loaded layout; without one,
            // fresh settings are sized to the default printer's paper.
            ActiveReportWrapper r = null;
            if (!String.IsNullOrEmpty(Definition))
            {
                r = new ActiveReportWrapper(LayoutType, ScriptReferences);
                r.LoadLayoutFromXML(Definition);
                PageSettings = r.PageSettings;
            }
            else
            {
                PageSettings = new ActiveReportPageSettings(LayoutType);

                //Set the page paper size to the default printer size (hundredths of an inch; the page settings are in inches)
                System.Drawing.Printing.PrinterSettings ps = new System.Drawing.Printing.PrinterSettings();
                PageSettings.PaperHeight = ps.DefaultPageSettings.PaperSize.Height / 100f;
                PageSettings.PaperWidth = ps.DefaultPageSettings.PaperSize.Width / 100f;
            }
        }

        /// <summary>
        /// Gets or sets the record set pattern.
        /// </summary>
        /// <value>The record set pattern.</value>
        public string RecordSetPattern
        {
            get
            {
                return m_sRecordSetPattern;
            }
            set
            {
                m_sRecordSetPattern = value;
            }
        }

        /// <summary>
        /// Gets or sets the order.
        /// </summary>
        /// <value>The order.</value>
        public int Order
        {
            get
            {
                return m_iOrder;
            }
            set
            {
                m_iOrder = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [sub report].
        /// </summary>
        /// <value><c>true</c> if [sub report]; otherwise, <c>false</c>.</value>
        public bool SubReport
        {
            get
            {
                return m_bSubReport;
            }
            set
            {
                m_bSubReport = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of the report.
        /// </summary>
        /// <value>The type of the report.</value>
        public SchedulerActiveReportTypes ReportType
        {
            get
            {
                return m_eReportType;
            }
            set
            {
                m_eReportType = value;
            }
        }

        /// <summary>
        /// Gets or sets the data provider ID.
        /// </summary>
        /// <value>The data provider ID.</value>
        public int DataProviderID
        {
            get
            {
                return m_iDataProviderID;
            }
            set
            {
                m_iDataProviderID = value;
            }
        }

        /// <summary>
        /// Gets or sets the name of the data source file.
        /// </summary>
        /// <value>The name of the data source file.</value>
        public string DataSourceFileName
        {
            get
            {
                return m_sDataSourceFileName;
            }
            set
            {
                m_sDataSourceFileName = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [default report].
        /// </summary>
        /// <value><c>true</c> if [default report]; otherwise, <c>false</c>.</value>
        public Boolean DefaultReport
        {
            get
            {
                return m_bCannedReport;
            }
            set
            {
                m_bCannedReport = value;
            }
        }

        public Boolean DefaultPrinter
        {
            get
            {
                return m_bDefaultPrinter;
            }
            set
            {
                m_bDefaultPrinter = value;
            }
        }

        /// <summary>
        /// Gets or sets the View ID.
        /// </summary>
        /// <value>The view ID.</value>
        public int ViewID
        {
            get
            {
                return m_iViewID;
            }
            set
            {
                m_iViewID = value;
            }
        }

        /// <summary>
        /// Gets or sets the schedule ID.
        /// </summary>
        /// <value>The schedule ID.</value>
        public int ScheduleID
        {
            get
            {
                return m_iScheduleID;
            }
            set
            {
                m_iScheduleID = value;
            }
        }

        /// <summary>
        /// An XML string that can be used by the IActiveReport instance to
        /// change the output criteria of the report (similar to the Advanced
        /// tab on the Print Preview window in CompleteView).
        /// </summary>
        /// <value>The XML string used to store report options.</value>
        public string ReportOptionsXml
        {
            get
            {
                // Report options are not supported: the getter always returns null and the setter
                // discards the value.
                return null;
            }
            set
            {
                //Do nothing
            }
        }

        /// <summary>
        /// Gets or sets the type of the report quote number.
        /// </summary>
        /// <value>The type of the report quote number.</value>
        public ReportQuoteNum ReportQuoteNumber
        {
            get
            {
                // A new empty ReportQuoteNum is returned on every read, and assigned values are
                // discarded.
                return new ReportQuoteNum();
            }
            set
            {
                //Do nothing
            }
        }

        public bool ShowInCP
        {
            get
            {
                return m_ShowInCP;
            }
            set
            {
                m_ShowInCP = value;
            }
        }

        public ActiveReportPageSettings PageSettings { get; private set; }

        /// <summary>
        /// Gets or sets the preferred printer settings for this report
        /// </summary>
        /// <value>The preferred printer setting as XML.</value>
        public string ReportPrinterSettings
        {
            get
            {
                return m_sReportPrinterSettings;
            }
            set
            {
                m_sReportPrinterSettings = value;
            }
        }

        /// <summary>
        /// Gets or sets the preferred print page for this report.
        /// </summary>
        /// <value>The preferred print page setting as XML.</value>
        public string ReportPageSettings
        {
            get
            {
                return m_sReportPageSettings;
            }
            set
            {
                m_sReportPageSettings = value;
            }
        }

        public bool IsDefaultForType
        {
            get
            {
                return m_IsDefaultForType;
            }
            set
            {
                m_IsDefaultForType = value;
            }
        }

        public string DefaultPrinterName { get; set; }

        public int DefaultViewID { get; set; }

        public string DefaultViewName { get; set; }

        /// <summary>
        /// Gets or sets indication that this report can be used in Scan and Print Label mode
        /// </summary>
        /// <value> true yes, false no.</value>
        public bool AllowForScanPrintLabel
        {
            get
            {
                return m_AllowForScanPrintLabel;
            }
            set
            {
                m_AllowForScanPrintLabel = value;
            }
        }

        public bool ReleaseDefault
        {
            get { return m_ReleaseDefault; }
            set { m_ReleaseDefault = value; }
        }

        public bool GenerateDataSourceOnly { get; set; }

        /// <summary>
        /// Gets or sets a list of ScriptReference that is used to execute the report.
        /// </summary>
        /// <value>The ScriptReference list.</value>
        public List<ScriptReference> ScriptReferences
        {
            get
            {
                return m_ScriptReferences;
            }
            set
            {
                m_ScriptReferences = value;
            }
        }

        public bool CanSign { get; set; }

        public string GetSerialization()
        {
            StringBuilder result = new StringBuilder();
            // The writer writes into the StringBuilder, so it must be flushed and closed before
            // the builder is read.
            XmlWriter writer = XmlWriter.Create(result, XmlSettingHelper.GetSettings());

            writer.WriteStartElement("scheduleractivereport");

            PropertyInfo[] PropertyInfoCol = this.GetType().GetProperties();
            // Every public property is serialized by reflection under a single
            // scheduleractivereport element.
            this.GetSerialization(writer, this.GetType(), this, PropertyInfoCol);

            writer.WriteEndElement();
            writer.Flush();
            writer.Close();

            return result.ToString();
        }

        protected override void OnEventLoadSerialization(Object Object, System.Type ClassName, String PropertyType, String PropertyName, SerializationType eSerializationType, String Value)
        {
            // Enum properties arrive as integer text and are cast here, because the base loader
            // does not handle these enum types.
            if (eSerializationType == SerializationType.AllAttribute)
            {
                switch (PropertyType)
                {
                    case "ZALDETIA.SchedulerNET.SchedulerActiveReportTypes":
                        ClassName.GetProperty(PropertyName).SetValue(Object, (SchedulerActiveReportTypes)Convert.ToInt32(Value), null);
                        break;
                    case "TormeVex.ActiveReportLayoutType":
                        ClassName.GetProperty(PropertyName).SetValue(Object, (ActiveReportLayoutType)Convert.ToInt32(Value), null);
                        break;
                }
            }
        }

        public override bool LoadSerialization(string sXml, Type ClassName, object oObject, PropertyInfo[] oPropertyInfoCol)
        {
            bool Results = base.LoadSerialization(sXml, ClassName, oObject, oPropertyInfoCol);

            // Runs after the base load so that Definition, LayoutType and ScriptReferences are
            // already filled; this rebuilds PageSettings, which has a private setter and is not
            // set from the XML.
            this.SetDefinition(Definition, LayoutType, ScriptReferences);

            return Results;
        }
        
		/// <summary>
        /// Loads the layout information
        /// </summary>
        /// <param name="sXml">XML</param>
        public void LoadSerialization(string sXml)
        {
            PropertyInfo[] PropertyInfoCol = this.GetType().GetProperties();
            this.LoadSerialization(sXml, this.GetType(), this, PropertyInfoCol);

            // The document is parsed only to make malformed XML throw; it is not otherwise used.
            if (sXml.Trim().Length > 0)
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(sXml);
            }
        }
		
		/// <summary>
        /// Gets the name of the scheduler active report type.
        /// </summary>
        /// <param name="Type">The type.</param>
        /// <returns></returns>
        public static string GetSchedulerActiveReportTypeName(SchedulerActiveReportTypes Type)
        {
            // The two types with spaces in their display names are mapped here; any other type
            // shows its enum member name.
            string sType = "";

            switch (Type)
            {
                case SchedulerActiveReportTypes.ShopFloorPaperwork:
                    sType = "Shop Floor Paperwork";
                    break;
                case SchedulerActiveReportTypes.PickList:
                    sType = "Pick List";
                    break;
                default:
                    sType = Type.ToString();
                    break;
            }

            return sType;
        }
    }
}
