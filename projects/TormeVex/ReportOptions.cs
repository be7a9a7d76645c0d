/*
 * Holds on/off display options for a report and fills them from two kinds of XML.
 * LoadSerialization stores a per-report answer document and applies the checked state of each
 * enabled option. LoadSerializationFromReportOptionsSetupXML applies Default attributes from a
 * setup document. Both loaders pass each option name through ProcessReportOption.
 * UpdateReportOptionsObject parses the stored ReportOptionsXml again with its own switch and
 * different rules, so it needs that property set first, either by LoadSerialization or through the
 * setter.
 */
using System;
using System.Data.Common;
using System.Data.SqlClient;
using System.Xml;
using System.Xml.Serialization;

using WeltaRia.WebCommon;
using CommonLibrary = TormeVex;

namespace TormeVex
{
    public class ReportOptions
    {
        /// <summary>
        /// None of the XML loaders here sets this; only the property setter changes it.
        /// </summary>
        private CommonLibrary.PrintDimensionsType         m_ePrintDimensions      = PrintDimensionsType.None;
        /// <summary>
        /// Written only when PrintLinesByDate goes through ProcessReportOption. It is MinValue when
        /// no date could be parsed.
        /// </summary>
        private DateTime                                             m_dtLastEditDate        = DateTime.MinValue;
        private bool                                                    m_bIncludeCoverPage     = false;
        private bool                                                    m_bPrintLinesByDate     = false;
        /// <summary>
        /// These five flags (picture, image dimensions, QA, line-item prices, totals) start on; the
        /// other flags start off.
        /// </summary>
        private bool                                                    m_bPictureGraphic       = true;
        private bool                                                    m_bImageDimensions      = true;
        private bool                                                    m_bShowQA               = true;
        private bool                                                    m_bLineItemPrices       = true;
        private bool                                                    m_bTotalsOnReport       = true;
        /// <summary>
        /// Holds the raw XML last passed to LoadSerialization; UpdateReportOptionsObject parses it
        /// again.
        /// </summary>
        private string                                                  m_sReportOptionsXml     = null;
        private bool                                                    m_bHideDescription      = false;
        private bool                                                    m_bGenerateCost         = false;
        private bool                                                    m_bIncludeContactInfo   = false;
        private bool                                                    m_bIncludeCompanyLogo   = false;

        /// <summary>
        /// The two drawing flags are set false explicitly; IncludeDrawingPrimes gets the bool
        /// default, which is also false.
        /// </summary>
        public ReportOptions()
        {
            RenderLIMAdditionalDrawings = false;
            RenderLIAdditionalDrawings  = false;
        }

        #region Public Properties

        public CommonLibrary.PrintDimensionsType PrintDimensions
        {
            get { return ( m_ePrintDimensions ); }
            set { m_ePrintDimensions = value; }
        }

        public DateTime LastEditDate
        {
            get { return ( m_dtLastEditDate ); }
            set { m_dtLastEditDate = value; }
        }

        public bool PrintLinesByDate
        {
            get { return ( m_bPrintLinesByDate ); }
            set { m_bPrintLinesByDate = value; }
        }

        public bool HideDescription
        {
            get { return (m_bHideDescription); }
            set { m_bHideDescription = value; }
        }

        public bool PictureGraphic
        {
            get { return ( m_bPictureGraphic ); }
            set { m_bPictureGraphic = value; }
        }

        public bool IncludeContactInfo
        {
            get { return ( m_bIncludeContactInfo ); }
            set { m_bIncludeContactInfo = value; }
        }

        public bool IncludeCompanyLogo
        {
            get { return ( m_bIncludeCompanyLogo ); }
            set { m_bIncludeCompanyLogo = value; }
        }

        public bool ImageDimensions
        {
            get { return ( m_bImageDimensions ); }
            set { m_bImageDimensions = value; }
        }

        public bool ShowQA
        {
            get { return ( m_bShowQA ); }
            set { m_bShowQA = value; }
        }

        public bool LineItemPrices
        {
            get { return ( m_bLineItemPrices ); }
            set { m_bLineItemPrices = value; }
        }

        public bool TotalsOnReport
        {
            get { return ( m_bTotalsOnReport ); }
            set { m_bTotalsOnReport = value; }
        }

        public string ReportOptionsXml
        {
            get { return ( m_sReportOptionsXml ); }
            set { m_sReportOptionsXml = value; }
        }

