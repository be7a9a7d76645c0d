using System.Collections.Generic;
namespace TormeVex
{
    /// <summary>
    /// Description of a stored report: its definition, data source, printing options and layout
    /// engine.
    /// </summary>
    public interface IActiveReport
    {
        // Public Properties (20) 
        #region Public Properties

        /// <value>The definition.</value>
        string Definition
        {
            get;
            set;
        }
        /// <value>The description.</value>
        string Description
        {
            get;
            set;
        }
        /// <value>The name of the data source file.</value>
        string DataSourceFileName
        {
            get;
            set;
        }
        /// <value><c>true</c> if [default printer]; otherwise, <c>false</c>.</value>
        bool DefaultPrinter
        {
            get;
            set;
        }
        /// <value>The ID.</value>
        string ID
        {
            get;
            set;
        }
        /// <value>The name.</value>
        string Name
        {
            get;
            set;
        }
        /// <value>The name of the printer.</value>
        string PrinterName
        {
            get;
            set;
        }
        /// <value>The quantity to print.</value>
        int QuantityToPrint
        {
            // Number of copies to print.
            get;
            set;
        }
        /// <summary>
        /// Gets or sets the record set pattern.
        /// </summary>
        /// <value>The record set pattern.</value>
        string RecordSetPattern
        {
            get;
            set;
        }

        /// <summary>
        /// Gets/sets the report options Xml.
        /// </summary>
        /// <value>The report options xml.</value>
        string ReportOptionsXml
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets which configurator to pass to the active report.
        /// </summary>
        /// <value>The report quote number.</value>
        ReportQuoteNum ReportQuoteNumber
        {
            // Selects which configurator's quote number the report receives: all, primary or
            // secondary.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the report printer settings.
        /// </summary>
        /// <value>The report printer settings.</value>
        string ReportPrinterSettings
        {
            get;
            set;
        }
        /// <summary>
        /// Gets or sets the report page settings.
        /// </summary>
        /// <value>The report page settings.</value>
        string ReportPageSettings
        {
            get;
            set;
        }
        /// <value>The name of the security.</value>
        string Security
        {
            get;
            set;
        }
        /// <value><c>true</c> if [sub report]; otherwise, <c>false</c>.</value>
        bool SubReport
        {
            get;
            set;
        }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is released by default.
        /// </summary>
        /// <value><c>true</c> if this instance is released by default; otherwise, <c>false</c>.</value>
        bool ReleaseDefault
        {
            get;
            set;
        }

        /// <value>The name of the view.</value>
        string ViewName
        {
            get;
            set;
        }
        /// <value>The ID of the view.</value>
        int ViewID
        {
            get;
            set;
        }

        /// <summary>
        /// Chooses the report engine format for the Definition, ActiveReportsTwo or
        /// ActiveReportsNine.
        /// </summary>
        ActiveReportLayoutType LayoutType
        {
            get;
            set;
        }

        /// <summary>
        /// Script references attached to the report.
        /// </summary>
        List<ScriptReference> ScriptReferences { get; set; }
        #endregion Public Properties
    }
}
