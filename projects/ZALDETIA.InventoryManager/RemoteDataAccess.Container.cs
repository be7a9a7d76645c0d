/*
 * Reads and writes container-to-item inventory records, variance reasons and cost history in one
 * of two database layouts, chosen on each call by m_oSchedulerConfig.UseFENMEROSchema. Public
 * methods take IDs as strings, check that flag, and convert the IDs to int for the FENMERO layout
 * or to Guid otherwise before calling a private overload. The int overloads get a connection from
 * GetFENMEROConn, mostly call stored procedures, show any exception in an ErrorHandler dialog and
 * return what they had collected so far. The Guid overloads qualify tables with
 * m_sSchedulerDatabase, run through ExecuteRecord, ExecuteScalar or OpenConnection, and have no
 * catch block of their own.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;

using System.Windows.Forms;

using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.InventoryManager {

	public partial class RemoteDataAccess {
		#region Data Access Helper Methods

		/// <summary>
		/// FENMERO-schema save. A failure is shown in the dialog and swallowed, so the caller cannot
		/// tell whether the row was written.
		/// </summary>
		private void SaveContainerToItem
			(int ItemID
			, int ContainerID
			, int Type
			, double QtyOnHand
			, int LocationID
			) {
			// Both variables are declared before the try so that the finally block can reach the
			// connection after a failure at any step.
			SqlConnection oConnection = null;
			SqlCommand oCommand = null;
			try {
				// The connection is fetched inside the try, so a failure to get it also goes to
				// the error dialog instead of to the caller.
				oConnection = GetFENMEROConn();
				oCommand = new SqlCommand("SaveContainerToItem", oConnection);
				
				oCommand.CommandType = CommandType.StoredProcedure;
				CreateParams(ref oCommand, "@ItemID", SqlDbType.Int, ItemID);
				CreateParams(ref oCommand, "@ContainerID", SqlDbType.Int, ContainerID);
				// The Type argument is sent as @ItemType, the same parameter name the Guid
				// overload uses.
				CreateParams(ref oCommand, "@ItemType", SqlDbType.Int, Type);
				CreateParams(ref oCommand, "@QtyOnHand", SqlDbType.Float, QtyOnHand);
				CreateParams(ref oCommand, "@LocationID", SqlDbType.Int, LocationID);
				SetCommandTimeout(ref oCommand);
				oCommand.ExecuteNonQuery();
			} catch (Exception ex) {
				ErrorHandler err = new ErrorHandler(ex);
				err.ShowDialog();
				err.Dispose();
			} finally {
				if (oConnection != null) {
					oConnection.Close();
					oConnection.Dispose();
				}
			}
		}

		/// <summary>
		/// Guid-layout save. The connection is opened before the try, so a failure to open it
		/// reaches the caller and no finally runs. With no catch here, a procedure failure also
		/// reaches the caller, unlike the int overload.
		/// </summary>
		private void SaveContainerToItem
		(Guid ItemID
			, Guid ContainerID
			, int Type
			, double QtyOnHand
			, Guid LocationID
			) {
			SqlConnection oConnection = null;
			OpenConnection(ref oConnection, m_sConnectionString);
			try {
			SqlCommand oCommand = new SqlCommand("SaveContainerToItem", oConnection);

			oCommand.Parameters.Add("@ItemID", SqlDbType.UniqueIdentifier).Value = ItemID;
			oCommand.Parameters.Add("@ContainerID", SqlDbType.UniqueIdentifier).Value = ContainerID;
			oCommand.Parameters.Add("@ItemType", SqlDbType.Int).Value = Type;
			oCommand.Parameters.Add("@QtyOnHand", SqlDbType.Float).Value = QtyOnHand;
			oCommand.Parameters.Add("@LocationID", SqlDbType.UniqueIdentifier).Value = LocationID;

			// The procedure is also given the scheduler database name, m_sSchedulerDatabase, as a
			// VarChar(50) parameter.
			oCommand.Parameters.Add("@SchedulerDatabase", SqlDbType.VarChar, 50).Value = m_sSchedulerDatabase;

			oCommand.CommandTimeout = CommandTimeOut;
			oCommand.CommandType = CommandType.StoredProcedure;
			oCommand.ExecuteNonQuery();
			} finally {
				// Runs whether or not ExecuteNonQuery threw, so the connection opened above is
				// always closed.
				CloseConnection(ref oConnection);
			}
		}

		/// <summary>
		/// Picks the overload for the configured layout. Under the FENMERO schema ContainerID must
		/// parse as an int; otherwise it must be a GUID string. A parse failure is thrown here,
		/// outside any error dialog. Convert.ToInt32(null) gives 0, while new Guid(null) throws.
		/// </summary>
		public ArrayList SearchAssemblyWO(string strLike, string IDs, string ContainerID, ItemTypeInventoryTransfer Type, bool Exist)
		{
			if (m_oSchedulerConfig.UseFENMEROSchema)
			{
				return this.SearchAssemblyWO(strLike, IDs, System.Convert.ToInt32(ContainerID), Type, Exist);
			}
			else
			{
				return this.SearchAssemblyWO(strLike, IDs, new Guid(ContainerID), Type, Exist);				
			}
		}
		
		/// <summary>
		/// Turns a comma-separated ID list into a list of quoted SQL literals. Each part is
		/// trimmed, one enclosing pair of quotes is removed, and inner quotes are doubled. Example:
		/// "12, 'ab', o'k" gives "'12','ab','o''k'". Null or "" gives "". An empty part such as the
		/// middle of "1,,2" becomes ''.
		/// </summary>
		private static string QuoteIdList(string IDs)
		{
			if (string.IsNullOrEmpty(IDs))
				return string.Empty;
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach (string part in IDs.Split(',')) {
				string id = part.Trim();
				// The length test stops a lone "'" from being treated as an enclosing pair.
				// Removing the pair lets callers pass IDs that are already quoted without getting
				// a second layer of quotes.
				if (id.Length >= 2 && id[0] == '\'' && id[id.Length - 1] == '\'')
					id = id.Substring(1, id.Length - 2);
				if (sb.Length > 0)
					sb.Append(',');
				// Doubling an apostrophe keeps it inside its literal, so o'k is stored as 'o''k'
				// and does not end the literal early.
				sb.Append('\'').Append(id.Replace("'", "''")).Append('\'');
			}
			return sb.ToString();
		}

		/// <summary>
		/// Search for the FENMERO schema. The IDs of everything the procedure returns for this
		/// container and type are appended to the caller's IDs. Exist then keeps only those IDs
		/// (IN) or excludes them (NOT IN). Only Assemblies and WorkOrders produce results; other
		/// types return an empty list. When the combined list is empty the ID filter is left out,
		/// so every number matching strLike is returned.
		/// </summary>
		private ArrayList SearchAssemblyWO(string strLike, string IDs, int ContainerID, ItemTypeInventoryTransfer Type, bool Exist)
		{
			// Normalising first gives the appended IDs below the same quoted form. It also turns a
			// null IDs into "", which the empty checks further down depend on.
			IDs = QuoteIdList(IDs);
			ArrayList result = new ArrayList();
			DataTable ocDataTable = null;

			SqlConnection oConn = null;
			SqlCommand oCmd = null;
			SqlDataAdapter cmd = null;
			string sqlStmt = string.Empty;
			
			try {
				oConn = GetFENMEROConn();
				ocDataTable = new DataTable();
				oCmd = new SqlCommand("GetContainersToItemsInfoForSearchAssemblyWOs", oConn);
				oCmd.CommandType = CommandType.StoredProcedure;
				CreateParams(ref oCmd, "@ContainerID", SqlDbType.Int, ContainerID);
				// The enum is sent as TinyInt. Convert.ToByte throws OverflowException for a value
				// above 255, and that exception is shown by the dialog below.
				CreateParams(ref oCmd, "@ItemType", SqlDbType.TinyInt, Convert.ToByte(Type));
				SetCommandTimeout(ref oCmd);
				cmd = new SqlDataAdapter(oCmd);
				cmd.Fill(ocDataTable);
				

				if (ocDataTable.Rows.Count > 0)
				{
					foreach (DataRow dr in ocDataTable.Rows) {
						// The first ID gets no leading comma, and each later row adds ",'id'".
						// Example: caller IDs "'5'" plus Assemblies rows 7 and 9 give
						// "'5','7','9'".
						if (IDs == "")
						{
							// The column read depends on Type: AssemblyInstanceID, ContainerID,
							// ItemMasterID or WorkOrderID.
							switch (Type)
							{
									
								case ItemTypeInventoryTransfer.Assemblies:
									IDs = "'" + dr["AssemblyInstanceID"].ToString() + "'";
									break;
								case ItemTypeInventoryTransfer.WorkCell:
									IDs = "'" + dr["ContainerID"].ToString() + "'";
									break;
								case ItemTypeInventoryTransfer.Item:
									IDs = "'" + dr["ItemMasterID"].ToString()+ "'";
									break;
								case ItemTypeInventoryTransfer.WorkOrders:
									IDs = "'" + dr["WorkOrderID"].ToString()+ "'";
									break;
							}
						}
						else
						{
							switch (Type)
							{
								case ItemTypeInventoryTransfer.Assemblies:
									IDs = IDs + ",'" + dr["AssemblyInstanceID"].ToString() + "'";
									break;
								case ItemTypeInventoryTransfer.WorkCell:
									IDs = IDs + ",'" + dr["ContainerID"].ToString() + "'";
									break;
								case ItemTypeInventoryTransfer.Item:
									IDs = IDs + ",'" + dr["ItemMasterID"].ToString() + "'";
									break;
								case ItemTypeInventoryTransfer.WorkOrders:
									IDs = IDs + ",'" + dr["WorkOrderID"].ToString() + "'";
									break;
							}
						}
					}
				}
				
				switch (Type)
				{
					case ItemTypeInventoryTransfer.Assemblies:
						sqlStmt = "SELECT dbo.AssemblyInstances.AssemblyInstanceID, dbo.AssemblyInstances.InstanceNumber, dbo.Assemblies.Name "
							+ "FROM dbo.AssemblyInstances WITH (NOLOCK) "
							+ "INNER JOIN dbo.Assemblies WITH(NOLOCK) ON dbo.AssemblyInstances.AssemblyID = dbo.Assemblies.AssemblyID "
							+ "WHERE ";
						if(IDs != ""){
							if(!Exist)
								sqlStmt += "dbo.AssemblyInstances.AssemblyInstanceID NOT IN (" + IDs + ") AND ";
							else
								sqlStmt += "dbo.AssemblyInstances.AssemblyInstanceID IN (" + IDs + ") AND ";
						}
						// strLike is sent as a parameter and wrapped in % on the server, so it
						// matches anywhere in the number: "12" matches 12, 112 and 1203. A null
						// strLike becomes "", which matches every row.
						sqlStmt += "dbo.AssemblyInstances.InstanceNumber LIKE '%' + @strLike + '%' ORDER BY AssemblyInstances.InstanceNumber";
						
						// A fresh table keeps the procedure's rows out of this result. The same
						// connection, oConn, is used for this second query.
						ocDataTable = new DataTable();
						oCmd = new SqlCommand(sqlStmt, oConn);
						oCmd.CommandType = CommandType.Text;
						CreateParams(ref oCmd, "@strLike", SqlDbType.VarChar, strLike ?? string.Empty);
						SetCommandTimeout(ref oCmd);
						cmd = new SqlDataAdapter(oCmd);
						cmd.Fill(ocDataTable);
						foreach (DataRow dr in ocDataTable.Rows) {
							AssemblySequence oAssembly = new AssemblySequence();
							oAssembly.AssemblySequenceID = Convert.ToString(dr["AssemblyInstanceID"]);
							oAssembly.AssemblyName = dr["Name"].ToString();
							// The direct cast requires InstanceNumber to come back as a non-null
							// int. Otherwise InvalidCastException goes to the dialog, and result
							// keeps only the items added before that row.
							oAssembly.SequenceNumber = (int)dr["InstanceNumber"];
							result.Add(oAssembly);
						}
						break;
					case ItemTypeInventoryTransfer.WorkOrders:
						sqlStmt = "SELECT dbo.WorkOrders.WorkOrderID, dbo.WorkOrders.WorkOrderNumber, LI.Description "
							+ "FROM dbo.WorkOrders WITH (NOLOCK) "
							+ "INNER JOIN dbo.LineItems LI WITH (NOLOCK) ON WorkOrders.LineItemID = LI.LineItemID "
							+ "WHERE ";
						if(IDs != "")
						{
							if(!Exist)
								sqlStmt += "dbo.WorkOrders.WorkOrderID NOT IN (" + IDs + ") AND ";
							else
								sqlStmt += "dbo.WorkOrders.WorkOrderID IN (" + IDs + ") AND ";
						}
						sqlStmt += "dbo.WorkOrders.WorkOrderNumber LIKE '%' + @strLike + '%' ORDER BY dbo.WorkOrders.WorkOrderNumber";

						ocDataTable = new DataTable();
						oCmd = new SqlCommand(sqlStmt, oConn);
						oCmd.CommandType = CommandType.Text;
						CreateParams(ref oCmd, "@strLike", SqlDbType.VarChar, strLike ?? string.Empty);
						SetCommandTimeout(ref oCmd);
						cmd = new SqlDataAdapter(oCmd);
						cmd.Fill(ocDataTable);
						foreach (DataRow dr in ocDataTable.Rows) {
							WorkOrder oWorkOrder = new WorkOrder();
							// DataRow lookup falls back to a case-insensitive name match, so
							// "WorkorderID" finds the WorkOrderID column.
							oWorkOrder.WorkOrderID = Convert.ToString(dr["WorkorderID"]);
							oWorkOrder.WorkOrderNumber = dr["WorkorderNumber"].ToString();
							oWorkOrder.Description = dr["Description"].ToString();
							result.Add(oWorkOrder);
						}
						break;
				}
			} catch (Exception ex) {
				ErrorHandler err = new ErrorHandler(ex);
				err.ShowDialog();
				err.Dispose();
			} finally {
				if (oConn != null) {
					oConn.Close();
					oConn.Dispose();
				}
			}
			
			return result;
		}

		/// <summary>
		/// Search for the Guid layout. It differs from the int overload in four ways: it reads
		/// ItemID from ContainersToItems for every type, it puts strLike into the SQL text after
		/// doubling its quotes, it drops the container and quantity filters when ContainerID is
		/// Guid.Empty, and it shows no dialog.
		/// </summary>
		private ArrayList SearchAssemblyWO(string strLike, string IDs, Guid ContainerID, ItemTypeInventoryTransfer Type, bool Exist)
		{
			IDs = QuoteIdList(IDs);
			string sqlStmt;
			DataTable ocDataTable = new DataTable();
			ArrayList result = new ArrayList();
			// strLike is placed inside quotes in the statements below, so each apostrophe is
			// doubled first and a null becomes "".
			strLike = (strLike ?? string.Empty).Replace("'", "''");
			// With a real container, only rows with OnHandQuantity above zero contribute IDs. With
			// Guid.Empty, every row of the type contributes, whatever its quantity.
			if (ContainerID != Guid.Empty) {
				sqlStmt = "select * from ContainersToItems where ItemType=" + ((int)Type).ToString() + " and ContainerID='{" + ContainerID + "}' and OnHandQuantity>0";
				ocDataTable = ExecuteRecord(sqlStmt);
			}
			else
			{
				sqlStmt = "select * from ContainersToItems where ItemType=" + ((int)Type).ToString();
				ocDataTable = ExecuteRecord(sqlStmt);
			}

			if (ocDataTable.Rows.Count > 0) {
				foreach (DataRow row in ocDataTable.Rows) {
					if (IDs == "")
						IDs = "'" + row["ItemID"].ToString() + "'";
					else
						IDs = IDs + ",'" + row["ItemID"].ToString() + "'";
				}
			}
			// For types other than Assemblies and WorkOrders the lookup above still runs, but no
			// case matches and the list comes back empty.
			switch (Type) {
				case ItemTypeInventoryTransfer.Assemblies:
					sqlStmt = "SELECT     " + m_sSchedulerDatabase + ".dbo.AssemblySequence.AssemblySequenceID, " + m_sSchedulerDatabase + ".dbo.AssemblySequence.SequenceNumber, " + m_sSchedulerDatabase + ".dbo.Assembly.Name "
						+ "FROM         " + m_sSchedulerDatabase + ".dbo.AssemblySequence INNER JOIN "
						+ m_sSchedulerDatabase + ".dbo.Assembly WITH(NOLOCK) ON " + m_sSchedulerDatabase + ".dbo.AssemblySequence.AssemblyID = " + m_sSchedulerDatabase + ".dbo.Assembly.AssmID "
						+ "where ";
					// The else belongs to the inner if, so Exist chooses between IN and NOT IN
					// only when the ID list is not empty.
					if (IDs != "")
						if (!Exist)
							sqlStmt += m_sSchedulerDatabase + ".dbo.AssemblySequence.AssemblySequenceID NOT IN (" + IDs + ") and ";
						else
							sqlStmt += m_sSchedulerDatabase + ".dbo.AssemblySequence.AssemblySequenceID IN (" + IDs + ") and ";
					sqlStmt += m_sSchedulerDatabase + ".dbo.AssemblySequence.SequenceNumber like '%" + strLike + "%' order by " + m_sSchedulerDatabase + ".dbo.AssemblySequence.SequenceNumber";
					
					ocDataTable = ExecuteRecord(sqlStmt);
					foreach (DataRow row in ocDataTable.Rows) {
						AssemblySequence oAssembly = new AssemblySequence();
						oAssembly.AssemblySequenceID = Convert.ToString(row["AssemblySequenceID"]);
						oAssembly.AssemblyName = row["Name"].ToString();
						// As in the int overload, SequenceNumber must come back as a non-null int,
						// or the cast throws to the caller.
						oAssembly.SequenceNumber = (int)row["SequenceNumber"];
						result.Add(oAssembly);
					}
					break;

				case ItemTypeInventoryTransfer.WorkOrders:
					if (!Exist)
						sqlStmt = "SELECT     " + m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderID, " + m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderNumber, " + m_sSchedulerDatabase + ".dbo.WorkOrders.Description " + "FROM         " + m_sSchedulerDatabase + ".dbo.WorkOrders where ";
					else
						sqlStmt = "SELECT     " + m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderID, " + m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderNumber, " + m_sSchedulerDatabase + ".dbo.WorkOrders.Description " + "FROM         " + m_sSchedulerDatabase + ".dbo.WorkOrders where ";
					if (IDs != "") {
						if (!Exist)
							sqlStmt += m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderID NOT IN (" + IDs + ") and ";
						else
							sqlStmt += m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderID IN (" + IDs + ") and ";
					}
					sqlStmt += m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderNumber like '%" + strLike + "%' order by " + m_sSchedulerDatabase + ".dbo.WorkOrders.WorkOrderNumber";
					ocDataTable = ExecuteRecord(sqlStmt);
					foreach (DataRow row in ocDataTable.Rows) {
						WorkOrder oWorkOrder = new WorkOrder();
						oWorkOrder.WorkOrderID = Convert.ToString(row["WorkorderID"]);
						oWorkOrder.WorkOrderNumber = row["WorkorderNumber"].ToString();
						oWorkOrder.Description = row["Description"].ToString();
						result.Add(oWorkOrder);
					}
					break;
			}

			return result;
		}

		/// <summary>
		/// A bad ID string throws FormatException here, outside any dialog. A null string becomes 0
		/// under the FENMERO layout, but new Guid(null) throws.
		/// </summary>
		public ArrayList GetContainerToItem(string ContainerID, string ItemID)
		{
			if (m_oSchedulerConfig.UseFENMEROSchema)
			{
				return GetContainerToItem(System.Convert.ToInt32(ContainerID), System.Convert.ToInt32(ItemID));
			}
			else
			{
				return GetContainerToItem(new Guid(ContainerID), new Guid(ItemID));
			}
		}

		/// <summary>
		/// Reads the rows of one item in one container, with the item type fixed to Item. For each
		/// row that has a location name, a second procedure looks up the name of its parent branch.
		/// </summary>
		private ArrayList GetContainerToItem(int ContainerID, int ItemID)
		{
			ArrayList result = new ArrayList();
			DataTable ocDataTable = null;

			SqlConnection oConn = null;
			SqlCommand oCmd = null;
			SqlDataAdapter cmd = null;
				
			try
			{
				result.Clear();
				oConn = GetFENMEROConn();
				ocDataTable = new DataTable();
				//Get the container to item
				oCmd = new SqlCommand("GetContainerToItem", oConn);
				oCmd.CommandType = CommandType.StoredProcedure;
				CreateParams(ref oCmd, "@ContainerID", SqlDbType.Int, ContainerID);
				CreateParams(ref oCmd, "@ItemMasterID", SqlDbType.Int, ItemID);
				CreateParams(ref oCmd, "@ItemType", SqlDbType.TinyInt, System.Convert.ToByte(ItemTypeInventoryTransfer.Item));
				SetCommandTimeout(ref oCmd);
				cmd = new SqlDataAdapter(oCmd);
				cmd.Fill(ocDataTable);
				
				foreach (DataRow dr in ocDataTable.Rows) {
					ItemContainer oItemContainer = new ItemContainer(m_oSchedulerConfig.UseFENMEROSchema);
					oItemContainer.ContainerID = Convert.ToString(dr["ContainerID"]);
					oItemContainer.ItemID = Convert.ToString(dr["ItemMasterID"]);
					oItemContainer.Code = dr["Code"].ToString();
					oItemContainer.ItemType = (ItemTypeInventoryTransfer)(Convert.ToInt32(dr["ItemType"]));
					// double.Parse works on the value's string form and uses the current culture.
					// A null quantity becomes 0.
					if (dr["OnHandQuantity"] != System.DBNull.Value)
						oItemContainer.QtyOnHand = double.Parse(dr["OnHandQuantity"].ToString());
					else
						oItemContainer.QtyOnHand = 0;
					// A null LocationID becomes "0". The GUID overload uses Guid.Empty's string
					// for the same case.
					if (dr["LocationID"] != System.DBNull.Value)
						oItemContainer.LocationID = Convert.ToString(dr["LocationID"]);
					else
						oItemContainer.LocationID = "0";
					// The branch lookup runs only when the row has a location name, and it uses
					// the same open connection. A row without a name keeps its LocationBranchName
					// unset.
					if (dr["Name"] != System.DBNull.Value)
					{
						oItemContainer.LocationName = dr["Name"].ToString();
						oCmd = new SqlCommand("GetParentBranchNameByBranchID", oConn);
						oCmd.CommandType = CommandType.StoredProcedure;
						// The string LocationID is converted to a byte. "12" becomes 12. A value
						// above 255 throws OverflowException, which stops the loop and returns
						// only the rows built before it.
						CreateParams(ref oCmd, "@BranchID", SqlDbType.TinyInt, Convert.ToByte(oItemContainer.LocationID));
						SetCommandTimeout(ref oCmd);
						// ExecuteScalar returns null when there is no row, which gives an empty
						// name. A DBNull in the first column also gives "" through ToString.
						object oResult = oCmd.ExecuteScalar();
						if(oResult != null) {
							oItemContainer.LocationBranchName = oResult.ToString();
						} else {
							oItemContainer.LocationBranchName = string.Empty;
						}
					} else {
						oItemContainer.LocationName = string.Empty;
					}
					result.Add(oItemContainer);
				}
			} catch (Exception ex)
			{
				ErrorHandler err = new ErrorHandler(ex);
				err.ShowDialog();
				err.Dispose();
			} finally {
				if (oConn != null) {
					oConn.Close();
					oConn.Dispose();
				}
			}
			
			return result;
		}

		/// <summary>
		/// GUID-layout version of the same lookup. The join with ItemMaster supplies Code, and the
		/// left join with Branch leaves Name as DBNull when a location has no branch.
		/// </summary>
		private ArrayList GetContainerToItem(Guid ContainerID, Guid ItemID)
		{
			ArrayList result = new ArrayList();
			string sqlStmt = "SELECT ContainersToItems.*, ItemMaster.Code, " + m_sSchedulerDatabase + ".dbo.Branch.Name "
				+ "FROM ContainersToItems "
				+ "INNER JOIN ItemMaster WITH(NOLOCK) ON dbo.ContainersToItems.ItemID = dbo.ItemMaster.ID "
				+ "LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.Branch WITH(NOLOCK) "
				+ "ON ContainersToItems.LocationID = " + m_sSchedulerDatabase + ".dbo.Branch.BranchID "
				+ "WHERE (ContainersToItems.ItemType = " + ((int)ItemTypeInventoryTransfer.Item).ToString() + ") "
				+ "AND (ContainersToItems.ContainerID = '{" + ContainerID.ToString() + "}') AND ContainersToItems.ItemID='{" + ItemID.ToString() + "}'";

			DataTable ocDataTable = new DataTable();
			ocDataTable = ExecuteRecord(sqlStmt);
			result.Clear();
			
			foreach (DataRow row in ocDataTable.Rows) {
				
				ItemContainer oItemContainer = new ItemContainer(m_oSchedulerConfig.UseFENMEROSchema);
				oItemContainer.ContainerID = Convert.ToString(row["ContainerID"]);
				oItemContainer.ItemID = Convert.ToString(row["ItemID"]);
				oItemContainer.Code = row["Code"].ToString();
				// The direct cast requires ItemType to be stored as an int. A byte or smallint
				// column would throw InvalidCastException.
				oItemContainer.ItemType = (ItemTypeInventoryTransfer)((int)row["ItemType"]);
				if (row["OnHandQuantity"] != System.DBNull.Value)
					oItemContainer.QtyOnHand = double.Parse(row["OnHandQuantity"].ToString());
				else
					oItemContainer.QtyOnHand = 0;
				if (row["LocationID"] != System.DBNull.Value)
					oItemContainer.LocationID = Convert.ToString(row["LocationID"]);
				else
					oItemContainer.LocationID = System.Guid.Empty.ToString();
				if (row["Name"] != System.DBNull.Value)
				{
					oItemContainer.LocationName = row["Name"].ToString();
					// Looks up the parent branch name for this row's LocationID. The query goes
					// through ExecuteScalar with m_sSchedulerConnString, not through
					// ExecuteRecord.
					sqlStmt = "SELECT     " + m_sSchedulerDatabase + ".dbo.ParentBranch.Name FROM         " + m_sSchedulerDatabase + ".dbo.Branch LEFT OUTER JOIN " + m_sSchedulerDatabase + ".dbo.ParentBranch ON " + m_sSchedulerDatabase + ".dbo.Branch.ParentBranchId = " + m_sSchedulerDatabase + ".dbo.ParentBranch.BranchID WHERE " + m_sSchedulerDatabase + ".dbo.Branch.ParentBranchID = " + m_sSchedulerDatabase + ".dbo.ParentBranch.BranchID AND " + m_sSchedulerDatabase + ".dbo.Branch.BranchID='" + oItemContainer.LocationID.ToString() + "'";
					object oResult = ExecuteScalar(m_sSchedulerConnString, sqlStmt);
					if(oResult != null) {
						oItemContainer.LocationBranchName = oResult.ToString();
					} else {
						oItemContainer.LocationBranchName = string.Empty;
					}
				}
				else
				{
					oItemContainer.LocationName = string.Empty;
				}
				result.Add(oItemContainer);
			}

			return result;
		}

		/// <summary>
		/// Under the FENMERO schema this does nothing; only the GUID layout has this procedure call.
		/// </summary>
		private void UpdateWorkOrderProperty(SqlConnection oSqlConnection, string ItemId, bool Blank, string ContainerID)
		{
			if (!m_oSchedulerConfig.UseFENMEROSchema)
			{
				// Both strings go through new Guid, so a null or badly formed ID throws to the
				// caller before any database work.
				this.UpdateWorkOrderProperty(oSqlConnection,new Guid(ItemId), Blank, new Guid(ContainerID));
			}
		} 

		/// <summary>
		/// Uses the caller's connection when one is passed in, and leaves it open. Otherwise it
		/// opens its own connection from m_sConnectionString and closes it in the finally. Blank is
		/// sent as bit 1 or 0.
		/// </summary>
		private void UpdateWorkOrderProperty(SqlConnection oSqlConnection, Guid ItemId, bool Blank, Guid ContainerID)
		{
			SqlConnection sqlConn = oSqlConnection;
			if (oSqlConnection == null)
				OpenConnection(ref sqlConn,m_sConnectionString);
			SqlCommand sqlCmd = null;
			try {
			// sqlCmd is passed by ref so that OpenCommand can supply it. The finally checks it for
			// null in case this step throws.
			OpenCommand(ref sqlCmd,sqlConn);
			sqlCmd.CommandText = "UpdateWorkOrderProperty";
			sqlCmd.Parameters.Add("@ItemID", SqlDbType.UniqueIdentifier).Value = ItemId; 
			sqlCmd.Parameters.Add("@IsBlank",SqlDbType.Bit).Value = (Blank == true) ? 1 : 0;
			sqlCmd.Parameters.Add("@ContainerID",SqlDbType.UniqueIdentifier).Value = ContainerID;

			sqlCmd.Parameters.Add("@SchedulerDatabase", SqlDbType.VarChar, 50).Value = m_sSchedulerDatabase;

			sqlCmd.CommandType = CommandType.StoredProcedure;
			sqlCmd.CommandTimeout = CommandTimeOut;
			sqlCmd.ExecuteNonQuery();
			} finally {
			if (sqlCmd != null)
				CloseCommand(ref sqlCmd);
			// The test is on the parameter, not on sqlConn, so only a connection opened by this
			// method is closed here.
			if (oSqlConnection == null)
				CloseConnection(ref sqlConn);
			}
		} 
		#endregion Data Access Helper Methods
        
		#region Variance Type
		/// <summary>
		/// Builds the variance-reason list from the GetAllReason procedure or from the
		/// ItemAdjustmentReason table. Each field is set only when its column is not DBNull, so a
		/// null column leaves that property as VarianceType's constructor set it.
		/// </summary>
		public ArrayList GetAllReason() {
			ArrayList result = new ArrayList();
			DataTable ocDataTable = new DataTable();
			// Used only in the GUID layout; the FENMERO branch calls the GetAllReason procedure
			// instead.
			string sqlStmt = "select * from ItemAdjustmentReason order by VarianceName";

			if (m_oSchedulerConfig.UseFENMEROSchema)
			{
				SqlConnection oConn = null;
				SqlCommand oCmd = null;
				SqlDataAdapter cmd = null;
				try
				{
					oConn = GetFENMEROConn();
					ocDataTable = new DataTable();
					oCmd = new SqlCommand("GetAllReason", oConn);
					oCmd.CommandType = CommandType.StoredProcedure;
					SetCommandTimeout(ref oCmd);
					cmd = new SqlDataAdapter(oCmd);
					cmd.Fill(ocDataTable);
				
					foreach (DataRow dr in ocDataTable.Rows) {
						// VarianceType receives the layout flag, as ItemContainer does above.
						VarianceType oVarianceType = new VarianceType(m_oSchedulerConfig.UseFENMEROSchema);
						if (dr["VarianceTypeID"] != System.DBNull.Value)
							oVarianceType.VarianceTypeID = Convert.ToString(dr["VarianceTypeID"]);
						if (dr["VarianceName"] != System.DBNull.Value)
							oVarianceType.VarianceName = dr["VarianceName"].ToString();
						if (dr["Description"] != System.DBNull.Value)
							oVarianceType.Description = dr["Description"].ToString();
						if (dr["AdjustScrap"] != System.DBNull.Value)
							oVarianceType.AdjustScrap = Convert.ToBoolean(dr["AdjustScrap"]);
						result.Add(oVarianceType);
					}
				} catch (Exception ex)
				{
					ErrorHandler err = new ErrorHandler(ex);
					err.ShowDialog();
					err.Dispose();
				} finally {
					if (oConn != null) {
						oConn.Close();
						oConn.Dispose();
					}
				}
			}
			else
			{
				// This branch has no catch, so query and conversion errors reach the caller
				// instead of the dialog.
				ocDataTable = ExecuteRecord(sqlStmt);
				foreach (DataRow row in ocDataTable.Rows) {
					VarianceType oVarianceType = new VarianceType(m_oSchedulerConfig.UseFENMEROSchema);
					if (row["VarianceTypeID"] != System.DBNull.Value)
						oVarianceType.VarianceTypeID = Convert.ToString(row["VarianceTypeID"]);
					if (row["VarianceName"] != System.DBNull.Value)
						oVarianceType.VarianceName = row["VarianceName"].ToString();
					if (row["Description"] != System.DBNull.Value)
						oVarianceType.Description = row["Description"].ToString();
					if (row["AdjustScrap"] != System.DBNull.Value)
						oVarianceType.AdjustScrap = Convert.ToBoolean(row["AdjustScrap"]);
					result.Add(oVarianceType);
				}
			}
			return result;
		}
		#endregion
        
		#region Cost History
		/// <summary>
		/// The ID is converted to int for the FENMERO layout or to Guid otherwise. A bad string
		/// throws FormatException here, before any query runs.
		/// </summary>
		public ArrayList GetCostHistory(DateTime StartDate, DateTime EndDate, string ItemId) {
			if (m_oSchedulerConfig.UseFENMEROSchema)
			{
				return GetCostHistory(StartDate, EndDate, System.Convert.ToInt32(ItemId));
			}
			else
			{
				return GetCostHistory(StartDate, EndDate, new Guid(ItemId));
			}
		}

		/// <summary>
		/// Fetches cost-history rows for one item between two dates through the GetCostHistory
		/// procedure. Each row becomes a CostHistory, and a null column leaves its field unset.
		/// </summary>
		private ArrayList GetCostHistory(DateTime StartDate, DateTime EndDate, int ItemID) {
			ArrayList result = new ArrayList();
			
			SqlConnection oConn = null;
			SqlCommand oCmd = null;
			SqlDataAdapter cmd = null;
			DataTable ocDataTable = null;
			
			try
			{
				oConn = GetFENMEROConn();
				ocDataTable = new DataTable();
				oCmd = new SqlCommand("GetCostHistory", oConn);
				oCmd.CommandType = CommandType.StoredProcedure;
				// Only the date part is sent, so both bounds reach the procedure as
				// midnight of their dates.
				CreateParams(ref oCmd, "@StartDate", SqlDbType.DateTime, StartDate.Date);
				CreateParams(ref oCmd, "@EndDate", SqlDbType.DateTime, EndDate.Date);
				CreateParams(ref oCmd, "@ItemMasterID", SqlDbType.Int, ItemID);
				SetCommandTimeout(ref oCmd);
				cmd = new SqlDataAdapter(oCmd);
				cmd.Fill(ocDataTable);
				
				foreach (DataRow dr in ocDataTable.Rows)
				{
					CostHistory oCost = new CostHistory();
					if (dr["HistoryDate"] != DBNull.Value) oCost.HistoryDate = Convert.ToDateTime(dr["HistoryDate"]);
					if (dr["Code"] != DBNull.Value) oCost.ItemCode = dr["Code"].ToString();
					if (dr["Cost"] != DBNull.Value) oCost.Cost = Convert.ToDouble(dr["Cost"]);
					result.Add(oCost);
				}
			} catch (Exception ex)
			{
				ErrorHandler err = new ErrorHandler(ex);
				err.ShowDialog();
				err.Dispose();
			} finally {
				if (oConn != null) {
					oConn.Close();
					oConn.Dispose();
				}
			}
			// When an error was shown in the dialog, this list may hold only the rows read before
			// the failure.
			return result;
		}
		#endregion
	}
}
