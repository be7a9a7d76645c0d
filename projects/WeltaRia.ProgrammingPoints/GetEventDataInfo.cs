/*
 * Parameters for an event-data hook: quote context goes to the base, ErrorMessage starts null and
 * FilterOutInactiveTasks starts false.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class GetEventDataInfo : BaseQuoteProgrammingPointParams
    {
        public string ErrorMessage { get; set; }
        public bool FilterOutInactiveTasks { get; set; }

        public GetEventDataInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {
        }
    }
}
