/*
 * Parameter object that forwards the application object and quotation to its base and adds two
 * settable properties, a BaseQuoteHeaderAvailableData instance and an XmlNode.
 */
using System.Xml;
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;
using TormeVex;

namespace WeltaRia.ProgrammingPoints
{
    public class FilterBaseQuoteHeaderAvailableDataParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// The constructor does not assign this property or QuoteHeaderDataNode, so both stay null
        /// until a caller sets them.
        /// </summary>
        public BaseQuoteHeaderAvailableData AvailableData { get; set; }

        public XmlNode QuoteHeaderDataNode { get; set; }

        public FilterBaseQuoteHeaderAvailableDataParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
}
