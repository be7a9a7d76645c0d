using System.Collections;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Written from its caller (BatchControl, View Errors). The batches' errors in ZALDETIA.SchedulerNET's error list
    /// (FormViewErrors, which the complete queue monitor shows its errors in).
    /// </summary>
    public class FormViewBatchErrors : FormViewErrors
    {
        public void Initialize(BaseDataAccess DataAccess, ArrayList BatchIDs)
        {
            Initialize(DataAccess.GetBatchErrors(BatchIDs));
        }
    }
}
