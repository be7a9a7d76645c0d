using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hooks around a quote's save. A hook may make the save a temporary one.</summary>
    public class SaveQuoteInfo : BaseQuoteProgrammingPointParams
    {
        public SaveQuoteInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }

        public SaveQuoteInfo(clsApplicationObject appObject, clsQuotation quote, bool temporarySave) : base(appObject, quote)
        {
            TemporarySave = temporarySave;
        }

        public bool TemporarySave { get; set; }
    }
}
