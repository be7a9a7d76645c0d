using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.SchedulerNET.Tracking;
using ZALDETIA.User;

namespace ZALDETIA.TrackingShared
{
    /// <summary>
    /// The tracking screens' data access on the scheduler (FENMERO) database: an order's sales order,
    /// line items, work orders, assemblies, assembly sequences and schedules, each read by the stored
    /// procedure of its call's name. Against no server a call fails with the connection's SqlException.
    /// </summary>
    public class TrackingDataAccess
    {
        private readonly string m_sConnectionString;
        private readonly int m_iCommandTimeOut;
        private readonly clsUser m_oUser;

        public TrackingDataAccess(string ConnectionString, int ResolutionHeight, int ResolutionWidth, int CommandTimeOut, clsUser User, bool DealerSystem)
        {
            m_sConnectionString = ConnectionString ?? string.Empty;
            m_iCommandTimeOut = CommandTimeOut;
            m_oUser = User;
            this.ResolutionHeight = ResolutionHeight;
            this.ResolutionWidth = ResolutionWidth;
            this.DealerSystem = DealerSystem;
        }

        public TrackingDataAccess(string ConnectionString, int ResolutionHeight, int ResolutionWidth, int CommandTimeOut, clsUser User, bool DealerSystem,
            bool UseWorkCalendar, bool StartDateAutoOverRide, int ShipDateBufferDays)
            : this(ConnectionString, ResolutionHeight, ResolutionWidth, CommandTimeOut, User, DealerSystem)
        {
            this.UseWorkCalendar = UseWorkCalendar;
            this.StartDateAutoOverRide = StartDateAutoOverRide;
            this.ShipDateBufferDays = ShipDateBufferDays;
        }

        public int ResolutionHeight { get; private set; }
        public int ResolutionWidth { get; private set; }
        public bool DealerSystem { get; private set; }
        public bool UseWorkCalendar { get; private set; }
        public bool StartDateAutoOverRide { get; private set; }
        public int ShipDateBufferDays { get; private set; }

        private DataTable Query(string Procedure, params object[] Parameters)
        {
            using (SqlConnection connection = new SqlConnection(m_sConnectionString))
            {
                connection.Open();
                SqlCommand command = new SqlCommand(Procedure, connection) { CommandType = CommandType.StoredProcedure, CommandTimeout = m_iCommandTimeOut };
                BaseDataAccess.AddParameters(command, Parameters);
                DataTable table = new DataTable();
                new SqlDataAdapter(command).Fill(table);
                return table;
            }
        }