        public bool IncludeCoverPage
        {
            get { return ( m_bIncludeCoverPage ); }
            set { m_bIncludeCoverPage = value; }
        }

        public bool GenerateCost
        {
            get { return ( m_bGenerateCost ); }
            set { m_bGenerateCost = value; }
        }

        public bool RenderLIMAdditionalDrawings { get; set; }
        public bool RenderLIAdditionalDrawings { get; set; }
        public bool IncludeDrawingPrimes { get; set; }

        #endregion Public Properties

        /// <summary>
        /// This loads up the serialization into this object.
        /// </summary>
        public bool LoadSerialization(string sReportOptionsXML)
        {
            // Expects a root whose child elements are named after options, each holding Enabled,
            // Checked and an optional AnswerDate. Returns false when anything throws, for example
            // on malformed XML, and options applied before that point keep their values. The raw
            // string is stored first, so it is kept even when parsing fails.
            bool retValue = true;

            try
            {
                this.ReportOptionsXml = sReportOptionsXML;

                XmlDocument doc = new XmlDocument();
                doc.LoadXml( sReportOptionsXML );

                //loop through all elements
                foreach( XmlNode xmlNode in doc.DocumentElement.ChildNodes )
                {
                    if( xmlNode.NodeType == XmlNodeType.Element )
                    {
                        // Reset for each option element so that no value carries over from the
                        // previous one. bool.TryParse accepts "true" or "False" in any case but
                        // not "1". Example:
                        // <ShowQA><Enabled>true</Enabled><Checked>1</Checked></ShowQA> sets ShowQA
                        // to false.
                        bool isEnabled = false;
                        bool isChecked = false;
                        DateTime answerDate = DateTime.MinValue;

                        foreach( XmlNode item in xmlNode.ChildNodes )
                        {
                            if( item.NodeType == XmlNodeType.Element )
                            {
                                string sValue = item.InnerText;

                                if( item.Name == "Enabled" )
                                {
                                    bool boolValue;
                                    if( bool.TryParse(sValue, out boolValue) )
                                        isEnabled = boolValue;
                                }
                                    //get checked status
                                else if( item.Name == "Checked" )
                                {
                                    bool boolValue;
                                    if( bool.TryParse( sValue, out boolValue ) )
                                        isChecked = boolValue;
                                }
                                    //get the answer date value
                                else if( item.Name == "AnswerDate" )
                                {
                                    DateTime dateTimeValue;
                                    // Uses the current culture; text that fails to parse leaves
                                    // MinValue.
                                    if( DateTime.TryParse( sValue, out dateTimeValue ) )
                                        answerDate = dateTimeValue;
                                }
                            }
                        }

                        // A disabled option, or one whose Enabled is missing or unparsable, is
                        // skipped, and its property keeps its prior value.
                        if (isEnabled)
                            ProcessReportOption(xmlNode.Name, isChecked, answerDate);
                    }
                }
            }
            catch { retValue = false; }

            return (retValue);
        }

        /// <summary>
        /// Maps an option element name to its property and ignores unknown names. Only
        /// PrintLinesByDate uses the date, and it always overwrites LastEditDate, with MinValue
        /// when no date was given.
        /// </summary>
        private void ProcessReportOption(string ReportOptionName, bool bChecked, DateTime dtAnswerDate)
        {
            switch (ReportOptionName)
            {
                case "IncludeCoverPage":
                    this.IncludeCoverPage = bChecked;
                    break;
                case "PrintLinesByDate":
                    this.PrintLinesByDate = bChecked;
                    LastEditDate = dtAnswerDate;
                    break;
                case "GenerateCost":
                    this.GenerateCost = bChecked;
                    break;
                case "RenderLIMAdditionalDrawings":
                    RenderLIMAdditionalDrawings = bChecked;
                    break;
                case "RenderLIAdditionalDrawings":
                    RenderLIAdditionalDrawings = bChecked;
                    break;
                case "PictureGraphic":
                    this.PictureGraphic = bChecked;
                    break;
                case "ShowQA":
                    this.ShowQA = bChecked;
                    break;
                case "TotalsOnReport":
                    this.TotalsOnReport = bChecked;
                    break;
                case "ImageDimensions":
                    this.ImageDimensions = bChecked;
                    break;
                case "LineItemPrices":
                    this.LineItemPrices = bChecked;
                    break;
                case "HideDescription":
                    this.HideDescription = bChecked;
                    break;
                case "IncludeContactInfo":
                    this.IncludeContactInfo = bChecked;
                    break;
                case "IncludeCompanyLogo":
                    this.IncludeCompanyLogo = bChecked;
                    break;
                case "IncludeDrawingPrimes":
                    IncludeDrawingPrimes = bChecked;
                    break;
            }
        }

