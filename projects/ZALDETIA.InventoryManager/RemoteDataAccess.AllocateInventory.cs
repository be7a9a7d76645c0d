/*
 * Moves item quantities between the allocated and on-hand counters of inventory rows, one call per
 * line item. Each public entry point turns the line item's GUID string into a Guid and, based on
 * the UseFENMEROSchema setting, calls either a V2 routine or the other routine. The V2 routines
 * here run a stored procedure on a connection from GetFENMEROConn. The other routines run an
 * inline SELECT on the shared m_oConn between OpenConnection and CloseConnection. Every worker
 * here follows the same steps under lock(this): begin a transaction, fill a DataSet, branch on the
 * row count, change rows in memory, write them through a SqlCommandBuilder UPDATE, commit, then
 * audit; exceptions are caught, rolled back when a transaction exists, and audited rather than
 * rethrown.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.SchedulerNET;
using WeltaRia.WebCommon;

namespace ZALDETIA.InventoryManager
{
    public partial class RemoteDataAccess
    {
		#region Inventory Relief/Allocation Routines

		//-----------------------------------------------------------------
		// AllocateInventory()
		//-----------------------------------------------------------------
		// Allocate required inventory
        private void AllocateInventory(Guid LineItemID, InventoryContainer oIC)
		{
			// Adds oIC.Quantity to AllocatedQuantity of the ItemMaster row whose ID matches
			// oIC.ID, on the shared connection; OnHandQuantity is read only for a warning and is
			// never changed, and LineItemID appears only in audit text.
			string sCmd;
			SqlCommand myCommand;
			SqlDataAdapter myDataAdapter;
			DataSet myDataSet;
			DataRow myDataRow;
			int nLength;
			double dbAllocated, dbOnHand;
			int nRow;

			// Locking this instance keeps another of these routines from using m_oConn and its
			// transaction at the same time; every worker in this region takes the same lock.
			lock(this)
			{
				// The connection must be open before BeginTransaction below can start a
				// transaction on it; CloseConnection in the finally block pairs with this call.
				OpenConnection();

				myDataSet = new DataSet();

                // v8.1.09: Modified code to use the ItemMaster table instead of the Inventory view 
                // to ensure that the allocated quantity is also displayed properly in Inventory Manager
                sCmd = "SELECT ID, AllocatedQuantity, OnHandQuantity FROM ItemMaster WHERE ID = @ID";

				myCommand = new SqlCommand(sCmd, m_oConn);
                // The ID is sent as a string parameter, so SQL Server converts it to the column's
                // type when comparing; a value that does not convert makes Fill throw, which the
                // catch rolls back and audits.
                myCommand.Parameters.AddWithValue("@ID", oIC.ID.ToString());
                myCommand.CommandTimeout = this.CommandTimeOut;
				// SqlClient rejects a command on a connection with a pending local transaction
				// unless the command carries that transaction, so it is assigned before Fill; the
				// read and the later write then share one transaction.
				myCommand.Transaction = m_oConn.BeginTransaction();
				try
				{
					myDataAdapter = new SqlDataAdapter(myCommand);
					// Constructing the builder registers it with the adapter so Update can
					// generate an UPDATE from the SELECT; cb is never read again, and the
					// generated statement relies on the ID key column being selected.
					SqlCommandBuilder cb = new SqlCommandBuilder(myDataAdapter);

					myDataSet.Clear();
					myDataAdapter.Fill(myDataSet, "ItemMaster");
					// The row count picks the branch: one row is the normal case, zero means the
					// item was not found, and more than one means duplicate IDs.
					nLength = myDataSet.Tables["ItemMaster"].Rows.Count;

					if (nLength == 1)
					{
						myDataRow = myDataSet.Tables["ItemMaster"].Rows[0];
						// These unboxing casts need the columns to arrive as SQL float; a decimal,
						// real or NULL value throws InvalidCastException here, which leads to
						// rollback and the exception audit.
						dbOnHand = (double)myDataRow["OnHandQuantity"];
						dbAllocated = (double)myDataRow["AllocatedQuantity"];
						dbAllocated += (double)oIC.Quantity;
						// The on-hand check only warns, and the allocation is written anyway; for
						// example allocated 8, on-hand 10 and Quantity 5 give 13, which exceeds
						// 10, so the warning is audited and 13 is stored.
						if (dbAllocated > dbOnHand)
							AddAuditEntry("Quantity to be allocated for LineItemID " + LineItemID.ToString()
								+ " is greater than quantity on-hand for item " + oIC.Code + ".  Allocating "
								+ oIC.Quantity + " with " + dbOnHand + " on-hand.", myCommand.Transaction, m_oConn);
						myDataRow["AllocatedQuantity"] = dbAllocated;
						// Update writes the changed row inside the open transaction, so it has to
						// run before Commit; the success audit follows the commit.
						myDataAdapter.Update(myDataSet, "ItemMaster");
						myCommand.Transaction.Commit();
						AddAuditEntry("Allocated " + oIC.Quantity + " units of "
							+ oIC.Code + " for LineItemID " + LineItemID.ToString(), myCommand.Transaction, m_oConn);
					}
					else if (nLength == 0)
					{
						// No row changes when the item is missing; the audit is written and the
						// transaction is still committed so it does not stay open.
						AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString()
							+ ".  Should have allocated " + oIC.Quantity + " units.", myCommand.Transaction, m_oConn);
						myCommand.Transaction.Commit();
					}
					else
					{
						// Every duplicate row receives the full quantity with no on-hand check;
						// two rows at 3 with Quantity 5 both become 8.
						for (nRow = 0; nRow < myDataSet.Tables["ItemMaster"].Rows.Count; ++nRow)
						{
							myDataRow = myDataSet.Tables["ItemMaster"].Rows[nRow];
							dbAllocated = (double)myDataRow["AllocatedQuantity"];
							dbAllocated += (double)oIC.Quantity;
							myDataRow["AllocatedQuantity"] = dbAllocated;
						}
						myDataAdapter.Update(myDataSet, "ItemMaster");
						myCommand.Transaction.Commit();
						// This audit uses the overload without a transaction or connection and
						// runs after the commit.
						AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID "
							+ LineItemID.ToString() + ".  Allocating quantity " + oIC.Quantity + " for all entries.");
					}
				}
				catch(Exception e)
				{
					// Rollback undoes anything Update wrote; the exception is swallowed, so the
					// caller learns of the failure only through this audit entry.
					myCommand.Transaction.Rollback();
					AddAuditEntry("Exception occurred while allocating inventory item " + oIC.Code
						+ " for lineitem ID " + LineItemID.ToString() + ".  Should have allocated "
						+ oIC.Quantity + " units.\nMessage: " + e.Message);
				}
				finally
				{
					// Runs on success and on failure, releasing the shared connection opened at
					// the top.
					CloseConnection();
				}
			}
		}

        //-----------------------------------------------------------------
        // AllocateInventory()
        //-----------------------------------------------------------------
        // Allocate required inventory
        public void AllocateInventory(string LineItemID, InventoryContainer oIC, ItemLocation itemLoc)
        {
            // v8.1.09 : Introduced a new code-path to deduct the inventory
            // from the locations. Will not break current users if the flag for the new code-path is toggled off.
            if (this.m_oSchedulerConfig.UseFENMEROSchema == true)
            {
                // The V2 path uses the FENMERO connection and a stored procedure keyed by item and
                // branch. The other path queries ItemLocation on the shared connection.
                this.AllocateInventoryV2(new Guid(LineItemID), oIC, itemLoc);
            }
            else
            {
                // Passing a Guid rather than the string selects the private ItemLocation overload
                // instead of calling this method again; new Guid throws FormatException for a
                // malformed string, and that happens outside any try.
                this.AllocateInventory(new Guid(LineItemID), oIC, itemLoc);
            }
        }

        //-----------------------------------------------------------------
        // AllocateInventory()
        //-----------------------------------------------------------------
        // Allocate required inventory
        private void AllocateInventoryV2(Guid LineItemID, InventoryContainer oIC, ItemLocation itemLoc)
        {
            // Adds oIC.Quantity to AllocatedQuantity of the location row for itemLoc's item and
            // branch, read through GetItemLocationInfoForAllocateInventory on its own connection
            // rather than m_oConn.
            SqlCommand myCommand;
            SqlDataAdapter myDataAdapter;
            DataSet myDataSet;
            DataRow myDataRow;
            int nLength;
            double dbAllocated, dbOnHand;
            int nRow;
            SqlConnection oPMPConn;

            // Starting from null lets the finally block skip Close and Dispose when GetFENMEROConn
            // failed before returning a connection.
            oPMPConn = null;

            // The lock serialises calls on this instance. Each call still opens its own connection
            // from GetFENMEROConn.
            lock (this)
            {
                // Stays null until the command is built, so the catch can tell whether there is a
                // transaction to roll back.
                myCommand = null;

                try
                {
                    myDataSet = new DataSet();

                    // The connection is fetched inside the try, so a failure here is audited like
                    // any other, with nothing to roll back.
                    oPMPConn = this.GetFENMEROConn();

                    myCommand = new SqlCommand("GetItemLocationInfoForAllocateInventory", oPMPConn);
                    myCommand.CommandType = CommandType.StoredProcedure;
                    // Convert.ToInt32 and Convert.ToByte throw for values outside the Int and
                    // TinyInt ranges; a BranchID of 300, for example, raises OverflowException
                    // before any transaction begins, so the catch finds no transaction and only
                    // audits.
                    this.CreateParams(ref myCommand, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(itemLoc.ItemMasterID));
                    this.CreateParams(ref myCommand, "@BranchID", SqlDbType.TinyInt, Convert.ToByte(itemLoc.BranchID));

                    // The timeout comes from SetCommandTimeout here, where the inline routines
                    // assign CommandTimeOut directly.
                    this.SetCommandTimeout(ref myCommand);

                    // 2.5.(2)
                    myCommand.Transaction = oPMPConn.BeginTransaction();
                    
                    myDataAdapter = new SqlDataAdapter(myCommand);
                    // As in the inline routines, the builder supplies the UPDATE that Update uses
                    // below; the variable itself is never read.
                    SqlCommandBuilder cb = new SqlCommandBuilder(myDataAdapter);

                    myDataSet.Clear();
                    myDataAdapter.Fill(myDataSet, "ItemLocations");
                    nLength = myDataSet.Tables["ItemLocations"].Rows.Count;

                    if (nLength == 1)
                    {
                        myDataRow = myDataSet.Tables["ItemLocations"].Rows[0];
                        dbOnHand = Convert.ToDouble(myDataRow["OnHandQuantity"]);
                        dbAllocated = Convert.ToDouble(myDataRow["AllocatedQuantity"]);
                        dbAllocated += oIC.Quantity;
                        // Over-allocation only produces a warning; allocated 8, on-hand 10 and
                        // Quantity 5 still store 13 once the warning is audited.
                        if (dbAllocated > dbOnHand)
                        {
                            AddAuditEntry("Quantity to be allocated for LineItemID " + LineItemID.ToString()
                                + " is greater than quantity on-hand for item " + oIC.Code + " from location ["
                                + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Allocating "
                                + oIC.Quantity + " with " + dbOnHand + " on-hand.",
                                myCommand.Transaction,
                                oPMPConn);
                        }
                        myDataRow["AllocatedQuantity"] = dbAllocated;
                        // The write happens inside the transaction and must come before the Commit
                        // that follows.
                        myDataAdapter.Update(myDataSet, "ItemLocations");
                        myCommand.Transaction.Commit();
                        AddAuditEntry("Allocated " + oIC.Quantity + " units of "
                            + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location ["
                            + itemLoc.Branch + "-" + itemLoc.BinLocation + "]", 
                            myCommand.Transaction,
                            oPMPConn);
                    }
                    else if (nLength == 0)
                    {
                        AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString()
                            + "from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Should have allocated "
                            + oIC.Quantity + " units.",
                            myCommand.Transaction,
                            oPMPConn);
                        // Nothing is written for a missing location; the commit just closes the
                        // transaction opened above.
                        myCommand.Transaction.Commit();
                    }
                    else
                    {
                        // Each matching location row gets the full quantity added, without the
                        // on-hand warning the single-row case gives.
                        for (nRow = 0; nRow < myDataSet.Tables["ItemLocations"].Rows.Count; ++nRow)
                        {
                            myDataRow = myDataSet.Tables["ItemLocations"].Rows[nRow];
                            dbAllocated = Convert.ToDouble(myDataRow["AllocatedQuantity"]);
                            dbAllocated += oIC.Quantity;
                            myDataRow["AllocatedQuantity"] = dbAllocated;
                        }
                        myDataAdapter.Update(myDataSet, "ItemLocations");
                        myCommand.Transaction.Commit();
                        AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID "
                            + LineItemID.ToString() + "from location [" + itemLoc.Branch + "-"
                            + itemLoc.BinLocation + "].  Allocating quantity " + oIC.Quantity
                            + " for all entries.");
                    }
                }
                catch (Exception e)
                {
                    // Both checks matter because the failure can occur before the command is built
                    // or before its transaction begins, for example in GetFENMEROConn or a
                    // parameter conversion.
                    if (myCommand != null && myCommand.Transaction != null)
                        myCommand.Transaction.Rollback();
                    AddAuditEntry("Exception occurred while allocating inventory item " + oIC.Code
                        + " for lineitem ID " + LineItemID.ToString() + "from location [" + itemLoc.Branch + "-"
                        + itemLoc.BinLocation + "].  Should have allocated "
                        + oIC.Quantity + " units.\nMessage: " + e.Message);
                }
                finally
                {
                    // Close and Dispose release the connection from GetFENMEROConn on every exit
                    // once it was obtained.
                    if (oPMPConn != null)
                    {
                        oPMPConn.Close();
                        oPMPConn.Dispose();
                    }
                }
            }
        }

        //-----------------------------------------------------------------
        // AllocateInventory()
        //-----------------------------------------------------------------
        // Allocate required inventory
        private void AllocateInventory(Guid LineItemID, InventoryContainer oIC, ItemLocation itemLoc)
        {
            // Adds oIC.Quantity to AllocatedQuantity of the ItemLocation row matched by itemLoc's
            // ItemMasterID and BranchID, using an inline SELECT on the shared m_oConn; oIC
            // supplies only the quantity and the code used in audit text.
            string sCmd;
            SqlCommand myCommand;
            SqlDataAdapter myDataAdapter;
            DataSet myDataSet;
            DataRow myDataRow;
            int nLength;
            double dbAllocated, dbOnHand;
            int nRow;

            lock (this)
            {
                // Same shared-connection pattern as the ItemMaster routine: opened here and closed
                // in finally, with the lock keeping the other routines off m_oConn in between.
                OpenConnection();

                myDataSet = new DataSet();

                // The two IDs appear both in the WHERE, which picks one location, and in the
                // select list, since the command builder needs the row's key columns to build its
                // UPDATE.
                sCmd = "SELECT ItemMasterID, BranchID, AllocatedQuantity, OnHandQuantity FROM "
                    + "ItemLocation WHERE ItemMasterID = @ItemMasterID "
                    + "AND BranchID = @BranchID";

                myCommand = new SqlCommand(sCmd, m_oConn);
                // Both IDs are sent as strings and converted by SQL Server during the comparison,
                // whereas the V2 routine converts them to Int and TinyInt in .NET first.
                myCommand.Parameters.AddWithValue("@ItemMasterID", itemLoc.ItemMasterID.ToString());
                myCommand.Parameters.AddWithValue("@BranchID", itemLoc.BranchID.ToString());
                myCommand.CommandTimeout = this.CommandTimeOut;
                // The command must carry the pending transaction before Fill runs on this
                // connection.
                myCommand.Transaction = m_oConn.BeginTransaction();
                try
                {
                    myDataAdapter = new SqlDataAdapter(myCommand);
                    SqlCommandBuilder cb = new SqlCommandBuilder(myDataAdapter);

                    myDataSet.Clear();
                    myDataAdapter.Fill(myDataSet, "ItemLocation");
                    nLength = myDataSet.Tables["ItemLocation"].Rows.Count;

                    if (nLength == 1)
                    {
                        myDataRow = myDataSet.Tables["ItemLocation"].Rows[0];
                        dbOnHand = Convert.ToDouble(myDataRow["OnHandQuantity"]);
                        dbAllocated = Convert.ToDouble(myDataRow["AllocatedQuantity"]);
                        dbAllocated += oIC.Quantity;
                        // Over-allocation is only audited; allocated 2, on-hand 4 and Quantity 3
                        // still store 5.
                        if (dbAllocated > dbOnHand)
                            AddAuditEntry("Quantity to be allocated for LineItemID " + LineItemID.ToString()
                                + " is greater than quantity on-hand for item " + oIC.Code + " from location ["
                                + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Allocating "
                                + oIC.Quantity + " with " + dbOnHand + " on-hand.", myCommand.Transaction, m_oConn);
                        myDataRow["AllocatedQuantity"] = dbAllocated;
                        // Update precedes Commit so the write is part of the transaction.
                        myDataAdapter.Update(myDataSet, "ItemLocation");
                        myCommand.Transaction.Commit();
                        AddAuditEntry("Allocated " + oIC.Quantity + " units of "
                            + oIC.Code + " for LineItemID " + LineItemID.ToString() + " from location ["
                            + itemLoc.Branch + "-" + itemLoc.BinLocation + "]", myCommand.Transaction, m_oConn);
                    }
                    else if (nLength == 0)
                    {
                        AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString()
                            + "from location [" + itemLoc.Branch + "-" + itemLoc.BinLocation + "].  Should have allocated "
                            + oIC.Quantity + " units.", myCommand.Transaction, m_oConn);
                        // A missing location changes no counter; the transaction is committed only
                        // to close it.
                        myCommand.Transaction.Commit();
                    }
                    else
                    {
                        // Duplicate location rows each get the whole quantity, with no on-hand
                        // warning.
                        for (nRow = 0; nRow < myDataSet.Tables["ItemLocation"].Rows.Count; ++nRow)
                        {
                            myDataRow = myDataSet.Tables["ItemLocation"].Rows[nRow];
                            dbAllocated = Convert.ToDouble(myDataRow["AllocatedQuantity"]);
                            dbAllocated += oIC.Quantity;
                            myDataRow["AllocatedQuantity"] = dbAllocated;
                        }
                        myDataAdapter.Update(myDataSet, "ItemLocation");
                        myCommand.Transaction.Commit();
                        AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID "
                            + LineItemID.ToString() + "from location [" + itemLoc.Branch + "-"
                            + itemLoc.BinLocation + "].  Allocating quantity " + oIC.Quantity
                            + " for all entries.");
                    }
                }
                catch (Exception e)
                {
                    // There is no null check here, unlike V2, because the command and its
                    // transaction were both created before the try.
                    myCommand.Transaction.Rollback();
                    AddAuditEntry("Exception occurred while allocating inventory item " + oIC.Code
                        + " for lineitem ID " + LineItemID.ToString() + "from location [" + itemLoc.Branch + "-"
                            + itemLoc.BinLocation + "].  Should have allocated "
                        + oIC.Quantity + " units.\nMessage: " + e.Message);
                }
                finally
                {
                    // Releases the shared connection on both outcomes.
                    CloseConnection();
                }
            }
		}

        //-----------------------------------------------------------------
        // RelieveInventory()
        //-----------------------------------------------------------------
        // Relieve allocated inventory
        public void RelieveInventory(string LineItemID, InventoryContainer oIC)
        {
            // v8.1.09 : Introduced a new code-path to relieve the inventory
            // from the locations. Will not break current users if the flag for the new code-path is toggled off.
            if (this.m_oSchedulerConfig.UseFENMEROSchema == true)
            {
                // The V2 path reads through a stored procedure on the FENMERO connection. LineItemID
                // must be a GUID string, or the Guid constructor throws before either path runs.
                this.RelieveInventoryV2(new Guid(LineItemID), oIC);
            }
            else
            {
                // The Guid argument selects the private overload; passing the string would resolve
                // to this method again.
                this.RelieveInventory(new Guid(LineItemID), oIC);
            }
        }

        //-----------------------------------------------------------------
        // RelieveInventory()
        //-----------------------------------------------------------------
        // Relieve allocated inventory
        private void RelieveInventoryV2(Guid LineItemID, InventoryContainer oIC)
        {
            // Takes oIC.Quantity off both AllocatedQuantity and OnHandQuantity of the item's
            // master row, read through the ItemMasterInfoForAllocateInventory procedure on a
            // connection from GetFENMEROConn.
            SqlCommand myCommand;
            SqlDataAdapter myDataAdapter;
            SqlConnection oPMPConn;
            DataSet myDataSet;
            DataRow myDataRow;
            int nLength;
            double dbAllocated, dbOnHand;
            int nRow;

            // Null until a connection exists, so the finally block closes only what was opened.
            oPMPConn = null;

            lock(this)
            {
                // Null until built, so the catch rolls back only when there is a transaction.
                myCommand = null;

                try
                {
                    myDataSet = new DataSet();

                    oPMPConn = this.GetFENMEROConn();

                    myCommand = new SqlCommand("ItemMasterInfoForAllocateInventory", oPMPConn);
                    myCommand.CommandType = CommandType.StoredProcedure;
                    // oIC.ID must convert to an int here, while the inline routine sends its
                    // string form; a value that does not convert throws before the transaction
                    // starts, so the catch only audits.
                    this.CreateParams(ref myCommand, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(oIC.ID));

                    this.SetCommandTimeout(ref myCommand);

                    // 2.5.(2)
                    myCommand.Transaction = oPMPConn.BeginTransaction();

                    myDataAdapter = new SqlDataAdapter(myCommand);
                    SqlCommandBuilder cb = new SqlCommandBuilder(myDataAdapter);

                    myDataSet.Clear();
                    myDataAdapter.Fill(myDataSet, "ItemMasters");
                    nLength = myDataSet.Tables["ItemMasters"].Rows.Count;

                    if (nLength == 1)
                    {
                        myDataRow = myDataSet.Tables["ItemMasters"].Rows[0];
                        dbAllocated = (double)myDataRow["AllocatedQuantity"];
                        dbOnHand	= (double)myDataRow["OnHandQuantity"];
                        // Allocated is clamped at zero when the relief exceeds it, and a quantity
                        // equal to the allocation subtracts to exactly zero; allocated 3 with
                        // Quantity 5, for example, becomes 0 after a warning.
                        if (oIC.Quantity > dbAllocated)
                        {
                            AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
                                + " is greater than quantity allocated for item " + oIC.Code + ".  Relieving "
                                + oIC.Quantity + " with " + dbAllocated + " allocated.",
                                myCommand.Transaction,
                                oPMPConn);
                            dbAllocated = 0;
                        }
                        else
                            dbAllocated -= oIC.Quantity;
                        // On-hand is not clamped: the warning is audited, then the full quantity
                        // is subtracted, so on-hand 4 with Quantity 5 stores -1.
                        if (oIC.Quantity > dbOnHand)
                        {
                            AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
                                + " is greater than the quantity on-hand for item " + oIC.Code + ".  Relieving "
                                + oIC.Quantity + " with " + dbOnHand + " on-hand.",
                                myCommand.Transaction,
                                oPMPConn);
                        }
                        dbOnHand -= oIC.Quantity;
                        myDataRow["AllocatedQuantity"] = dbAllocated;
                        myDataRow["OnHandQuantity"]		= dbOnHand;
                        // Writes both changed columns inside the transaction before the commit.
                        myDataAdapter.Update(myDataSet, "ItemMasters");
                        myCommand.Transaction.Commit();
                        AddAuditEntry("Relieved " + oIC.Quantity + " units of "
                            + oIC.Code + " for LineItemID " + LineItemID.ToString(),
                            myCommand.Transaction, 
                            oPMPConn);
                    }
                    else if (nLength == 0)
                    {
                        AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString()
                            + ".  Should have relieved " + oIC.Quantity + " units.",
                            myCommand.Transaction,
                            oPMPConn);
                        // A missing item changes nothing; the commit closes the transaction.
                        myCommand.Transaction.Commit();
                    }
                    else
                    {
                        // Each duplicate row is relieved by the full quantity, with the same zero
                        // clamp on allocated and the same unclamped on-hand, so the warnings can
                        // be audited once per row.
                        for (nRow = 0; nRow < myDataSet.Tables["ItemMasters"].Rows.Count; ++nRow)
                        {
                            myDataRow = myDataSet.Tables["ItemMasters"].Rows[nRow];
                            dbAllocated = (double)myDataRow["AllocatedQuantity"];
                            dbOnHand    = (double)myDataRow["OnHandQuantity"];
                            if (oIC.Quantity > dbAllocated)
                            {
                                AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
                                    + " is greater than quantity allocated for item " + oIC.Code + ".  Relieving "
                                    + oIC.Quantity + " with " + dbAllocated + " allocated.",
                                    myCommand.Transaction,
                                    oPMPConn);
                                dbAllocated = 0;
                            }
                            else
                                dbAllocated -= oIC.Quantity;
                            if (oIC.Quantity > dbOnHand)
                            {
                                AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
                                    + " is greater than the quantity on-hand for item " + oIC.Code + ".  Relieving "
                                    + oIC.Quantity + " with " + dbOnHand + " on-hand.",
                                    myCommand.Transaction, 
                                    oPMPConn);
                            }
                            dbOnHand -= oIC.Quantity;
                            myDataRow["AllocatedQuantity"] = dbAllocated;
                            myDataRow["OnHandQuantity"]		= dbOnHand;
                        }
                        myDataAdapter.Update(myDataSet, "ItemMasters");
                        myCommand.Transaction.Commit();
                        AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID "
                            + LineItemID.ToString() + ".  Relieving " + oIC.Quantity + " units for all entries.");
                    }
                }
                catch (Exception e)
                {
                    // The failure may precede the command or its transaction, so both are checked
                    // before rolling back.
                    if (myCommand != null && myCommand.Transaction != null)
                        myCommand.Transaction.Rollback();
                    AddAuditEntry("Exception occurred while relieving inventory item " + oIC.Code
                        + " for lineitem ID " + LineItemID.ToString() + ".  Should have relieved "
                        + oIC.Quantity + " units.\nMessage: " + e.Message);
                }
                finally
                {
                    // Releases the connection from GetFENMEROConn whether the relief succeeded or
                    // failed.
                    if (oPMPConn != null)
                    {
                        oPMPConn.Close();
                        oPMPConn.Dispose();
                    }
                }
            }
        }

        //-----------------------------------------------------------------
        // RelieveInventory()
        //-----------------------------------------------------------------
        // Relieve allocated inventory
		private void RelieveInventory(Guid LineItemID, InventoryContainer oIC)
		{
			// Lowers both AllocatedQuantity and OnHandQuantity of the ItemMaster row whose ID
			// matches oIC.ID by oIC.Quantity, on the shared m_oConn, with the same clamping as
			// RelieveInventoryV2.
			string sCmd;
			SqlCommand myCommand;
			SqlDataAdapter myDataAdapter;
			DataSet myDataSet;
			DataRow myDataRow;
			int nLength;
			double dbAllocated, dbOnHand;
			int nRow;

			// Shares the instance lock with the allocation routines, so a relief and an allocation
			// on this instance never interleave on m_oConn.
			lock(this)
			{
				// Must precede BeginTransaction; the finally block closes it.
				OpenConnection();

				myDataSet = new DataSet();

                // v8.1.09 : Modified code to use the ItemMaster table instead of the Inventory view 
                // to ensure that the fields have correct data, which will flow into the
                // Inventory Transaction dialog box
                sCmd = "SELECT ID, AllocatedQuantity, OnHandQuantity FROM ItemMaster WHERE ID = @ID";

				myCommand = new SqlCommand(sCmd, m_oConn);
                // The ID goes in as a string and SQL Server converts it when comparing; a value
                // that does not convert fails in Fill and is rolled back.
                myCommand.Parameters.AddWithValue("@ID", oIC.ID.ToString());
                myCommand.CommandTimeout = this.CommandTimeOut;
				// Created before the try, so the catch can always roll it back.
				myCommand.Transaction = m_oConn.BeginTransaction();
		
				try
				{
					myDataAdapter = new SqlDataAdapter(myCommand);
					// Registers the UPDATE generator with the adapter; cb is not used again.
					SqlCommandBuilder cb = new SqlCommandBuilder(myDataAdapter);

					myDataSet.Clear();
					myDataAdapter.Fill(myDataSet, "ItemMaster");
					nLength = myDataSet.Tables["ItemMaster"].Rows.Count;

					if (nLength == 1)
					{
						myDataRow = myDataSet.Tables["ItemMaster"].Rows[0];
						// The casts need non-NULL SQL float columns, otherwise
						// InvalidCastException leads to rollback.
						dbAllocated = (double)myDataRow["AllocatedQuantity"];
						dbOnHand	= (double)myDataRow["OnHandQuantity"];
						// Relief above the allocation clamps allocated to zero; allocated 2 with
						// Quantity 6, for example, stores 0 after a warning.
						if (oIC.Quantity > dbAllocated)
						{
							AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
								+ " is greater than quantity allocated for item " + oIC.Code + ".  Relieving "
								+ oIC.Quantity + " with " + dbAllocated + " allocated.", myCommand.Transaction, m_oConn);
							dbAllocated = 0;
						}
						else
							dbAllocated -= oIC.Quantity;
						// This only warns, and on-hand is still reduced; on-hand 5 with Quantity 6
						// stores -1.
						if (oIC.Quantity > dbOnHand)
						{
							AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
								+ " is greater than the quantity on-hand for item " + oIC.Code + ".  Relieving "
									+ oIC.Quantity + " with " + dbOnHand + " on-hand.", myCommand.Transaction, m_oConn);
						}
						dbOnHand -= oIC.Quantity;
						myDataRow["AllocatedQuantity"] = dbAllocated;
						myDataRow["OnHandQuantity"]		= dbOnHand;
						// Update must run before Commit so both counters change inside the
						// transaction.
						myDataAdapter.Update(myDataSet, "ItemMaster");
						myCommand.Transaction.Commit();
						AddAuditEntry("Relieved " + oIC.Quantity + " units of "
							+ oIC.Code + " for LineItemID " + LineItemID.ToString(), myCommand.Transaction, m_oConn);
					}
					else if (nLength == 0)
					{
						AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString()
							+ ".  Should have relieved " + oIC.Quantity + " units.", myCommand.Transaction, m_oConn);
						// Nothing is written for a missing item; the commit only ends the
						// transaction.
						myCommand.Transaction.Commit();
					}
					else
					{
						// Every duplicate row is relieved by the full quantity, each with its own
						// clamp and warnings.
						for (nRow = 0; nRow < myDataSet.Tables["ItemMaster"].Rows.Count; ++nRow)
						{
							myDataRow = myDataSet.Tables["ItemMaster"].Rows[nRow];
							dbAllocated = (double)myDataRow["AllocatedQuantity"];
							dbOnHand    = (double)myDataRow["OnHandQuantity"];
							if (oIC.Quantity > dbAllocated)
							{
								AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
									+ " is greater than quantity allocated for item " + oIC.Code + ".  Relieving "
									+ oIC.Quantity + " with " + dbAllocated + " allocated.", myCommand.Transaction, m_oConn);
								dbAllocated = 0;
							}
							else
								dbAllocated -= oIC.Quantity;
							if (oIC.Quantity > dbOnHand)
							{
								AddAuditEntry("Quantity to be relieved for LineItemID " + LineItemID.ToString()
									+ " is greater than the quantity on-hand for item " + oIC.Code + ".  Relieving "
									+ oIC.Quantity + " with " + dbOnHand + " on-hand.", myCommand.Transaction, m_oConn);
							}
							dbOnHand -= oIC.Quantity;
							myDataRow["AllocatedQuantity"] = dbAllocated;
							myDataRow["OnHandQuantity"]		= dbOnHand;
						}
						myDataAdapter.Update(myDataSet, "ItemMaster");
						myCommand.Transaction.Commit();
						AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID "
							+ LineItemID.ToString() + ".  Relieving " + oIC.Quantity + " units for all entries.");
					}
				}
				catch(Exception e)
				{
					// Undoes any write; the exception is audited and not rethrown.
					myCommand.Transaction.Rollback();
					AddAuditEntry("Exception occurred while relieving inventory item " + oIC.Code
						+ " for lineitem ID " + LineItemID.ToString() + ".  Should have relieved "
						+ oIC.Quantity + " units.\nMessage: " + e.Message);
				}
				finally
				{
					// Releases the shared connection on every exit from the try.
					CloseConnection();
				}
			}
        }

        //-----------------------------------------------------------------
        // RelieveInventory()
        //-----------------------------------------------------------------
        // Relieve allocated inventory
        public void RelieveInventory(string LineItemID, InventoryContainer oIC, ItemLocation itemLoc)
        {
            // v8.1.09 : Introduced a new code-path to relieve the inventory
            // from the locations. Will not break current users if the flag for the new code-path is toggled off.
            if (this.m_oSchedulerConfig.UseFENMEROSchema == true)
            {
                // The same configuration flag as the other entry points picks the path; each
                // branch parses LineItemID first, so a malformed string throws FormatException
                // before anything runs, and the Guid argument keeps the call from resolving back
                // to this method.
                this.RelieveInventoryV2(new Guid(LineItemID), oIC, itemLoc);
            }
            else
            {
                this.RelieveInventory(new Guid(LineItemID), oIC, itemLoc);
            }
        }
	
		#endregion
    }
}
