/*
 * Deletes purchase orders, vendors, inventory item groups and vendor parts, adds and edits vendor
 * parts, and allocates inventory, each against one of two database layouts chosen by
 * m_oSchedulerConfig.UseFENMEROSchema. Public wrappers take string IDs and convert them to int for
 * the FENMERO layout or to Guid for the other layout, then call a private overload of the same
 * name. The FENMERO deletes and the FENMERO branches of add and edit run named stored procedures
 * on a connection from GetFENMEROConn, which a using block disposes, and they hand failures to
 * ErrorHandler instead of throwing. The other layout runs SQL text on the shared m_oConn between
 * OpenConnection and CloseConnection and lets exceptions reach the caller. Allocation on the
 * FENMERO layout runs in a transaction and reports through AddAuditEntry.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Net.Mail;
using TormeVex;
using ZALDETIA.Errorhandler;
using WeltaRia.WebCommon;
using WeltaRia;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    public partial class RemoteDataAccess
    {
        #region Purchase Order Methods
        #region Private Methods

        /// <summary>
        /// Deletes a purchase order on the FENMERO layout by calling the DeletePurchaseOrder stored
        /// procedure; the using block disposes the connection even when the call fails.
        /// </summary>
        private void DeletePurchaseOrder(int PurchaseOrderID)
        {
            // Locking the instance makes database calls on one object run one at a time; the Guid
            // paths depend on this because they all share m_oConn.
            lock (this)
            {
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        SqlCommand cmd = new SqlCommand("DeletePurchaseOrder", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@PurchaseOrderID", SqlDbType.Int, PurchaseOrderID);
                        SetCommandTimeout(ref cmd);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    // Any failure, from opening the connection to running the procedure, is shown
                    // through ErrorHandler and then dropped, so the caller returns normally and
                    // cannot tell that the delete failed.
                    ErrorHandler oEH = new ErrorHandler(ex);
                    oEH.ShowDialog();
                    oEH.Dispose();

                }
            }

        }

        /// <summary>
        /// On the Guid-keyed layout this deletes the PurchaseOrder row by placing the ID into the
        /// SQL text; Guid.ToString gives the hyphenated 36-character form that the quoted literal
        /// is compared with.
        /// </summary>
        private void DeletePurchaseOrder(Guid PurchaseOrderID)
        {
            lock (this)
            {
                // OpenConnection and CloseConnection surround the use of the shared m_oConn; there
                // is no try block, so an exception from ExecuteNonQuery goes to the caller.
                OpenConnection();
                string str = "DELETE FROM PurchaseOrder WHERE PurchaseOrderID = '" + PurchaseOrderID.ToString() + "'";

                SqlCommand command = new SqlCommand(str, this.m_oConn);
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();
                CloseConnection();
            }
        }
        #endregion //Private Methods
        #endregion //Purchase Order Methods

        #region Vendor Methods
        /// <summary>
        /// Picks the overload from the schema flag: "42" becomes int 42 on the FENMERO path, while
        /// the other path needs Guid text. Malformed text throws FormatException, and a null string
        /// gives 0 on the int path but ArgumentNullException on the Guid path.
        /// </summary>
        public void DeleteVendor(String VendorID)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                DeleteVendor(Convert.ToInt32(VendorID));
            else
                DeleteVendor(new Guid(VendorID));
        }

        #region Private Methods

        /// <summary>
        /// Leaves the whole vendor delete to the DeleteVendor stored procedure, so the database
        /// decides what is removed.
        /// </summary>
        private void DeleteVendor(int VendorID)
        {
            lock (this)
            {
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        SqlCommand cmd = new SqlCommand("DeleteVendor", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@VendorID", SqlDbType.Int, VendorID);
                        SetCommandTimeout(ref cmd);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    // As with the other FENMERO deletes, errors are shown through ErrorHandler and
                    // not rethrown.
                    ErrorHandler oEH = new ErrorHandler(ex);
                    oEH.ShowDialog();
                    oEH.Dispose();

                }
            }
        }

        /// <summary>
        /// The Vendor row is kept and only flagged with isDeleted=1, while its VendorParts rows are
        /// removed outright; both statements reuse m_oConn and run one after the other.
        /// </summary>
        private void DeleteVendor(Guid VendorID)
        {
            lock (this)
            {
                OpenConnection();
                string str = "UPDATE Vendor SET isDeleted=1 WHERE VendorID = '" + VendorID.ToString() + "'";

                SqlCommand command = new SqlCommand(str, this.m_oConn);
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();

                // Runs after the flag update, so if that update throws, the vendor's parts stay in
                // place.
                str = "DELETE FROM VendorParts WHERE VendorID = '" + VendorID.ToString() + "'";
                command = new SqlCommand(str, this.m_oConn);
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();

                CloseConnection();
            }

        }
        #endregion //Private Methods
        #endregion //Vendor Methods
       
        #region ItemGroup Methods
        /// <summary>
        /// Uses the same string-to-ID conversion as DeleteVendor, chosen by UseFENMEROSchema.
        /// </summary>
        public void DeleteInventoryItemGroup(String GroupID)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                DeleteInventoryItemGroup(Convert.ToInt32(GroupID));
            else
                DeleteInventoryItemGroup(new Guid(GroupID));
        }


        #region Private Methods

        /// <summary>
        /// Runs the DeleteInventoryItemGroup procedure as a reader and expects its first row to
        /// hold a RecordCount column with the number of items still in the group.
        /// </summary>
        private void DeleteInventoryItemGroup(int GroupID)
        {
            lock (this)
            {
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        SqlCommand cmd = new SqlCommand("DeleteInventoryItemGroup", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@GroupID", SqlDbType.Int, GroupID);
                        SetCommandTimeout(ref cmd);
                        SqlDataReader rdr = cmd.ExecuteReader();
                        int count = 0;
                        // If the procedure returns no row, count stays 0 and the call is treated
                        // as a success.
                        if (rdr.Read())
                        {
                            count = Convert.ToInt32(rdr["RecordCount"]);
                        }
                        // With RecordCount 3, the exception is thrown here; because it is inside
                        // the same try, ErrorHandler shows the message and the caller still
                        // returns normally.
                        if (count != 0)
                        {
                            throw new Exception("Group has inventory items still associated with it");
                        }
                        rdr.Close();
                        rdr.Dispose();
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler oEH = new ErrorHandler(ex);
                    oEH.ShowDialog();
                    oEH.Dispose();

                }
            }
        }

        /// <summary>
        /// Refuses to delete a group that still has ItemMaster rows; here the refusal is thrown to
        /// the caller, while the FENMERO overload only shows it.
        /// </summary>
        private void DeleteInventoryItemGroup(Guid GroupID)
        {
            lock (this)
            {
                OpenConnection();
                SqlCommand command = new SqlCommand();
                command.Connection = this.m_oConn;

                // One SqlCommand serves first for the count and then for the delete; only
                // CommandText changes between them.
                command.CommandText = "SELECT COUNT(*) FROM ItemMaster WHERE GroupID = '" + GroupID.ToString() + "'";
                command.CommandTimeout = CommandTimeOut;

                // COUNT(*) returns an int, so the direct cast holds; only a count of zero lets the
                // delete run.
                int TheCount = (int)command.ExecuteScalar();
                if (TheCount != 0)
                {
                    throw new Exception("Group has inventory items still associated with it");
                }

                // Reached only when TheCount is 0, so the group row is removed only after the
                // check passes.
                command.CommandText = "DELETE FROM InventoryItemGroup WHERE GroupID = '" + GroupID.ToString() + "'";
                command.CommandTimeout = CommandTimeOut;

                command.ExecuteNonQuery();
                this.CloseConnection();
            }
        }

        
        #endregion //Private Methods
        #endregion //ItemGroup Methods

        /// <summary>
        /// Converts both IDs the same way; if either fails to parse for the chosen layout, a
        /// FormatException is thrown before anything runs.
        /// </summary>
        public void DeleteInventoryItemGroupAndMoveItemsToNewGroup(String DeleteGroupID, String ReplaceGroupID)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                DeleteInventoryItemGroupAndMoveItemsToNewGroup(Convert.ToInt32(DeleteGroupID), Convert.ToInt32(ReplaceGroupID));
            else
                DeleteInventoryItemGroupAndMoveItemsToNewGroup(new Guid(DeleteGroupID), new Guid(ReplaceGroupID));
        }

        #region Private Methods

        private void DeleteInventoryItemGroupAndMoveItemsToNewGroup(int DeleteGroupID, int ReplaceGroupID)
        {
            lock (this)
            {
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        // The procedure receives the replacement group as @NewGroupID and the
                        // removed group as @OldGroupID; stored-procedure parameters are sent by
                        // name, so the order of the CreateParams calls has no effect.
                        SqlCommand cmd = new SqlCommand("DeleteInventoryItemGroupAndMoveItemsToNewGroup", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@NewGroupID", SqlDbType.Int, ReplaceGroupID);
                        CreateParams(ref cmd, "@OldGroupID", SqlDbType.Int, DeleteGroupID);
                        SetCommandTimeout(ref cmd);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler oEH = new ErrorHandler(ex);
                    oEH.ShowDialog();
                    oEH.Dispose();

                }
            }
        }

        /// <summary>
        /// Moves every ItemMaster row from the old group to the replacement group first, so the
        /// items carry their new GroupID before the old group row is deleted.
        /// </summary>
        private void DeleteInventoryItemGroupAndMoveItemsToNewGroup(Guid DeleteGroupID, Guid ReplaceGroupID)
        {
            lock (this)
            {
                OpenConnection();
                SqlCommand command = new SqlCommand();
                command.Connection = this.m_oConn;
                command.CommandText = "UPDATE ItemMaster SET GroupID = '" + ReplaceGroupID.ToString() + "' WHERE GroupID = '" + DeleteGroupID + "'";
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();

                // This delete runs only if the update above did not throw.
                command.CommandText = "DELETE FROM InventoryItemGroup WHERE GroupID = '" + DeleteGroupID.ToString() + "'";
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();
                this.CloseConnection();
            }
        }
        #endregion //Private Methods

        #region Vendor Parts Methods

        /// <summary>
        /// On the FENMERO schema, adding and editing call the same stored procedure,
        /// UpdateInsertVendorPartForItem.
        /// </summary>
        public void AddVendorPartForItem(VendorPart part)
        {
            lock (this)
            {
                // On the FENMERO layout the part's VendorID and ItemID go through Convert.ToInt32
                // and every field goes to the procedure; on the other layout a new row is inserted
                // through a DataSet and SqlCommandBuilder.
                if (m_oSchedulerConfig.UseFENMEROSchema)
                {
                    try
                    {
                        using (SqlConnection conn = GetFENMEROConn())
                        {
                            SqlCommand cmd = new SqlCommand("UpdateInsertVendorPartForItem", conn);
                            cmd.CommandType = CommandType.StoredProcedure;
                            CreateParams(ref cmd, "@VendorID", SqlDbType.Int, Convert.ToInt32(part.VendorID));
                            CreateParams(ref cmd, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(part.ItemID));
                            CreateParams(ref cmd, "@VendorPartNumber", SqlDbType.VarChar, part.VendorPartNumber);
                            CreateParams(ref cmd, "@Cost", SqlDbType.Money, part.Cost);
                            CreateParams(ref cmd, "@VendorName", SqlDbType.VarChar, part.VendorName);
                            CreateParams(ref cmd, "@ItemGroup", SqlDbType.VarChar, part.Group);
                            CreateParams(ref cmd, "@ItemCode", SqlDbType.VarChar, part.ProductCode);
                            CreateParams(ref cmd, "@ItemCategory", SqlDbType.VarChar, part.Category);
                            CreateParams(ref cmd, "@VendorPartDescription", SqlDbType.Text, part.VendorPartDescription);
                            // double.MaxValue marks a part with no maximum: a maximum of 50 is
                            // sent as 50, while MaxValue is sent as NULL.
                            if (part.MaximumOrderQuantity != double.MaxValue)
                            {
                                CreateParams(ref cmd, "@MaxOrderQuantity", SqlDbType.Float, part.MaximumOrderQuantity);
                            }
                            else
                            {
                                CreateParams(ref cmd, "@MaxOrderQuantity", SqlDbType.Float, DBNull.Value);
                            }
                            SetCommandTimeout(ref cmd);
                            cmd.ExecuteNonQuery();
                        }
                    }
                    catch (Exception ex)
                    {
                        // Failures are shown through ErrorHandler and not rethrown.
                        ErrorHandler oEH = new ErrorHandler(ex);
                        oEH.ShowDialog();
                        oEH.Dispose();
                    }
                }
                else
                {
                    OpenConnection();
                    // This select only loads the VendorParts columns into the DataSet, so that
                    // NewRow gets the table's schema and SqlCommandBuilder can build the INSERT
                    // from the select.
                    string str = "SELECT VendorParts.* FROM VendorParts WHERE VendorID = '" + Guid.Empty.ToString() + "'";

                    SqlCommand cmd = new SqlCommand(str, this.m_oConn);
                    cmd.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter adapter = new SqlDataAdapter(cmd);
                    SqlCommandBuilder cmblder = new SqlCommandBuilder(adapter);
                    DataSet ds = new DataSet();

                    adapter.Fill(ds, "VendorParts");

                    DataRow row = ds.Tables["VendorParts"].NewRow();

                    // The keys are set only on this path; the edit path instead finds its row by
                    // these keys before it calls UpdateVendorPartRow.
                    row["ItemID"] = part.ItemID;
                    row["VendorID"] = part.VendorID;
                    UpdateVendorPartRow(ref row, ref part);

                    ds.Tables["VendorParts"].Rows.Add(row);

                    // Update sends an INSERT for each row in the Added state, which here is only
                    // the new row; rows loaded by Fill are Unchanged and are not written.
                    adapter.Update(ds, "VendorParts");
                    CloseConnection();
                }
            }
        }

        /// <summary>
        /// On the FENMERO layout this makes the same procedure call as AddVendorPartForItem; on the
        /// other layout it changes only an existing VendorParts row for the item and vendor.
        /// </summary>
        public void EditVendorPartForItem(VendorPart part)
        {
            lock (this)
            {
                if (m_oSchedulerConfig.UseFENMEROSchema)
                {
                    try
                    {
                        using (SqlConnection conn = GetFENMEROConn())
                        {
                            SqlCommand cmd = new SqlCommand("UpdateInsertVendorPartForItem", conn);
                            cmd.CommandType = CommandType.StoredProcedure;
                            CreateParams(ref cmd, "@VendorID", SqlDbType.Int, Convert.ToInt32(part.VendorID));
                            CreateParams(ref cmd, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(part.ItemID));
                            CreateParams(ref cmd, "@VendorPartNumber", SqlDbType.VarChar, part.VendorPartNumber);
                            CreateParams(ref cmd, "@Cost", SqlDbType.Money, part.Cost);
                            CreateParams(ref cmd, "@VendorName", SqlDbType.VarChar, part.VendorName);
                            CreateParams(ref cmd, "@ItemGroup", SqlDbType.VarChar, part.Group);
                            CreateParams(ref cmd, "@ItemCode", SqlDbType.VarChar, part.ProductCode);
                            CreateParams(ref cmd, "@ItemCategory", SqlDbType.VarChar, part.Category);
                            CreateParams(ref cmd, "@VendorPartDescription", SqlDbType.Text, part.VendorPartDescription);
                            // Follows the same rule as AddVendorPartForItem: double.MaxValue is
                            // sent as NULL.
                            if (part.MaximumOrderQuantity != double.MaxValue)
                            {
                                CreateParams(ref cmd, "@MaxOrderQuantity", SqlDbType.Float, part.MaximumOrderQuantity);
                            }
                            else
                            {
                                CreateParams(ref cmd, "@MaxOrderQuantity", SqlDbType.Float, DBNull.Value);
                            }
                            SetCommandTimeout(ref cmd);
                            cmd.ExecuteNonQuery();
                        }

                    }
                    catch (Exception ex)
                    {
                        ErrorHandler oEH = new ErrorHandler(ex);
                        oEH.ShowDialog();
                        oEH.Dispose();
                    }
                }
                else
                {
                    OpenConnection();
                    // The item and vendor IDs are passed as parameters in their string form; the
                    // first matching row, if there is one, is the row that gets edited.
                    string str = "SELECT VendorParts.* FROM VendorParts WHERE VendorParts.ItemID = @ItemID AND VendorParts.VendorID = @VendorID";
                    SqlCommand command = new SqlCommand(str, this.m_oConn);
                    command.Parameters.AddWithValue("@ItemID", part.ItemID.ToString());
                    command.Parameters.AddWithValue("@VendorID", part.VendorID.ToString());
                    command.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(command);
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    DataSet ds = new DataSet();

                    da.Fill(ds, "VendorParts");
                    // If no row matches, nothing changes and the Update below writes nothing; the
                    // method returns without reporting that the part was not found.
                    if (ds.Tables["VendorParts"].Rows.Count > 0)
                    {
                        DataRow row = ds.Tables["VendorParts"].Rows[0];
                        UpdateVendorPartRow(ref row, ref part);
                    }
                    // SqlCommandBuilder builds the UPDATE from the select, which works only if the
                    // select returns the table's primary key or a unique column.
                    da.Update(ds, "VendorParts");
                    CloseConnection();
                }
            }
        }

        /// <summary>
        /// Uses the same conversion rule as the other wrappers; PartNumber is passed through
        /// unchanged.
        /// </summary>
        public void DeleteVendorPartForItem(String itemID, String vendorID, String PartNumber)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                DeleteVendorPartForItem(Convert.ToInt32(itemID), Convert.ToInt32(vendorID), PartNumber);
            else
                DeleteVendorPartForItem(new Guid(itemID), new Guid(vendorID), PartNumber);
        }

        #region Private Methods

        private void DeleteVendorPartForItem(int itemID, int vendorID, String PartNumber)
        {
            lock (this)
            {
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        // Removes only the part with this number for the given item and vendor,
                        // through DeleteVendorPartByItemIDAndPartNumber.
                        SqlCommand cmd = new SqlCommand("DeleteVendorPartByItemIDAndPartNumber", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@VendorID", SqlDbType.Int, vendorID);
                        CreateParams(ref cmd, "@ItemMasterID", SqlDbType.Int, itemID);
                        CreateParams(ref cmd, "@VendorPartNumber", SqlDbType.VarChar, PartNumber);
                        SetCommandTimeout(ref cmd);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler oEH = new ErrorHandler(ex);
                    oEH.ShowDialog();
                    oEH.Dispose();

                }
            }
        }

        private void DeleteVendorPartForItem(Guid itemID, Guid vendorID, String PartNumber)
        {
            lock (this)
            {
                OpenConnection();

                // A single batch of two DELETE statements removes the part from VendorParts and
                // from VendorPartLocations; VendorParts is matched on ItemID and
                // VendorPartLocations on ItemMasterID.
                String qryString = "DELETE FROM VendorParts WHERE ItemID = '" + itemID.ToString() + "' AND VendorID = '" + vendorID.ToString() +
                                                "'  AND VendorPartNumber = @PartNumber " +

                                                 "\r\n DELETE FROM VendorPartLocations WHERE ItemMasterID = '" + itemID.ToString() + "' AND VendorID = '" + vendorID.ToString() +
                                                "'  AND VendorPartNumber = @PartNumber";

                SqlCommand command = new SqlCommand(qryString, this.m_oConn);
                // Both statements share this parameter. A null part number is sent as NULL, and
                // with ANSI_NULLS on a comparison with NULL matches no row, so neither statement
                // deletes anything.
                command.Parameters.Add("@PartNumber", SqlDbType.VarChar).Value = (object)PartNumber ?? DBNull.Value;
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();
                CloseConnection();
            }
        }

        #endregion //Private Methods

        /// <summary>
        /// This overload takes no part number, so it removes every part the vendor has for the
        /// item.
        /// </summary>
        public void DeleteVendorPartForItem(String itemID, String vendorID)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                DeleteVendorPartForItem(Convert.ToInt32(itemID), Convert.ToInt32(vendorID));
            else
                DeleteVendorPartForItem(new Guid(itemID), new Guid(vendorID));
        }

        #region Private Methods

        private void DeleteVendorPartForItem(int itemID, int vendorID)
        {
            lock (this)
            {
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        // DeleteVendorPartByItemIDAndVendorID takes only the vendor and the item,
                        // with no part number.
                        SqlCommand cmd = new SqlCommand("DeleteVendorPartByItemIDAndVendorID", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@VendorID", SqlDbType.Int, vendorID);
                        CreateParams(ref cmd, "@ItemMasterID", SqlDbType.Int, itemID);
                        SetCommandTimeout(ref cmd);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler oEH = new ErrorHandler(ex);
                    oEH.ShowDialog();
                    oEH.Dispose();

                }
            }
        }

        private void DeleteVendorPartForItem(Guid itemID, Guid vendorID)
        {
            lock (this)
            {
                OpenConnection();

                // Runs the same two-table batch as the part-number overload but without the
                // part-number filter, so every row for this item and vendor is removed from both
                // tables.
                String qryString =  "DELETE FROM VendorParts WHERE ItemID = '" + itemID.ToString() + "' AND VendorID = '" + vendorID.ToString() +
                                                "'\r\n DELETE FROM VendorPartLocations WHERE ItemMasterID = '" + itemID.ToString() + "' AND VendorID = '" + vendorID.ToString() +
                                                "'";

                SqlCommand command = new SqlCommand(qryString, this.m_oConn);
                command.CommandTimeout = CommandTimeOut;
                command.ExecuteNonQuery();
                CloseConnection();
            }
        }

        #endregion //Private Methods

        #endregion //Vendor Parts Methods

        #region InventoryTransaction Methods

        /// <summary>
        /// Unlike the other wrappers, both branches parse LineItemID as a Guid; the schema flag
        /// only decides whether AllocateInventoryV2 handles the FENMERO layout.
        /// </summary>
        public void AllocateInventory(String LineItemID, InventoryContainer oIC)
        {
            if (m_oSchedulerConfig.UseFENMEROSchema)
                AllocateInventoryV2(new Guid(LineItemID), oIC);
            else
                AllocateInventory(new Guid(LineItemID), oIC);
        }

        #region Private Methods
        /// <summary>
        /// Adds oIC.Quantity to AllocatedQuantity on the item's ItemMaster rows inside one
        /// transaction and records each outcome with AddAuditEntry; the item key is oIC.ID passed
        /// through Convert.ToInt32.
        /// </summary>
        private void AllocateInventoryV2(Guid LineItemID, InventoryContainer oIC)
        {
            lock (this)
            {
                // Declared outside the try so the catch can reach the transaction it carries.
                SqlCommand cmd = null;
                try
                {
                    using (SqlConnection conn = GetFENMEROConn())
                    {
                        cmd = new SqlCommand("ItemMasterInfoForAllocateInventory", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(ref cmd, "@ItemMasterID", SqlDbType.Int, Convert.ToInt32(oIC.ID));
                        // BeginTransaction needs an open connection, so GetFENMEROConn must return
                        // one already opened. SqlClient rejects commands on a connection with a
                        // pending local transaction unless their Transaction is set, which is why
                        // it is attached to cmd before Fill.
                        cmd.Transaction = conn.BeginTransaction();
                        SetCommandTimeout(ref cmd);
                        
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        SqlCommandBuilder cb = new SqlCommandBuilder(da);
                        DataSet ds = new DataSet();
                        ds.Clear();
                        da.Fill(ds, "ItemMasters");
                        int rowCount = ds.Tables["ItemMasters"].Rows.Count;
                        // A single row is the expected case; zero rows and several rows are
                        // handled in separate branches below.
                        if (rowCount == 1)
                        {
                            DataRow row = ds.Tables["ItemMasters"].Rows[0];

                            // Audit Entry for over allocation

                            double onHand = (double)row["OnHandQuantity"];
                            // These casts need the columns to be SQL float; any other type,
                            // including NULL, throws InvalidCastException and ends in the catch.
                            double currentAll = (double)row["AllocatedQuantity"];
                            double newAll = currentAll + (double)oIC.Quantity;
                            // Over-allocation is recorded but not refused: with 10 on hand, 8
                            // allocated and a quantity of 5, newAll is 13, an audit entry notes
                            // the excess and 13 is still stored.
                            if(newAll > onHand)
                            {
                                AddAuditEntry("Quantity to be allocated for LineItemID " + LineItemID.ToString() +
                                    " is greater than quantity on-hand for item " + oIC.Code +
                                    ".  Allocating " + oIC.Quantity + " with " + onHand.ToString() + " on-hand.", 
                                    cmd.Transaction, conn);  
                            }

                            row["AllocatedQuantity"] = newAll;
                            // Update writes the changed row with the command SqlCommandBuilder
                            // built from the select, before the commit.
                            da.Update(ds, "ItemMasters");
                            cmd.Transaction.Commit(); 
                            AddAuditEntry("Allocated " + oIC.Quantity.ToString() + " units of " + oIC.Code + " for LineItemID " + LineItemID.ToString(), 
                               cmd.Transaction, conn);                           
                        }
                        else if (rowCount == 0)
                        {
                            // No row matched, so nothing is updated and the transaction is
                            // committed only to keep the audit entry.
                            AddAuditEntry("Couldn't find item " + oIC.Code + " for LineItemID " + LineItemID.ToString() + ".  Should have allocated " + oIC.Quantity.ToString() + " units.",
                                cmd.Transaction, conn);
                            cmd.Transaction.Commit();
                        }
                        else
                        {
                            // Every duplicate row gets the full quantity, not a share of it: rows
                            // at 3 and 4 with a quantity of 2 become 5 and 6.
                            for (int i = 0; i < ds.Tables["ItemMasters"].Rows.Count; i++)
                            {
                                DataRow row = ds.Tables["ItemMasters"].Rows[i];
                                double newValue = (double)row["AllocatedQuantity"] + (double)oIC.Quantity;
                                row["AllocatedQuantity"] = newValue;
                            }
                            da.Update(ds, "ItemMasters");
                            cmd.Transaction.Commit();
                            AddAuditEntry("Found duplicate entries for item " + oIC.Code + " for LineItemID " + LineItemID.ToString() + ".  Allocating quantity " + 
                                oIC.Quantity.ToString() + " for all entries.");                                                
                        }

                    }
                }
                catch (Exception ex)
                {
                    // cmd is still null if the failure came before it was created, and its
                    // Transaction is still null if BeginTransaction was not reached; in either
                    // case nothing is rolled back.
                    if (cmd != null && cmd.Transaction != null)
                    {
                        cmd.Transaction.Rollback();
                    }
                    // The exception is not rethrown, so this audit entry with the exception
                    // message is the only record of the failure.
                    AddAuditEntry("Exception occurred while allocating inventory item " + oIC.Code + " for lineitem ID " + LineItemID.ToString() +
                        ".  Should have allocated " + oIC.Quantity.ToString() + " units.\nMessage: " + ex.Message);
                }
            }
        }
        #endregion //Private Methods

        #endregion //InventoryTransaction Methods

        

    }
}
