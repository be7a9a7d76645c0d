using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised when a quote's lines are out of date, and why.</summary>
    public class LineItemsOutOfDateInfo : BaseQuoteProgrammingPointParams
    {
        public LineItemsOutOfDateInfo(clsApplicationObject appObject, clsQuotation quote, LineItemsOutOfDateReason reason) : base(appObject, quote)
        {
            OutOfDateReason = reason;
        }

        public LineItemsOutOfDateReason OutOfDateReason { get; set; }
    }
}
