using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Functions a customer's programming points may offer to the report viewer's external application button.</summary>
    public interface IExtraFunctions
    {
        /// <summary>Writes the quote to the file at ExportFilePath.</summary>
        void CreateFileFromQuote(clsQuotation Quote, string ExportFilePath, clsApplicationObject AppObject);
    }
}
