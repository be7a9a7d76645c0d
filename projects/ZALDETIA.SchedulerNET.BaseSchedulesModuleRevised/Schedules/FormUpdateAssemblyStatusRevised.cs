// Written from its caller, the schedules screen (its Scan Barcode button): the scan that marks what is
// scanned complete, on ZALDETIA.SchedulerNET's work order status scan (whose work order, assembly and sales order options it keeps).
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormUpdateAssemblyStatusRevised : FormUpdateWorkOrderStatusRevised
    {
        public void Initialize(BaseDataAccess oDA, SchedulerConfiguration oConfig, clsApplicationObject oApp)
        {
            FormFromStatus = FormFrom.adFormCompleteWorkOrder;
            Initialize(oDA, oConfig, ScheduledStatus.ProductionComplete, oApp);
        }
    }
}
