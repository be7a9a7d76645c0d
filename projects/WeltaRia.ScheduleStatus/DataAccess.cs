/*
 * Loads, in one query session, the line items, work orders, schedules and special-order parts of a
 * single quote from the scheduler database. GetData opens one connection and passes it to the four
 * Get methods, which each run a parameterized query and return a standalone table. GetData then
 * links the tables into a parent-child hierarchy: line items to work orders, and work orders to
 * both schedules and parts. Callers receive a disconnected DataSet that no longer needs the
 * connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRia.ScheduleStatus
{
	public class DataAccess
	{
		string sBrabeRenConnection;
		string sSchedulerConnection;

		/// <summary>
		/// Stores the two connection strings; GetData opens only the scheduler one.
		/// </summary>
		public DataAccess(string BrabeRenConnection, string SchedulerConnection)
		{
			sBrabeRenConnection = BrabeRenConnection;
			sSchedulerConnection = SchedulerConnection;
		}

		public DataSet GetData(Guid QuoteID)
		{
			DataSet ds = new DataSet();
			// The caller does not supply a connection here: GetData owns it, opening it for all
			// four queries and closing it in the finally block.
			SqlConnection conn = new SqlConnection(sSchedulerConnection);
			conn.Open();
			try
			{

			// The order of these adds fixes the table indexes 0 to 3 that the relation code below
			// looks up by position, so reordering them changes which tables get linked.
			ds.Tables.Add(GetLineItems(QuoteID, conn));
			ds.Tables.Add(GetWorkOrders(QuoteID, conn));
			ds.Tables.Add(GetSchedules(QuoteID, conn));
			ds.Tables.Add(GetSpecialOrderParts(QuoteID, conn));

			DataColumn parentColumn = ds.Tables[0].Columns["LineItemID"];
			DataColumn childColumn = ds.Tables[1].Columns["LineItemID"];
			// With constraints on by default, this makes LineItemID unique in the parent table. If
			// two line-item rows share an ID, adding the relation throws.
			DataRelation relation = new DataRelation("WorkOrders", parentColumn, childColumn);
			ds.Relations.Add(relation);

			parentColumn = ds.Tables[1].Columns["WorkOrderID"];
			childColumn = ds.Tables[2].Columns["WorkOrderID"];
			relation = new DataRelation("Schedules", parentColumn, childColumn);
			ds.Relations.Add(relation);

			parentColumn = ds.Tables[1].Columns["WorkOrderID"];
			childColumn = ds.Tables[3].Columns["WorkOrderID"];
			relation = new DataRelation("Parts", parentColumn, childColumn);
			ds.Relations.Add(relation);

			}
			finally
			{
				// Runs even when a query or relation throws, so the connection is closed before
				// the exception propagates and no DataSet is returned.
				conn.Close();
			}

			return ds;
		}

		public DataTable GetLineItems(Guid QuoteID, SqlConnection conn)
		{
			string select = "select Distinct LineItemID, LIMNumber, LINumber from workorders where quoteid = @QuoteID";

			SqlCommand cmd = new SqlCommand(select, conn);
			cmd.CommandType = CommandType.Text;
			// The Guid is sent as its string form, for example
			// "xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx".
			cmd.Parameters.AddWithValue("@QuoteID", QuoteID.ToString());
			SqlDataAdapter adapter = new SqlDataAdapter(cmd);
			DataSet ds = new DataSet();
			// Fill the dataset.
			adapter.Fill(ds, "LineItems");

			// Clone copies the schema and the "LineItems" table name but not the rows. The loop
			// then copies the values into a table outside the temporary DataSet, because a table
			// that already belongs to one DataSet cannot be added to another in GetData.
			DataTable dt = ds.Tables[0].Clone();
			foreach (DataRow dr in ds.Tables[0].Rows)
			{
				dt.Rows.Add(dr.ItemArray);
			}
			
			return dt;
		}

		public DataTable GetWorkOrders(Guid QuoteID, SqlConnection conn)
		{
			// Rows come back sorted by WorkOrderNumber, which is the order the copied table keeps.
			string select = "select LineItemID, WorkOrderID, WorkOrderNumber from workorders where quoteid = @QuoteID order by WorkOrderNumber";

			SqlCommand cmd = new SqlCommand(select, conn);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@QuoteID", QuoteID.ToString());
			SqlDataAdapter adapter = new SqlDataAdapter(cmd);
			DataSet ds = new DataSet();
			// Fill the dataset.
			adapter.Fill(ds, "WorkOrders");

			DataTable dt = ds.Tables[0].Clone();
			foreach (DataRow dr in ds.Tables[0].Rows)
			{
				dt.Rows.Add(dr.ItemArray);
			}
			
			return dt;
		}

		public DataTable GetSchedules(Guid QuoteID, SqlConnection conn)
		{
			// Only schedules of work orders on this quote are returned; MasterSchedule supplies
			// the display Name for each one.
			string select = "select WorkOrderToMasterSchedule.WorkOrderID, MasterSchedule.Name, WorkOrderToMasterSchedule.StartDate, WorkOrderToMasterSchedule.Status from WorkOrderToMasterSchedule inner join workorders on workorders.WorkOrderID = WorkOrderToMasterSchedule.WorkOrderID inner join MasterSchedule on MasterSchedule.MSID = WorkOrderToMasterSchedule.MasterScheduleID where WorkOrders.quoteid = @QuoteID";

			SqlCommand cmd = new SqlCommand(select, conn);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@QuoteID", QuoteID.ToString());
			SqlDataAdapter adapter = new SqlDataAdapter(cmd);
			DataSet ds = new DataSet();
			// Fill the dataset.
			adapter.Fill(ds, "Schedules");

			DataTable dt = ds.Tables[0].Clone();
			foreach (DataRow dr in ds.Tables[0].Rows)
			{
				dt.Rows.Add(dr.ItemArray);
			}
			
			return dt;
		}

		public DataTable GetSpecialOrderParts(Guid QuoteID, SqlConnection conn)
		{
			// Keeps only part sequences flagged SpecialOrder = 1. DISTINCT folds repeats that
			// arise when one part is reached through several assembly sequences.
			string select = "select distinct WorkOrders.WorkOrderID, Part.Code, PartSequence.Status from workorders inner join AssemblySequence on AssemblySequence.WorkOrderID = WorkOrders.WorkOrderID inner join Part on Part.ParentAssmID = AssemblySequence.AssemblyID inner join PartSequence on PartSequence.PartID = Part.PartID where WorkOrders.quoteid = @QuoteID and PartSequence.SpecialOrder = 1";

			SqlCommand cmd = new SqlCommand(select, conn);
			cmd.CommandType = CommandType.Text;
			cmd.Parameters.AddWithValue("@QuoteID", QuoteID.ToString());
			SqlDataAdapter adapter = new SqlDataAdapter(cmd);
			DataSet ds = new DataSet();
			// Fill the dataset.
			adapter.Fill(ds, "Parts");

			DataTable dt = ds.Tables[0].Clone();
			foreach (DataRow dr in ds.Tables[0].Rows)
			{
				dt.Rows.Add(dr.ItemArray);
			}
			
			return dt;
		}


	}
}
