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
    /// The tracking screens' data access (no part holds it): work orders, assemblies and assembly
    /// sequences read from the scheduler (FENMERO) database by stored procedures named after the
    /// calls, with their values as parameters; rows fill the model by column name. Against no
    /// server a call fails with the SqlException of its connection, which the caller reports.
    /// </summary>
    public class TrackingDataAccess
    {
        private readonly string m_sConnectionString;
        private readonly int m_iCommandTimeOut;

        public TrackingDataAccess(string ConnectionString, int ResolutionHeight, int ResolutionWidth, int CommandTimeOut, clsUser User, bool DealerSystem)
        {
            m_sConnectionString = ConnectionString ?? string.Empty;
            m_iCommandTimeOut = CommandTimeOut;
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

        private DataTable Query(string procedure, params object[] parameters)
        {
            DataSet result = QuerySet(procedure, parameters);
            return result.Tables.Count > 0 ? result.Tables[0] : new DataTable();
        }

        private DataSet QuerySet(string procedure, params object[] parameters)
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
        private static T Fill<T>(T item, DataRow row)
        {
            TormeVex.ModelData.Fill(item, row);
            return item;
        }
    }
}
