using System;
using System.Data;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Data.SqlClient;

using ZALDETIA.Errorhandler;
using WeltaRia.WebCommon;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
	public partial class RemoteDataAccess
	{
		/// <summary>
		/// Takes oIC.Quantity off AllocatedQuantity and OnHandQuantity of the rows for itemLoc's
		/// item and branch, through stored procedures on a connection from GetFENMEROConn, and writes
		/// audit entries for a shortfall, a missing row or duplicate rows. Exceptions are caught,
		/// rolled back and audited, so the caller never sees them.
		/// </summary>
		private void RelieveInventoryV2(Guid LineItemID, InventoryContainer oIC, ItemLocation itemLoc)
		{
			lock(this)
			{
				SqlConnection oConn = null;
				SqlCommand oCommand = null;
				SqlDataAdapter oDataAdapter = null;
				DataSet oDataSet = null;
				DataRow oDataRow = null;
				int iRecCount;

				double dQtyAppAllocated;
				double dQtyAppOnHand;
				int i;

				try
				{
					oDataSet = new DataSet();

					oConn = GetFENMEROConn();
					oCommand = new SqlCommand("GetItemLocationInfoForAllocateInventory", oConn);
					oCommand.CommandType = CommandType.StoredProcedure;
					CreateParams(ref oCommand, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(itemLoc.ItemMasterID));
					CreateParams(ref oCommand, "@BranchID", SqlDbType.TinyInt, Convert.ToByte(itemLoc.BranchID));
					SetCommandTimeout(ref oCommand);

					// The transaction starts before the fill so the read, the row updates and the
					// shortfall audits share one unit of work. Any command that later runs on
					// oConn must be given this same transaction.
					oCommand.Transaction = oConn.BeginTransaction();

					oDataAdapter = new SqlDataAdapter(oCommand);
					// The builder is never stored; creating it attaches it to the adapter, which
					// then gets the update command that Update needs. This needs the procedure's
					// result to carry a key the builder can use.
					new SqlCommandBuilder(oDataAdapter);
					oDataSet.Clear();
					oDataAdapter.Fill(oDataSet, "ItemLocations");

					iRecCount = oDataSet.Tables["ItemLocations"].Rows.Count;

					if (iRecCount == 1)
					{
						//Only 1 rec found - good!
						oDataRow = oDataSet.Tables["ItemLocations"].Rows[0];

						//Relieve from this row
						dQtyAppAllocated = Convert.ToDouble(oDataRow["AllocatedQuantity"]);
						dQtyAppOnHand = Convert.ToDouble(oDataRow["OnHandQuantity"]);

						//Allocated
						if (oIC.Quantity > dQtyAppAllocated)
						{
							//Log a message that in fact the amount to be relieved was 
							//greater than the Allocated - log a msg indicating so!
							AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than quantity allocated for item " + oIC.Code + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppAllocated + " allocated.", oCommand.Transaction, oConn);
							// Allocated is floored at zero and never goes negative. For example, 3
							// allocated and 5 to relieve leaves 0 allocated, not -2.
							dQtyAppAllocated = 0;
						}
						else
						{
							dQtyAppAllocated = dQtyAppAllocated - oIC.Quantity;
						}

						//On-hand
						if (oIC.Quantity > dQtyAppOnHand)
						{
							//Log a message that in fact the amt to be relieved is also
							//greater than amount on-hand - log a msg indicating so!
							AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than the quantity on-hand for item " + oIC.Code + "from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppOnHand + " on-hand.", oCommand.Transaction, oConn);
						}
						// On-hand is not floored and may go negative. For example, 2 on hand and 5
						// to relieve leaves -3; the shortfall is only audited.
						dQtyAppOnHand = dQtyAppOnHand - oIC.Quantity; 

						//Set those values in the data row
						oDataRow["AllocatedQuantity"] = dQtyAppAllocated;
						oDataRow["OnHandQuantity"] = dQtyAppOnHand;

						// Writes the changed row back inside the transaction. Commit must come
						// after Update, or the change is not kept.
						oDataAdapter.Update(oDataSet, "ItemLocations");
						oCommand.Transaction.Commit();
						// This runs after Commit, so it passes a transaction that is already
						// finished.
						AddAuditEntry("Relieved " + oIC.Quantity + " units of " + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].", oCommand.Transaction, oConn);
					}
					else if (iRecCount == 0)
					{
						//No rec found at all! - Log a message that the item was not in inventory at all!!!
						AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "]. Should have relieved " + oIC.Quantity + " units.", oCommand.Transaction, oConn);
						oCommand.Transaction.Commit();
					}
					else
					{
						//Duplicate item found in the same location!
						//Relieving inventory from all entries
						for (i = 0; i < oDataSet.Tables["ItemLocations"].Rows.Count ; i++)
						{
							// With duplicates the full quantity is taken from every row, not split
							// between them. For example, two rows with 10 on hand each and 4 to
							// relieve leave 6 and 6, so 8 units in all come off.
							oDataRow = oDataSet.Tables["ItemLocations"].Rows[i];

							//Relieve from this row
							dQtyAppAllocated = Convert.ToDouble(oDataRow["AllocatedQuantity"]);
							dQtyAppOnHand = Convert.ToDouble(oDataRow["OnHandQuantity"]);

							//Allocated
							if (oIC.Quantity > dQtyAppAllocated)
							{
								//Log a message that in fact the amount to be relieved was 
								//greater than the Allocated - log a msg indicating so!
								AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than quantity allocated for item " + oIC.Code + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppAllocated + " allocated.", oCommand.Transaction, oConn);
								dQtyAppAllocated = 0;
							}
							else
							{
								dQtyAppAllocated = dQtyAppAllocated - oIC.Quantity;
							}

							//On-hand
							if (oIC.Quantity > dQtyAppOnHand)
							{
								//Log a message that in fact the amt to be relieved is also
								//greater than amount on-hand - log a msg indicating so!
								AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than the quantity on-hand for item " + oIC.Code + "from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppOnHand + " on-hand.", oCommand.Transaction, oConn);
							}
							dQtyAppOnHand = dQtyAppOnHand - oIC.Quantity; 

							//Set those values in the data row
							oDataRow["AllocatedQuantity"] = dQtyAppAllocated;
							oDataRow["OnHandQuantity"] = dQtyAppOnHand;
						}

						// A single Update writes every changed row, and the rows commit together.
						oDataAdapter.Update(oDataSet, "ItemLocations");
						oCommand.Transaction.Commit();

						// This overload opens its own connection and takes no transaction, so this
						// entry is written outside the committed work.
						AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "]. Relieving " + oIC.Quantity + " units for all entries.");
					}
				}
				catch (System.Exception e)
				{
					// oCommand is only null when GetFENMEROConn or the command constructor threw. If
					// the throw came before BeginTransaction, Transaction is still null here.
					if (oCommand != null && oCommand.Transaction != null)
					{
						oCommand.Transaction.Rollback();
					}
					// The failure is only audited and not rethrown, so the caller cannot tell that
					// nothing was relieved.
					AddAuditEntry("Exception occurred while relieving inventory item " + oIC.Code + " for lineitem ID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "]. Should have relieved " + oIC.Quantity + " units.\nMessage: " + e.Message);
				}
				finally
				{
					// Closing and disposing the connection ends any transaction that was not
					// committed. The rollback above is the explicit path.
					if(oConn != null)
					{
						oConn.Close();
						oConn.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// This is the plain-SQL form of RelieveInventoryV2 on the shared m_oConn, with the same
		/// flooring, duplicate and audit rules. The SELECT and BeginTransaction run outside the
		/// try, so their exceptions reach the caller, and the connection is not closed when that
		/// happens.
		/// </summary>
		private void RelieveInventory(Guid LineItemID, InventoryContainer oIC, ItemLocation itemLoc)
		{
			lock(this)
			{
				string strSQL;
				SqlCommand oCommand;
				SqlDataAdapter oDataAdapter;
				DataSet oDataSet;
				DataRow oDataRow;
				int iRecCount;

				double dQtyAppAllocated;
				double dQtyAppOnHand;
				int i;

				OpenConnection();
				oDataSet = new DataSet();

				strSQL = "SELECT ItemMasterID, BranchID, AllocatedQuantity, OnHandQuantity FROM ItemLocation ";
				strSQL = strSQL + "WHERE ItemMasterID = @ItemMasterID AND BranchID = @BranchID";

				oCommand = new SqlCommand(strSQL, m_oConn);
				// The IDs are bound as strings, and SQL Server converts them to the column types
				// when it compares.
				oCommand.Parameters.AddWithValue("@ItemMasterID", itemLoc.ItemMasterID.ToString());
				oCommand.Parameters.AddWithValue("@BranchID", itemLoc.BranchID.ToString());
				oCommand.CommandTimeout = CommandTimeOut;
				oCommand.Transaction = m_oConn.BeginTransaction();

				try
				{
					oDataAdapter = new SqlDataAdapter(oCommand);
					new SqlCommandBuilder(oDataAdapter);
					oDataSet.Clear();
					// The SELECT lists ItemMasterID and BranchID, and the command builder needs a
					// key or unique column among the selected columns to generate the UPDATE.
					oDataAdapter.Fill(oDataSet, "ItemLocation");

					iRecCount = oDataSet.Tables["ItemLocation"].Rows.Count;

					if (iRecCount == 1)
					{
						//Only 1 rec found - good!
						oDataRow = oDataSet.Tables["ItemLocation"].Rows[0];

						//Relieve from this row
						dQtyAppAllocated = Convert.ToDouble(oDataRow["AllocatedQuantity"]);
						dQtyAppOnHand = Convert.ToDouble(oDataRow["OnHandQuantity"]);

						//Allocated
						if (oIC.Quantity > dQtyAppAllocated)
						{
							//Log a message that in fact the amount to be relieved was 
							//greater than the Allocated - log a msg indicating so!
							AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than quantity allocated for item " + oIC.Code + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppAllocated + " allocated.", oCommand.Transaction, m_oConn);
							dQtyAppAllocated = 0;
						}
						else
						{
							dQtyAppAllocated = dQtyAppAllocated - oIC.Quantity;
						}

						//On-hand
						if (oIC.Quantity > dQtyAppOnHand)
						{
							//Log a message that in fact the amt to be relieved is also
							//greater than amount on-hand - log a msg indicating so!
							AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than the quantity on-hand for item " + oIC.Code + "from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppOnHand + " on-hand.", oCommand.Transaction, m_oConn);
						}
						dQtyAppOnHand = dQtyAppOnHand - oIC.Quantity; 

						//Set those values in the data row
						oDataRow["AllocatedQuantity"] = dQtyAppAllocated;
						oDataRow["OnHandQuantity"] = dQtyAppOnHand;

						oDataAdapter.Update(oDataSet, "ItemLocation");
						// The success audit below runs after Commit, the same as in
						// RelieveInventoryV2.
						oCommand.Transaction.Commit();
						AddAuditEntry("Relieved " + oIC.Quantity + " units of " + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].", oCommand.Transaction, m_oConn);
					}
					else if (iRecCount == 0)
					{
						//No rec found at all! - Log a message that the item was not in inventory at all!!!
						AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "]. Should have relieved " + oIC.Quantity + " units.", oCommand.Transaction, m_oConn);
						oCommand.Transaction.Commit();
					}
					else
					{
						//Duplicate item found in the same location!
						//Relieving inventory from all entries
						for (i = 0; i < oDataSet.Tables["ItemLocation"].Rows.Count ; i++)
						{
							oDataRow = oDataSet.Tables["ItemLocation"].Rows[i];

							//Relieve from this row
							dQtyAppAllocated = Convert.ToDouble(oDataRow["AllocatedQuantity"]);
							dQtyAppOnHand = Convert.ToDouble(oDataRow["OnHandQuantity"]);

							//Allocated
							if (oIC.Quantity > dQtyAppAllocated)
							{
								//Log a message that in fact the amount to be relieved was 
								//greater than the Allocated - log a msg indicating so!
								AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than quantity allocated for item " + oIC.Code + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppAllocated + " allocated.", oCommand.Transaction, m_oConn);
								dQtyAppAllocated = 0;
							}
							else
							{
								dQtyAppAllocated = dQtyAppAllocated - oIC.Quantity;
							}

							//On-hand
							if (oIC.Quantity > dQtyAppOnHand)
							{
								//Log a message that in fact the amt to be relieved is also
								//greater than amount on-hand - log a msg indicating so!
								AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString() + " is greater than the quantity on-hand for item " + oIC.Code + "from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Relieving " + oIC.Quantity + " with " + dQtyAppOnHand + " on-hand.", oCommand.Transaction, m_oConn);
							}
							dQtyAppOnHand = dQtyAppOnHand - oIC.Quantity; 

							//Set those values in the data row
							oDataRow["AllocatedQuantity"] = dQtyAppAllocated;
							oDataRow["OnHandQuantity"] = dQtyAppOnHand;
						}

						oDataAdapter.Update(oDataSet, "ItemLocation");
						oCommand.Transaction.Commit();

						AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "]. Relieving " + oIC.Quantity + " units for all entries.");
					}
				}
				catch (System.Exception e)
				{
					// Because BeginTransaction ran before the try, Transaction is always set when
					// this handler is reached.
					oCommand.Transaction.Rollback();
					AddAuditEntry("Exception occurred while relieving inventory item " + oIC.Code + " for lineitem ID " + LineItemID.ToString() + " from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "]. Should have relieved " + oIC.Quantity + " units.\nMessage: " + e.Message);
				}
				finally
				{
					// This is reached on success and after any exception in the try, but not when
					// OpenConnection or the SELECT setup throws.
					CloseConnection();
				}
			}
		}

		/// <summary>
		/// Uses the instance's default source m_eTransactionSource.
		/// </summary>
		public void AddAuditEntry(string Message)
		{
			AddAuditEntry(Message, m_eTransactionSource);
		}

		/// <summary>
		/// Writes one audit row outside any transaction. Under the FENMERO schema it uses a fresh
		/// connection and shows failures in an ErrorHandler dialog instead of throwing. Otherwise
		/// it uses m_oConn and lets exceptions reach the caller.
		/// </summary>
		public void AddAuditEntry(string Message, TransactionSources Source)
		{
			lock(this)
			{
				if(m_oSchedulerConfig.UseFENMEROSchema)
				{
					SqlConnection conn = null;
					SqlCommand cmd = null;
					try
					{
						conn = GetFENMEROConn();
						cmd = new SqlCommand("AddAuditEntry",conn);
						cmd.CommandType = CommandType.StoredProcedure;
						CreateParams(ref cmd,"@Source",SqlDbType.TinyInt,Convert.ToByte(Source));
						CreateParams(ref cmd,"@Message",SqlDbType.VarChar,Message);
						// The timestamp is local time from this client, not server time.
						CreateParams(ref cmd,"@MessageTime",SqlDbType.DateTime,DateTime.Now);
						SetCommandTimeout(ref cmd);
						cmd.ExecuteNonQuery();
					}
					catch(Exception exc)
					{
						ErrorHandler err = new ErrorHandler(exc);
						err.ShowDialog();
						err.Dispose();
					}
					finally
					{
						if(conn != null)
						{
							conn.Close();
							conn.Dispose();
						}
					}
					// Returns early so the plain-SQL insert below runs only when the FENMERO schema is
					// off.
					return;
				}

				string strSQL;
				SqlCommand oCommand;

				OpenConnection();
				try
				{

				strSQL = "INSERT INTO Audit (ID, Source, Message, MessageTime) VALUES (@ID, @Source, @Message, @MessageTime)";
				oCommand = new SqlCommand(strSQL, m_oConn);
				// The plain schema expects the client to supply the ID; the stored-procedure path
				// does not pass one.
				oCommand.Parameters.AddWithValue("@ID", Guid.NewGuid().ToString());
				oCommand.Parameters.AddWithValue("@Source", (int)Source);
				oCommand.Parameters.AddWithValue("@Message", Message);
				oCommand.Parameters.AddWithValue("@MessageTime", System.DateTime.Now);
				oCommand.CommandTimeout = CommandTimeOut;
				oCommand.ExecuteNonQuery();
				}
				finally
				{
					CloseConnection();
				}
			}
		}

		/// <summary>
		/// The audit row joins Transaction on conn, so it commits or rolls back with that
		/// transaction.
		/// </summary>
		public void AddAuditEntry(string Message, SqlTransaction Transaction, SqlConnection conn)
		{
			AddAuditEntry(Message, m_eTransactionSource, Transaction,conn);
		}

		public void AddAuditEntry(string Message, TransactionSources Source, SqlTransaction Transaction)
		{
			lock(this)
			{
				if(m_oSchedulerConfig.UseFENMEROSchema)
				{
					SqlConnection conn = null;
					try
					{
						conn = GetFENMEROConn();
						// conn is passed in, but the FENMERO branch of the four-argument overload
						// opens its own connection anyway.
						AddAuditEntry(Message,Source,Transaction,conn);
					}
					catch(Exception exc)
					{
						ErrorHandler err = new ErrorHandler(exc);
						err.ShowDialog();
						err.Dispose();
					}
					finally
					{
						if(conn != null)
						{
							conn.Close();
							conn.Dispose();
						}
					}
					return;
				}

				OpenConnection();
				try
				{
					AddAuditEntry(Message, Source, Transaction, m_oConn);
				}
				finally
				{
					CloseConnection();
				}
			}
		}

		/// <summary>
		/// Both branches set Transaction on the command, and ADO.NET requires that transaction to
		/// belong to the command's connection. In the FENMERO branch the command runs on the
		/// connection of a live Transaction, or else on a new connection with no transaction.
		/// </summary>
		private void AddAuditEntry(string Message, TransactionSources Source, SqlTransaction Transaction, SqlConnection conn)
		{
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				SqlConnection wconn = null;
				SqlCommand cmd = null;
				try
				{
					wconn = GetFENMEROConn();
					cmd = new SqlCommand("AddAuditEntry",(Transaction != null && Transaction.Connection != null) ? Transaction.Connection : wconn);
					cmd.CommandType = CommandType.StoredProcedure;
					CreateParams(ref cmd,"@Source",SqlDbType.TinyInt,Convert.ToByte(Source));
					CreateParams(ref cmd,"@Message",SqlDbType.VarChar,Message);
					CreateParams(ref cmd,"@MessageTime",SqlDbType.DateTime,DateTime.Now);
					SetCommandTimeout(ref cmd);
					cmd.Transaction = (cmd.Connection == wconn) ? null : Transaction;
					cmd.ExecuteNonQuery();
				}
				catch(Exception exc)
				{
					ErrorHandler err = new ErrorHandler(exc);
					err.ShowDialog();
					err.Dispose();
				}
				finally
				{
					if(wconn != null)
					{
						wconn.Close();
						wconn.Dispose();
					}
				}
			}
			else
			{
				string strSQL;
				SqlCommand oCommand;

				strSQL = "INSERT INTO Audit (ID, Source, Message, MessageTime) VALUES (@ID, @Source, @Message, @MessageTime)";
				oCommand = new SqlCommand(strSQL, conn);
				oCommand.Parameters.AddWithValue("@ID", Guid.NewGuid().ToString());
				oCommand.Parameters.AddWithValue("@Source", (int)Source);
				oCommand.Parameters.AddWithValue("@Message", Message);
				oCommand.Parameters.AddWithValue("@MessageTime", System.DateTime.Now);
				oCommand.CommandTimeout = CommandTimeOut;
				oCommand.Transaction = Transaction;
				oCommand.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// From OPEN to PARTIAL, the whole ordered quantity is added to ordered stock. Any other
		/// change moves only the newly received amount from ordered to on hand. For example,
		/// received going from 4 to 10 gives dTemp 6, so ordered changes by -6 and on hand by +6.
		/// </summary>
		public void UpdateItemMasterQuantity(PurchaseLot oldLot, PurchaseLot newLot, PurchaseOrderStatus oldStatus, PurchaseOrderStatus newStatus)
		{
			if(oldStatus == PurchaseOrderStatus.OPEN && newStatus == PurchaseOrderStatus.PARTIAL)
			{
				UpdateItemMasterQuantity(newLot.ItemID, newLot.QuantityOrdered, 0);
			}
			else
			{
				double dTemp = newLot.QuantityReceived - oldLot.QuantityReceived;
				UpdateItemMasterQuantity(newLot.ItemID, -dTemp, dTemp);
			}
		}

		/// <summary>
		/// itemID must parse as an int under the FENMERO schema and as a Guid otherwise. Otherwise
		/// Convert or the Guid constructor throws, and the caller sees the exception.
		/// </summary>
		public void UpdateItemMasterQuantity(string itemID, double qtyOrdered, double qtyReceived)
		{
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				UpdateItemMasterQuantity(Convert.ToInt32(itemID),qtyOrdered,qtyReceived);
				return;
			}
			
			UpdateItemMasterQuantity(new Guid(itemID), qtyOrdered, qtyReceived);
		}

		private void UpdateItemMasterQuantity(int itemID, double qtyOrdered, double qtyReceived)
		{
			lock(this)
			{
				SqlConnection conn = null;
				SqlCommand cmd = null;
				try
				{
					conn = GetFENMEROConn();
					cmd = new SqlCommand("UpdateItemMasterQuantity",conn);
					cmd.CommandType = CommandType.StoredProcedure;
					CreateParams(ref cmd,"@ItemMasterID", System.Data.SqlDbType.Int, itemID);
					CreateParams(ref cmd,"@QuantityOrdered",System.Data.SqlDbType.Float,qtyOrdered);
					CreateParams(ref cmd,"@QuantityReceived",System.Data.SqlDbType.Float,qtyReceived);
					SetCommandTimeout(ref cmd);
					cmd.ExecuteNonQuery();
				}
				catch(Exception exc)
				{
					ErrorHandler err = new ErrorHandler(exc);
					err.ShowDialog();
					err.Dispose();
				}
				finally
				{
					if(conn != null)
					{
						conn.Close();
						conn.Dispose();
					}
				}
			}
		}

		private void UpdateItemMasterQuantity(Guid itemID, double qtyOrdered, double qtyReceived)
		{
			lock(this)
			{
				string strSQL;
				SqlCommand oCommand;
				SqlDataReader oDataReader = null;
				double dOnHand, dOrdered, dConvFactor;

				OpenConnection();
				try
				{

				dOnHand = 0;
				dOrdered = 0;
				dConvFactor = 0;

				strSQL = "SELECT OnHandQuantity, OrderedQuantity, PUOMConvFactor FROM ItemMaster WHERE ID = @ID";
				oCommand = new SqlCommand(strSQL, m_oConn);
				oCommand.Parameters.AddWithValue("@ID", itemID.ToString());
				oCommand.CommandTimeout = CommandTimeOut;
				oDataReader = oCommand.ExecuteReader();
				if (oDataReader.Read())
				{
					dOnHand = Convert.ToDouble(oDataReader["OnHandQuantity"]);
					dOrdered = Convert.ToDouble(oDataReader["OrderedQuantity"]);
					dConvFactor = Convert.ToDouble(oDataReader["PUOMConvFactor"]);
				}
				oDataReader.Close();

				// Quantities come in purchase units and are scaled to stock units. For example, 3
				// received with PUOMConvFactor 12 adds 36. If no row is found, the factor stays 0
				// and the later UPDATE matches no rows.
				dOnHand = dOnHand + (qtyReceived * dConvFactor);
				dOrdered = dOrdered + (qtyOrdered * dConvFactor);

				// This is a read followed by a write with no transaction, so the lock only keeps
				// out callers that use this same instance.
				strSQL = "UPDATE ItemMaster SET OnHandQuantity = @OnHandQuantity, OrderedQuantity = @OrderedQuantity ";
				strSQL = strSQL + "WHERE ID = @ID";
				oCommand = new SqlCommand(strSQL, m_oConn);
				oCommand.Parameters.AddWithValue("@OnHandQuantity", dOnHand);
				oCommand.Parameters.AddWithValue("@OrderedQuantity", dOrdered);
				oCommand.Parameters.AddWithValue("@ID", itemID.ToString());
				oCommand.CommandTimeout = CommandTimeOut;
				oCommand.ExecuteNonQuery();
				}
				finally
				{
					if (oDataReader != null)
					{
						oDataReader.Close();
					}
					CloseConnection();
				}
			}
		}

		public void UpdateItemMasterQuantity(PurchaseLot oldLot, PurchaseLot newLot, PurchaseOrderStatus oldStatus, PurchaseOrderStatus newStatus, ItemLocation itemLoc)
		{
			if(oldStatus == PurchaseOrderStatus.OPEN && newStatus == PurchaseOrderStatus.PARTIAL)
			{
				UpdateItemMasterQuantity(newLot.ItemID, newLot.QuantityOrdered, 0, itemLoc);
			}
			else
			{
				double dTemp = newLot.QuantityReceived - oldLot.QuantityReceived;
				UpdateItemMasterQuantity(newLot.ItemID, -dTemp, dTemp, itemLoc);
			}
		}

		public void UpdateItemMasterQuantity(string itemID, double qtyOrdered, double qtyReceived, ItemLocation itemLoc)
		{
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				UpdateItemMasterQuantity(Convert.ToInt32(itemID),qtyOrdered,qtyReceived,itemLoc);
				return;
			}

			UpdateItemMasterQuantity(new Guid(itemID), qtyOrdered, qtyReceived, itemLoc);
		}

		/// <summary>
		/// Unlike the other updaters, this takes no lock.
		/// </summary>
		private void UpdateItemMasterQuantity(int itemID, double qtyOrdered, double qtyReceived, ItemLocation itemLoc)
		{
			SqlConnection conn = null;
			SqlCommand cmd = null;
			try
			{
				conn = GetFENMEROConn();
				cmd = new SqlCommand("UpdateItemLocationQuantity",conn);
				cmd.CommandType = CommandType.StoredProcedure;
				CreateParams(ref cmd,"@ItemMasterID", System.Data.SqlDbType.Int, itemID);
				// BranchID must fit in a byte, or Convert.ToByte throws an OverflowException,
				// which the handler shows in a dialog.
				CreateParams(ref cmd,"@BranchID", System.Data.SqlDbType.TinyInt, Convert.ToByte(itemLoc.BranchID) );
				CreateParams(ref cmd,"@QuantityOrdered",System.Data.SqlDbType.Float,qtyOrdered);
				CreateParams(ref cmd,"@QuantityReceived",System.Data.SqlDbType.Float,qtyReceived);
				SetCommandTimeout(ref cmd);
				cmd.ExecuteNonQuery();
			}
			catch(Exception exc)
			{
				ErrorHandler err = new ErrorHandler(exc);
				err.ShowDialog();
				err.Dispose();
			}
			finally
			{
				if(conn != null)
				{
					conn.Close();
					conn.Dispose();
				}
			}
		}

		private void UpdateItemMasterQuantity(Guid itemID, double qtyOrdered, double qtyReceived, ItemLocation itemLoc)
		{
			lock(this)
			{
				string strSQL;
				SqlCommand oCommand;
				SqlDataReader oDataReader = null;
				double dOnHand, dOrdered;

				OpenConnection();
				try
				{

				dOnHand = 0;
				dOrdered = 0;

				strSQL = "SELECT OnHandQuantity, OrderedQuantity FROM ItemLocation ";
				strSQL = strSQL + "WHERE ItemMasterID = @ItemMasterID AND BranchID = @BranchID";

				oCommand = new SqlCommand(strSQL, m_oConn);
				oCommand.Parameters.AddWithValue("@ItemMasterID", itemID.ToString());
				oCommand.Parameters.AddWithValue("@BranchID", itemLoc.BranchID.ToString());
				oCommand.CommandTimeout = CommandTimeOut;
				oDataReader = oCommand.ExecuteReader();
				if (oDataReader.Read())
				{
					dOnHand = Convert.ToDouble(oDataReader["OnHandQuantity"]);
					dOrdered = Convert.ToDouble(oDataReader["OrderedQuantity"]);
				}
				oDataReader.Close();

				// The location quantities are applied one to one, with no conversion factor,
				// unlike the ItemMaster update. If no row exists, the values stay 0 and the UPDATE
				// affects nothing. If there are duplicate rows, all of them get the first row's
				// sum.
				dOnHand = dOnHand + (qtyReceived * 1); 
				dOrdered = dOrdered + (qtyOrdered * 1) ;

				strSQL = "UPDATE ItemLocation SET OnHandQuantity = @OnHandQuantity, OrderedQuantity = @OrderedQuantity ";
				strSQL = strSQL + "WHERE ItemMasterID = @ItemMasterID AND BranchID = @BranchID";

				oCommand = new SqlCommand(strSQL, m_oConn);
				oCommand.Parameters.AddWithValue("@OnHandQuantity", dOnHand);
				oCommand.Parameters.AddWithValue("@OrderedQuantity", dOrdered);
				oCommand.Parameters.AddWithValue("@ItemMasterID", itemID.ToString());
				oCommand.Parameters.AddWithValue("@BranchID", itemLoc.BranchID.ToString());
				oCommand.CommandTimeout = CommandTimeOut;
				oCommand.ExecuteNonQuery();
				}
				finally
				{
					if (oDataReader != null)
					{
						oDataReader.Close();
					}
					CloseConnection();
				}
			}
		}
	}
}
