/*
 * Inputs for BeforeReworkWorkOrder: the application object and the work order about to be
 * reworked.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.TrackingShared;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class BeforeReworkWorkOrderParams
    {
        public clsApplicationObject AppObject { get; set; }
        public WorkOrder WorkOrder { get; set; }
    }
}
