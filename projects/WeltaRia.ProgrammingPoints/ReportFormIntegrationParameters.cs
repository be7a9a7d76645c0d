using TormeVex.Quotation;
using ZALDETIA.ActiveReports;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Parameters of the programming points raised from the report viewer's buttons: the report's
    /// document, and what the customer's code answers (a message to show, and whether it asks the user
    /// to add a contact to the quote).
    /// </summary>
    public class ReportFormIntegrationParameters : BaseQuoteProgrammingPointParams
    {
        public ReportFormIntegrationParameters(ActiveReportDocument document, clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
            Document = document;
        }

        public ActiveReportDocument Document { get; private set; }

        public string Message { get; set; }

        public bool DisplayAddContactMessage { get; set; }
    }
}
