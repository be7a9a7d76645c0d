/*
 * Reads inventory data from SQL Server into InventoryItem objects and supports two database
 * layouts, selected by m_oSchedulerConfig.UseFENMEROSchema. In the FENMERO layout, each method
 * gets its own connection from GetFENMEROConn and calls a stored procedure. If that fails, it
 * shows an ErrorHandler dialog and returns whatever it had collected. In the other layout, it runs
 * text SQL on the shared m_oConn and lets exceptions propagate. Each query loops over its reader
 * and passes every row to a FillInventoryItemRows overload, which copies columns into item
 * properties and substitutes defaults for nulls. FillInventoryItemGroup then makes a second pass
 * that sets each item's locations through GetItemLocation.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using ZALDETIA.Errorhandler;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
	public partial class RemoteDataAccess
	{
		/// <summary>
		/// Returns the database server's clock, not the local one. DateTime.MaxValue comes back
		/// when the procedure yields no row, and in the FENMERO layout also after an error, because the
		/// exception is shown in a dialog and swallowed.
		/// </summary>
		public DateTime GetDateAndTime()
		{
			// MaxValue is the sentinel that survives when nothing is read, so callers have to
			// compare against it rather than against a default DateTime.
			DateTime returnDate=DateTime.MaxValue;
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				SqlConnection conn=null;
				SqlCommand DataCommand=null;
				SqlDataReader reader=null;

				try
				{
					// No Open call is made here, so GetFENMEROConn has to hand back an open
					// connection for ExecuteReader to succeed. This method owns that connection
					// and closes and disposes it in finally.
					conn = GetFENMEROConn();
					DataCommand = new SqlCommand("GetServerTime",conn);
					DataCommand.CommandType =CommandType.StoredProcedure;
					SetCommandTimeout(ref DataCommand);
					reader = DataCommand.ExecuteReader();
					// Only the first column of the first row is used. GetDateTime throws if that
					// column is null, and in this branch the catch below turns that into a dialog.
					if(reader.Read())
					{
						returnDate = reader.GetDateTime(0);
					}
				}
				catch(Exception ex)
				{
					// ShowDialog is modal, so the call blocks until the user dismisses the dialog,
					// and then the method goes on to return MaxValue.
					ErrorHandler err = new ErrorHandler(ex);
					err.ShowDialog();
					err.Dispose();
				}
				finally
				{
					// Both checks are needed because GetFENMEROConn or ExecuteReader can fail
					// before the reader or the connection has been assigned.
					if(reader != null)
					{
						reader.Close();
						reader.Dispose();
					}
					if(conn != null)
					{
						conn.Close();
						conn.Dispose();
					}
				}
				
			}
			else
			{
				string SQLStatement;
				SqlCommand DataCommand;
				SqlDataReader reader = null;
				// closecon records whether this call opened m_oConn, so it closes only a
				// connection it opened itself. A connection that the caller already had open stays
				// open afterwards.
				bool closecon = false;
				if(m_oConn == null || m_oConn.State != ConnectionState.Open)
				{
					closecon = true;
					OpenConnection();
				}
				SQLStatement = "GetServerTime";
				// No CommandType is set, so the command is sent as text, and a batch made up of
				// just a procedure name executes that procedure on SQL Server.
				DataCommand = new SqlCommand(SQLStatement,m_oConn);
				DataCommand.CommandTimeout = CommandTimeOut;
				// If this throws, the reader is closed and the shared connection opened above is
				// closed in the finally block.
				try
				{
					reader = DataCommand.ExecuteReader();
					if(reader.Read())
					{
						returnDate = reader.GetDateTime(0);
					}
				}
				finally
				{
					if(reader != null)
						reader.Close();
					if(closecon == true)
					{
						CloseConnection();
					}
				}
			}
			return returnDate;
		}

		/// <summary>
		/// Appends every item of the given group to Group, then fills in each item's locations. In
		/// the FENMERO layout GroupID is converted to Int32, so a non-numeric GroupID throws
		/// FormatException, which is caught and shown in a dialog. The other layout passes GroupID
		/// as text and orders the rows by Code.
		/// </summary>
		private void FillInventoryItemGroup(InventoryItemGroup Group)
		{
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				SqlConnection conn=null;
				SqlCommand DataCommand=null;
				SqlDataReader reader = null;

				try
				{
					conn = GetFENMEROConn();
					DataCommand = new SqlCommand("GetItemMasterInfoByGroupID",conn);
					DataCommand.CommandType =CommandType.StoredProcedure;
					CreateParams(ref DataCommand,"@GroupID",SqlDbType.Int,Convert.ToInt32(Group.GroupID));
					CreateParams(ref DataCommand,"@Sort",SqlDbType.Int,1);
					SetCommandTimeout(ref DataCommand);
					reader = DataCommand.ExecuteReader();
					while(reader.Read())
					{
						// The three-argument overload passes reconciliation false, so the
						// quantities come from the item's own columns, while GroupID and GroupName
						// are taken from Group instead of from the row.
						InventoryItem item = new InventoryItem(m_oSchedulerConfig.UseFENMEROSchema);
						FillInventoryItemRows(item,reader,Group);
						Group.Add(item);					
					}
				}
				catch(Exception ex)
				{
					ErrorHandler err = new ErrorHandler(ex);
					err.ShowDialog();
					err.Dispose();
				}
				finally
				{
					if(reader != null)
					{
						reader.Close();
						reader.Dispose();
					}
					if(conn != null)
					{
						conn.Close();
						conn.Dispose();
					}
				}
				
			}
			else
			{
				string SQLStatement;
				SqlCommand DataCommand;
				SqlDataReader reader;
				SQLStatement = "SELECT * FROM ItemMaster WITH (NOLOCK) WHERE GroupID = @GroupID ORDER BY Code";
				// Unlike GetDateAndTime, this branch does not open m_oConn, so the caller has to
				// have it open already. Exceptions here reach the caller.
				DataCommand = new SqlCommand(SQLStatement,m_oConn);
				DataCommand.Parameters.AddWithValue("@GroupID", Group.GroupID.ToString());
				DataCommand.CommandTimeout = CommandTimeOut;
				reader = DataCommand.ExecuteReader();
				while(reader.Read())
				{
					InventoryItem item = new InventoryItem(m_oSchedulerConfig.UseFENMEROSchema);
					FillInventoryItemRows(item,reader,Group);
					Group.Add(item);					
				}
				reader.Close();
			}			
			// This runs as a separate pass after the reader has been closed, so no reader is open
			// during the GetItemLocation calls. It covers every item in Group, including any items
			// that were there before this call.
			for(int i = 0; i < Group.Count; i++)
			{
				InventoryItem curItem = (InventoryItem)Group[i];
				curItem.ItemLocations = GetItemLocation(curItem.ItemID);
			}
		}

		/// <summary>
		/// The branch arrives as text and its format depends on the layout. The FENMERO layout parses
		/// it as an integer and the other as a Guid, so a value in the wrong format throws
		/// FormatException before any query runs.
		/// </summary>
		public ArrayList GetInventoryItems(string BranchID,string GroupID,string Category,string ProductCode)
		{
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				// Convert.ToInt32 of a null string gives 0, whereas new Guid(null) throws
				// ArgumentNullException, so a null BranchID behaves differently in the two
				// layouts.
				return GetInventoryItems(Convert.ToInt32(BranchID),GroupID,Category,ProductCode);
			}
			else
			{
				return GetInventoryItems(new Guid(BranchID),GroupID,Category,ProductCode);
			}			
		}

		/// <summary>
		/// Any exception, including the conversions made while building the parameters, is shown in
		/// a dialog. The method then returns the items read before the failure, which may be an
		/// empty list.
		/// </summary>
		private ArrayList GetInventoryItems(Int32 BranchID,string GroupID,string Category,string ProductCode)
		{
			ArrayList returnList = new ArrayList();
			SqlConnection conn=null;
			SqlCommand DataCommand=null;
			SqlDataReader reader = null;

			try
			{
				conn = GetFENMEROConn();
				DataCommand = new SqlCommand("GetInventoryItems",conn);
				DataCommand.CommandType =CommandType.StoredProcedure;
				// The branch is narrowed to TinyInt, so only 0 to 255 fit. For example, 300 throws
				// OverflowException, which lands in the catch, and no query runs.
				CreateParams(ref DataCommand,"@BranchID",SqlDbType.TinyInt,Convert.ToByte(BranchID));
				// A null or empty GroupID is sent as 0, and "12" is sent as 12. Non-numeric text
				// throws FormatException before the query runs.
				CreateParams(ref DataCommand,"@GroupID",SqlDbType.Int,GroupID != null && GroupID.Length > 0 ? Convert.ToInt32(GroupID) : 0);
				// Both filters become prefix patterns, so "ABC" is sent as "ABC%". A null or empty
				// value is sent as an empty string, not as a database null.
				CreateParams(ref DataCommand,"@CategoryFilter",SqlDbType.VarChar,Category != null && Category.Length > 0? Category + "%" : "");
				CreateParams(ref DataCommand,"@CodeFilter",SqlDbType.VarChar,ProductCode != null && ProductCode.Length > 0 ? ProductCode + "%":"");
				SetCommandTimeout(ref DataCommand);
				reader = DataCommand.ExecuteReader();
				while(reader.Read())
				{
					InventoryItem item = new InventoryItem(m_oSchedulerConfig.UseFENMEROSchema);
					// With reconciliation true, the filler reads the per-location quantity
					// columns. With Group null, the group ID and name are taken from the row.
					FillInventoryItemRows(item,reader,null,true);
					returnList.Add(item);					
				}
			}
			catch(Exception ex)
			{
				ErrorHandler err = new ErrorHandler(ex);
				err.ShowDialog();
				err.Dispose();
			}
			finally
			{
				if(reader != null)
				{
					reader.Close();
					reader.Dispose();
				}
				if(conn != null)
				{
					conn.Close();
					conn.Dispose();
				}
			}
			return returnList;
		}

		private ArrayList GetInventoryItems(Guid BranchID,string GroupID,string Category,string ProductCode) 
		{
		
			string SQLStatement;
			SqlCommand DataCommand;
			SqlDataReader reader = null;
			ArrayList returnList = new ArrayList();
			// Only an exact empty string skips a filter. A null value is not equal to "", so it
			// adds the clause: a null Category becomes the pattern "%", and a null GroupID is
			// bound as an empty string.
			string Filter = string.Empty;
			if(GroupID != "")
				Filter = " AND ItemMaster.GroupID = @GroupID ";
			if(Category != "")
				Filter = Filter + " AND Category LIKE @Category";
			if(ProductCode != "")
				Filter = Filter + " AND Code LIKE @ProductCode";
			// The 1=1 lets each optional clause begin with AND. For example, GroupID "5", Category
			// "" and ProductCode "AB" produce WHERE (deleted check) AND 1=1 AND ItemMaster.GroupID
			// = @GroupID AND Code LIKE @ProductCode. Rows marked deleted are always excluded.
			Filter = "WHERE (ItemMaster.IsDeleted is null OR ItemMaster.IsDeleted = 0) AND 1=1 " + Filter + " ";
			// The inner joins keep only items that have an ItemLocation row for this branch and a
			// matching InventoryItemGroup row. The Loc aliases are the column names that
			// FillInventoryItemRows reads in reconciliation mode.
			SQLStatement = "SELECT ItemMaster.*, InventoryItemGroup.Name AS GroupName, ItemLocation.OnhandQuantity AS OnhandQuantityLoc, ItemLocation.OrderedQuantity AS OrderedQuantityLoc, ItemLocation.AllocatedQuantity AS AllocatedQuantityLoc, ItemLocation.AvailableQuantity AS AvailableQuantityLoc " + 
				"FROM ItemMaster WITH (NOLOCK) INNER JOIN ItemLocation WITH (NOLOCK) ON ItemLocation.ItemMasterID = ItemMaster.ID AND ItemLocation.BranchID = '"+ BranchID + "' " + 
				"INNER JOIN InventoryItemGroup WITH (NOLOCK) ON InventoryItemGroup.GroupID = ItemMaster.GroupID " + Filter + "ORDER BY Code";
			// This always opens and closes the shared connection. It is also closed if the query
			// throws.
			OpenConnection();
			try
			{
				DataCommand = new SqlCommand(SQLStatement,m_oConn);
				// Each parameter is added under the same condition as its clause in Filter, so
				// every placeholder in the SQL has a value and no unused parameter is sent.
				if(GroupID != "")
					DataCommand.Parameters.AddWithValue("@GroupID", GroupID ?? string.Empty);
				if(Category != "")
					DataCommand.Parameters.AddWithValue("@Category", Category + "%");
				if(ProductCode != "")
					DataCommand.Parameters.AddWithValue("@ProductCode", ProductCode + "%");
				DataCommand.CommandTimeout = CommandTimeOut;
				reader = DataCommand.ExecuteReader();
				while(reader.Read())
				{
					InventoryItem item = new InventoryItem(m_oSchedulerConfig.UseFENMEROSchema);
					FillInventoryItemRows(item,reader,null,true);
					returnList.Add(item);					
				}
			}
			finally
			{
				if(reader != null)
					reader.Close();
				CloseConnection();
			}
			return returnList;
		}

		/// <summary>
		/// Copies a reorder-point result row into item. Unconditional reads of ID, Code, Category
		/// and Description turn DBNull into an empty string through Convert.ToString. Every named
		/// column has to exist in the result set, because the reader indexer throws for an unknown
		/// name. The committed quantity is read from "CommitedQuantity", spelled with one t, so the
		/// query behind this method has to use that spelling.
		/// </summary>
		private void FillShortInventoryItemRowsReorderPoint(InventoryItem item,SqlDataReader reader)
		{
			item.ItemID = Convert.ToString(reader["ID"]);
			item.Code = Convert.ToString(reader["Code"]);
			item.Category = Convert.ToString(reader["Category"]);
			item.Description = Convert.ToString(reader["Description"]);
			if(reader["GroupName"] != DBNull.Value)
			{
				item.GroupName = Convert.ToString(reader["GroupName"]);
			}
			if(reader["AvailableQuantity"] != DBNull.Value)
			{
				item.AvailableQuantity = Convert.ToDouble(reader["AvailableQuantity"]);
			}
			
			if(reader["OnHandQuantity"] != DBNull.Value)
			{
				item.OnHandQuantity = Convert.ToDouble(reader["OnHandQuantity"]);				
			}
			if(reader["CommitedQuantity"] != DBNull.Value)
			{
				item.CommittedQuantity = Convert.ToDouble(reader["CommitedQuantity"]);
			}
			if(reader["WIPQuantity"] != DBNull.Value)
			{
				item.WIPQuantity = Convert.ToDouble(reader["WIPQuantity"]);
			}
			if(reader["OrderedQuantity"] != DBNull.Value)
			{
				item.OrderedQuantity = Convert.ToDouble(reader["OrderedQuantity"]);
			}
			if(reader["ReorderPoint"] != DBNull.Value)
			{
				item.ReorderPoint = Convert.ToDouble(reader["ReorderPoint"]);
			}
			if(reader["PurchaseLeadTime"] != DBNull.Value)
			{
				item.PurchaseLeadTime = Convert.ToDouble(reader["PurchaseLeadTime"]);
			}
			if(reader["GroupID"] != DBNull.Value)
			{
				item.GroupID = Convert.ToString(reader["GroupID"]);
			}
						
			if(reader["UOM"] != System.DBNull.Value)
				item.UnitOfStock = Convert.ToString(reader["UOM"]);

			if(reader["Field1"] != System.DBNull.Value)
				item.ExtraField1 = Convert.ToString(reader["Field1"]);
			
			if(reader["Field2"] != System.DBNull.Value)
				item.ExtraField2 = Convert.ToString(reader["Field2"]);

			if(reader["Length"] != System.DBNull.Value)
				item.Length = Convert.ToDouble(reader["Length"]);
			
			if(reader["WasteFactor"] != System.DBNull.Value)
				item.WasteFactor = Convert.ToDouble(reader["WasteFactor"]);
			
			if(reader["Volume"] != System.DBNull.Value)
				item.Volume = Convert.ToDouble(reader["Volume"]);
			
			if(reader["Weight"] != System.DBNull.Value)
				item.Weight = Convert.ToDouble(reader["Weight"]);
		 
			if(reader["Planner"] != System.DBNull.Value)
				item.Planner = Convert.ToString(reader["Planner"]);
			    
			// The null defaults below are 0 for the quantity below the reorder point, an empty
			// resell unit, and 1 for both conversion factors. A default factor of 1 leaves a
			// converted quantity unchanged.
			if(reader["ReorderPointQty"] != System.DBNull.Value)
				item.QtyBelowReorderPoint = Convert.ToDouble(reader["ReorderPointQty"]);
			else
				item.QtyBelowReorderPoint = 0;

			if(reader["ResellUOM"] != DBNull.Value)
			{
				item.UnitOfResell = Convert.ToString(reader["ResellUOM"]);
			}
			else
			{
				item.UnitOfResell = "";
			}

			if(reader["RUOMConvFactor"] != DBNull.Value)
				item.RUOMConvesrionFactor = Convert.ToDouble(reader["RUOMConvFactor"]);
			else
				item.RUOMConvesrionFactor = 1;

			// PurchaseUOM has no else branch, so when it is null the item keeps the unit of
			// purchase it already had.
			if(reader["PurchaseUOM"] != DBNull.Value)
			{
				item.UnitOfPurchase = Convert.ToString(reader["PurchaseUOM"]);
			}
			if(reader["PUOMConvFactor"] != DBNull.Value)
				item.PUOMConvesrionFactor = Convert.ToDouble(reader["PUOMConvFactor"]);
			else
				item.PUOMConvesrionFactor = 1;

			if(reader["Class"] != DBNull.Value)
			{
				item.Class = Convert.ToString(reader["Class"]);
			}

			if(reader["Taxable"] != DBNull.Value)
				item.Taxable = Convert.ToBoolean(reader["Taxable"]);

			if(reader["SpecialOrder"] != DBNull.Value)
				item.SpecialOrder = Convert.ToBoolean(reader["SpecialOrder"]);
			
			if(reader["FixedReorderQuantity"] != DBNull.Value)
				item.FixedReorderPoint = Convert.ToDouble(reader["FixedReorderQuantity"]);
		}

		/// <summary>
		/// Copies a delayed purchase order row. It uses the same leading columns as the
		/// reorder-point filler, including the "CommitedQuantity" spelling, and stops at GroupID. A
		/// null column leaves the item's current value in place.
		/// </summary>
		private void FillShortInventoryItemRowsDelayedPO(InventoryItem item,SqlDataReader reader)
		{
			item.ItemID = Convert.ToString(reader["ID"]);
			item.Code = Convert.ToString(reader["Code"]);
			item.Category = Convert.ToString(reader["Category"]);
			item.Description = Convert.ToString(reader["Description"]);
			if(reader["GroupName"] != DBNull.Value)
			{
				item.GroupName = Convert.ToString(reader["GroupName"]);
			}
			if(reader["AvailableQuantity"] != DBNull.Value)
			{
				item.AvailableQuantity = Convert.ToDouble(reader["AvailableQuantity"]);
			}			
			if(reader["OnHandQuantity"] != DBNull.Value)
			{
				item.OnHandQuantity = Convert.ToDouble(reader["OnHandQuantity"]);				
			}
			if(reader["CommitedQuantity"] != DBNull.Value)
			{
				item.CommittedQuantity = Convert.ToDouble(reader["CommitedQuantity"]);
			}
			if(reader["WIPQuantity"] != DBNull.Value)
			{
				item.WIPQuantity = Convert.ToDouble(reader["WIPQuantity"]);
			}
			if(reader["OrderedQuantity"] != DBNull.Value)
			{
				item.OrderedQuantity = Convert.ToDouble(reader["OrderedQuantity"]);
			}
			if(reader["ReorderPoint"] != DBNull.Value)
			{
				item.ReorderPoint = Convert.ToDouble(reader["ReorderPoint"]);
			}
			if(reader["PurchaseLeadTime"] != DBNull.Value)
			{
				item.PurchaseLeadTime = Convert.ToDouble(reader["PurchaseLeadTime"]);
			}
			if(reader["GroupID"] != DBNull.Value)
			{
				item.GroupID = Convert.ToString(reader["GroupID"]);
			}
		}

		/// <summary>
		/// Copies a short row that includes AllocatedQuantity but no committed or WIP quantity.
		/// Null quantities leave the item's current values unchanged.
		/// </summary>
		private void FillShortInventoryItemRows(InventoryItem item,SqlDataReader reader)
		{
			item.ItemID = Convert.ToString(reader["ID"]);
			item.Code = Convert.ToString(reader["Code"]);
			item.Category = Convert.ToString(reader["Category"]);
			item.Description = Convert.ToString(reader["Description"]);
			if(reader["OrderedQuantity"] != DBNull.Value)
			{
				item.OrderedQuantity = Convert.ToDouble(reader["OrderedQuantity"]);
			}
			if(reader["AllocatedQuantity"] != DBNull.Value)
			{
				item.AllocatedQuantity = Convert.ToDouble(reader["AllocatedQuantity"]);
			}
			if(reader["OnHandQuantity"] != DBNull.Value)
			{
				item.OnHandQuantity = Convert.ToDouble(reader["OnHandQuantity"]);
			}
			if(reader["GroupName"] != DBNull.Value)
			{
				item.GroupName = Convert.ToString(reader["GroupName"]);
			}
			if(reader["AvailableQuantity"] != DBNull.Value)
			{
				item.AvailableQuantity = Convert.ToDouble(reader["AvailableQuantity"]);
			}
			if(reader["GroupID"] != DBNull.Value)
			{
				item.GroupID = Convert.ToString(reader["GroupID"]);
			}
		}

		private void FillInventoryItemRows(InventoryItem item,SqlDataReader reader,InventoryItemGroup Group,bool reconciliation)
		{				
			item.ItemID = Convert.ToString(reader["ID"]);
			item.Code = Convert.ToString(reader["Code"]);
			item.Category = Convert.ToString(reader["Category"]);
			// Blank descriptions are ignored. Description is overwritten only while it is empty,
			// so item.Description must not be null at this point, because its Length is read.
			if(reader["Description"] != DBNull.Value && reader["Description"].ToString().Trim().Length > 0)
			{
				item.ItemMasterDescription = Convert.ToString(reader["Description"]);
				if(item.Description.Length == 0)
					item.Description = item.ItemMasterDescription;
			}

			// A direct unbox works only when the value is exactly a byte, such as a tinyint
			// column. Any other numeric type goes through Convert.ToByte, which throws
			// OverflowException above 255.
			if(reader["ItemType"].GetType() == typeof(byte))
				item.ItemType = (ItemTypes)(byte)reader["ItemType"];
			else
				item.ItemType = (ItemTypes)Convert.ToByte(reader["ItemType"]);
			if(reader["CostMethod"].GetType() == typeof(byte))
				item.CostMethod = (CostMethods)(byte)reader["CostMethod"];
			else
				item.CostMethod = (CostMethods)Convert.ToByte(reader["CostMethod"]);
			// These values are unboxed as decimal, so the columns have to be decimal or money and
			// non-null, otherwise the cast throws InvalidCastException.
			item.Cost = (double)(decimal)reader["Cost"];
			item.PurchaseCost = (double)(decimal)reader["PurchaseCost"];
			// PreparationCost and TypicalLotQuantity are read only in the non-FENMERO layout, so that
			// layout must provide these columns.
			if(m_oSchedulerConfig.UseFENMEROSchema == false)
				item.PreparationCost = (double)(decimal)reader["PreparationCost"];
			item.UnitOfStock = Convert.ToString(reader["UOM"]);
			item.UnitOfPurchase = Convert.ToString(reader["PurchaseUOM"]);
			if(reader["ResellUOM"] != DBNull.Value)
			{
				item.UnitOfResell = Convert.ToString(reader["ResellUOM"]);
			}
			else
			{
				item.UnitOfResell = "";
			}
			if(reader["RUOMConvFactor"] != DBNull.Value)
				item.RUOMConvesrionFactor = Convert.ToDouble(reader["RUOMConvFactor"]);
			else
				item.RUOMConvesrionFactor = 1;

			if(reader["PUOMConvFactor"] != DBNull.Value)
				item.PUOMConvesrionFactor = Convert.ToDouble(reader["PUOMConvFactor"]);
			else
				item.PUOMConvesrionFactor = 1;

			if(m_oSchedulerConfig.UseFENMEROSchema == false)
				item.TypicalLotQuantity = Convert.ToDouble(reader["TypicalLotQuantity"]);
			item.ReorderPoint = Convert.ToDouble(reader["ReorderPoint"]);
			// In non-reconciliation mode, on-hand, ordered and allocated quantities are required,
			// and only a null available quantity defaults to 0. In reconciliation mode, the Loc
			// aliases from the branch join are read and each null becomes 0.
			if(reconciliation == false)
			{
				item.OnHandQuantity = Convert.ToDouble(reader["OnHandQuantity"]);
				item.OrderedQuantity = Convert.ToDouble(reader["OrderedQuantity"]);
				item.AllocatedQuantity = Convert.ToDouble(reader["AllocatedQuantity"]);
				
				if(reader["AvailableQuantity"] != DBNull.Value)
					item.AvailableQuantity = Convert.ToDouble(reader["AvailableQuantity"]);
				else
					item.AvailableQuantity = 0;
			}
			else
			{
				if(reader["OnHandQuantityLoc"] != DBNull.Value)
					item.OnHandQuantity = Convert.ToDouble(reader["OnHandQuantityLoc"]);
				else
					item.OnHandQuantity = 0;
				if(reader["OrderedQuantityLoc"] != DBNull.Value)
					item.OrderedQuantity = Convert.ToDouble(reader["OrderedQuantityLoc"]);
				else
					item.OrderedQuantity = 0;
				if(reader["AllocatedQuantityLoc"] != DBNull.Value)
					item.AllocatedQuantity = Convert.ToDouble(reader["AllocatedQuantityLoc"]);
				else
					item.AllocatedQuantity = 0;

				if(reader["AvailableQuantityLoc"] != DBNull.Value)
					item.AvailableQuantity = Convert.ToDouble(reader["AvailableQuantityLoc"]);
				else
					item.AvailableQuantity = 0;
			}

			if(reader["CommittedQuantity"] != DBNull.Value)
				item.CommittedQuantity = Convert.ToDouble(reader["CommittedQuantity"]);
			else
				item.CommittedQuantity = 0;

			if(reader["WIPQuantity"] != DBNull.Value)
				item.WIPQuantity = Convert.ToDouble(reader["WIPQuantity"]);
			else
				item.WIPQuantity = 0;

			if(reader["ReceivedQuantity"] != DBNull.Value)
				item.ReceivedQuantity = Convert.ToDouble(reader["ReceivedQuantity"]);
			else
				item.ReceivedQuantity = 0;

			// A null maximum becomes double.MaxValue instead of 0, so it compares as larger than
			// any real quantity.
			if(reader["MaxOrderQuantity"] != DBNull.Value)
				item.MaximumOrderQuantity = Convert.ToDouble(reader["MaxOrderQuantity"]);
			else
				item.MaximumOrderQuantity = double.MaxValue;

			item.UsagePerWeek = Convert.ToDouble(reader["UsagePerWeek"]);
			item.PurchaseLeadTime = Convert.ToDouble(reader["PurchaseLeadTime"]);
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				// In the FENMERO layout the tax and flag columns are unboxed as byte or converted as
				// bit. The other layout stores them as int, so the unboxing casts differ between
				// the two branches and are not interchangeable.
				item.SalesTax = (SalesTaxTypes)(byte)reader["SalesTax"];
				item.PurchaseTax = (PurchaseTaxTypes)(byte)reader["PurchaseTax"];
				item.Perpetual = Convert.ToBoolean(reader["Perpetual"]);
				item.Resell = Convert.ToBoolean(reader["Resell"]);
				item.Purchase = Convert.ToBoolean(reader["Purchase"]);
				item.SpecialOrder = Convert.ToBoolean(reader["SpecialOrder"]);
				// Both Boneyard fields are set only when both columns are non-null. The ID is
				// parsed from the column's text, so its string form has to be an integer.
				if(reader["Boneyard"] != DBNull.Value && reader["BoneyardUnitConfigurationHashesID"] !=  DBNull.Value)
				{
					item.Boneyard = Convert.ToBoolean(reader["Boneyard"]);
					item.BoneyardUnitConfigurationHashesID = Convert.ToInt32(reader["BoneyardUnitConfigurationHashesID"].ToString());
				}
				if(reader["QuantityCanHaveDecimal"] != DBNull.Value)
					item.AllowDecimalInResellQty = Convert.ToBoolean(reader["QuantityCanHaveDecimal"]);
			}
			else
			{
				item.SalesTax = (SalesTaxTypes)(int)reader["SalesTax"];
				item.PurchaseTax = (PurchaseTaxTypes)(int)reader["PurchaseTax"];
				item.Perpetual = Convert.ToBoolean((int)reader["Perpetual"]);
				item.Resell = Convert.ToBoolean((int)reader["Resell"]);
				item.Purchase = Convert.ToBoolean((int)reader["Purchase"]);
				item.SpecialOrder = Convert.ToBoolean((int)reader["SpecialOrder"]);
				// BinLocation and GLAccountNumber are read only in this layout. An int-typed
				// QuantityCanHaveDecimal is unboxed before conversion, so a null value is skipped.
				item.BinLocation = Convert.ToString(reader["BinLocation"]);
				
				if(reader["GLAccountNumber"] != DBNull.Value)
					item.GLAccountNumber = Convert.ToString(reader["GLAccountNumber"]);
				if(reader["QuantityCanHaveDecimal"] != DBNull.Value)
					item.AllowDecimalInResellQty = Convert.ToBoolean((int)reader["QuantityCanHaveDecimal"]);
			}

			if(reader["Field1"] != DBNull.Value)
				item.ExtraField1 = Convert.ToString(reader["Field1"]);
			if(reader["Field2"] != DBNull.Value)
				item.ExtraField2 = Convert.ToString(reader["Field2"]);
			if(reader["Length"] != DBNull.Value)
				item.Length = Convert.ToDouble(reader["Length"]);
			if(reader["WasteFactor"] != DBNull.Value)
				item.WasteFactor = Convert.ToDouble(reader["WasteFactor"]);
			if(reader["Volume"] != DBNull.Value)
				item.Volume = Convert.ToDouble(reader["Volume"]);
			if(reader["Weight"] != DBNull.Value)
				item.Weight = Convert.ToDouble(reader["Weight"]);
			if(reader["HasOwner"] != DBNull.Value)
				item.HasOwner = Convert.ToBoolean(reader["HasOwner"]);
			if(reader["OwnerName"] != DBNull.Value)
				item.OwnerName = Convert.ToString(reader["OwnerName"]);
			if(reader["PurchaseDescription1"] != DBNull.Value)
				item.PurchaseDescription1 = Convert.ToString(reader["PurchaseDescription1"]);
			if(reader["PurchaseDescription2"] != DBNull.Value)
				item.PurchaseDescription2 = Convert.ToString(reader["PurchaseDescription2"]);
			if(reader["Planner"] != DBNull.Value)
				item.Planner = Convert.ToString(reader["Planner"]);
			if(reader["Class"] != DBNull.Value)
				item.Class = Convert.ToString(reader["Class"]);
			if(reader["ResellPrice"] != DBNull.Value)
				item.ResellPrice = Convert.ToDouble(reader["ResellPrice"]);
			if(reader["ResellLeadTime"] != DBNull.Value)
				item.ResellLeadTime = Convert.ToInt32(reader["ResellLeadTime"]);			
			// A supplied Group overrides the row's group columns, so rows loaded through
			// FillInventoryItemGroup do not need usable GroupID or GroupName values.
			if(Group == null)
			{
				if(reader["GroupID"] != DBNull.Value)
					item.GroupID = Convert.ToString(reader["GroupID"]);
				if(reader["GroupName"] != DBNull.Value)
					item.GroupName = Convert.ToString(reader["GroupName"]);
			}
			else
			{
				item.GroupID = Group.GroupID;
				item.GroupName = Group.Name;
			}
			// A null InventoryMethod defaults to Standard. Non-null values follow the same byte or
			// convert rule as ItemType.
			if(reader["InventoryMethod"] != DBNull.Value)
			{
				if(reader["InventoryMethod"].GetType() == typeof(byte))
					item.InventoryMethod = (InventoryMethods)(byte)reader["InventoryMethod"];
				else
					item.InventoryMethod = (InventoryMethods)Convert.ToByte(reader["InventoryMethod"]);
			}
			else
				item.InventoryMethod = InventoryMethods.Standard;
			if(reader["MultiLevelBOM"] != DBNull.Value)
				item.MultilevelBOM = Convert.ToString(reader["MultiLevelBOM"]);
			else item.MultilevelBOM = "";
			if(reader["Manufactured"] != DBNull.Value)
			{
				if(m_oSchedulerConfig.UseFENMEROSchema)
					item.Manufactured = Convert.ToBoolean(reader["Manufactured"]);
				else
					item.Manufactured = Convert.ToBoolean((int)reader["Manufactured"]);
			}
				
			if(reader["ReorderPointQty"] != DBNull.Value)
				item.QtyBelowReorderPoint = Convert.ToDouble(reader["ReorderPointQty"]);
			else
				item.QtyBelowReorderPoint = 0;

			if(reader["Taxable"] != DBNull.Value)
				item.Taxable = Convert.ToBoolean(reader["Taxable"]);
			if(reader["UnitDrawing"] != DBNull.Value)
				item.UnitDrawing = reader["UnitDrawing"].ToString();
			if(reader["Internal"] != DBNull.Value)
				item.Internal = Convert.ToBoolean(reader["Internal"]);
			
			// The text "-1" is treated like null and maps to NoDescription. A bit column converts
			// as true to 1 and false to 0 before the cast to ManufacturedType.
			if(reader["ManufacturedType"] != DBNull.Value && reader["ManufacturedType"].ToString() != "-1")
			{
				if(reader["ManufacturedType"].GetType() == typeof(bool))
				{
					item.ItemManufacturedType = (ManufacturedType)Convert.ToByte(reader["ManufacturedType"]);
				}
				else
				{
					item.ItemManufacturedType = (ManufacturedType)Convert.ToByte(reader["ManufacturedType"]);			
				}
			}
			else
				item.ItemManufacturedType = ManufacturedType.NoDescription;

			// Null or 0 means not deleted. Any other integer, such as 1 or 2, sets IsDeleted to
			// true.
			if(reader["IsDeleted"] == DBNull.Value || Convert.ToInt32(reader["IsDeleted"]) == 0)
				item.IsDeleted = false;
			else
				item.IsDeleted = true;

            // A null brand becomes -1 and a null discount becomes an empty string, so these
            // properties always have a value after the call.
            if(reader["BrandID"] != DBNull.Value)
                item.BrandID =  Convert.ToInt32(reader["BrandID"]);
            else
                item.BrandID = -1;
            if(reader["DiscountID"] != DBNull.Value)
                item.DiscountID =  reader["DiscountID"].ToString() ;
            else
                item.DiscountID = "";
			if(m_oSchedulerConfig.UseFENMEROSchema && reader["AutoGenerated"] != DBNull.Value)
				item.AutoGenerated =  Convert.ToBoolean(reader["AutoGenerated"]);
		}

		/// <summary>
		/// Passes reconciliation false, which FillInventoryItemGroup relies on, so item-level
		/// quantity columns are read rather than the Loc aliases.
		/// </summary>
		private void FillInventoryItemRows(InventoryItem item,SqlDataReader reader,InventoryItemGroup Group)
		{
			FillInventoryItemRows(item,reader,Group,false);
        }
    }
}