        /// <summary>
        /// Loads the default option values from the report options setup XML into this object.
        /// Returns whether loading succeeded.
        /// </summary>
        public bool LoadSerializationFromReportOptionsSetupXML(string ReportOptionsSetupXML)
        {
            // Expects one level more than LoadSerialization: root, then group elements, then
            // option elements whose Default attribute gives the checked state. Each option element
            // is applied without any Enabled check, and one with no Default attribute is set to
            // false. bool.Parse throws on text other than true or false, and the method then
            // returns false with earlier options already applied. ReportOptionsXml is not changed.
            bool retValue = true;

            try
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml( ReportOptionsSetupXML );

                foreach( XmlNode xmlNode in doc.DocumentElement.ChildNodes )
                {
                    if( xmlNode.NodeType == XmlNodeType.Element )
                    {
                        foreach ( XmlNode item in xmlNode.ChildNodes )
                        {
                            if ( item.NodeType == XmlNodeType.Element )
                            {
                                XmlElement element = ( XmlElement ) item;

                                bool bChecked = false;
                                foreach( XmlAttribute attribute in element.Attributes )
                                {
                                    string sValue = attribute.Value;

                                    //get checked status
                                    if( attribute.Name == "Default" )
                                        bChecked = bool.Parse( sValue );
                                }

                                // Passes MinValue, so a setup entry for PrintLinesByDate also
                                // clears any LastEditDate set earlier.
                                ProcessReportOption(element.Name, bChecked, DateTime.MinValue);
                            }
                        }
                    }
                }
            }
            catch { retValue = false; }

            return (retValue);
        }

        /// <summary>
        /// Unlike LoadSerialization, this ignores Enabled and has no try/catch. Every known option
        /// is set, a missing or unparsable Checked gives false, and parse errors reach the caller.
        /// LastEditDate is not touched here, although PrintLinesByDate is.
        /// </summary>
        public void UpdateReportOptionsObject()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml( this.ReportOptionsXml );

            foreach( XmlNode xmlNode in doc.DocumentElement.ChildNodes )
            {
                bool bChecked = false;
                if( xmlNode.NodeType == XmlNodeType.Element )
                {
                    // If several Checked children are present, the last parsable one wins. Text
                    // nodes are named "#text", so they never match.
                    foreach(XmlNode item in xmlNode.ChildNodes)
                    {
                        bool boolValue;
                        if ((item.Name == "Checked") && (bool.TryParse(item.InnerText, out boolValue)))
                            bChecked = boolValue;
                    }
                    
                    switch(xmlNode.Name.ToString())
                    {
                        case "IncludeCoverPage":
                            IncludeCoverPage = bChecked;
                            break;

                        case "GenerateCost":
                            GenerateCost = bChecked;
                            break;

                        case "RenderLIMAdditionalDrawings":
                            RenderLIMAdditionalDrawings = bChecked;
                            break;

                        case "RenderLIAdditionalDrawings":
                            RenderLIAdditionalDrawings = bChecked;
                            break;

                        case "PictureGraphic":
                            PictureGraphic = bChecked;
                            break;

                        case "PrintLinesByDate":
                            PrintLinesByDate = bChecked;
                            break;

                        case "ShowQA":
                            ShowQA = bChecked;
                            break;

                        case "TotalsOnReport":
                            TotalsOnReport = bChecked;
                            break;

                        case "ImageDimensions":
                            ImageDimensions = bChecked;
                            break;

                        case "LineItemPrices":
                            LineItemPrices = bChecked;
                            break;

                        case "HideDescription":
                            HideDescription = bChecked;
                            break;

                        case "IncludeContactInfo":
                            IncludeContactInfo = bChecked;
                            break;

                        case "IncludeCompanyLogo":
                            IncludeCompanyLogo = bChecked;
                            break;

                        case "IncludeDrawingPrimes":
                            IncludeDrawingPrimes = bChecked;
                            break;
                    }
                }
            }
        }
    }
}
