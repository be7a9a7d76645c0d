using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class SuggestionTriggeredActionParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// The <see cref="SuggestionInformation" /> for which triggered action has to be executed
        /// </summary>
        public SuggestionInformation SuggestionInformation { get; set; }

        /// <summary>
        /// Newly created <see cref="clsLineItemMaster" />
        /// </summary>
        public clsLineItemMaster NewLineItemMasterCreated { get; set; }
        /// <summary>
        /// Both properties start null because the constructor fills only the base context, so they
        /// hold values only once assigned.
        /// </summary>
        public SuggestionTriggeredActionParameters(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }
}
