/*
 * Looks up a work order and its returned unit by number or ID, and reads, saves, deletes and links
 * returned units, each through one stored procedure via the class's Query, Scalar and Execute
 * helpers. SaveReturnedUnitInfo writes the server's new ID back into a unit that had none, so that
 * ID can then be passed to UpdateWorkOrderReturnedUnit to link the unit to a work order.
 */
using System;
using System.Data;
using System.Linq;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the receive returns scan.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The work order of the number, as rows of WorkOrderID and ReturnedUnitID.</summary>
        public virtual DataSet GetWorkOrderDataFromNumber(string WorkOrderNumber)
        {
            return QuerySet("GetWorkOrderDataFromNumber", "@WorkOrderNumber", WorkOrderNumber);
        }

        public virtual WorkOrder GetWorkOrderByOrderID(int WorkOrderID)
        {
            // The first row mapped to a WorkOrder, or null when the procedure returns no rows.
            return FillList<WorkOrder>(Query("GetWorkOrderByOrderID", "@WorkOrderID", WorkOrderID)).FirstOrDefault();
        }

        public virtual ReturnedUnit GetReturnedUnitInfo(int ReturnedUnitID)
        {
            // The first row mapped to a ReturnedUnit, or null when there is no such unit.
            return FillList<ReturnedUnit>(Query("GetReturnedUnitInfo", "@ReturnedUnitID", ReturnedUnitID)).FirstOrDefault();
        }

        /// <summary>Saves the returned unit; a new one takes the ID the server gives it.</summary>
        public virtual void SaveReturnedUnitInfo(ReturnedUnit Unit, ReturnedUnitSaveAction Action)
        {
            object id = Scalar("SaveReturnedUnitInfo", "@ReturnedUnitID", Unit.ReturnedUnitID, "@LineItemID", Unit.LineItemID, "@ReceivedDate", Unit.ReceivedDate,
                "@Reason", Unit.Reason, "@Comment", Unit.Comment, "@SaveAction", (int)Action);
            // Only a unit whose ID is 0 takes the answer. An existing unit keeps its ID whatever
            // comes back, and a null or DBNull answer leaves a new unit at 0.
            if (Unit.ReturnedUnitID == 0 && id != null && id != DBNull.Value)
                Unit.ReturnedUnitID = Convert.ToInt32(id);
        }

        public virtual void UpdateWorkOrderReturnedUnit(int WorkOrderID, int ReturnedUnitID)
        {
            Execute("UpdateWorkOrderReturnedUnit", "@WorkOrderID", WorkOrderID, "@ReturnedUnitID", ReturnedUnitID);
        }

        public virtual void DeleteReturnedUnitInfo(int ReturnedUnitID)
        {
            Execute("DeleteReturnedUnitInfo", "@ReturnedUnitID", ReturnedUnitID);
        }
    }
}
