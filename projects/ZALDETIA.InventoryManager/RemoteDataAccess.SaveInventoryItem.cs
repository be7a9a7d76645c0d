/*
 * Saves one inventory item master record inside a serializable SQL transaction, then records the
 * side effects of the change. The m_oSchedulerConfig.UseFENMEROSchema flag picks one of two paths:
 * one passes every field to the SaveItemMaster stored procedure on a connection from
 * GetFENMEROConn and reads back the item's ID, the other edits the ItemMaster row through a
 * DataSet on the shared m_oConn and m_oTransaction. Both paths then insert or update the on-hand
 * and available quantities for the selected branch, save the inventory transaction when it carries
 * changes, and call SaveItemLocation. When cost or cost method differs from OriginalItem, they
 * also add a cost history entry and update rollup costs. The autoCommit flag decides whether the
 * work is committed here or left open for the caller.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.SchedulerNET;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.InventoryManager
{
    public partial class RemoteDataAccess
    {
        #region "SaveInventoryItem"
        /// <summary>
        /// Save an InventoryItem into a Database and creates a Transaction record
        /// The NewInventoryItem is saved.  The OriginalInventoryItem is used to 
        /// verify if the actual saved inventory item is different from a previous copy.
        /// </summary>
        public void SaveInventoryItem(InventoryItem OriginalItem, InventoryItem NewItem, ITransaction transaction, bool autoCommit )
        {
            // Locking on the instance makes calls on the same RemoteDataAccess object run one at a
            // time, which the second path relies on because it reads and clears the shared m_oConn
            // and m_oTransaction fields.
            lock (this)
            {
                // Declared outside both branches so each path's catch and finally blocks can see
                // it; it stays null if the failure comes before a transaction exists, and the
                // finally blocks test for that.
                SqlTransaction oTempTransaction = null;

                // The two branches write to different schemas: in the first, ItemID must be
                // integer text, because it goes through Convert.ToInt32; in the second, it must be
                // GUID text, because it goes through new Guid for the cost history call.
                if (m_oSchedulerConfig.UseFENMEROSchema)
                {
                    // These three are declared before the try so the finally block can close
                    // whatever was opened before a failure.
                    SqlConnection oConn = null;
                    SqlCommand oCmdTemp = null;
                    SqlDataReader dr = null;

                    try
                    {
                        // SqlConnection.BeginTransaction throws InvalidOperationException on a
                        // closed connection, so the next line needs GetFENMEROConn to hand back an
                        // open connection.
                        oConn = GetFENMEROConn();
                        // Serializable isolation holds range locks until commit, so other sessions
                        // cannot insert or change the rows this save reads before it finishes.
                        oTempTransaction = oConn.BeginTransaction(System.Data.IsolationLevel.Serializable);
                        // Every command in this branch is built with oTempTransaction because
                        // SqlClient rejects a command that runs on a connection with a pending
                        // local transaction but has no Transaction set.
                        oCmdTemp = new SqlCommand("SaveItemMaster", oConn, oTempTransaction);

                        // Convert.ToInt32 on string ItemID returns 0 for null and throws
                        // FormatException for text that is not a whole number, such as GUID text.
                        CreateParams(ref oCmdTemp, "@IMID", SqlDbType.Int, Convert.ToInt32(NewItem.ItemID));
                        CreateParams(ref oCmdTemp, "@GroupID", SqlDbType.Int, Convert.ToInt32(NewItem.GroupID));
                        // Parameters are added by name, so their order here need not match the
                        // stored procedure's parameter list.
                        CreateParams(ref oCmdTemp, "@Code", SqlDbType.VarChar, NewItem.Code);
                        CreateParams(ref oCmdTemp, "@Category", SqlDbType.VarChar, NewItem.Category);
                        // Convert.ToByte throws OverflowException for values below 0 or above 255,
                        // the range of the TinyInt parameter; the same holds for CostMethod,
                        // SalesTax, PurchaseTax and InventoryMethod.
                        CreateParams(ref oCmdTemp, "@ItemType", SqlDbType.TinyInt, Convert.ToByte(NewItem.ItemType));

                        // A Description longer than 200 characters is cut to its first 200, so a
                        // 250-character text is saved as characters 0 to 199; a null Description
                        // throws NullReferenceException here.
                        if (NewItem.Description.Length > 200)
                        {
                            CreateParams(ref oCmdTemp, "@Description", SqlDbType.VarChar, NewItem.Description.Substring(0, 200));
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@Description", SqlDbType.VarChar, NewItem.Description);
                        }

                        CreateParams(ref oCmdTemp, "@UOM", SqlDbType.VarChar, NewItem.UnitOfStock);
                        CreateParams(ref oCmdTemp, "@ResellUOM", SqlDbType.VarChar, NewItem.UnitOfResell);
                        CreateParams(ref oCmdTemp, "@PurchaseUOM", SqlDbType.VarChar, NewItem.UnitOfPurchase);
                        // Both conversion factors go through unchanged; this code does no range or
                        // zero check on them.
                        CreateParams(ref oCmdTemp, "@RUOMConvFactor", SqlDbType.Float, NewItem.RUOMConvesrionFactor);
                        CreateParams(ref oCmdTemp, "@PUOMConvFactor", SqlDbType.Float, NewItem.PUOMConvesrionFactor);
                        CreateParams(ref oCmdTemp, "@CostMethod", SqlDbType.TinyInt, Convert.ToByte(NewItem.CostMethod));
                        // Cost and PurchaseCost are typed SmallMoney, while ResellPrice below is
                        // Money and the cost history call sends Cost as Float.
                        CreateParams(ref oCmdTemp, "@Cost", SqlDbType.SmallMoney, NewItem.Cost);
                        CreateParams(ref oCmdTemp, "@PurchaseCost", SqlDbType.SmallMoney, NewItem.PurchaseCost);
                        CreateParams(ref oCmdTemp, "@OnHandQuantity", SqlDbType.Float, NewItem.OnHandQuantity);
                        CreateParams(ref oCmdTemp, "@OrderedQuantity", SqlDbType.Float, NewItem.OrderedQuantity);
                        CreateParams(ref oCmdTemp, "@AllocatedQuantity", SqlDbType.Float, NewItem.AllocatedQuantity);
                        CreateParams(ref oCmdTemp, "@ReorderPoint", SqlDbType.Float, NewItem.ReorderPoint);
                        CreateParams(ref oCmdTemp, "@UsagePerWeek", SqlDbType.Float, NewItem.UsagePerWeek);
                        CreateParams(ref oCmdTemp, "@PurchaseLeadTime", SqlDbType.Float, NewItem.PurchaseLeadTime);

                        // double.MaxValue is treated as the no-limit value and sent as NULL; any
                        // other number, including 0, is sent as given.
                        if (NewItem.MaximumOrderQuantity != double.MaxValue)
                        {
                            CreateParams(ref oCmdTemp, "@MaxOrderQuantity", SqlDbType.Float, NewItem.MaximumOrderQuantity);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@MaxOrderQuantity", SqlDbType.Float, DBNull.Value);
                        }

                        CreateParams(ref oCmdTemp, "@SalesTax", SqlDbType.TinyInt, Convert.ToByte(NewItem.SalesTax));
                        CreateParams(ref oCmdTemp, "@PurchaseTax", SqlDbType.TinyInt, Convert.ToByte(NewItem.PurchaseTax));
                        // Boolean properties go straight into Bit parameters, so true and false
                        // arrive as 1 and 0.
                        CreateParams(ref oCmdTemp, "@Perpetual", SqlDbType.Bit, NewItem.Perpetual);
                        CreateParams(ref oCmdTemp, "@Resell", SqlDbType.Bit, NewItem.Resell);
                        CreateParams(ref oCmdTemp, "@Purchase", SqlDbType.Bit, NewItem.Purchase);
                        CreateParams(ref oCmdTemp, "@SpecialOrder", SqlDbType.Bit, NewItem.SpecialOrder);
                        CreateParams(ref oCmdTemp, "@ResellPrice", SqlDbType.Money, NewItem.ResellPrice);
                        CreateParams(ref oCmdTemp, "@ResellLeadTime", SqlDbType.Int, NewItem.ResellLeadTime);
                        CreateParams(ref oCmdTemp, "@QuantityCanHaveDecimal", SqlDbType.Bit, NewItem.AllowDecimalInResellQty);
                        CreateParams(ref oCmdTemp, "@Length", SqlDbType.Float, NewItem.Length);
                        CreateParams(ref oCmdTemp, "@WasteFactor", SqlDbType.Float, NewItem.WasteFactor);

                        #region user defined fields
                        // The user defined fields, owner, purchase descriptions, planner and class
                        // all follow one rule: null or empty text is sent as DBNull so the column
                        // holds NULL rather than an empty string.
                        if ((NewItem.ExtraField1 != null) && (NewItem.ExtraField1.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@Field1", SqlDbType.VarChar, NewItem.ExtraField1);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@Field1", SqlDbType.VarChar, DBNull.Value);
                        }

                        if ((NewItem.ExtraField2 != null) && (NewItem.ExtraField2.Length > 0))
                        {
                            //Error 1566 : REQUIREMENT!!! CHANGE QC  CHANGE OF ITEMMASTER - Extra Field 2 is not created on the database
                            //need to set Field 2
                            CreateParams(ref oCmdTemp, "@Field2", SqlDbType.VarChar, NewItem.ExtraField2);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@Field2", SqlDbType.VarChar, DBNull.Value);
                        }
                        #endregion user defined fields
                        CreateParams(ref oCmdTemp, "@Weight", SqlDbType.Float, NewItem.Weight);
                        CreateParams(ref oCmdTemp, "@Volume", SqlDbType.Float, NewItem.Volume);
                        // HasOwner is sent as its own flag; OwnerName is sent as NULL whenever it
                        // is empty, whatever HasOwner says.
                        CreateParams(ref oCmdTemp, "@HasOwner", SqlDbType.Bit, NewItem.HasOwner);
                        //-create null values in DB
                        if ((NewItem.OwnerName != null) && (NewItem.OwnerName.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@OwnerName", SqlDbType.VarChar, NewItem.OwnerName);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@OwnerName", SqlDbType.VarChar, DBNull.Value);
                        }

                        if ((NewItem.PurchaseDescription1 != null) && (NewItem.PurchaseDescription1.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@PurchaseDescription1", SqlDbType.VarChar, NewItem.PurchaseDescription1);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@PurchaseDescription1", SqlDbType.VarChar, DBNull.Value);
                        }

                        if ((NewItem.PurchaseDescription2 != null) && (NewItem.PurchaseDescription2.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@PurchaseDescription2", SqlDbType.VarChar, NewItem.PurchaseDescription2);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@PurchaseDescription2", SqlDbType.VarChar, DBNull.Value);
                        }
                        //-create null value in DB
                        if ((NewItem.Planner != null) && (NewItem.Planner.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@Planner", SqlDbType.VarChar, NewItem.Planner);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@Planner", SqlDbType.VarChar, DBNull.Value);
                        }
                        if ((NewItem.Class != null) && (NewItem.Class.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@Class", SqlDbType.VarChar, NewItem.Class);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@Class", SqlDbType.VarChar, DBNull.Value);
                        }
                        // These quantities, like OnHandQuantity above, are taken from NewItem as
                        // they stand; the procedure receives the caller's figures and nothing is
                        // recalculated here.
                        CreateParams(ref oCmdTemp, "@AvailableQuantity", SqlDbType.Float, NewItem.AvailableQuantity);
                        CreateParams(ref oCmdTemp, "@WIPQuantity", SqlDbType.Float, NewItem.WIPQuantity);
                        CreateParams(ref oCmdTemp, "@CommittedQuantity", SqlDbType.Float, NewItem.CommittedQuantity);
                        CreateParams(ref oCmdTemp, "@ReceivedQuantity", SqlDbType.Float, NewItem.ReceivedQuantity);
                        // MultilevelBOM goes as VarChar without the null check used for the text
                        // fields above, so a null here is not turned into DBNull by this code.
                        CreateParams(ref oCmdTemp, "@InventoryMethod", SqlDbType.TinyInt, Convert.ToByte(NewItem.InventoryMethod));
                        CreateParams(ref oCmdTemp, "@MultiLevelBOM", SqlDbType.VarChar, NewItem.MultilevelBOM);
                        CreateParams(ref oCmdTemp, "@IsDeleted", SqlDbType.Bit, NewItem.IsDeleted);

                        // Only a true Manufactured is sent as a value; false is sent as NULL, and
                        // the same test below decides @ManufacturedType, so both are NULL for an
                        // item that is not manufactured.
                        if (NewItem.Manufactured)
                        {
                            CreateParams(ref oCmdTemp, "@Manufactured", SqlDbType.Bit, Convert.ToBoolean(NewItem.Manufactured));
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@Manufactured", SqlDbType.Bit, DBNull.Value);
                        }
                        CreateParams(ref oCmdTemp, "@ReorderPointQty", SqlDbType.Float, NewItem.QtyBelowReorderPoint);
                        CreateParams(ref oCmdTemp, "@MaterialCost", SqlDbType.Float, NewItem.Cost);
                        CreateParams(ref oCmdTemp, "@Taxable", SqlDbType.Bit, NewItem.Taxable);
                        CreateParams(ref oCmdTemp, "@UnitDrawing", SqlDbType.VarChar, NewItem.UnitDrawing);
                        CreateParams(ref oCmdTemp, "@Internal", SqlDbType.Bit, NewItem.Internal);

                        if (NewItem.Manufactured)
                        {
                            CreateParams(ref oCmdTemp, "@ManufacturedType", SqlDbType.Bit, Convert.ToBoolean(NewItem.ItemManufacturedType));
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@ManufacturedType", SqlDbType.Bit, DBNull.Value);
                        }

                        // A BrandID of 0 or less is sent as NULL, so 0 is never stored as a brand
                        // key.
                        if (NewItem.BrandID > 0)
                        {
                            CreateParams(ref oCmdTemp, "@BrandID", SqlDbType.Int, NewItem.BrandID);
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@BrandID", SqlDbType.Int, DBNull.Value);
                        }

                        CreateParams(ref oCmdTemp, "@AutoGenerated", SqlDbType.Bit, NewItem.AutoGenerated);

                        // ObsoleteDate and ReplacementItemMasterID are left off the command
                        // entirely when unset, not sent as NULL, so the stored procedure's own
                        // handling of a missing parameter applies.
                        if (NewItem.ObsoleteDate != DateTime.MinValue)
                        {
                            oCmdTemp.Parameters.AddWithValue("@ObsoleteDate", NewItem.ObsoleteDate);
                        }

                        if (!string.IsNullOrEmpty(NewItem.ReplacementItemMasterID))
                        {
                            oCmdTemp.Parameters.AddWithValue("@ReplacementItemMasterID", NewItem.ReplacementItemMasterID);
                        }

                        // new Guid throws FormatException when DiscountID is not valid GUID text,
                        // and the catch below reports that as a failed save.
                        if ((NewItem.DiscountID != null) && (NewItem.DiscountID.Length > 0))
                        {
                            CreateParams(ref oCmdTemp, "@DiscountID", SqlDbType.UniqueIdentifier, new Guid(NewItem.DiscountID));
                        }
                        else
                        {
                            CreateParams(ref oCmdTemp, "@DiscountID", SqlDbType.UniqueIdentifier, DBNull.Value);
                        }

                        // Both boneyard parameters are added only when set (ID above 0, flag
                        // true); otherwise the command carries neither.
                        if (NewItem.BoneyardUnitConfigurationHashesID > 0)
                        {
                            CreateParams(ref oCmdTemp, "@BoneyardUnitConfigurationHashesID", SqlDbType.Int, NewItem.BoneyardUnitConfigurationHashesID);
                        }
                        if (NewItem.Boneyard)
                        {
                            CreateParams(ref oCmdTemp, "@Boneyard", SqlDbType.Bit, NewItem.Boneyard);
                        }

                        // CommandType must be set before execution so the text "SaveItemMaster" is
                        // run as a procedure name and not as a SQL batch.
                        oCmdTemp.CommandType = CommandType.StoredProcedure;
                        SetCommandTimeout(ref oCmdTemp);

                        // -- Execute the save command.
                        try
                        {
                            // ExecuteReader is used, not ExecuteNonQuery, because the procedure
                            // hands the item's ID back as a result row, which matters when a new
                            // item gets its key on the server.
                            dr = oCmdTemp.ExecuteReader();

                            // Only the first row is read; if there is no row or IMID is NULL,
                            // NewItem.ItemID keeps the value the caller passed in.
                            if (dr.Read())
                            {
                                // get the id of the itemmaster
                                if (dr["IMID"] != DBNull.Value)
                                {
                                    // The new ID is written back into NewItem so the branch
                                    // quantity lookup, SaveItemLocation and the cost history calls
                                    // that follow all use the key the database holds.
                                    NewItem.ItemID = Convert.ToString(dr["IMID"]);

                                    // set the id for all of the item location
                                    for (int count = 0; count < NewItem.ItemLocations.Count; count++)
                                    {
                                        // Every location in NewItem.ItemLocations is pointed at
                                        // the saved item before SaveItemLocation receives that
                                        // list further down.
                                        NewItem.ItemLocations[count].ItemMasterID = NewItem.ItemID;
                                    }
                                }
                            }
                        }
                        finally
                        {
                            // The reader is closed here, before any other command runs, because a
                            // connection without multiple active result sets cannot execute
                            // another command while a reader is open on it.
                            if (dr != null)
                            {
                                dr.Close();
                                dr.Dispose();
                            }
                        }

                        // Save item on hand quantity and available quantity per branch
                        if (!(NewItem.SelectedItemLocation == "" || NewItem.SelectedItemLocation == "0"))
                        {
                            SqlDataAdapter oAdapter = new SqlDataAdapter(oCmdTemp);
                            SqlCommandBuilder oCb = new SqlCommandBuilder(oAdapter);
                            DataSet oDs = new DataSet();

                            // Get itemlocation table structure
                            oCmdTemp = new SqlCommand("GetItemLocationInfoByMasterIDAndBranch", oConn, oTempTransaction);

                            // This lookup uses the ID possibly just replaced from the IMID column,
                            // so a newly created item finds or creates its branch row under its
                            // new key.
                            CreateParams(ref oCmdTemp, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(NewItem.ItemID));
                            // SelectedItemLocation has to be the branch number as text between 0
                            // and 255; "" and "0" were excluded by the test above, and anything
                            // non-numeric throws FormatException.
                            CreateParams(ref oCmdTemp, "@BranchID", SqlDbType.TinyInt, Convert.ToByte(NewItem.SelectedItemLocation));

                            oCmdTemp.CommandType = CommandType.StoredProcedure;
                            SetCommandTimeout(ref oCmdTemp);

                            oAdapter = new SqlDataAdapter(oCmdTemp);
                            oCb = new SqlCommandBuilder(oAdapter);

                            oDs = new DataSet();
                            // The SqlCommandBuilder attached to this adapter derives the INSERT or
                            // UPDATE statements that oAdapter.Update runs from this result's
                            // schema; without it Update would have no command for the changed row.
                            oAdapter.Fill(oDs, "ItemLocations");

                            DataRow oRow;

                            // An empty result means the item has no record for this branch yet, so
                            // a new row is created and given its two key columns.
                            if (oDs.Tables[0].Rows.Count == 0)
                            {
                                // Add new item location record if not found
                                oRow = oDs.Tables[0].NewRow();
                                // NewRow only builds the row; it is not in the table until
                                // Rows.Add, so the count test below still sees 0 for this case.
                                oRow["ItemMasterID"] = Convert.ToInt32(NewItem.ItemID);
                                oRow["BranchID"] = Convert.ToByte(NewItem.SelectedItemLocation);
                            }
                            else
                            {
                                oRow = oDs.Tables[0].Rows[0];
                            }

                            // Set on hand quantity and available quantity
                            oRow["OnHandQuantity"] = NewItem.OnHandQuantity;
                            oRow["AvailableQuantity"] = NewItem.AvailableQuantity;

                            // The same count test runs again to put the new row into the table; an
                            // existing row is already there and only its two quantity columns
                            // changed.
                            if (oDs.Tables[0].Rows.Count == 0)
                            {
                                oDs.Tables[0].Rows.Add(oRow);
                            }
                            else
                            {
                                oRow = oDs.Tables[0].Rows[0];
                            }

                            // Update sends an INSERT for the added row or an UPDATE for the
                            // changed one, inside oTempTransaction through the command's
                            // transaction.
                            oAdapter.Update(oDs, "ItemLocations");
                        }

                        #region Save Transaction
                        // Error 866 QC  CHANGE OF ITEMMASTER - Inventory Transaction NOT getting entered.
                        if (transaction.ChangedDataXML != null && transaction.ChangedDataXML != "<inventorytransaction CultureInfo=\"en-US\" />")
                        {
                            // The literal compared above is an empty inventorytransaction element
                            // with only a CultureInfo attribute, so a transaction with no recorded
                            // changes is skipped; any other text, even that element with different
                            // spacing, is saved. The save joins oTempTransaction.
                            SaveTransaction(transaction, oTempTransaction);
                        }
                        #endregion

                        // This runs after the returned ID has been copied into every location; it
                        // is given only the list, with no connection or transaction argument at
                        // this call.
                        SaveItemLocation(NewItem.ItemLocations);

                        // The history and rollup steps run when cost moves by at least 0.0001 or
                        // the method changes: 10.00 to 10.25 runs them, 10.00 to 10.00002 with the
                        // same method does not, and an equal cost with a new method still does.
                        if ((Math.Abs(NewItem.Cost - OriginalItem.Cost) >= 0.0001f) || (NewItem.CostMethod != OriginalItem.CostMethod))
                        {
                            // The history entry records the new cost and method under the integer
                            // item ID.
                            oCmdTemp = new SqlCommand("InsertItemMasterCostHistoryItem", oConn, oTempTransaction);

                            CreateParams(ref oCmdTemp, "@ItemID", SqlDbType.Int, Convert.ToInt32(NewItem.ItemID));
                            CreateParams(ref oCmdTemp, "@CostingMethod", SqlDbType.Int, (int)NewItem.CostMethod);
                            CreateParams(ref oCmdTemp, "@Cost", SqlDbType.Float, NewItem.Cost);

                            oCmdTemp.CommandType = CommandType.StoredProcedure;
                            SetCommandTimeout(ref oCmdTemp);

                            oCmdTemp.ExecuteNonQuery();

                            // The rollup call gets both the previous and the new part cost for
                            // this item code, so the procedure receives the before and after
                            // values of the change.
                            oCmdTemp = new SqlCommand("UpdateInventoryRollupCostsByPartCode", oConn, oTempTransaction);

                            CreateParams(ref oCmdTemp, "@Code", SqlDbType.VarChar, NewItem.Code);
                            CreateParams(ref oCmdTemp, "@PrevPartCost", SqlDbType.Float, OriginalItem.Cost);
                            CreateParams(ref oCmdTemp, "@NewPartCost", SqlDbType.Float, NewItem.Cost);

                            oCmdTemp.CommandType = CommandType.StoredProcedure;
                            SetCommandTimeout(ref oCmdTemp);

                            oCmdTemp.ExecuteNonQuery();
                        }
                        // With autoCommit false nothing is committed here, and the transaction is
                        // neither committed nor disposed by this method.
                        if (autoCommit)
                        {
                            // Commit comes last, so the item, branch quantities, transaction
                            // record and cost changes either all persist together or, on an
                            // earlier exception, do not reach commit.
                            oTempTransaction.Commit();
                        }
                    }
                    catch (Exception ex)
                    {
                        // Errors on this path are reported in a dialog and then rethrown, so the
                        // caller can tell that the save did not succeed.
                        ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                        // ShowDialog blocks this thread, still inside the lock, until the user
                        // closes the error dialog.
                        oErr.ShowDialog();
                        oErr.Dispose();
                        // A bare throw keeps the original exception type and stack trace for the
                        // caller.
                        throw;
                    }
                    finally
                    {
                        // The transaction object is disposed only when this call owned the commit;
                        // with autoCommit false it is left alone.
                        if (oTempTransaction != null)
                        {
                            if (autoCommit)
                            {
                                oTempTransaction.Dispose();
                            }
                        }

                        // The reader may already be closed by the inner finally; this second check
                        // covers a failure before that inner block ran.
                        if (dr != null)
                        {
                            dr.Close();
                            dr.Dispose();
                        }

                        // The connection from GetFENMEROConn is closed and disposed on every exit
                        // from this branch, whatever autoCommit is.
                        if (oConn != null)
                        {
                            oConn.Close();
                            oConn.Dispose();
                        }
                    }
                }
                else
                {
                    try
                    {
                        // This path works on the shared m_oConn field instead of a local
                        // connection, so its state outlives the call.
                        OpenConnection();

                        // A transaction is started only when none is pending, so a call made while
                        // an earlier call with autoCommit false has left one open joins that same
                        // transaction.
                        if (m_oTransaction == null)
                        {
                            BeginTransaction(System.Data.IsolationLevel.Serializable);
                        }

                        // The code reads m_oTransaction straight after BeginTransaction, so it
                        // depends on that call storing the new transaction in the field.
                        oTempTransaction = m_oTransaction;

                        // The ID parameter is text from ItemID.ToString(), so the match relies on
                        // SQL Server converting it to the column's type.
                        string strSQL = "SELECT * FROM ItemMaster WHERE ID = @ID";
                        SqlCommand oCmd = new SqlCommand(strSQL, m_oConn, oTempTransaction);
                        oCmd.Parameters.AddWithValue("@ID", NewItem.ItemID.ToString());

                        oCmd.CommandTimeout = this.CommandTimeOut;

                        // The SqlCommandBuilder derives the INSERT and UPDATE statements for
                        // ItemMaster from this SELECT, so the SELECT must return the table's key
                        // for Update to work.
                        SqlDataAdapter oAdapter = new SqlDataAdapter(oCmd);
                        SqlCommandBuilder oCb = new SqlCommandBuilder(oAdapter);
                        DataSet oDs = new DataSet();

                        // Fill loads at most the one row matching the ID, or none for an item that
                        // does not exist yet.
                        oAdapter.Fill(oDs, "ItemMaster");

                        DataRow oRow;
                        bool blnAddNew;

                        // blnAddNew remembers whether the row came from the database, because a
                        // row made by NewRow must be added to the table before Update can insert
                        // it.
                        if (oDs.Tables["ItemMaster"].Rows.Count > 0)
                        {
                            oRow = oDs.Tables["ItemMaster"].Rows[0];
                            blnAddNew = false;
                        }
                        else
                        {
                            // GroupID is set when the row is created and set again further down,
                            // so every save writes NewItem.GroupID either way.
                            oRow = oDs.Tables["ItemMaster"].NewRow();
                            blnAddNew = true;
                            oRow["GroupID"] = NewItem.GroupID;
                        }

                        // ID is written on both insert and update, so a new row is keyed by the
                        // caller's ItemID rather than by a value read back from the database.
                        oRow["ID"] = NewItem.ItemID;
                        oRow["Code"] = NewItem.Code;
                        oRow["Category"] = NewItem.Category;
                        if (NewItem.Description.Length > 200)
                        {
                            oRow["Description"] = NewItem.Description.Substring(0, 200);
                        }
                        else
                        {
                            oRow["Description"] = NewItem.Description;
                        }
                        // Enum values are stored as their int values here, not converted to byte
                        // as in the other path.
                        oRow["ItemType"] = (int)NewItem.ItemType;
                        oRow["Cost"] = NewItem.Cost;
                        oRow["PurchaseCost"] = NewItem.PurchaseCost;
                        oRow["PreparationCost"] = NewItem.PreparationCost;
                        oRow["CostMethod"] = (int)NewItem.CostMethod;
                        oRow["UOM"] = NewItem.UnitOfStock;
                        oRow["PurchaseUOM"] = NewItem.UnitOfPurchase;
                        oRow["ResellUOM"] = NewItem.UnitOfResell;
                        oRow["RUOMConvFactor"] = NewItem.RUOMConvesrionFactor;
                        oRow["PUOMConvFactor"] = NewItem.PUOMConvesrionFactor;
                        oRow["OnHandQuantity"] = NewItem.OnHandQuantity;
                        oRow["AllocatedQuantity"] = NewItem.AllocatedQuantity;
                        oRow["ReorderPoint"] = NewItem.ReorderPoint;
                        oRow["AvailableQuantity"] = NewItem.AvailableQuantity;
                        oRow["CommittedQuantity"] = NewItem.CommittedQuantity;
                        oRow["WIPQuantity"] = NewItem.WIPQuantity;
                        oRow["ReceivedQuantity"] = NewItem.ReceivedQuantity;

                        // As in the stored procedure path, double.MaxValue means no maximum and
                        // becomes NULL.
                        if (NewItem.MaximumOrderQuantity != double.MaxValue)
                        {
                            oRow["MaxOrderQuantity"] = NewItem.MaximumOrderQuantity;
                        }
                        else
                        {
                            oRow["MaxOrderQuantity"] = DBNull.Value;
                        }

                        oRow["TypicalLotQuantity"] = NewItem.TypicalLotQuantity;
                        oRow["SalesTax"] = (int)NewItem.SalesTax;
                        oRow["PurchaseTax"] = (int)NewItem.PurchaseTax;
                        oRow["PurchaseLeadTime"] = NewItem.PurchaseLeadTime;
                        oRow["GroupID"] = NewItem.GroupID;
                        // Booleans are stored as 1 or 0 through Convert.ToInt32.
                        oRow["Perpetual"] = Convert.ToInt32(NewItem.Perpetual);
                        oRow["Resell"] = Convert.ToInt32(NewItem.Resell);
                        oRow["Purchase"] = Convert.ToInt32(NewItem.Purchase);
                        oRow["SpecialOrder"] = Convert.ToInt32(NewItem.SpecialOrder);
                        oRow["UsagePerWeek"] = NewItem.UsagePerWeek;
                        oRow["OrderedQuantity"] = NewItem.OrderedQuantity;
                        oRow["Length"] = NewItem.Length;
                        oRow["WasteFactor"] = NewItem.WasteFactor;
                        oRow["Volume"] = NewItem.Volume;
                        oRow["Weight"] = NewItem.Weight;
                        oRow["Taxable"] = Convert.ToInt32(NewItem.Taxable);
                        oRow["HasOwner"] = Convert.ToInt32(NewItem.HasOwner);
                        if ((NewItem.OwnerName != null) && (NewItem.OwnerName.Length > 0))
                        {
                            oRow["OwnerName"] = NewItem.OwnerName;
                        }
                        else
                        {
                            oRow["OwnerName"] = DBNull.Value;
                        }
                        //If statement placed here due to field 1 & 2 frying
                        if ((NewItem.ExtraField1 != null) && (NewItem.ExtraField1.Length > 0))
                        {
                            oRow["Field1"] = NewItem.ExtraField1;
                        }
                        else
                        {
                            oRow["Field1"] = DBNull.Value;
                        }
                        if ((NewItem.ExtraField2 != null) && (NewItem.ExtraField2.Length > 0))
                        {
                            oRow["Field2"] = NewItem.ExtraField2;
                        }
                        else
                        {
                            oRow["Field2"] = DBNull.Value;
                        }

                        if ((NewItem.PurchaseDescription1 != null) && (NewItem.PurchaseDescription1.Length > 0))
                        {
                            oRow["PurchaseDescription1"] = NewItem.PurchaseDescription1;
                        }
                        else
                        {
                            oRow["PurchaseDescription1"] = DBNull.Value;
                        }

                        if ((NewItem.PurchaseDescription2 != null) && (NewItem.PurchaseDescription2.Length > 0))
                        {
                            oRow["PurchaseDescription2"] = NewItem.PurchaseDescription2;
                        }
                        else
                        {
                            oRow["PurchaseDescription2"] = DBNull.Value;
                        }

                        if ((NewItem.GLAccountNumber != null) && (NewItem.GLAccountNumber.Length > 0))
                        {
                            oRow["GLAccountNumber"] = NewItem.GLAccountNumber;
                        }
                        else
                        {
                            oRow["GLAccountNumber"] = DBNull.Value;
                        }

                        if ((NewItem.Planner != null) && (NewItem.Planner.Length > 0))
                        {
                            oRow["Planner"] = NewItem.Planner;
                        }
                        else
                        {
                            oRow["Planner"] = DBNull.Value;
                        }

                        if ((NewItem.Class != null) && (NewItem.Class.Length > 0))
                        {
                            oRow["Class"] = NewItem.Class;
                        }
                        else
                        {
                            oRow["Class"] = DBNull.Value;
                        }

                        // BinLocation is cut to its first 150 characters, so 180 characters become
                        // characters 0 to 149; a null BinLocation throws NullReferenceException.
                        if (NewItem.BinLocation.Length > 150)
                        {
                            oRow["BinLocation"] = NewItem.BinLocation.Substring(0, 150);
                        }
                        else
                        {
                            oRow["BinLocation"] = NewItem.BinLocation;
                        }

                        oRow["ResellPrice"] = NewItem.ResellPrice;
                        oRow["ResellLeadTime"] = NewItem.ResellLeadTime;
                        oRow["QuantityCanHaveDecimal"] = NewItem.AllowDecimalInResellQty;
                        oRow["InventoryMethod"] = (int)NewItem.InventoryMethod;
                        oRow["MultiLevelBOM"] = Convert.ToString(NewItem.MultilevelBOM);
                        oRow["Manufactured"] = Convert.ToInt32(NewItem.Manufactured);
                        oRow["ReorderPointQty"] = NewItem.QtyBelowReorderPoint;
                        oRow["UnitDrawing"] = NewItem.UnitDrawing;
                        oRow["Internal"] = Convert.ToInt32(NewItem.Internal);
                        // This path stores -1 in ManufacturedType for an item that is not
                        // manufactured, where the stored procedure path sends NULL.
                        if (NewItem.Manufactured)
                        {
                            oRow["ManufacturedType"] = (int)NewItem.ItemManufacturedType;
                        }
                        else
                        {
                            // Manufactured itself is always written here as 1 or 0, so only
                            // ManufacturedType carries the not-manufactured marker in this schema.
                            oRow["ManufacturedType"] = -1;
                        }

                        if (NewItem.BrandID > 0)
                        {
                            oRow["BrandID"] = NewItem.BrandID;
                        }
                        else
                        {
                            oRow["BrandID"] = DBNull.Value;
                        }

                        if ((NewItem.DiscountID != null) && (NewItem.DiscountID.Length > 0))
                        {
                            oRow["DiscountID"] = NewItem.DiscountID;
                        }
                        else
                        {
                            oRow["DiscountID"] = DBNull.Value;
                        }

                        if (NewItem.ObsoleteDate != DateTime.MinValue)
                        {
                            oRow["ObsoleteDate"] = NewItem.ObsoleteDate;
                        }
                        else
                        {
                            oRow["ObsoleteDate"] = DBNull.Value;
                        }

                        if (!string.IsNullOrEmpty(NewItem.ReplacementItemMasterID))
                        {
                            oRow["ReplacementItemMasterID"] = NewItem.ReplacementItemMasterID;
                        }
                        else
                        {
                            oRow["ReplacementItemMasterID"] = DBNull.Value;
                        }

                        // NewRow did not put the row in the table, so without this Add the Update
                        // below would not insert a new item.
                        if (blnAddNew)
                        {
                            oDs.Tables["ItemMaster"].Rows.Add(oRow);
                        }

                        // Update runs the derived INSERT or UPDATE inside m_oTransaction; nothing
                        // is committed yet.
                        oAdapter.Update(oDs, "ItemMaster");

                        // Save item on hand quantity and available quantity per branch
                        if (!(NewItem.SelectedItemLocation == Guid.Empty.ToString() || NewItem.SelectedItemLocation == "0"))
                        {
                            // Here the skip values are the empty GUID text and "0", so BranchID is
                            // matched as text that may hold a GUID; the other path skips the empty
                            // string and "0" instead.
                            strSQL = "SELECT ItemMasterID, BranchID, OnHandQuantity , AvailableQuantity FROM ItemLocation " +
                                        "WHERE ItemMasterID = @ItemMasterID AND BranchID = @BranchID";

                            oCmd = new SqlCommand(strSQL, m_oConn, oTempTransaction);
                            oCmd.Parameters.AddWithValue("@ItemMasterID", NewItem.ItemID.ToString());
                            oCmd.Parameters.AddWithValue("@BranchID", NewItem.SelectedItemLocation.ToString());
                            // A call that leaves the transaction open gets a fixed 600-second
                            // timeout, while a committing call uses the configured CommandTimeOut.
                            if (autoCommit)
                            {
                                oCmd.CommandTimeout = this.CommandTimeOut;
                            }
                            else
                            {
                                oCmd.CommandTimeout = 600;
                            }
                            oAdapter = new SqlDataAdapter(oCmd);
                            oCb = new SqlCommandBuilder(oAdapter);

                            oDs = new DataSet();
                            oAdapter.Fill(oDs, "ItemLocation");

                            // As in the other path, a missing branch row is created with the item
                            // and branch keys before the quantities are set on it.
                            if (oDs.Tables[0].Rows.Count == 0)
                            {
                                // Add new item location record if not found
                                oRow = oDs.Tables[0].NewRow();
                                oRow["ItemMasterID"] = NewItem.ItemID;
                                oRow["BranchID"] = NewItem.SelectedItemLocation;
                            }
                            else
                            {
                                oRow = oDs.Tables[0].Rows[0];
                            }

                            // Set on hand quantity and available quantity
                            oRow["OnHandQuantity"] = NewItem.OnHandQuantity;
                            oRow["AvailableQuantity"] = NewItem.AvailableQuantity;

                            // The second count test adds the new row; an existing row is already
                            // in the table and only its quantities changed.
                            if (oDs.Tables[0].Rows.Count == 0)
                            {
                                oDs.Tables[0].Rows.Add(oRow);
                            }
                            else
                            {
                                oRow = oDs.Tables[0].Rows[0];
                            }

                            // Update writes the branch row inside the shared transaction, through
                            // the command's transaction.
                            oAdapter.Update(oDs, "ItemLocation");
                        }

                        #region"Save Transaction"
                        //Error 866     QC  CHANGE OF ITEMMASTER - Inventory Transaction NOT getting entered.
                        if (transaction.ChangedDataXML != null && transaction.ChangedDataXML != "<inventorytransaction CultureInfo=\"en-US\" />")
                        {
                            // The same empty-element test as in the other path decides whether the
                            // transaction record is saved, and it joins the shared transaction.
                            SaveTransaction(transaction, oTempTransaction);
                        }
                        #endregion

                        // SaveItemLocation again receives only the list of locations, after the
                        // item row and branch quantities have been written.
                        SaveItemLocation(NewItem.ItemLocations);

                        // The same threshold applies: a cost change of 0.0001 or more, or any
                        // change of cost method, triggers both calls.
                        if ((Math.Abs(NewItem.Cost - OriginalItem.Cost) >= 0.0001f) || (NewItem.CostMethod != OriginalItem.CostMethod))
                        {
                            oCmd = new SqlCommand("InsertItemMasterCostHistoryItem", m_oConn, oTempTransaction);

                            // The item ID is sent as a UniqueIdentifier, so ItemID must be valid
                            // GUID text on this path or new Guid throws FormatException.
                            CreateParams(ref oCmd, "@ItemID", SqlDbType.UniqueIdentifier, new Guid(NewItem.ItemID));
                            CreateParams(ref oCmd, "@CostingMethod", SqlDbType.Int, (int)NewItem.CostMethod);
                            CreateParams(ref oCmd, "@Cost", SqlDbType.Float, NewItem.Cost);

                            oCmd.CommandType = CommandType.StoredProcedure;
                            SetCommandTimeout(ref oCmd);

                            oCmd.ExecuteNonQuery();

                            oCmd = new SqlCommand("UpdateInventoryRollupCostsByPartCode", m_oConn, oTempTransaction);

                            CreateParams(ref oCmd, "@Code", SqlDbType.VarChar, NewItem.Code);
                            CreateParams(ref oCmd, "@PrevPartCost", SqlDbType.Float, OriginalItem.Cost);
                            CreateParams(ref oCmd, "@NewPartCost", SqlDbType.Float, NewItem.Cost);

                            oCmd.CommandType = CommandType.StoredProcedure;
                            SetCommandTimeout(ref oCmd);

                            oCmd.ExecuteNonQuery();
                        }
                        // With autoCommit false the work stays pending in m_oTransaction on the
                        // still-open m_oConn, and a later call can join it and commit it.
                        if (autoCommit)
                        {
                            oTempTransaction.Commit();
                        }
                    }
                    catch (Exception e)
                    {
                        // Rollback happens only when this call owns the transaction; with
                        // autoCommit false a failure leaves the transaction pending in
                        // m_oTransaction for the caller to deal with.
                        if (oTempTransaction != null)
                        {
                            if (autoCommit)
                            {
                                oTempTransaction.Rollback();
                            }
                        }

                        // Callers get a plain Exception carrying only the original message, so
                        // they cannot catch by the original exception type or see its stack trace.
                        throw (new Exception(e.Message));
                    }
                    finally
                    {
                        // Cleanup runs only for a committing call, on success or failure, so a
                        // call with autoCommit false keeps both the connection and the transaction
                        // alive for the calls that follow.
                        if (oTempTransaction != null)
                        {
                            if (autoCommit)
                            {
                                oTempTransaction.Dispose();
                                // Clearing m_oConn and m_oTransaction makes the next call open a
                                // fresh connection and begin a new transaction instead of using
                                // disposed objects.
                                m_oConn.Close();
                                m_oConn.Dispose();
                                m_oConn = null;
                                m_oTransaction = null;
                            }
                        }
                    }
                }
            }
        }
        #endregion
    }
}