        private void Execute(string Procedure, params object[] Parameters)
        {
            using (SqlConnection connection = new SqlConnection(m_sConnectionString))
            {
                connection.Open();
                SqlCommand command = new SqlCommand(Procedure, connection) { CommandType = CommandType.StoredProcedure, CommandTimeout = m_iCommandTimeOut };
                BaseDataAccess.AddParameters(command, Parameters);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>The sequence of the row, with its assembly from the row's Assembly columns.</summary>
        private static AssemblySequence ToSequence(DataRow Row)
        {
            AssemblySequence sequence = BaseDataAccess.FillObject<AssemblySequence>(Row);
            BaseDataAccess.FillObject(sequence.Assembly, Row);
            return sequence;
        }

        private static AssemblySequence FirstSequence(DataTable Table)
        {
            return Table.Rows.Count == 0 ? null : ToSequence(Table.Rows[0]);
        }

        public SalesOrder GetSalesOrderIDBased(Guid QuoteID)
        {
            return BaseDataAccess.First<SalesOrder>(Query("GetSalesOrderIDBased", "@QuoteID", QuoteID));
        }

        public SalesOrder GetSalesOrderNumBased(string SalesOrderNumber)
        {
            return BaseDataAccess.First<SalesOrder>(Query("GetSalesOrderNumBased", "@SalesOrderNumber", SalesOrderNumber));
        }

        public List<LineItem> GetLineItemsForSalesOrder(Guid QuoteID)
        {
            return BaseDataAccess.FillList<LineItem>(Query("GetLineItemsForSalesOrder", "@QuoteID", QuoteID));
        }

        public LineItem GetLineItemIDBased(Guid LineItemID)
        {
            return BaseDataAccess.First<LineItem>(Query("GetLineItemIDBased", "@LineItemID", LineItemID));
        }

        /// <summary>The line item of its number, "line master-line" within its sales order.</summary>
        public LineItem GetLineItemNumBased(string LineItemNumber)
        {
            return BaseDataAccess.First<LineItem>(Query("GetLineItemNumBased", "@LineItemNumber", LineItemNumber));
        }

        public string GetLineItemUnitConfigurationXML(Guid LineItemID)
        {
            DataTable table = Query("GetLineItemUnitConfigurationXML", "@LineItemID", LineItemID);
            return table.Rows.Count == 0 ? string.Empty : Convert.ToString(table.Rows[0][0]);
        }

        /// <summary>The status of each assembly of the line item, one data set a work order.</summary>
        public List<DataSet> GetLineItemAssemblyStatus(LineItem Li)
        {
            DataSet set = new DataSet();
            set.Tables.Add(Query("GetLineItemAssemblyStatus", "@LineItemID", Li.LineItemID));
            return new List<DataSet> { set };
        }

        public void RollbackLineItemProductionStatus(Guid LineItemID, ProductionStatus Status, string LineItemNumber, string SalesOrderNumber, string UserName, Guid MachineID)
        {
            Execute("RollbackLineItemProductionStatus", "@LineItemID", LineItemID, "@Status", Status, "@LineItemNumber", LineItemNumber,
                "@SalesOrderNumber", SalesOrderNumber, "@UserName", UserName, "@MachineID", MachineID);
        }

        public List<WorkOrder> GetWorkOrdersForLineItem(Guid LineItemID)
        {
            return BaseDataAccess.FillList<WorkOrder>(Query("GetWorkOrdersForLineItem", "@LineItemID", LineItemID));
        }

        public WorkOrder GetWorkOrderIDBased(object WorkOrderID)
        {
            return BaseDataAccess.First<WorkOrder>(Query("GetWorkOrderIDBased", "@WorkOrderID", Convert.ToString(WorkOrderID)));
        }

        public WorkOrder GetWorkOrderNumBased(string WorkOrderNumber)
        {
            return BaseDataAccess.First<WorkOrder>(Query("GetWorkOrderNumBased", "@WorkOrderNumber", WorkOrderNumber));
        }

        public List<WorkOrder> GetWorkOrdersForShipment(int ShipmentNumber)
        {
            return BaseDataAccess.FillList<WorkOrder>(Query("GetWorkOrdersForShipment", "@ShipmentNumber", ShipmentNumber));
        }

        public Shipment GetShipmentByShipmentNumber(int ShipmentNumber)
        {
            return BaseDataAccess.First<Shipment>(Query("GetShipmentByShipmentNumber", "@ShipmentNumber", ShipmentNumber));
        }

        public Assembly GetAssembly(int AssemblyID)
        {
            return BaseDataAccess.First<Assembly>(Query("GetAssembly", "@AssemblyID", AssemblyID));
        }

        public List<AssemblySequence> GetAssemblySequencesForWorkOrder(object WorkOrderID)
        {
            List<AssemblySequence> sequences = new List<AssemblySequence>();
            foreach (DataRow row in Query("GetAssemblySequencesForWorkOrder", "@WorkOrderID", Convert.ToString(WorkOrderID)).Rows)
                sequences.Add(ToSequence(row));
            return sequences;
        }

        public AssemblySequence GetAssemblySequenceIDBased(int AssemblySequenceID)
        {
            return FirstSequence(Query("GetAssemblySequenceIDBased", "@AssemblySequenceID", AssemblySequenceID));
        }

        public AssemblySequence GetAssemblySequenceNumBased(int SequenceNumber)
        {
            return FirstSequence(Query("GetAssemblySequenceNumBased", "@SequenceNumber", SequenceNumber));
        }

        public AssemblySequence GetAssemblyInstanceFromPartSequenceNumber(int PartSequenceNumber)
        {
            return FirstSequence(Query("GetAssemblyInstanceFromPartSequenceNumber", "@PartSequenceNumber", PartSequenceNumber));
        }

        public DataTable GetPartSequencesForAssemblySequence(int AssemblySequenceID)
        {
            return Query("GetPartSequencesForAssemblySequence", "@AssemblySequenceID", AssemblySequenceID);
        }

        /// <summary>Where each sequence of the work order's assembly is scheduled, with the schedule's name and the sequence's status there.</summary>
        public List<AssemblySequenceSchedule> GetAssemblySequenceSchedulesForWorkOrderAndAssembly(object WorkOrderID, int AssemblyID)
        {
            List<AssemblySequenceSchedule> schedules = new List<AssemblySequenceSchedule>();
            foreach (DataRow row in Query("GetAssemblySequenceSchedulesForWorkOrderAndAssembly", "@WorkOrderID", Convert.ToString(WorkOrderID), "@AssemblyID", AssemblyID).Rows)
            {
                AssemblySequenceSchedule schedule = BaseDataAccess.FillObject<AssemblySequenceSchedule>(row);
                schedule.AssemblySequence = ToSequence(row);
                BaseDataAccess.FillObject(schedule.Schedule, row);
                schedules.Add(schedule);
            }
            return schedules;
        }

        /// <summary>The start dates of the assembly sequences on the master schedules, for the start date calendar.</summary>
        public DataTable GetAssemblyStartDateDetails(List<int> AssemblySequenceIDs, List<int> MasterScheduleIDs)
        {
            return Query("GetAssemblyStartDateDetails", "@AssemblySequenceIDs", AssemblySequenceIDs, "@MasterScheduleIDs", MasterScheduleIDs);
        }

        public DataTable GetAssemblyStartDateDetailsForMultipleWorkOrders(List<int> WorkOrderIDs)
        {
            return Query("GetAssemblyStartDateDetailsForMultipleWorkOrders", "@WorkOrderIDs", WorkOrderIDs);
        }
    }
}
