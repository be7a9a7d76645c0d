/*
 * Inputs and result for ReDateWorkOrders: tagged work orders, configuration, application object
 * and data access go in, RefreshData comes out, though the base hook returns null.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    public class ReDateWorkOrderParams
    {
        public List<WorkOrderViewTag> WorkOrderViewTags { get; set; }
        public SchedulerConfiguration SchedulerConfig{ get; set; }
        public clsApplicationObject AppObject { get; set; }
        public BaseDataAccess DataAccess { get; set; }
    }

    public class ReDateWorkOrderResults
    {
        public bool RefreshData { get; set; }
    }
}
