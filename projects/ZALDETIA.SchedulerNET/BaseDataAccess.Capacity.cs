using System;
using System.Collections.Generic;
using System.Data;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers, 012's capacity screen (MainCapacityControl, FormChangeStart) and 082's release
    /// warnings (FormShowInventoryWarning); in no part.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>One purchased part the released assemblies use, as the release warnings' inventory grid binds it.</summary>
        public class InventoryReleaseWarningContent
        {
            public int ItemMasterId { get; set; }
            public string Code { get; set; }
            public double QtyUsed { get; set; }
            public double QtyAvailable { get; set; }
            public double QtyOnHand { get; set; }
            public double QtyOrdered { get; set; }
            public string OutstandingPurchaseOrderInfoString { get; set; }
        }

        #region Session values
        /// <summary>Stores the values under a new instance ID (each with the backend name that tells what they are) for the
        /// stored procedures that read them; the instance ID.</summary>
        public virtual Guid AddSessionSpecificValues(List<int> Values, string BackendName)
        {
            Guid instanceID = Guid.NewGuid();
            Execute("AddSessionSpecificValues", "@InstanceID", instanceID, "@BackendName", BackendName, "@Values", string.Join(",", Values));
            return instanceID;
        }

        /// <summary>Removes the values stored under the instance ID.</summary>
        public virtual void DeleteSessionSpecificValues(Guid InstanceID)
        {
            Execute("DeleteSessionSpecificValues", "@InstanceID", InstanceID);
        }
        #endregion

        #region Release warnings
        /// <summary>Stores the assembly instances of the session's assembly sequences on the master schedule under a new
        /// instance ID, which the two warning queries below read; the instance ID.</summary>
        public virtual Guid AddAssemblyInstancesToSessionForInventoryWarnings(Guid SessionID, int MasterScheduleID)
        {
            Guid instanceID = Guid.NewGuid();
            Execute("AddAssemblyInstancesToSessionForInventoryWarnings", "@SessionID", SessionID, "@InstanceID", instanceID, "@MasterScheduleID", MasterScheduleID);
            return instanceID;
        }

        /// <summary>The purchased parts the session's assemblies use more of than inventory has available.</summary>
        public virtual List<InventoryReleaseWarningContent> GetInventoryPartTotalsUsedFromAssemblySequences(Guid InstanceID, int MasterScheduleID)
        {
            return FillList<InventoryReleaseWarningContent>(Query("GetInventoryPartTotalsUsedFromAssemblySequences", "@InstanceID", InstanceID, "@MasterScheduleID", MasterScheduleID));
        }

        /// <summary>The special order parts of the session's assemblies not yet received (with their purchase order, if any).</summary>
        public virtual DataSet GetSpecialOrderPartsNotReceivedFromAssemblySequences(Guid InstanceID, int MasterScheduleID)
        {
            return QuerySet("GetSpecialOrderPartsNotReceivedFromAssemblySequences", "@InstanceID", InstanceID, "@MasterScheduleID", MasterScheduleID);
        }

        /// <summary>The purchase orders the part sequence is on.</summary>
        public virtual DataTable GetPurchaseOrderInfo(int PartSequenceID)
        {
            return Query("GetPurchaseOrderInfo", "@PartSequenceID", PartSequenceID);
        }
        #endregion
    }
}
