using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex.Scheduling;
using ZALDETIA.User;

namespace ZALDETIA.TrackingShared
{
    /// <summary>
    /// The tracking screens' data access (no given file holds it): work orders, assemblies and assembly
    /// sequences read from the scheduler (FENMERO) database by stored procedures named after the
    /// calls, with their values as parameters; rows fill the model by column name. Against no
    /// server a call fails with the SqlException of its connection, which the caller reports.
    /// </summary>
    public partial class TrackingDataAccess
    {
        private readonly string m_sConnectionString;
        private readonly int m_iCommandTimeOut;

        public TrackingDataAccess(string ConnectionString, int ResolutionHeight, int ResolutionWidth, int CommandTimeOut, clsUser User, bool DealerSystem)
        {
            m_sConnectionString = ConnectionString ?? string.Empty;
            m_iCommandTimeOut = CommandTimeOut;
        }

        /// <summary>As the six-argument one; the tracking window also hands in the work calendar, start date and ship date buffer settings.</summary>
        public TrackingDataAccess(string ConnectionString, int ResolutionHeight, int ResolutionWidth, int CommandTimeOut, clsUser User, bool DealerSystem,
            bool UseWorkCalendar, bool StartDateAutoOverRide, int ShipDateBufferDays)
            : this(ConnectionString, ResolutionHeight, ResolutionWidth, CommandTimeOut, User, DealerSystem)
        {
        }

        /// <summary>The line item of the number ("100-1 1of"), with its work orders; null when there is none.</summary>
        public LineItem GetLineItemNumBased(string LineItemNumber)
        {
            return ReadLineItem(QuerySet("GetLineItemNumBased", "@LineItemNumber", LineItemNumber));
        }

        public LineItem GetLineItemIDBased(Guid LineItemID)
        {
            return ReadLineItem(QuerySet("GetLineItemIDBased", "@LineItemID", LineItemID));
        }

        /// <summary>The line items of the sales order (quote), with their work orders.</summary>
        public List<LineItem> GetLineItemsForSalesOrder(Guid QuoteID)
        {
            DataSet result = QuerySet("GetLineItemsForSalesOrder", "@QuoteID", QuoteID);
            List<LineItem> items = new List<LineItem>();
            if (result.Tables.Count > 0)
                foreach (DataRow row in result.Tables[0].Rows)
                    items.Add(Fill(new LineItem(), row));
            if (result.Tables.Count > 1)
                foreach (DataRow row in result.Tables[1].Rows)
                    foreach (LineItem item in items)
                        if (item.LineItemID.Equals(row["LineItemID"]))
                            item.WorkOrders.Add(Fill(new WorkOrder(), row));
            return items;
        }

        public AssemblySequence GetAssemblySequenceIDBased(int AssemblySequenceID)
        {
            return ReadSequence(Query("GetAssemblySequenceIDBased", "@AssemblySequenceID", AssemblySequenceID));
        }

        /// <summary>The line item's assemblies, a row each with their Status (a byte, UpdateStatus), in the first table.</summary>
        public DataSet GetLineItemAssemblyStatus(LineItem LineItem)
        {
            return QuerySet("GetLineItemAssemblyStatus", "@LineItemID", LineItem.LineItemID);
        }

        /// <summary>The line item's unit configuration (its answers) as XML; empty when it has none.</summary>
        public string GetLineItemUnitConfigurationXML(Guid LineItemID)
        {
            DataTable table = Query("GetLineItemUnitConfigurationXML", "@LineItemID", LineItemID);
            return table.Rows.Count == 0 || table.Rows[0].IsNull(0) ? string.Empty : Convert.ToString(table.Rows[0][0]);
        }

        /// <summary>Sets the line item back to the production status and removes what tracking recorded for it.</summary>
        public void RollbackLineItemProductionStatus(Guid LineItemID, TormeVex.Quotation.ProductionStatus Status, string LineItemNumber, string SalesOrderNumber,
            string UserName, Guid MachineID)
        {
            QuerySet("RollbackLineItemProductionStatus", "@LineItemID", LineItemID, "@ProductionStatus", (int)Status, "@LineItemNumber", LineItemNumber,
                "@SalesOrderNumber", SalesOrderNumber, "@UserName", UserName, "@MachineID", MachineID);
        }

        /// <summary>The line item of the first result set, its work orders from the second; null when there is none.</summary>
        private LineItem ReadLineItem(DataSet result)
        {
            if (result.Tables.Count == 0 || result.Tables[0].Rows.Count == 0)
                return null;
            LineItem item = Fill(new LineItem(), result.Tables[0].Rows[0]);
            if (result.Tables.Count > 1)
                foreach (DataRow row in result.Tables[1].Rows)
                    item.WorkOrders.Add(Fill(new WorkOrder(), row));
            return item;
        }

        public Assembly GetAssembly(int AssemblyID)
        {
            DataTable table = Query("GetAssembly", "@AssemblyID", AssemblyID);
            return table.Rows.Count == 0 ? null : Fill(new Assembly(), table.Rows[0]);
        }

