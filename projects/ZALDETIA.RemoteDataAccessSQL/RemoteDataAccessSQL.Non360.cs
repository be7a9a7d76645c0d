/*
 * Writes and reads the SQL Server rows that hold a quote's special-order data and the extra
 * per-line data of line item masters and line items, with most calls sharing one SqlConnection
 * supplied by the caller. Single-row records are upserted in one way: the existing row is read
 * through a SqlDataAdapter that has a SqlCommandBuilder attached, then either edited or replaced
 * by a new row, then written back with Update. List-like records, such as product group dates and
 * additional drawings, are deleted and then written again. Small dispatcher methods check whether
 * the in-memory object holds a given kind of data and call either the matching save or the
 * matching delete, so a cleared value also removes its stored row. CommandTimeOut sets the timeout
 * of the select and read commands, and UseUnitConfigHashing decides whether drawing data is stored
 * inline in a row or handed to the hash helpers of RemoteDataAccessSQLStatic.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;

    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.Security;
    using ZALDETIA.IDataAccess;

    /// <summary>
    /// This is the data access layer that get object from Sql server database.
    /// </summary>
    public partial class RemoteDataAccessSQL
    {
        /// <summary>
        /// Saves the quote special order unit.
        /// </summary>
        /// <param name="oQuote">The o quote.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        /// <param name="QuoteID">The quote ID.</param>
        private void SaveQuoteSpecialOrderUnit(clsQuotation oQuote, SqlConnection pplusConn, Guid QuoteID)
        {
            DataSet ds;
            DataRow dr;
            bool fRowAlreadyExisted = false;

            // Every column of the quote's row is selected so that the command builder can derive
            // both the INSERT and the UPDATE from one schema. Only the first returned row is used
            // below, so the table is treated as holding at most one row per quote.
            SqlCommand cmd = new SqlCommand("Select * from QuoteSpecialOrderUnit where QuoteID = @QuoteID", pplusConn);
            SqlParameter cmdParameter = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);

            cmdParameter.Value = QuoteID;
            cmd.Parameters.Add(cmdParameter);

            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;

            SqlDataAdapter da = new SqlDataAdapter(cmd);
            ds = new DataSet();
            // The builder is not used by name again, but creating it ties it to the adapter. That
            // tie is what lets da.Update generate INSERT and UPDATE commands from the select.
            SqlCommandBuilder cb = new SqlCommandBuilder(da);

            // AddWithKey also loads the table's primary key information into the DataTable, so the
            // filled schema carries the key columns along with the data.
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            da.Fill(ds, "QuoteSpecialOrderUnit");

            // This is the upsert choice. If a row exists, the first row is edited in place and is
            // later sent as an UPDATE. If no row exists, a new detached row carrying QuoteID is
            // built and is sent as an INSERT once it is added to the table further down.
            if (ds.Tables[0].Rows.Count > 0)
            {
                fRowAlreadyExisted = true;
                dr = ds.Tables[0].Rows[0];
            }
            else
            {
                dr = ds.Tables[0].NewRow();
                dr["QuoteID"] = QuoteID;
                fRowAlreadyExisted = false;
            }

            // Convert.ToInt32 turns each flag-like property into the integer stored in its column.
            // A bool true, for example, becomes 1 and false becomes 0.
            dr["SpecialOrderApproval"] = Convert.ToInt32(oQuote.SpecialOrderApproval);

            // Notes and the extra-fields XML are compressed with Zip.ZipData before storage, while
            // the attachment bytes and the file name are stored as given. For all four, a null or
            // zero-length value writes NULL, so clearing one in the quote clears the column too.
            if ((oQuote.SpecialOrderApprovalNotes != null) && (oQuote.SpecialOrderApprovalNotes.Length > 0))
            {
                dr["SpecialOrderApprovalNotes"] = Zip.ZipData(oQuote.SpecialOrderApprovalNotes);
            }
            else
            {
                dr["SpecialOrderApprovalNotes"] = DBNull.Value;
            }

            if ((oQuote.SpecialOrderAttachmentData != null) && (oQuote.SpecialOrderAttachmentData.Length > 0))
            {
                dr["SpecialOrderAttachmentData"] = oQuote.SpecialOrderAttachmentData;
            }
            else
            {
                dr["SpecialOrderAttachmentData"] = DBNull.Value;
            }

            if ((oQuote.SpecialOrderAttachmentFileName != null) && (oQuote.SpecialOrderAttachmentFileName.Length > 0))
            {
                dr["SpecialOrderAttachmentFileName"] = oQuote.SpecialOrderAttachmentFileName;
            }
            else
            {
                dr["SpecialOrderAttachmentFileName"] = DBNull.Value;
            }

            if ((oQuote.SpecialOrderExtraFieldsXml != null) && (oQuote.SpecialOrderExtraFieldsXml.Length > 0))
            {
                dr["SpecialOrderExtraFieldsXml"] = Zip.ZipData(oQuote.SpecialOrderExtraFieldsXml);
            }
            else
            {
                dr["SpecialOrderExtraFieldsXml"] = DBNull.Value;
            }

            //Quotation Specials

            dr["SpecialOrderProcessComplete"] = Convert.ToInt32(oQuote.SpecialOrderProcessComplete);
            // The same integer conversion covers the remaining special-order flags and IDs. Each
            // of them is written on every save, whether or not its value changed.
            dr["SpecialOrderQuote"] = Convert.ToInt32(oQuote.SpecialOrderQuote);
            dr["SpecialOrderQuoteSoft"] = Convert.ToInt32(oQuote.SpecialOrderQuoteSoft);
            dr["SpecialOrderStatusID"] = Convert.ToInt32(oQuote.SpecialOrderStatusID);
            dr["SpecialOrderWorkStatus"] = Convert.ToInt32(oQuote.SpecialOrderWorkStatus);
            dr["SpecialOrderUserRequestedReview"] = Convert.ToInt32(oQuote.SpecialOrderUserRequestedReview);
            dr["SpecialOrderQuantityReapproval"] = Convert.ToInt32(oQuote.SpecialOrderQuantityReapproval);

            // DateTime.MinValue is the "no date" marker here. An unset expiry date is stored as
            // NULL rather than as that minimum value.
            if (oQuote.SpecialOrderExpireDate != DateTime.MinValue)
            {
                dr["SpecialOrderExpireDate"] = oQuote.SpecialOrderExpireDate;
            }
            else
            {
                dr["SpecialOrderExpireDate"] = DBNull.Value;
            }

            // Only a newly built row has to be added. An existing row is already in the table, and
            // assigning its columns has marked it Modified.
            if (!fRowAlreadyExisted)
            {
                ds.Tables[0].Rows.Add(dr);
            }

            // Update sends exactly one statement for the single row, an INSERT or an UPDATE,
            // through the commands the builder generated.
            da.Update(ds, "QuoteSpecialOrderUnit");
        }

        /// <summary>
        /// Saves the line item master schema version two tables.
        /// </summary>
        /// <param name="oLIM">The o lim.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        /// <param name="quoteLastModified">The quote last modified.</param>
        private void SaveLineItemMasterSchemaVersionTwoTables(clsLineItemMaster oLIM, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            // Each helper runs in turn on the same connection. The first two choose between
            // writing and deleting their row based on the master's current data, so a master whose
            // special drawing or image was removed also loses its stored row.
            this.SaveLineItemMasterSpecialOrderUnit(oLIM, pplusConn);
            this.SaveLineItemMasterUnitDrawingImage(oLIM, pplusConn, quoteLastModified);

            this.SaveLineItemMasterTouchQuoteTabletInformation(oLIM, pplusConn);
            this.SaveLineItemMasterTouchQuoteTakeoffData(oLIM, pplusConn);
            this.SaveLineItemMaster360LineInformation(oLIM, pplusConn);
            this.SaveLineItemMasterMyBuildInformation(oLIM, pplusConn);

            // Reorder details are saved only when present; when they are null, nothing is called
            // for them. This call gets only the details and the master's ID, not pplusConn.
            if (oLIM.ReorderDetails != null)
            {
                this.LineItemMasterReorderDetailsSave(oLIM.ReorderDetails, oLIM.LineItemMasterID);
            }

            // Associated product groups are written only when the list is non-empty. A null or
            // empty list makes no call here.
            if (oLIM.AssociatedProductGroups != null && oLIM.AssociatedProductGroups.Count > 0)
            {
                this.SaveLIMAssociatedProductGroups(oLIM, pplusConn);
            }

            // The SKU mapping is written only for a non-empty identifier. When SKUIdentifier is
            // null or empty, no call is made, so any existing LineItemMasterToSKUIdentifier row
            // stays as it was.
            if (!string.IsNullOrEmpty(oLIM.SKUIdentifier))
            {
                this.SaveLineItemMasterSKUIdentifier(oLIM, pplusConn);
            }
        }

        /// <summary>
        /// Saves the line item master SKU identifier.
        /// </summary>
        /// <param name="lim">The lim.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void SaveLineItemMasterSKUIdentifier(clsLineItemMaster lim, SqlConnection pplusConn)
        {
            // The IF EXISTS batch does the upsert in one round trip on the server. It updates the
            // mapping when a row for this master exists and inserts one otherwise.
            using (SqlCommand dbCommand = new SqlCommand(
                @"IF EXISTS (SELECT LineItemMasterID FROM LineItemMasterToSKUIdentifier WHERE LineItemMasterID = @limID)
                           BEGIN
                              UPDATE LineItemMasterToSKUIdentifier
                              SET SKUIdentifier = @SKUIdentifier
                              WHERE LineItemMasterID = @limID
                           END
                           ELSE
                           BEGIN
                              INSERT INTO LineItemMasterToSKUIdentifier
                              (LineItemMasterID, SKUIdentifier)
                              VALUES
                              (@limID, @SKUIdentifier)
                           END",
                pplusConn))
            {
                dbCommand.CommandType = CommandType.Text;

                // AddWithValue infers the parameter types from the values, a Guid for the master
                // ID and a string for the SKU. ExecuteNonQuery requires pplusConn to be open
                // already.
                dbCommand.Parameters.AddWithValue("limID", lim.LineItemMasterID);
                dbCommand.Parameters.AddWithValue("SKUIdentifier", lim.SKUIdentifier);
                dbCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Saves the LineItemMaster unit drawing image.
        /// </summary>
        /// <param name="oLIM">The lim.</param>
        /// <param name="pplusConn">The SQL connection with which to access the database.</param>
        /// <param name="quoteLastModified">The quote's LastModified property.</param>
        private void SaveLineItemMasterUnitDrawingImage(
            clsLineItemMaster oLIM,
            SqlConnection pplusConn,
            DateTime quoteLastModified)
        {
            // Whether GetImage returns an image decides what happens. If it does, the
            // four-argument overload stores it keyed by the master's own ID. If it returns null,
            // the stored image row is deleted so that an old drawing does not remain.
            if (oLIM.GetImage() != null)
            {
                this.SaveLineItemMasterUnitDrawingImage(oLIM, pplusConn, oLIM.LineItemMasterID, quoteLastModified);
                return;
            }

            DeleteLineItemMasterUnitDrawingImage(oLIM.LineItemMasterID, pplusConn);
        }

        /// <summary>
        /// Saves the line item master special order unit.
        /// </summary>
        /// <param name="oLIM">The ModelAbbreviation.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void SaveLineItemMasterSpecialOrderUnit(clsLineItemMaster oLIM, SqlConnection pplusConn)
        {
            // A non-empty special unit drawing means the special-order row is written. A null or
            // zero-length drawing removes every stored special-order row for the master.
            if (oLIM.SpecialUnitDrawingNative != null && oLIM.SpecialUnitDrawingNative.Length > 0)
            {
                this.SaveLineItemMasterSpecialOrderUnitInformation(oLIM, pplusConn);
                return;
            }

            DeleteLineItemMasterSpecialOrderUnit(oLIM.LineItemMasterID, pplusConn);
        }

        /// <summary>
        /// Deletes the line item master special order unit.
        /// </summary>
        /// <param name="lineItemMasterID">The line item master ID.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void DeleteLineItemMasterSpecialOrderUnit(Guid lineItemMasterID, SqlConnection pplusConn)
        {
            // This removes every matching row; finding no rows is not an error. No CommandTimeout
            // is set here, so the command runs with SqlCommand's default timeout.
            SqlCommand cmd = new SqlCommand("delete FROM LineItemMasterSpecialOrderUnit where LineItemMasterID = @LineItemMasterID", pplusConn);
            SqlParameter cmdParameter = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);

            cmdParameter.Value = lineItemMasterID;
            cmd.Parameters.Add(cmdParameter);

            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Deletes the line item master unit drawing image.
        /// </summary>
        /// <param name="lineItemMasterID">The line item master ID.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void DeleteLineItemMasterUnitDrawingImage(Guid lineItemMasterID, SqlConnection pplusConn)
        {
            // Same pattern as the special-order delete above, but for the drawing image table. A
            // master with no stored image simply affects zero rows.
            SqlCommand cmd = new SqlCommand("delete FROM LineItemMasterUnitDrawingImage where LineItemMasterID = @LineItemMasterID", pplusConn);
            SqlParameter cmdParameter = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);

            cmdParameter.Value = lineItemMasterID;
            cmd.Parameters.Add(cmdParameter);

            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Saves the line item master unit drawing.
        /// </summary>
        /// <param name="oLIM">The LineItemMaster.</param>
        /// <param name="pplusConn">The PPLUS connection.</param>
        /// <param name="quoteLineItemMasterID">The quote line item ID.</param>
        /// <param name="quoteLastModified">The quote's LastModified property.</param>
        private void SaveLineItemMasterUnitDrawingImage(
            clsLineItemMaster oLIM,
            SqlConnection pplusConn,
            Guid quoteLineItemMasterID,
            DateTime quoteLastModified)
        {
            DataSet ds;
            DataRow dr;
            bool fRowAlreadyExisted = false;

            // Only these four columns are selected, which limits the builder-generated INSERT and
            // UPDATE to them. Other columns of the table are left to the database on insert and
            // untouched on update.
            SqlCommand cmd = new SqlCommand(
                "Select ID, LineItemMasterID, UnitDrawingImage, QuoteLastModified from LineItemMasterUnitDrawingImage where LineItemMasterID = @LineItemMasterID",
                pplusConn);
            SqlParameter cmdParameter = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);

            // The lookup key comes from the quoteLineItemMasterID argument. The three-argument
            // overload above passes oLIM.LineItemMasterID for it.
            cmdParameter.Value = quoteLineItemMasterID;
            cmd.Parameters.Add(cmdParameter);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;

            SqlDataAdapter da = new SqlDataAdapter(cmd);
            ds = new DataSet();
            SqlCommandBuilder cb = new SqlCommandBuilder(da);

            da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            da.Fill(ds, "LineItemMasterUnitDrawingImage");

            // This is the same upsert choice as for the quote's special-order row. The first
            // existing row is reused; otherwise a new row is created that carries only the master
            // ID until the fields below are set.
            if (ds.Tables[0].Rows.Count > 0)
            {
                fRowAlreadyExisted = true;
                dr = ds.Tables[0].Rows[0];
            }
            else
            {
                dr = ds.Tables[0].NewRow();
                dr["LineItemMasterID"] = quoteLineItemMasterID;
                fRowAlreadyExisted = false;
            }

            // GetImage is called again here. If it returns null, UnitDrawingImage is not assigned,
            // so a new row goes in with NULL in that column and an existing row keeps its stored
            // image.
            if (oLIM.GetImage() != null)
            {
                // The image is encoded as PNG into a memory stream. The stream is rewound to
                // position 0, its Length bytes are read into an array of exactly that size, and
                // the array is compressed with Zip.ZipData. The (int) cast limits this to streams
                // shorter than int.MaxValue bytes.
                MemoryStream my_memorystream = new MemoryStream();
                oLIM.GetImage().Save(my_memorystream, System.Drawing.Imaging.ImageFormat.Png);
                Byte[] my_bytearray = new Byte[my_memorystream.Length];
                my_memorystream.Position = 0;
                my_memorystream.Read(my_bytearray, 0, (int)my_memorystream.Length);

                dr["UnitDrawingImage"] = Zip.ZipData(my_bytearray);
            }

            // QuoteLastModified is stamped on every save, even when no image bytes are written.
            // This ties the stored row to the quote's last-modified time passed in by the caller.
            dr["QuoteLastModified"] = quoteLastModified;

            if (!fRowAlreadyExisted)
            {
                ds.Tables[0].Rows.Add(dr);
            }

            da.Update(ds, "LineItemMasterUnitDrawingImage");
        }

        /// <summary>
        /// Saves the line item master special order unit information.
        /// </summary>
        /// <param name="oMaster">The lim.</param>
        /// <param name="pplusConn">The PPLUS connection.</param>
        private void SaveLineItemMasterSpecialOrderUnitInformation(clsLineItemMaster oMaster, SqlConnection pplusConn)
        {
            DataSet ds;
            DataRow dr;
            bool fRowAlreadyExisted = false;

            // ID, the master ID, the compressed drawing and the set flag are the only columns
            // read. They are also the only ones the generated statements write.
            SqlCommand cmd = new SqlCommand(
                "Select ID, LineItemMasterID, SpecialUnitDrawingComp,SpecialUnitDrawingSet from LineItemMasterSpecialOrderUnit where LineItemMasterID = @LineItemMasterID",
                pplusConn);
            SqlParameter cmdParameter = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);

            cmdParameter.Value = oMaster.LineItemMasterID;
            cmd.Parameters.Add(cmdParameter);

            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;

            SqlDataAdapter da = new SqlDataAdapter(cmd);
            ds = new DataSet();
            SqlCommandBuilder cb = new SqlCommandBuilder(da);

            da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            da.Fill(ds, "LineItemMasterSpecialOrderUnit");

            if (ds.Tables[0].Rows.Count > 0)
            {
                fRowAlreadyExisted = true;
                dr = ds.Tables[0].Rows[0];
            }
            else
            {
                dr = ds.Tables[0].NewRow();
                dr["LineItemMasterID"] = oMaster.LineItemMasterID;
                fRowAlreadyExisted = false;
            }

            // The caller only reaches this method with a non-empty drawing, so in that path the
            // bytes are stored as given. The NULL branch applies when the method is reached with
            // an empty drawing.
            if (oMaster.SpecialUnitDrawingNative != null && oMaster.SpecialUnitDrawingNative.Length > 0)
            {
                dr["SpecialUnitDrawingComp"] = oMaster.SpecialUnitDrawingNative;
            }
            else
            {
                dr["SpecialUnitDrawingComp"] = DBNull.Value;
            }

            // The drawing-set flag is stored as an integer, for example true becomes 1.
            dr["SpecialUnitDrawingSet"] = Convert.ToInt32(oMaster.SpecialUnitDrawingSet);

            if (!fRowAlreadyExisted)
            {
                ds.Tables[0].Rows.Add(dr);
            }

            da.Update(ds, "LineItemMasterSpecialOrderUnit");
        }

        /// <summary>
        /// Saves the line item schema version two tables.
        /// </summary>
        /// <param name="oLI">The o li.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        /// <param name="quoteLastModified">The quote last modified.</param>
        private void SaveLineItemSchemaVersionTwoTables(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            // Five helpers run in a fixed order on one connection. Each one saves or deletes its
            // table's data depending on whether the line item currently holds it, so one call
            // brings all five tables in line with the in-memory item. The limitations and image
            // helpers also receive quoteLastModified.
            this.SaveLineItemsColor(oLI, pplusConn);
            this.SaveLineItemsIntegrationData(oLI, pplusConn);
            this.SaveLineItemsLimitations(oLI, pplusConn, quoteLastModified);
            this.SaveLineItemsSpecialOrderUnit(oLI, pplusConn);
            this.SaveLineItemsUnitDrawingImage(oLI, pplusConn, quoteLastModified);
        }

        /// <summary>
        /// Saves the line item schema independent functions.
        /// </summary>
        /// <param name="oLI">The o li.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void SaveLineItemSchemaIndependentFunctions(clsLineItem oLI, SqlConnection pplusConn)
        {
            // Each per-line save runs in sequence on the same connection. The installation-charge
            // call passes the line's ID and charges, and fills its other arguments with the fixed
            // values false, Guid.Empty, string.Empty and Guid.Empty.
            this.SaveLineItemProductGroupDates(oLI, pplusConn);
            this.SaveLineItemSpecialOrderAttachment(oLI, pplusConn);
            this.SaveLineItemsTaxes(oLI, pplusConn);
            this.SaveLineItemsNotes(oLI, pplusConn);
            this.SaveLineItemAdditionalDrawings(oLI, pplusConn);
            this.SaveLineItemTouchTimes(oLI, pplusConn);
            this.SaveLineItemWarranties(oLI, pplusConn);
            this.SaveLineLevelInstallationCharges(oLI.LineItemID, oLI.InstallationCharges, false, Guid.Empty, string.Empty, Guid.Empty, pplusConn);
            this.SaveLineItemRetentions(oLI, pplusConn);
            this.SaveLineItemHeldItems(oLI, pplusConn);
            this.SaveLineItemTwoStepCompanyDiscounts(oLI, pplusConn);
        }

        /// <summary>
        /// Saves the line item product group dates.
        /// </summary>
        /// <param name="oLI">The o li.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void SaveLineItemProductGroupDates(clsLineItem oLI, SqlConnection pplusConn)
        {
            // It's easier to just delete existing cross reference records and recreate them then to try and update the records in the database.
            // DataSet da needs to know item IDs and row ID's when updating when inserting reference ID is null.
            // the lineItem dates we have so far do not know the ID of the product group date so we can't do that.
            SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemDates", pplusConn);
            // The delete procedure runs first and unconditionally. As a result, a line whose dates
            // were all cleared ends up with no date records at all.
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            cmd.ExecuteNonQuery();

            // DateTime.MinValue means "not set". When all six dates are unset, the delete above is
            // the whole result and the save procedure is not called.
            if (oLI.StartQuoteDate == DateTime.MinValue &&
                oLI.StartOrderDate == DateTime.MinValue &&
                oLI.StartShipDate == DateTime.MinValue &&
                oLI.StopQuoteDate == DateTime.MinValue &&
                oLI.StopOrderDate == DateTime.MinValue &&
                oLI.StopShipDate == DateTime.MinValue)
            {
                return;
            }

            // Only the dates that are set are added as parameters, each passed through
            // GetValidSQLDateTime first. For example, a line with only StartQuoteDate and
            // StopShipDate set sends @LineItemID, @StartQuoteDate and @StopShipDate.
            cmd = new SqlCommand("dbo.SaveLineItemProductGroupDates", pplusConn);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);

            if (oLI.StartQuoteDate != DateTime.MinValue)
            {
                cmd.Parameters.AddWithValue("@StartQuoteDate", GetValidSQLDateTime(oLI.StartQuoteDate));
            }

            if (oLI.StartOrderDate != DateTime.MinValue)
            {
                cmd.Parameters.AddWithValue("@StartOrderDate", GetValidSQLDateTime(oLI.StartOrderDate));
            }

            if (oLI.StartShipDate != DateTime.MinValue)
            {
                cmd.Parameters.AddWithValue("@StartShipDate", GetValidSQLDateTime(oLI.StartShipDate));
            }

            if (oLI.StopQuoteDate != DateTime.MinValue)
            {
                cmd.Parameters.AddWithValue("@StopQuoteDate", GetValidSQLDateTime(oLI.StopQuoteDate));
            }

            if (oLI.StopOrderDate != DateTime.MinValue)
            {
                cmd.Parameters.AddWithValue("@StopOrderDate", GetValidSQLDateTime(oLI.StopOrderDate));
            }

            if (oLI.StopShipDate != DateTime.MinValue)
            {
                cmd.Parameters.AddWithValue("@StopShipDate", GetValidSQLDateTime(oLI.StopShipDate));
            }

            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Saves the lines the item's Colors.
        /// </summary>
        /// <param name="oLI">The LineItem.</param>
        /// <param name="pplusConn">The SqlConnection.</param>
        private void SaveLineItemsColor(clsLineItem oLI, SqlConnection pplusConn)
        {
            // A non-empty color list is saved through the three-argument overload. A null or empty
            // list deletes the line's stored colors instead.
            if (oLI.LineColors != null && oLI.LineColors.Count > 0)
            {
                this.SaveLineItemsColor(oLI.LineColors, oLI.LineItemID, pplusConn);
            }
            else
            {
                this.DeleteLineItemsColor(oLI.LineItemID, pplusConn);
            }
        }

        /// <summary>
        /// Saves the lines the item's IntegrationData.
        /// </summary>
        /// <param name="oLI">The LineItem.</param>
        /// <param name="pplusConn">The SqlConnection.</param>
        private void SaveLineItemsIntegrationData(clsLineItem oLI, SqlConnection pplusConn)
        {
            // Integration data is saved when it is non-null and non-empty. Otherwise the stored
            // integration data for the line is deleted.
            if (oLI.IntegrationData != null && oLI.IntegrationData.Length > 0)
            {
                this.SaveLineItemsIntegrationData(oLI.IntegrationData, oLI.LineItemID, pplusConn);
            }
            else
            {
                this.DeleteLineItemsIntegrationData(oLI.LineItemID, pplusConn);
            }
        }

        /// <summary>
        /// Saves the line item limitations.
        /// </summary>
        /// <param name="oLI">The LineItem.</param>
        /// <param name="pplusConn">The SqlConnection.</param>
        /// <param name="quoteLastModified">The quote last modified.</param>
        private void SaveLineItemsLimitations(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            // Only null triggers the delete here. A non-null limitations value, even an empty one,
            // goes to the save overload together with quoteLastModified.
            if (oLI.LimitationsNative != null)
            {
                this.SaveLineItemsLimitations(oLI.LimitationsNative, oLI.LineItemID, pplusConn, quoteLastModified);
            }
            else
            {
                this.DeleteLineItemsLimitations(oLI.LineItemID, pplusConn);
            }
        }

        /// <summary>
        /// Saves the lines the item's SpecialOrderUnit.
        /// </summary>
        /// <param name="oLI">The LineItem.</param>
        /// <param name="pplusConn">The SqlConnection.</param>
        private void SaveLineItemsSpecialOrderUnit(clsLineItem oLI, SqlConnection pplusConn)
        {
            // The line item's own HasSpecialOrderData check decides between saving the
            // special-order row keyed by LineItemID and deleting it.
            if (oLI.HasSpecialOrderData())
            {
                this.SaveLineItemsSpecialOrderUnit(oLI, pplusConn, oLI.LineItemID);
            }
            else
            {
                this.DeleteLineItemsSpecialOrderUnit(oLI.LineItemID, pplusConn);
            }
        }

        /// <summary>
        /// Loads the line item master additional drawings.
        /// </summary>
        /// <param name="oLIM">The line item master.</param>
        /// <param name="pplusConn">The SQL connection to access the database.</param>
        private void LoadLineItemMasterAdditionalDrawings(clsLineItemMaster oLIM, SqlConnection pplusConn)
        {
            // The master's drawings are read with a text query under NOLOCK, so the read does not
            // wait on locks held by writers and may see rows that are not yet committed.
            var cmd = new SqlCommand("Select * from LineItemMasterAdditionalDrawings with (NOLOCK) where LineItemMasterID = @LineItemMasterID", pplusConn);

            var cmdParameter = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
            cmdParameter.Value = oLIM.LineItemMasterID;
            cmd.Parameters.Add(cmdParameter);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;

            // The rows read here are appended to oLIM.AdditionalDrawings. The list is not cleared
            // first, so it should be empty if duplicates are unwanted.
            this.ReadAdditionalDrawingsTable(cmd, oLIM.AdditionalDrawings);
        }

        /// <summary>
        /// Loads the line item additional drawings.
        /// </summary>
        /// <param name="oLI">The line item.</param>
        /// <param name="pplusConn">The SQL connection to be used to access the database.</param>
        private void LoadLineItemAdditionalDrawings(clsLineItem oLI, SqlConnection pplusConn)
        {
            // Line items load their drawings through a stored procedure instead of a text query.
            // The result rows are parsed by the same reader method as for masters.
            var cmd = new SqlCommand("dbo.LoadLineItemAdditionalDrawings", pplusConn);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);

            this.ReadAdditionalDrawingsTable(cmd, oLI.AdditionalDrawings);
        }

        /// <summary>
        /// Reads the additional drawings table.
        /// </summary>
        /// <param name="cmd">The command.</param>
        /// <param name="list">The list.</param>
        private void ReadAdditionalDrawingsTable(SqlCommand cmd, LineItemDrawingList list)
        {
            // The connection is captured before the using block disposes the command, because the
            // hash lookups after the loop still need it.
            var pplusConn = cmd.Connection;

            // Some drawings have no inline compressed data but do have a hash code. These are
            // collected here and filled in only after the reader is closed, because a
            // SqlConnection without MARS allows just one open reader at a time.
            var primeDataCaching = new List<LineItemDrawing>();

            using (cmd)
            {
                using (var dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        object val;
                        var d = new LineItemDrawing();
                        // DrawingSection is cast directly to int, so every row must hold a
                        // non-NULL integer there. The drawing is added to the list before its
                        // other fields are read.
                        d.DrawingSection = (int)dr["DrawingSection"];
                        list.Add(d);

                        val = dr["DisplayName"];
                        if (val != DBNull.Value)
                        {
                            d.Name = (string)val;
                        }

                        val = dr["PrimaryDrawing"];
                        if (val != DBNull.Value)
                        {
                            d.Primary = Convert.ToBoolean(val);
                        }

                        // Primary drawings keep only their section, name and flag. The
                        // drawing-data columns are read only for non-primary drawings, which
                        // matches FillAdditionalDrawingsTable, since it writes those columns only
                        // for non-primary ones.
                        if (!d.Primary)
                        {
                            val = dr["UnitDrawingHashCode"];
                            if (val != DBNull.Value)
                            {
                                d.UnitDrawingHashCode = (string)val;
                            }

                            val = dr["UnitDrawingHashCodeCheckDigit"];
                            if (val != DBNull.Value)
                            {
                                d.UnitDrawingHashCheckDigit = (int)val;
                            }

                            // Inline UnitDrawingComp data takes precedence. A drawing is queued
                            // for a hash lookup only when that column is NULL and a non-empty hash
                            // code was read. For example, a row saved with UseUnitConfigHashing on
                            // has NULL here plus a hash code, so it gets queued.
                            val = dr["UnitDrawingComp"];
                            if (val != DBNull.Value)
                            {
                                d.SerializedDrawingPrimesNative = (byte[])val;
                            }
                            else if (d.UnitDrawingHashCode != null && d.UnitDrawingHashCode.Length > 0)
                            {
                                primeDataCaching.Add(d);
                            }

                            val = dr["SpecialUnitDrawingComp"];
                            if (val != DBNull.Value)
                            {
                                d.SpecialUnitDrawingNative = (byte[])val;
                            }

                            val = dr["SpecialUnitDrawingSet"];
                            if (val != DBNull.Value)
                            {
                                d.SpecialUnitDrawingSet = Convert.ToBoolean(val);
                            }

                            // Windows is read as a string when present. On save it is capped at
                            // 255 characters, so a stored value never exceeds that length.
                            val = dr["Windows"];
                            if (val != DBNull.Value)
                            {
                                d.Windows = (string)val;
                            }
                        }
                    }
                }
            }

            // Each queued drawing gets its primes from LoadUnitDrawingHash, one call per drawing,
            // using the hash code and check digit read from its row and the same timeout as the
            // reader.
            foreach (var d in primeDataCaching)
            {
                d.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(
                    d.UnitDrawingHashCode,
                    d.UnitDrawingHashCheckDigit,
                    pplusConn,
                    CommandTimeOut);
            }
        }

        /// <summary>
        /// Saves the line item additional drawings.
        /// </summary>
        /// <param name="oLI">The line item.</param>
        /// <param name="pplusConn">The SQL connection used to access the database.</param>
        private void SaveLineItemAdditionalDrawings(clsLineItem oLI, SqlConnection pplusConn)
        {
            // This is delete-then-insert. The line's drawings are removed first, so the select
            // below returns no rows and serves only to give the adapter the table schema. Every
            // drawing in the list then becomes a fresh INSERT. An empty list leaves the line with
            // no stored drawings.
            this.DeleteLineItemAdditionalDrawings(oLI.LineItemID, pplusConn);

            if (oLI.AdditionalDrawings.Count == 0)
            {
                return;
            }

            var cmd = new SqlCommand("Select * from LineItemAdditionalDrawings with (NOLOCK) where LineItemID = @LineItemID", pplusConn);
            cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;
            var da = new SqlDataAdapter(cmd);
            var ds = new DataSet();
            var cb = new SqlCommandBuilder(da);
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            da.Fill(ds, "LineItemAdditionalDrawings");

            // Passing false makes the rows carry the line item ID in the LineItemID column.
            this.FillAdditionalDrawingsTable(ds.Tables[0], oLI.AdditionalDrawings, oLI.LineItemID, false, pplusConn);

            da.Update(ds, "LineItemAdditionalDrawings");
        }

        /// <summary>
        /// Saves the line item master additional drawings.
        /// </summary>
        /// <param name="oLIM">The line item master.</param>
        /// <param name="pplusConn">The SQL connection used to access the database.</param>
        private void SaveLineItemMasterAdditionalDrawings(clsLineItemMaster oLIM, SqlConnection pplusConn)
        {
            // This is the same delete-then-insert sequence as for line items, but keyed by
            // LineItemMasterID and using a text delete instead of a stored procedure.
            this.DeleteLineItemMasterAdditionalDrawings(oLIM.LineItemMasterID, pplusConn);

            if (oLIM.AdditionalDrawings.Count == 0)
            {
                return;
            }

            var cmd = new SqlCommand("Select * from LineItemMasterAdditionalDrawings with (NOLOCK) where LineItemMasterID = @LineItemMasterID", pplusConn);
            cmd.Parameters.AddWithValue("@LineItemMasterID", oLIM.LineItemMasterID);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;
            var da = new SqlDataAdapter(cmd);
            var ds = new DataSet();
            var cb = new SqlCommandBuilder(da);
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            da.Fill(ds, "LineItemMasterAdditionalDrawings");

            // Passing true makes the rows carry the master ID in the LineItemMasterID column.
            FillAdditionalDrawingsTable(ds.Tables[0], oLIM.AdditionalDrawings, oLIM.LineItemMasterID, true, pplusConn);

            da.Update(ds, "LineItemMasterAdditionalDrawings");
        }

        /// <summary>
        /// Fills the additional drawings table.
        /// </summary>
        /// <param name="table">The table.</param>
        /// <param name="list">The list.</param>
        /// <param name="LineID">The line ID.</param>
        /// <param name="Master">if set to <c>true</c> [master].</param>
        /// <param name="pplusConn">
        /// The SQL connection used to access the database.  It's only used in uncommon situations.  Just
        /// pass the connection along.
        /// </param>
        private void FillAdditionalDrawingsTable(DataTable table, LineItemDrawingList list, Guid LineID, bool Master, SqlConnection pplusConn)
        {
            DataRow dr;

            // Each drawing in the list becomes a new row added to the table, so the later Update
            // inserts all of them. Rows already in the table are not looked at or matched.
            foreach (var d in list)
            {
                dr = table.NewRow();
                if (Master)
                {
                    dr["LineItemMasterID"] = LineID;
                }
                else
                {
                    dr["LineItemID"] = LineID;
                }

                dr["DrawingSection"] = d.DrawingSection;
                dr["DisplayName"] = d.Name;

                // Only primary rows set PrimaryDrawing. Non-primary rows leave it NULL, and the
                // reader sets Primary only when that column is non-NULL.
                if (d.Primary)
                {
                    // We don't have to store it, so nothing else to do...
                    dr["PrimaryDrawing"] = (int)1;
                }
                else
                {
                    // With UseUnitConfigHashing on, the drawing primes are handed to
                    // EnsureUnitDrawingHashEntryExists along with the hash code and check digit,
                    // and the row stores NULL in UnitDrawingComp. The reader then fetches the
                    // primes back through LoadUnitDrawingHash. With hashing off, non-empty primes
                    // are stored inline.
                    if (this.UseUnitConfigHashing)
                    {
                        RemoteDataAccessSQLStatic.EnsureUnitDrawingHashEntryExists(
                            d.UnitDrawingHashCode,
                            d.UnitDrawingHashCheckDigit,
                            d.SerializedDrawingPrimesNative,
                            pplusConn,
                            CommandTimeOut,
                            string.Empty,
                            0);
                        dr["UnitDrawingComp"] = DBNull.Value;
                    }
                    else if (d.SerializedDrawingPrimesNative != null && d.SerializedDrawingPrimesNative.Length > 0)
                    {
                        dr["UnitDrawingComp"] = d.SerializedDrawingPrimesNative;
                    }
                    else
                    {
                        dr["UnitDrawingComp"] = DBNull.Value;
                    }

                    // The hash code and its check digit are written together or are both NULL. The
                    // reader relies on a non-empty hash code to decide when a lookup is needed.
                    if (d.UnitDrawingHashCode != null && d.UnitDrawingHashCode.Length > 0)
                    {
                        dr["UnitDrawingHashCode"] = d.UnitDrawingHashCode;
                        dr["UnitDrawingHashCodeCheckDigit"] = d.UnitDrawingHashCheckDigit;
                    }
                    else
                    {
                        dr["UnitDrawingHashCode"] = DBNull.Value;
                        dr["UnitDrawingHashCodeCheckDigit"] = DBNull.Value;
                    }

                    if (d.SpecialUnitDrawingNative != null && d.SpecialUnitDrawingNative.Length > 0)
                    {
                        dr["SpecialUnitDrawingComp"] = d.SpecialUnitDrawingNative;
                    }
                    else
                    {
                        dr["SpecialUnitDrawingComp"] = DBNull.Value;
                    }

                    dr["SpecialUnitDrawingSet"] = Convert.ToInt32(d.SpecialUnitDrawingSet);

                    // Strings of 256 or more characters are cut to their first 255; a
                    // 300-character value, for example, stores characters 0 through 254. Shorter
                    // strings are stored whole, and a null or empty value leaves the column NULL.
                    if (!string.IsNullOrEmpty(d.Windows))
                    {
                        if (d.Windows.Length < 256)
                        {
                            dr["Windows"] = d.Windows;
                        }
                        else
                        {
                            dr["Windows"] = d.Windows.Substring(0, 255);
                        }
                    }
                }

                table.Rows.Add(dr);
            }
        }

        /// <summary>
        /// Deletes the line item additional drawings.
        /// </summary>
        /// <param name="LineItemID">The line item ID.</param>
        /// <param name="pplusConn">The SQL connection to access the database.</param>
        private void DeleteLineItemAdditionalDrawings(Guid LineItemID, SqlConnection pplusConn)
        {
            // The line item drawings are removed through a stored procedure. This must run before
            // the adapter fill in the save method so that only the new rows remain.
            var cmd = new SqlCommand("dbo.DeleteLineItemAdditionalDrawings", pplusConn);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Deletes the line item master additional drawings.
        /// </summary>
        /// <param name="LineItemMasterID">The line item master ID.</param>
        /// <param name="pplusConn">The SQL connection used to access the database.</param>
        private void DeleteLineItemMasterAdditionalDrawings(Guid LineItemMasterID, SqlConnection pplusConn)
        {
            // Every drawing row of the master is removed. This command uses SqlCommand's default
            // timeout, since CommandTimeOut is not applied to it.
            var cmd = new SqlCommand("delete from LineItemMasterAdditionalDrawings where LineItemMasterID = @LineItemMasterID", pplusConn);

            var cmdParameter = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
            cmdParameter.Value = LineItemMasterID;
            cmd.Parameters.Add(cmdParameter);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Saves the lines the item's UnitDrawingImage.
        /// </summary>
        /// <param name="oLI">The LineItem.</param>
        /// <param name="pplusConn">The SqlConnection.</param>
        /// <param name="quoteLastModified">The quote's LastModified property.</param>
        private void SaveLineItemsUnitDrawingImage(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            // As for masters, a present image is saved keyed by the line item's own ID together
            // with quoteLastModified. A null image deletes the stored image row.
            if (oLI.GetImage() != null)
            {
                this.SaveLineItemsUnitDrawingImage(oLI, pplusConn, oLI.LineItemID, quoteLastModified);
            }
            else
            {
                this.DeleteLineItemsUnitDrawingImage(oLI.LineItemID, pplusConn);
            }
        }

        /// <summary>
        /// Saves the lines the item's notes.
        /// </summary>
        /// <param name="oLI">The LineItem.</param>
        /// <param name="pplusConn">The SqlConnection.</param>
        private void SaveLineItemsNotes(clsLineItem oLI, SqlConnection pplusConn)
        {
            // Non-empty notes are saved through the three-argument overload. Null or empty notes
            // delete the line's stored notes.
            if (oLI.LINotes != null && oLI.LINotes.Length > 0)
            {
                this.SaveLineItemsNotes(oLI.LINotes, oLI.LineItemID, pplusConn);
            }
            else
            {
                this.DeleteLineItemsNotes(oLI.LineItemID, pplusConn);
            }
        }
    }
}
