/*
 * Serves the rework scan. It reads rework codes, back-order reasons, employees, and assembly
 * instances and sequences, and it runs the rework, rush, back-order and status procedures against
 * a work order. Lists of IDs go to the server as one comma-joined string. ReworkAssemblies is the
 * exception: it passes its caret-terminated string through unchanged.
 * GetPartSequencesForNonRejectedAssemblies folds the flat rows it gets back into one list of part
 * sequence IDs per assembly instance. Those IDs can then be split between the two lists handed to
 * SetPartSequenceReusePartBit.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the rework scan.</summary>
    public partial class BaseDataAccess
    {
        public virtual List<ReworkCode> GetAllReworkCodes()
        {
            return FillList<ReworkCode>(Query("GetAllReworkCodes"));
        }

        /// <summary>The back-order reasons, in a table named BackOrderReasons (BackOrderReasonID, Reason).</summary>
        public virtual DataSet LoadAllBackOrderReasons()
        {
            DataSet result = QuerySet("LoadAllBackOrderReasons");
            // The table is renamed only when the procedure returned one, so callers looking up
            // "BackOrderReasons" get nothing from an empty result.
            if (result.Tables.Count > 0)
                result.Tables[0].TableName = "BackOrderReasons";
            return result;
        }

        public virtual List<Employee> GetAllEmployees()
        {
            return FillList<Employee>(Query("GetAllEmployees"));
        }

        /// <summary>Reworks all assemblies of the work order.</summary>
        public virtual void ReworkWorkOrder(int WorkOrderID, int ReworkCode, string Comment, string Cause, bool ReuseParts, int AuthorizingID, Guid UserID, Guid MachineID, bool BackOrder)
        {
            // Every argument goes to the procedure unchanged, and nothing is read back.
            Execute("ReworkWorkOrder", "@WorkOrderID", WorkOrderID, "@ReworkCode", ReworkCode, "@Comment", Comment, "@Cause", Cause, "@ReuseParts", ReuseParts,
                "@AuthorizingID", AuthorizingID, "@UserID", UserID, "@MachineID", MachineID, "@BackOrder", BackOrder);
        }

        /// <summary>Reworks the assemblies of the list (IDs each followed by "^") of the work order.</summary>
        public virtual void ReworkAssemblies(string AssemblyIDs, int WorkOrderID, int ReworkCode, string Comment, string Cause, bool ReuseParts, int AuthorizingID, Guid UserID, Guid MachineID, bool BackOrder)
        {
            Execute("ReworkAssemblies", "@AssemblyIDs", AssemblyIDs, "@WorkOrderID", WorkOrderID, "@ReworkCode", ReworkCode, "@Comment", Comment, "@Cause", Cause,
                "@ReuseParts", ReuseParts, "@AuthorizingID", AuthorizingID, "@UserID", UserID, "@MachineID", MachineID, "@BackOrder", BackOrder);
        }

        public virtual List<int> GetAssemblyInstanceNumbersForWorkOrderAndAssembly(int WorkOrderID, int AssemblyID)
        {
            // Takes the first column of each row as an int, keeping the procedure's row order.
            return Query("GetAssemblyInstanceNumbersForWorkOrderAndAssembly", "@WorkOrderID", WorkOrderID, "@AssemblyID", AssemblyID)
                .Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r[0])).ToList();
        }

        /// <summary>The assembly sequences of the assembly in the work order (AssemblySequenceID, SequenceNumber, Status, IsReject).</summary>
        public virtual DataTable GetAssemblySequencesForWorkOrderAndAssembly(int WorkOrderID, int AssemblyID)
        {
            return Query("GetAssemblySequencesForWorkOrderAndAssembly", "@WorkOrderID", WorkOrderID, "@AssemblyID", AssemblyID);
        }

        public virtual void RushWorkOrder(int WorkOrderID, bool Rush)
        {
            Execute("RushWorkOrder", "@WorkOrderID", WorkOrderID, "@Rush", Rush);
        }

        public virtual void AddBackOrderReasonToWorkOrders(List<int> WorkOrderIDs, int BackOrderReasonID, string Comment, int ShipmentID)
        {
            // Makes one call per work order ID with the same reason, comment and shipment. An
            // empty list makes no call, and a duplicated ID is sent twice.
            foreach (int id in WorkOrderIDs)
                Execute("AddBackOrderReasonToWorkOrder", "@WorkOrderID", id, "@BackOrderReasonID", BackOrderReasonID, "@Comment", Comment, "@ShipmentID", ShipmentID);
        }

        public virtual void CalculateWOManufacturingStatus(int WorkOrderID)
        {
            Execute("CalculateWOManufacturingStatus", "@WorkOrderID", WorkOrderID);
        }

        public virtual List<ReworkPartInfo> GetReworkPartInfo(int AssemblySequenceID)
        {
            return FillList<ReworkPartInfo>(Query("GetReworkPartInfo", "@AssemblySequenceID", AssemblySequenceID));
        }

        /// <summary>The part sequences of each non-rejected instance of the assemblies, from rows of AssemblyInstanceID and PartSequenceID.</summary>
        public virtual List<ReworkAssemblyParts> GetPartSequencesForNonRejectedAssemblies(int WorkOrderID, List<int> AssemblyIDs)
        {
            List<ReworkAssemblyParts> result = new List<ReworkAssemblyParts>();
            // The assembly IDs travel as one comma-joined string; for example, [4, 9] is sent as
            // "4,9".
            foreach (DataRow row in Query("GetPartSequencesForNonRejectedAssemblies", "@WorkOrderID", WorkOrderID, "@AssemblyIDs", string.Join(",", AssemblyIDs)).Rows)
            {
                int instance = Convert.ToInt32(row["AssemblyInstanceID"]);
                // Searches the groups built so far, so rows of one instance need not be adjacent.
                // For example, rows (7,100), (8,200), (7,101) give instance 7 with [100, 101] and
                // instance 8 with [200], in first-seen order.
                ReworkAssemblyParts parts = result.FirstOrDefault(p => p.AssemblyInstanceID == instance);
                if (parts == null)
                    result.Add(parts = new ReworkAssemblyParts { AssemblyInstanceID = instance });
                // Part sequence IDs are appended as they come, so a repeated row adds the same ID
                // twice.
                parts.PartSequenceIDs.Add(Convert.ToInt32(row["PartSequenceID"]));
            }
            return result;
        }

        public virtual void SetPartSequenceReusePartBit(List<int> Reuse, List<int> NoReuse)
        {
            // Both lists are comma-joined; for example, Reuse [3, 5] and NoReuse [6] are sent as
            // "3,5" and "6".
            Execute("SetPartSequenceReusePartBit", "@Reuse", string.Join(",", Reuse), "@NoReuse", string.Join(",", NoReuse));
        }
    }
}