        /// <summary>The assembly sequence of the number, with its assembly; null when there is none.</summary>
        public AssemblySequence GetAssemblySequenceNumBased(int SequenceNumber)
        {
            return ReadSequence(Query("GetAssemblySequenceNumBased", "@SequenceNumber", SequenceNumber));
        }

        /// <summary>The assembly sequence that holds the part of the sequence number; null when there is none.</summary>
        public AssemblySequence GetAssemblyInstanceFromPartSequenceNumber(int PartSequenceNumber)
        {
            return ReadSequence(Query("GetAssemblyInstanceFromPartSequenceNumber", "@PartSequenceNumber", PartSequenceNumber));
        }

        public WorkOrder GetWorkOrderIDBased(int WorkOrderID)
        {
            return ReadWorkOrder(QuerySet("GetWorkOrderIDBased", "@WorkOrderID", WorkOrderID));
        }

        public WorkOrder GetWorkOrderNumBased(string WorkOrderNumber)
        {
            return ReadWorkOrder(QuerySet("GetWorkOrderNumBased", "@WorkOrderNumber", WorkOrderNumber.Trim()));
        }

        /// <summary>The schedules the work order's sequences of the assembly are on, a sequence and schedule a row.</summary>
        public virtual List<AssemblySequenceSchedule> GetAssemblySequenceSchedulesForWorkOrderAndAssembly(int WorkOrderID, int AssemblyID)
        {
            List<AssemblySequenceSchedule> schedules = new List<AssemblySequenceSchedule>();
            foreach (DataRow row in Query("GetAssemblySequenceSchedulesForWorkOrderAndAssembly", "@WorkOrderID", WorkOrderID, "@AssemblyID", AssemblyID).Rows)
            {
                AssemblySequenceSchedule schedule = Fill(new AssemblySequenceSchedule(), row);
                schedule.AssemblySequence = Fill(new AssemblySequence(), row);
                schedule.Schedule = Fill(new MasterSchedule(), row);
                schedules.Add(schedule);
            }
            return schedules;
        }

        /// <summary>The scans of the assembly sequence on the master schedule.</summary>
        public virtual List<TrackingHistory> GetAssemblySequenceScheduleHistory(int AssemblySequenceID, int MasterScheduleID)
        {
            return ReadHistory(Query("GetAssemblySequenceScheduleHistory", "@AssemblySequenceID", AssemblySequenceID, "@MasterScheduleID", MasterScheduleID));
        }

        /// <summary>The scans of the assembly sequence on the master schedule, as the schedule's history keeps them.</summary>
        public virtual List<TrackingHistory> GetAssemblyToMasterScheduleHistory(int AssemblySequenceID, int MasterScheduleID)
        {
            return ReadHistory(Query("GetAssemblyToMasterScheduleHistory", "@AssemblySequenceID", AssemblySequenceID, "@MasterScheduleID", MasterScheduleID));
        }

        private static List<TrackingHistory> ReadHistory(DataTable table)
        {
            List<TrackingHistory> history = new List<TrackingHistory>();
            foreach (DataRow row in table.Rows)
                history.Add(Fill(new TrackingHistory(), row));
            return history;
        }

        /// <summary>The work order of the first result set, its assemblies (as Assembly) from the second; null when there is none.</summary>
        private static WorkOrder ReadWorkOrder(DataSet result)
        {
            if (result.Tables.Count == 0 || result.Tables[0].Rows.Count == 0)
                return null;
            WorkOrder order = Fill(new WorkOrder(), result.Tables[0].Rows[0]);
            order.Assemblies = new ArrayList();
            if (result.Tables.Count > 1)
                foreach (DataRow row in result.Tables[1].Rows)
                    order.Assemblies.Add(Fill(new Assembly(), row));
            return order;
        }

        private static AssemblySequence ReadSequence(DataTable table)
        {
            if (table.Rows.Count == 0)
                return null;
            AssemblySequence sequence = Fill(new AssemblySequence(), table.Rows[0]);
            sequence.Assembly = Fill(new Assembly(), table.Rows[0]);
            return sequence;
        }

        protected internal DataTable Query(string procedure, params object[] parameters)
        {
            DataSet result = QuerySet(procedure, parameters);
            return result.Tables.Count > 0 ? result.Tables[0] : new DataTable();
        }

        /// <summary>The result sets of the stored procedure; the scheduler's tracking window reads its sales orders and shipments through it.</summary>
        protected internal virtual DataSet QuerySet(string procedure, params object[] parameters)
        {
            using (SqlConnection connection = new SqlConnection(m_sConnectionString))
            {
                connection.Open();
                SqlCommand command = new SqlCommand(procedure, connection) { CommandType = CommandType.StoredProcedure, CommandTimeout = m_iCommandTimeOut };
                for (int i = 0; i + 1 < parameters.Length; i += 2)
                    command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1] ?? DBNull.Value);
                DataSet result = new DataSet();
                new SqlDataAdapter(command).Fill(result);
                return result;
            }
        }

        /// <summary>The item filled from the row's columns of the same name (TormeVex.ModelData.Fill).</summary>
        protected internal static T Fill<T>(T item, DataRow row)
        {
            TormeVex.ModelData.Fill(item, row);
            return item;
        }
    }
}
