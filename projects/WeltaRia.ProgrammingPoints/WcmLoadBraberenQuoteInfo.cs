using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Hook parameters for loading a Braberen quote. ErrorMessage stays null until a hook
    /// assigns it.
    /// </summary>
    public class WcmLoadBraberenQuoteInfo : BaseQuoteProgrammingPointParams
    {
        public WcmLoadBraberenQuoteInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject,quote)
        {     
        }
        
        /// <summary>
        /// [Read/Write]
        /// </summary>
        public string ErrorMessage { get; set; }          
    }
}
