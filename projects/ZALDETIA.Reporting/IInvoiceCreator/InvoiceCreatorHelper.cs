// The invoice creators' helper (namespace ZALDETIA.IInvoiceCreator), which no given file holds: the member
// TalsaVel's PDF export calls for the data file a report reads.
using System.IO;

namespace ZALDETIA.IInvoiceCreator
{
    public static class InvoiceCreatorHelper
    {
        /// <summary>A new, empty file to write a report's data to (one already there is replaced).</summary>
        public static Stream GetReportSaveToFileStream(FileInfo File)
        {
            return File.Create();
        }
    }
}
