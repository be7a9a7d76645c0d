/*
 * Parameter object that forwards the application object and quotation to its base and adds four
 * independent settable string slots.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class GetConfigurableFilterValuesForProductBuilderParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// The constructor assigns none of these four strings, so each starts null and any reader
        /// must allow for that.
        /// </summary>
        public string FilterOption1 { get; set; }
        public string FilterOption2 { get; set; }
        public string FilterOption3 { get; set; }
        public string FilterOption4 { get; set; }

        public GetConfigurableFilterValuesForProductBuilderParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote) { }
    }
}
