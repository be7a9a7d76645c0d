// Written from its callers (ZALDETIA.BaseQuoteHeaderCustomControl's BrileLinControl).
namespace ZALDETIA.IASIQuoteHeader
{
    /// <summary>What a custom header control is filled from.</summary>
    public interface IBaseQuoteHeaderCustomControlParams
    {
        /// <summary>The XML the control wrote for the quote (its QuoteHeaderXML); empty for a new quote.</summary>
        string CustomXML { get; }
    }

    public class BaseQuoteHeaderCustomControlParams : IBaseQuoteHeaderCustomControlParams
    {
        public BaseQuoteHeaderCustomControlParams(string customXML)
        {
            CustomXML = customXML;
        }

        public string CustomXML { get; private set; }
    }
}
