/*
 * Writes a quote's special-order record and a line item master's drawing, special-order and SKU
 * rows inside the caller's SqlTransaction, and reads hashed and additional drawings for a quote
 * back into objects the caller has already loaded. Each single-row save selects any existing row
 * by its Guid, fills a DataSet, edits the first row or builds a new one, and lets a
 * SqlCommandBuilder generate the INSERT or UPDATE that SqlDataAdapter.Update runs. Small wrapper
 * methods pick either a save or a delete depending on whether the object holds data, and group
 * methods call the per-table saves in a fixed order. Each load runs its query inside
 * m_oRetry.ExecuteWithRetry, gathers the rows into a local list, and only after the delegate
 * returns copies the values onto the objects found through the caller's dictionary, keyed by
 * LineItemMasterID or LineItemID.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Upserts the one QuoteSpecialOrderUnit row for QuoteID from oQuote's special-order
        /// fields, using the open connection and the caller's transaction, so the write commits or
        /// rolls back with the rest of the quote save. If the select finds several rows for the
        /// quote, only the first is edited and the others are left as they are.
        /// </summary>
        private void SaveQuoteSpecialOrderUnit(clsQuotation oQuote, SqlConnection pplusConn, Guid QuoteID, SqlTransaction trans)
        {
            // Selecting every column lets the command builder generate INSERT and UPDATE
            // statements that cover all the columns assigned below.
            SqlCommand command = new SqlCommand("Select * from QuoteSpecialOrderUnit where QuoteID = @QuoteID", pplusConn, trans);

            SqlParameter param = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
            param.Value = QuoteID;
            command.Parameters.Add(param);

            // A 90-second timeout applies to the select; the adapter's generated commands take
            // their connection, transaction and timeout from this select command.
            command.CommandTimeout = 90;
            command.CommandType = System.Data.CommandType.Text;

            SqlDataAdapter adapter = new SqlDataAdapter(command);
            System.Data.DataSet oDS = new System.Data.DataSet();

            // The builder must exist before Update runs; without it the adapter has no
            // InsertCommand or UpdateCommand, and Update throws for the added or changed row.
            SqlCommandBuilder builder = new SqlCommandBuilder(adapter);

            // AddWithKey also records the table's primary key, and Fill builds the columns even
            // when no row comes back, so NewRow below has every column to assign.
            adapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
            adapter.Fill(oDS, "QuoteSpecialOrderUnit");

            System.Data.DataRow newRow;
            bool isModify = false;

            // An existing row is edited in place and so is already tracked as modified; otherwise
            // a new detached row is keyed on QuoteID and only joins the table further down.
            if (oDS.Tables[0].Rows.Count > 0)
            {
                isModify = true;
                newRow = oDS.Tables[0].Rows[0];
            }
            else
            {
                newRow = oDS.Tables[0].NewRow();
                newRow["QuoteID"] = QuoteID;
                isModify = false;
            }

            // Convert.ToInt32 turns each flag or status value into the integer the column stores;
            // for a bool, true becomes 1 and false becomes 0.
            newRow["SpecialOrderApproval"] = Convert.ToInt32(oQuote.SpecialOrderApproval);

            // Null and empty notes are both stored as NULL; any other text is stored as the output
            // of CommonLibrary.Zip.ZipData rather than as plain text.
            if (oQuote.SpecialOrderApprovalNotes != null && oQuote.SpecialOrderApprovalNotes.Length > 0)
            {
                newRow["SpecialOrderApprovalNotes"] = CommonLibrary.Zip.ZipData(oQuote.SpecialOrderApprovalNotes);
            }
            else
            {
                newRow["SpecialOrderApprovalNotes"] = System.DBNull.Value;
            }

            // The attachment bytes go in unchanged, unlike the notes and extra-fields XML; a null
            // or zero-length array becomes NULL.
            if (oQuote.SpecialOrderAttachmentData != null && oQuote.SpecialOrderAttachmentData.Length > 0)
            {
                newRow["SpecialOrderAttachmentData"] = oQuote.SpecialOrderAttachmentData;
            }
            else
            {
                newRow["SpecialOrderAttachmentData"] = System.DBNull.Value;
            }

            if (oQuote.SpecialOrderAttachmentFileName != null && oQuote.SpecialOrderAttachmentFileName.Length > 0)
            {
                newRow["SpecialOrderAttachmentFileName"] = oQuote.SpecialOrderAttachmentFileName;
            }
            else
            {
                newRow["SpecialOrderAttachmentFileName"] = System.DBNull.Value;
            }

            // The extra-fields XML follows the same rule as the notes: null or empty gives NULL,
            // anything else is passed through ZipData first.
            if (oQuote.SpecialOrderExtraFieldsXml != null && oQuote.SpecialOrderExtraFieldsXml.Length > 0)
            {
                newRow["SpecialOrderExtraFieldsXml"] =CommonLibrary.Zip.ZipData(oQuote.SpecialOrderExtraFieldsXml);
            }
            else
            {
                newRow["SpecialOrderExtraFieldsXml"] = System.DBNull.Value;
            }

            newRow["SpecialOrderProcessComplete"] = Convert.ToInt32(oQuote.SpecialOrderProcessComplete);

            newRow["SpecialOrderQuote"] = Convert.ToInt32(oQuote.SpecialOrderQuote);

            newRow["SpecialOrderQuoteSoft"] = Convert.ToInt32(oQuote.SpecialOrderQuoteSoft);

            newRow["SpecialOrderStatusID"] = Convert.ToInt32(oQuote.SpecialOrderStatusID);

            newRow["SpecialOrderWorkStatus"] = Convert.ToInt32(oQuote.SpecialOrderWorkStatus);

            newRow["SpecialOrderUserRequestedReview"] = Convert.ToInt32(oQuote.SpecialOrderUserRequestedReview);

            newRow["SpecialOrderQuantityReapproval"] = Convert.ToInt32(oQuote.SpecialOrderQuantityReapproval);

            // DateTime.MinValue means no expiry date was set, and it is stored as NULL instead of
            // as a date.
            if (oQuote.SpecialOrderExpireDate != System.DateTime.MinValue)
            {
                newRow["SpecialOrderExpireDate"] = oQuote.SpecialOrderExpireDate;
            }
            else
            {
                newRow["SpecialOrderExpireDate"] = System.DBNull.Value;
            }

            // Only a new row has to be added to the table; an existing row is already there, and
            // adding it again would throw.
            if (!isModify)
            {
                oDS.Tables[0].Rows.Add(newRow);
            }

            // Update sends an INSERT for an added row and an UPDATE for a modified row; if nothing
            // changed, no statement is sent.
            adapter.Update(oDS, "QuoteSpecialOrderUnit");
        }

        /// <summary>
        /// Runs the line item master's per-table saves one after another inside the same
        /// transaction, so an exception from any of them stops the rest and leaves the rollback to
        /// the caller. The first six calls always run and choose for themselves whether to save or
        /// delete. Reorder details, associated product groups and the SKU identifier are only saved
        /// when present; when they are absent this method issues nothing for them.
        /// </summary>
        private void SaveLineItemMasterSchemaVersionTwoTables(clsLineItemMaster oLIM, System.Data.SqlClient.SqlConnection pplusConn, System.DateTime quoteLastModified, SqlTransaction trans)
        {
            SaveLineItemMasterSpecialOrderUnit(oLIM, pplusConn, trans);
            SaveLineItemMasterUnitDrawingImage(oLIM, pplusConn, quoteLastModified, trans);
            SaveLineItemMasterTouchQuoteTabletInformation(oLIM, pplusConn, trans);
            SaveLineItemMasterTouchQuoteTakeoffData(oLIM, pplusConn, trans);
            SaveLineItemMaster360LineInformation(oLIM, pplusConn, trans);
            SaveLineItemMasterMyBuildInformation(oLIM, pplusConn, trans);
            if (oLIM.ReorderDetails != null)
            {
                LineItemMasterReorderDetailsSave(oLIM.ReorderDetails, oLIM.LineItemMasterID, pplusConn, trans);
            }
            if (oLIM.AssociatedProductGroups != null && oLIM.AssociatedProductGroups.Count > 0)
            {
                SaveLIMAssociatedProductGroups(oLIM, pplusConn, trans);
            }
            if (!string.IsNullOrEmpty(oLIM.SKUIdentifier))
            {
                SaveLineItemMasterSKUIdentifier(oLIM, pplusConn, trans);
            }
        }

        /// <summary>
        /// Upserts the SKU identifier for the line item master in one SQL batch: the IF EXISTS test
        /// picks UPDATE when a row exists for the ID and INSERT when none does. The only shown
        /// caller reaches it only with a non-empty SKUIdentifier.
        /// </summary>
        private void SaveLineItemMasterSKUIdentifier(clsLineItemMaster lim, System.Data.SqlClient.SqlConnection pplusConn, System.Data.SqlClient.SqlTransaction trans)
        {
            using (System.Data.SqlClient.SqlCommand updateSKUIdentifier = new System.Data.SqlClient.SqlCommand(@"IF EXISTS (SELECT LineItemMasterID FROM LineItemMasterToSKUIdentifier WHERE LineItemMasterID = @limID)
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
                           END", pplusConn, trans))
            {
                // Text is required because the command text is a T-SQL batch, not the name of a
                // stored procedure.
                updateSKUIdentifier.CommandType = System.Data.CommandType.Text;

                updateSKUIdentifier.Parameters.AddWithValue("limID", lim.LineItemMasterID);

                updateSKUIdentifier.Parameters.AddWithValue("SKUIdentifier", lim.SKUIdentifier);

                updateSKUIdentifier.ExecuteNonQuery();
            }
        }


        /// <summary>
        /// An image present on the line item master is saved or replaced; when GetImage returns
        /// null, every LineItemMasterUnitDrawingImage row for the ID is deleted instead.
        /// </summary>
        private void SaveLineItemMasterUnitDrawingImage(clsLineItemMaster oLIM, System.Data.SqlClient.SqlConnection pplusConn,System.DateTime quoteLastModified, SqlTransaction trans)
        {
            if (oLIM.GetImage() != null)
            {
                SaveLineItemMasterUnitDrawingImage(oLIM, pplusConn, oLIM.LineItemMasterID, quoteLastModified, trans);
            }
            else
            {
                DeleteLineItemMasterUnitDrawingImage(oLIM.LineItemMasterID, pplusConn, trans);
            }
        }

        /// <summary>
        /// A non-empty SpecialUnitDrawingNative array is saved; a null or zero-length array deletes
        /// every special-order row for the line item master instead.
        /// </summary>
        private void SaveLineItemMasterSpecialOrderUnit(clsLineItemMaster oLIM, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            if (oLIM.SpecialUnitDrawingNative != null && oLIM.SpecialUnitDrawingNative.Length > 0)
            {
                SaveLineItemMasterSpecialOrderUnitInformation(oLIM, pplusConn, trans);
            }
            else
            {
                DeleteLineItemMasterSpecialOrderUnit(oLIM.LineItemMasterID, pplusConn, trans);
            }
        }

        /// <summary>
        /// Deletes every LineItemMasterSpecialOrderUnit row for the ID; finding no row is not an
        /// error, as ExecuteNonQuery then affects zero rows.
        /// </summary>
        private void DeleteLineItemMasterSpecialOrderUnit(System.Guid lineItemMasterID, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            SqlCommand delete = new SqlCommand("delete FROM LineItemMasterSpecialOrderUnit where LineItemMasterID = @LineItemMasterID", pplusConn, trans);

            SqlParameter param = new SqlParameter("@LineItemMasterID", System.Data.SqlDbType.UniqueIdentifier);
            param.Value = lineItemMasterID;
            delete.Parameters.Add(param);

            delete.ExecuteNonQuery();
        }

        /// <summary>
        /// Deletes every LineItemMasterUnitDrawingImage row for the ID; it runs in the caller's
        /// transaction, so a later rollback restores the rows.
        /// </summary>
        private void DeleteLineItemMasterUnitDrawingImage(System.Guid lineItemMasterID, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            SqlCommand delete = new SqlCommand("delete FROM LineItemMasterUnitDrawingImage where LineItemMasterID = @LineItemMasterID", pplusConn, trans);

            SqlParameter param = new SqlParameter("@LineItemMasterID", System.Data.SqlDbType.UniqueIdentifier);
            param.Value = lineItemMasterID;
            delete.Parameters.Add(param);

            delete.ExecuteNonQuery();
        }

        /// <summary>
        /// Upserts the drawing-image row for lineItemMasterID, storing the image as PNG bytes
        /// passed through ZipData along with the quote's last-modified time. Only the first row
        /// returned is edited when several exist.
        /// </summary>
        private void SaveLineItemMasterUnitDrawingImage(clsLineItemMaster oLIM, System.Data.SqlClient.SqlConnection pplusConn, System.Guid lineItemMasterID, System.DateTime quoteLastModified, SqlTransaction trans)
        {
            bool isModified = false;

            SqlCommand command = new SqlCommand("Select ID, LineItemMasterID, UnitDrawingImage, QuoteLastModified from LineItemMasterUnitDrawingImage where LineItemMasterID = @LineItemMasterID", pplusConn, trans);

            SqlParameter param = new SqlParameter("@LineItemMasterID", System.Data.SqlDbType.UniqueIdentifier);
            param.Value = lineItemMasterID;
            command.Parameters.Add(param);

            command.CommandTimeout = 90;
            command.CommandType = System.Data.CommandType.Text;

            SqlDataAdapter adapter = new SqlDataAdapter(command);
            System.Data.DataSet oDS = new System.Data.DataSet();

            SqlCommandBuilder builder = new SqlCommandBuilder(adapter);

            adapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
            adapter.Fill(oDS, "LineItemMasterUnitDrawingImage");

            System.Data.DataRow newRow;

            if (oDS.Tables[0].Rows.Count > 0)
            {
                isModified = true;
                newRow = oDS.Tables[0].Rows[0];
            }
            else
            {
                newRow = oDS.Tables[0].NewRow();
                newRow["LineItemMasterID"] = lineItemMasterID;
                isModified = false;
            }


            // When GetImage returns null the image column keeps its current value, and only
            // QuoteLastModified changes; the shown wrapper calls this overload only when an image
            // is present.
            if (oLIM.GetImage() != null)
            {
                System.IO.MemoryStream oMS = new System.IO.MemoryStream();

                // Save leaves the stream's position at its end, so the position is reset to 0
                // before Read; without the reset, Read would copy no bytes and the buffer would
                // stay all zeros.
                oLIM.GetImage().Save(oMS, System.Drawing.Imaging.ImageFormat.Png);

                // The buffer is sized from the stream length, which is cast to int; for example, a
                // 40,000-byte PNG gives a 40,000-byte buffer that Read fills from position 0.
                byte[] buffer = new byte[(int)oMS.Length];

                oMS.Position = 0;
                oMS.Read(buffer, 0, (int)oMS.Length);

                newRow["UnitDrawingImage"] = CommonLibrary.Zip.ZipData(buffer);
            }

            // The timestamp is written on every save, both for a new row and for an existing one.
            newRow["QuoteLastModified"] = quoteLastModified;

            if (!isModified)
            {
                oDS.Tables[0].Rows.Add(newRow);
            }

            adapter.Update(oDS, "LineItemMasterUnitDrawingImage");
        }

        /// <summary>
        /// Upserts the LineItemMasterSpecialOrderUnit row for the master's ID with the same select,
        /// fill, edit-or-add and Update steps as the other single-row saves. Only the four selected
        /// columns are in the table, so these are the only columns the generated statements can
        /// write.
        /// </summary>
        private void SaveLineItemMasterSpecialOrderUnitInformation(clsLineItemMaster oMaster, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            System.Data.DataRow newRow;
            bool isModify = false;
            SqlCommand command = new SqlCommand("Select ID, LineItemMasterID, SpecialUnitDrawingComp,SpecialUnitDrawingSet from LineItemMasterSpecialOrderUnit where LineItemMasterID = @LineItemMasterID", pplusConn, trans);

            SqlParameter param = new SqlParameter("@LineItemMasterID", System.Data.SqlDbType.UniqueIdentifier);
            param.Value = oMaster.LineItemMasterID;
            command.Parameters.Add(param);

            command.CommandTimeout = 90;
            command.CommandType = System.Data.CommandType.Text;

            SqlDataAdapter adapter = new SqlDataAdapter(command);
            
            System.Data.DataSet oDS = new System.Data.DataSet();

            SqlCommandBuilder builder = new SqlCommandBuilder(adapter);

            adapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
            adapter.Fill(oDS, "LineItemMasterSpecialOrderUnit");

            if (oDS.Tables[0].Rows.Count > 0)
            {
                isModify = true;
                newRow = oDS.Tables[0].Rows[0];
            }
            else
            {
                newRow = oDS.Tables[0].NewRow();
                newRow["LineItemMasterID"] = oMaster.LineItemMasterID;
                isModify = false;

            }

            // Through the shown wrapper the array is always non-empty here, so the NULL branch is
            // taken only when another caller passes an empty drawing.
            if (oMaster.SpecialUnitDrawingNative != null && oMaster.SpecialUnitDrawingNative.Length > 0)
            {
                newRow["SpecialUnitDrawingComp"] = oMaster.SpecialUnitDrawingNative;
            }
            else
            {
                newRow["SpecialUnitDrawingComp"] = System.DBNull.Value;
            }

            newRow["SpecialUnitDrawingSet"] = Convert.ToInt32(oMaster.SpecialUnitDrawingSet);


            if (!isModify)
            {
                oDS.Tables[0].Rows.Add(newRow);
            }

            adapter.Update(oDS, "LineItemMasterSpecialOrderUnit");


        }

        /// <summary>
        /// Saves a line item's colors, integration data, limitations, special-order unit and
        /// drawing image in that order, inside the caller's transaction. Each wrapper either saves
        /// or deletes, so every one of these tables matches the line item after the call.
        /// </summary>
        private void SaveLineItemSchemaVersionTwoTables(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, System.DateTime quoteLastModified, SqlTransaction trans)
        {
            SaveLineItemsColor(oLI, pplusConn, trans);
            SaveLineItemsIntegrationData(oLI, pplusConn, trans);
            SaveLineItemsLimitations(oLI, pplusConn, quoteLastModified, trans);
            SaveLineItemsSpecialOrderUnit(oLI, pplusConn, trans);
            SaveLineItemsUnitDrawingImage(oLI, pplusConn, quoteLastModified, trans);
        }

        /// <summary>
        /// Saves the remaining per-line-item tables in a fixed order inside one transaction.
        /// Installation charges are passed as a whole collection, and each charge is marked clean
        /// afterwards.
        /// </summary>
        private void SaveLineItemSchemaIndependentFunctions(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            SaveLineItemProductGroupDates(oLI, pplusConn, trans);
            SaveLineItemSpecialOrderAttachment(oLI, pplusConn, trans);
            SaveLineItemsTaxes(oLI, pplusConn, trans);
            SaveLineItemsNotes(oLI, pplusConn, trans);
            SaveLineItemAdditionalDrawings(oLI, pplusConn, trans);
            SaveLineItemTouchTimes(oLI, pplusConn, trans);
            SaveLineItemWarranties(oLI, pplusConn, trans);
            SaveLineLevelInstallationCharges(oLI.LineItemID, oLI.InstallationCharges, false, Guid.Empty, "", Guid.Empty, pplusConn, trans);
            // The line item save clears its charges here, as the inner save did before it left that to its public entry point.
            foreach (TormeVex.Quotation.Charge oChg in oLI.InstallationCharges)
            {
                // This runs only after SaveLineLevelInstallationCharges returns, so if that save
                // throws, the charges stay dirty and can be written again on a retry.
                oChg.Dirty = false;
            }
            SaveLineItemRetentions(oLI, pplusConn, trans);
            SaveLineItemHeldItems(oLI, pplusConn, trans);
            SaveLineItemTwoStepCompanyDiscounts(oLI, pplusConn, trans);
        }

        private void SaveLineItemProductGroupDates(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            SqlCommand command = null;

            // Deleting before saving means that clearing every date on the line item also clears
            // its stored dates, because the early return below leaves nothing behind.
            command = new SqlCommand("dbo.DeleteLineItemDates", pplusConn, trans);
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            command.ExecuteNonQuery();

            if (oLI.StartQuoteDate == DateTime.MinValue
                && oLI.StartOrderDate == DateTime.MinValue
                && oLI.StartShipDate == DateTime.MinValue
                && oLI.StopQuoteDate == DateTime.MinValue
                && oLI.StopOrderDate == DateTime.MinValue
                && oLI.StopShipDate == DateTime.MinValue)
            {
                // We get here if this line item does not have any data that is filled out for dates
                return;
            }
            else
            {
                command = new SqlCommand("dbo.SaveLineItemProductGroupDates", pplusConn, trans);
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);

                // A date still at MinValue is left out of the parameter list, and what the
                // procedure does with a missing parameter is up to the procedure; each date that
                // is set is first passed through GetValidSQLDateTime.
                if (oLI.StartQuoteDate != DateTime.MinValue)
                {
                    command.Parameters.AddWithValue("@StartQuoteDate", GetValidSQLDateTime(oLI.StartQuoteDate));
                }

                if (oLI.StartOrderDate != DateTime.MinValue)
                {
                    command.Parameters.AddWithValue("@StartOrderDate", GetValidSQLDateTime(oLI.StartOrderDate));
                }

                if (oLI.StartShipDate != DateTime.MinValue)
                {
                    command.Parameters.AddWithValue("@StartShipDate", GetValidSQLDateTime(oLI.StartShipDate));
                }

                if (oLI.StopQuoteDate != DateTime.MinValue)
                {
                    command.Parameters.AddWithValue("@StopQuoteDate", GetValidSQLDateTime(oLI.StopQuoteDate));
                }

                if (oLI.StopOrderDate != DateTime.MinValue)
                {
                    command.Parameters.AddWithValue("@StopOrderDate", GetValidSQLDateTime(oLI.StopOrderDate));
                }

                if (oLI.StopShipDate != DateTime.MinValue)
                {
                    command.Parameters.AddWithValue("@StopShipDate", GetValidSQLDateTime(oLI.StopShipDate));
                }

                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// A non-empty LineColors collection is saved; a null or empty one deletes the stored
        /// colors for the line item.
        /// </summary>
        private void SaveLineItemsColor(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            if (oLI.LineColors != null && oLI.LineColors.Count > 0)
            {
                SaveLineItemsColor(oLI.LineColors, oLI.LineItemID, pplusConn, trans);
            }
            else
            {
                DeleteLineItemsColor(oLI.LineItemID, pplusConn, trans);
            }
        }

        /// <summary>
        /// Integration data is saved only when it is non-null and has a non-zero length; otherwise
        /// the stored integration data is deleted.
        /// </summary>
        private void SaveLineItemsIntegrationData(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            if(oLI.IntegrationData != null && oLI.IntegrationData.Length > 0)
            {
                SaveLineItemsIntegrationData(oLI.IntegrationData, oLI.LineItemID, pplusConn, trans);
            }
            else
            {
                DeleteLineItemsIntegrationData(oLI.LineItemID, pplusConn, trans);
            }
        }

        /// <summary>
        /// Only null is treated as having no limitations here; a non-null value, even an empty one,
        /// goes to the save overload along with the quote's last-modified time.
        /// </summary>
        private void SaveLineItemsLimitations(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, System.DateTime oQuoteLast, SqlTransaction trans)
        {
            if (oLI.LimitationsNative != null)
            {
                SaveLineItemsLimitations(oLI.LimitationsNative, oLI.LineItemID, pplusConn, oQuoteLast, trans);
            }
            else
            {
                DeleteLineItemsLimitations(oLI.LineItemID, pplusConn, trans);
            }
        }

        /// <summary>
        /// HasSpecialOrderData decides between saving and deleting, so a line item that no longer
        /// has special-order data loses its stored row.
        /// </summary>
        private void SaveLineItemsSpecialOrderUnit(clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn, SqlTransaction trans)
        {
            if (oLI.HasSpecialOrderData())
            {
                SaveLineItemsSpecialOrderUnit(oLI, pplusConn, oLI.LineItemID, trans);
            }
            else
            {
                DeleteLineItemsSpecialOrderUnit(oLI.LineItemID, pplusConn, trans);
            }
        }

        /// <summary>
        /// Attaches every LineItemMasterAdditionalDrawings row of the quote to the matching master
        /// in lineMapping, returning true when at least one drawing was attached. Rows are
        /// collected inside the retry delegate and attached only after it finishes, so a retried
        /// attempt cannot add the same drawing to a master twice.
        /// </summary>
        private bool LoadQuoteLineItemMasterAdditionalDrawings(Guid quoteId, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            var result = false;

            List<Tuple<Guid, LineItemDrawing>> limAdditionalDrawings = null;

            m_oRetry.ExecuteWithRetry(conn =>
            {
                // The list is created anew inside the delegate, so if the delegate runs again,
                // rows read by an earlier failed attempt are thrown away.
                limAdditionalDrawings = new List<Tuple<Guid, LineItemDrawing>>();

                using (SqlCommand limAdditionalDrawingCommand = conn.CreateCommand())
                {
                    // NOLOCK reads without taking shared locks and may return uncommitted rows;
                    // the join on LineItemMaster limits the rows to the masters of the given
                    // quote.
                    limAdditionalDrawingCommand.CommandText = "Select LIMAD.LineItemMasterID,LIMAD.DrawingSection,LIMAD.DisplayName,LIMAD.PrimaryDrawing,LIMAD.UnitDrawingComp,LIMAD.UnitDrawingHashCode,LIMAD.UnitDrawingHashCodeCheckDigit,LIMAD.SpecialUnitDrawingComp,LIMAD.SpecialUnitDrawingSet,LIMAD.Windows from LineItemMasterAdditionalDrawings LIMAD with (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LIMAD.LineItemMasterID where LIM.QuoteID = @QuoteID";

                    limAdditionalDrawingCommand.CommandTimeout = 90;

                    limAdditionalDrawingCommand.Parameters.AddWithValue("@QuoteID", quoteId);

                    using (SqlDataReader limAdditionalDrawingReader = limAdditionalDrawingCommand.ExecuteReader())
                    {
                        while (limAdditionalDrawingReader.Read())
                        {
                            Guid limId = (Guid)limAdditionalDrawingReader["LineItemMasterID"];
                            // The out value from ReadAdditionalDrawing is discarded; only the
                            // drawing object is kept.
                            LineItemDrawing additionalDrawing = ReadAdditionalDrawing(limAdditionalDrawingReader, out bool _);

                            limAdditionalDrawings.Add(new Tuple<Guid, LineItemDrawing>(limId, additionalDrawing));
                        }
                    }
                }

            });

            foreach (var limAdditionalDrawing in limAdditionalDrawings)
            {
                var drawing = limAdditionalDrawing.Item2;
                // Rows whose master is not in lineMapping are skipped. The cast requires
                // AdditionalDrawings to be a List<LineItemDrawing>; any other collection type
                // makes the cast throw InvalidCastException.
                if (lineMapping.TryGetValue(limAdditionalDrawing.Item1, out clsLineItemMaster lim))
                {
                    ((List<LineItemDrawing>)lim.AdditionalDrawings).Add(drawing);
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Copies the hash code, check digit and stored drawing bytes onto each line item of the
        /// quote whose hash pair matches a UnitDrawingHashes row. Because of the inner joins, line
        /// items with no matching hash row are not returned, so their properties keep their current
        /// values.
        /// </summary>
        private void LoadQuoteLineItemHashDrawings(Guid QuoteID,Dictionary<Guid, LineItemMetaData> childLineMapping)
        {
            List<Tuple<Guid, string, int, byte[]>> hashDrawingInfo = null;
            m_oRetry.ExecuteWithRetry(conn =>
            {
                hashDrawingInfo = new List<Tuple<Guid, string, int, byte[]>>();

                using (SqlCommand hashDrawingCommand = conn.CreateCommand())
                {
                    // The second join requires both HashCode and CheckSum to match; a line item
                    // matching on only one of them is not returned.
                    hashDrawingCommand.CommandText = "SELECT LI.LineItemID,LI.UnitDrawingHashCode,LI.UnitDrawingHashCodeCheckDigit,UDH.UnitDrawingComp FROM LineItems LI WITH (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID INNER JOIN UnitDrawingHashes UDH WITH (NOLOCK) ON LI.UnitDrawingHashCode = UDH.HashCode AND LI.UnitDrawingHashCodeCheckDigit = UDH.CheckSum WHERE LIM.QuoteID = @QuoteID";
                    hashDrawingCommand.CommandTimeout =CommandTimeOut;
                    hashDrawingCommand.Parameters.AddWithValue("@QuoteID",QuoteID);

                    using (SqlDataReader hashDrawingReader = hashDrawingCommand.ExecuteReader())
                    {
                        while (hashDrawingReader.Read())
                        {
                            // The direct casts require non-NULL values; a NULL in any of these
                            // columns would make the cast throw inside the retry delegate.
                            Guid lineItemId = (Guid)hashDrawingReader["LineItemID"];
                            string unitDrawingHashCode = (string)hashDrawingReader["UnitDrawingHashCode"];
                            int unitDrawingHashCodeCheckDigit = (int)hashDrawingReader["UnitDrawingHashCodeCheckDigit"];
                            byte[] drawing = (byte[])hashDrawingReader["UnitDrawingComp"];
                            hashDrawingInfo.Add(new Tuple<Guid,string,int,byte[]>(lineItemId,unitDrawingHashCode, unitDrawingHashCodeCheckDigit,drawing));
                        }
                    }
                }

            });

            foreach (var lineItemInfo in hashDrawingInfo)
            {
                // A returned line item that is missing from childLineMapping is ignored; a found
                // one has its three drawing properties replaced, not merged.
                if (childLineMapping.TryGetValue(lineItemInfo.Item1,out LineItemMetaData metaData))
                {
                    var lineItem = metaData.LineItemObject;
                    lineItem.UnitDrawingHashCode = lineItemInfo.Item2;
                    lineItem.UnitDrawingHashCheckDigit = lineItemInfo.Item3;
                    lineItem.SerializedDrawingPrimesNative = lineItemInfo.Item4;
                }
            }
        }

        /// <summary>
        /// Does the same hash lookup as the line item version but keyed on LineItemMasterID,
        /// setting the hash code, check digit and drawing bytes on each matching master in
        /// lineMapping. Masters without a matching UnitDrawingHashes row keep their current values.
        /// </summary>
        private void LoadQuoteLineItemMasterHashDrawings(Guid QuoteID, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid, string, int, byte[]>> hashDrawingInfo = null;
            m_oRetry.ExecuteWithRetry(conn =>
            {
                hashDrawingInfo = new List<Tuple<Guid, string, int, byte[]>>();

                using (SqlCommand hashDrawingCommand = conn.CreateCommand())
                {
                    hashDrawingCommand.CommandText = "SELECT LIM.LineItemMasterID,LIM.UnitDrawingHashCode,LIM.UnitDrawingHashCodeCheckDigit,UDH.UnitDrawingComp FROM LineItemMaster LIM WITH (NOLOCK) INNER JOIN UnitDrawingHashes UDH WITH (NOLOCK) ON LIM.UnitDrawingHashCode = UDH.HashCode AND LIM.UnitDrawingHashCodeCheckDigit = UDH.CheckSum WHERE LIM.QuoteID = @QuoteID";
                    hashDrawingCommand.CommandTimeout = CommandTimeOut;
                    hashDrawingCommand.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader hashDrawingReader = hashDrawingCommand.ExecuteReader())
                    {
                        while (hashDrawingReader.Read())
                        {
                            Guid lineItemMasterId = (Guid)hashDrawingReader["LineItemMasterID"];
                            string unitDrawingHashCode = (string)hashDrawingReader["UnitDrawingHashCode"];
                            int unitDrawingHashCodeCheckDigit = (int)hashDrawingReader["UnitDrawingHashCodeCheckDigit"];
                            byte[] drawing = (byte[])hashDrawingReader["UnitDrawingComp"];
                            hashDrawingInfo.Add(new Tuple<Guid, string, int, byte[]>(lineItemMasterId, unitDrawingHashCode, unitDrawingHashCodeCheckDigit, drawing));
                        }
                    }
                }

            });

            foreach (var drawingInfo in hashDrawingInfo)
            {
                if (lineMapping.TryGetValue(drawingInfo.Item1, out clsLineItemMaster lineMaster))
                {
                    lineMaster.UnitDrawingHashCode = drawingInfo.Item2;
                    lineMaster.UnitDrawingHashCheckDigit = drawingInfo.Item3;
                    lineMaster.SerializedDrawingPrimesNative = drawingInfo.Item4;
                }
            }
        }

        /// <summary>
        /// Fills in the hash code, check digit and drawing bytes of the additional drawings already
        /// attached to each master, matching the drawings by DrawingSection. It has to run after
        /// LoadQuoteLineItemMasterAdditionalDrawings: if a master's AdditionalDrawings list is
        /// still empty, FirstOrDefault finds nothing and the row is dropped.
        /// </summary>
        private void LoadQuoteLineItemMasterAdditionalDrawingHashDrawings(Guid QuoteID, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid,int, string, int, byte[]>> limHashDrawingInfo = null;

            m_oRetry.ExecuteWithRetry(conn =>
            {
                limHashDrawingInfo = new List<Tuple<Guid,int, string, int, byte[]>>();

                using (SqlCommand limHashDrawingCommand = conn.CreateCommand())
                {
                    limHashDrawingCommand.CommandText = "SELECT LIMAD.LineItemMasterID,LIMAD.DrawingSection,LIMAD.UnitDrawingHashCode,LIMAD.UnitDrawingHashCodeCheckDigit,UDH.UnitDrawingComp FROM LineItemMasterAdditionalDrawings LIMAD WITH (NOLOCK) INNER JOIN UnitDrawingHashes UDH WITH (NOLOCK) ON LIMAD.UnitDrawingHashCode = UDH.HashCode AND LIMAD.UnitDrawingHashCodeCheckDigit = UDH.CheckSum INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LIMAD.LineItemMasterID WHERE LIM.QuoteID = @QuoteID";
                    limHashDrawingCommand.CommandTimeout = CommandTimeOut;
                    limHashDrawingCommand.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader hashDrawingReader = limHashDrawingCommand.ExecuteReader())
                    {
                        while (hashDrawingReader.Read())
                        {
                            Guid lineItemMasterId = (Guid)hashDrawingReader["LineItemMasterID"];
                            int drawingSection = (int)hashDrawingReader["DrawingSection"];
                            string unitDrawingHashCode = (string)hashDrawingReader["UnitDrawingHashCode"];
                            int unitDrawingHashCodeCheckDigit = (int)hashDrawingReader["UnitDrawingHashCodeCheckDigit"];
                            byte[] drawing = (byte[])hashDrawingReader["UnitDrawingComp"];
                            limHashDrawingInfo.Add(new Tuple<Guid,int, string, int, byte[]>(lineItemMasterId,drawingSection, unitDrawingHashCode, unitDrawingHashCodeCheckDigit, drawing));
                        }
                    }
                }

            });

            foreach (var hash in limHashDrawingInfo)
            {
                if (lineMapping.TryGetValue(hash.Item1, out clsLineItemMaster lineMaster))
                {
                    // If two attached drawings share a DrawingSection, only the first one receives
                    // the values; a section with no attached drawing is skipped.
                    var limDrawing = lineMaster.AdditionalDrawings.FirstOrDefault(drawing => drawing.DrawingSection == hash.Item2);

                    if (limDrawing != null)
                    {
                        limDrawing.UnitDrawingHashCode = hash.Item3;
                        limDrawing.UnitDrawingHashCheckDigit = hash.Item4;
                        limDrawing.SerializedDrawingPrimesNative = hash.Item5;
                    }
                }
            }
        }
    }
}
