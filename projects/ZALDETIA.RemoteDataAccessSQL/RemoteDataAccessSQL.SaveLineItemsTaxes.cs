/*
 * Reads and writes a line item's side records in SQL Server: taxes, notes, colors, limitations,
 * integration data, special-order unit data and the unit drawing image, along with
 * attribute-history XML tied to unit-configuration hashes and PO line item state. Some methods
 * call a stored procedure directly. The others select the line item's row through a
 * SqlDataAdapter, change the first row found or add a new one, and then let a SqlCommandBuilder
 * generate the INSERT or UPDATE when the adapter's Update runs. Methods that take a SqlConnection
 * use it as given and never open or close it, so the caller decides when it is opened and what it
 * is enlisted in. Text and byte payloads go through Zip.ZipData before they are stored and through
 * Zip.UnZipData when they are read back.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Data.SqlClient;
using System.Transactions;
using System.Runtime.Caching;

using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.RemoteDataAccessSQL;
using ZALDETIA.StockUnitDataAccess;
using FENMERO.UnitConfigurationDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
    #region Private Methods

        /// <summary>
        /// Keeps the line item's tax row in step with the object. When HasLineItemsTaxesData
        /// reports data, the row is saved; otherwise it is deleted. A line item that loses its tax
        /// data therefore has any earlier row removed rather than left stale.
        /// </summary>
        private void SaveLineItemsTaxes(clsLineItem oLI, SqlConnection pplusConn)
        {
            // The save procedure gets the three dealer taxable flags and the total surtax amount,
            // keyed by the line item's ID.
            if (oLI.HasLineItemsTaxesData())
            {
                SqlCommand oCommand = new SqlCommand("SaveLineItemsTaxes", pplusConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                oCommand.Parameters.AddWithValue("@DealerFreightTaxable", oLI.DealerFreightTaxable);
                oCommand.Parameters.AddWithValue("@DealerHandlingTaxable", oLI.DealerHandlingTaxable);
                oCommand.Parameters.AddWithValue("@DealerMiscTaxable", oLI.DealerMiscTaxable);
                oCommand.Parameters.AddWithValue("@SurtaxAmount", oLI.TotalSurtaxAmt);
                oCommand.ExecuteNonQuery();
            }
            else
            {
                // Only the line item ID is needed to delete; calling this when no row exists is
                // left to the procedure to handle.
                SqlCommand oCommand = new SqlCommand("DeleteFromLineItemsTaxes", pplusConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                oCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Runs the named stored procedure with the line item ID alone. The four delete methods
        /// that follow have exactly the same shape and differ only in the procedure they call.
        /// </summary>
        private void DeleteLineItemsColor(Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oDelete = new SqlCommand("dbo.DeleteLineItemsColor", pplusConn);
            l_oDelete.CommandType = CommandType.StoredProcedure;
            l_oDelete.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oDelete.ExecuteNonQuery();
        }

        private void DeleteLineItemsIntegrationData(Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oDelete = new SqlCommand("dbo.DeleteLineItemsIntegrationData", pplusConn);
            l_oDelete.CommandType = CommandType.StoredProcedure;
            l_oDelete.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oDelete.ExecuteNonQuery();
        }

        private void DeleteLineItemsLimitations(Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oDelete = new SqlCommand("dbo.DeleteLineItemsLimitations", pplusConn);
            l_oDelete.CommandType = CommandType.StoredProcedure;
            l_oDelete.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oDelete.ExecuteNonQuery();
        }

        private void DeleteLineItemsSpecialOrderUnit(Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oDelete = new SqlCommand("dbo.DeleteLineItemsSpecialOrderUnit", pplusConn);
            l_oDelete.CommandType = CommandType.StoredProcedure;
            l_oDelete.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oDelete.ExecuteNonQuery();
        }

        private void DeleteLineItemsUnitDrawingImage(Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oDelete = new SqlCommand("dbo.DeleteLineItemsUnitDrawingImage", pplusConn);
            l_oDelete.CommandType = CommandType.StoredProcedure;
            l_oDelete.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oDelete.ExecuteNonQuery();
        }

        private void DeleteLineItemsNotes(Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oDelete = new SqlCommand("dbo.DeleteLineItemsNotes", pplusConn);
            l_oDelete.CommandType = CommandType.StoredProcedure;
            l_oDelete.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oDelete.ExecuteNonQuery();
        }

        /// <summary>
        /// Upserts the limitations row for one line item. It fills a DataSet from a keyed select,
        /// changes the first row or creates one, and calls the adapter's Update, which issues an
        /// UPDATE for a changed row or an INSERT for an added one. The limitations bytes are stored
        /// exactly as passed, with no Zip call, unlike the other save methods here.
        /// QuoteLastModified is written on both paths.
        /// </summary>
        private void SaveLineItemsLimitations(byte[] limitations, Guid lineItemID, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            // The select must include the ID column so the table gets a primary key.
            // SqlCommandBuilder needs that key to build UPDATE and DELETE commands.
            string l_sSQL = "Select ID, LineItemID, LimitationsXMLComp, QuoteLastModified from LineItemsLimitations where LineItemID = @LineItemID";
            using (SqlCommand l_oCommand = CreateCommand(pplusConn, l_sSQL, CommandType.Text))
            {
                using (SqlDataAdapter l_oAdapter = new SqlDataAdapter(l_oCommand))
                {
                    // The builder attaches itself to the adapter and supplies the INSERT and
                    // UPDATE commands when Update runs. It must exist before that call and remain
                    // undisposed until it returns.
                    using (SqlCommandBuilder oBuilder = new SqlCommandBuilder(l_oAdapter))
                    {
                        using (DataSet l_oDataSet = new DataSet())
                        {
                            // The parameter can be added after the adapter is built because the
                            // select only runs at Fill.
                            l_oCommand.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier).Value = lineItemID;
                            // AddWithKey loads key and column schema into the new table. This lets
                            // NewRow produce a row with every column and lets the builder match
                            // rows by key.
                            l_oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                            l_oAdapter.Fill(l_oDataSet, "LineItemsLimitations");
                            DataRow l_oRow;
                            bool l_bExisting = false;

                            // If several rows share the LineItemID, only the first is changed and
                            // the rest are left as they are.
                            if (l_oDataSet.Tables[0].Rows.Count > 0)
                            {
                                l_bExisting = true;
                                l_oRow = l_oDataSet.Tables[0].Rows[0];
                            }
                            else
                            {
                                // NewRow only creates a detached row with the table's schema. It
                                // is not part of the table until Rows.Add runs, so the LineItemID
                                // must be set here for the INSERT.
                                l_oRow = l_oDataSet.Tables[0].NewRow();
                                l_oRow["LineItemID"] = lineItemID;
                                l_bExisting = false;
                            }
                            l_oRow["LimitationsXMLComp"] = limitations;
                            l_oRow["QuoteLastModified"] = quoteLastModified;

                            // Only a new row is added. An existing row is already in the table and
                            // is marked Modified by the assignments above.
                            if (!l_bExisting)
                            {
                                l_oDataSet.Tables[0].Rows.Add(l_oRow);
                            }
                            l_oAdapter.Update(l_oDataSet, "LineItemsLimitations");
                        }
                    }
                }
            }
        }
        /// <param name="integrationData">a serialization of an object</param>
        private void SaveLineItemsIntegrationData(string integrationData, Guid lineItemID, SqlConnection pplusConn)
        {
            // Uses the same select, change-or-add and Update sequence as the limitations save, for
            // the integration data row. The integration string is passed through Zip.ZipData and
            // stored in IntegrationDataComp.
            DataSet l_oDataSet;
            DataRow l_oRow;
            bool l_bExisting = false;
            SqlCommand l_oCommand = new SqlCommand("Select ID, LineItemID, IntegrationDataComp from LineItemsIntegrationData where LineItemID = @LineItemID", pplusConn);
            SqlParameter l_oParm = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
            l_oParm.Value = lineItemID;
            l_oCommand.Parameters.Add(l_oParm);
            l_oCommand.CommandTimeout = CommandTimeOut;
            l_oCommand.CommandType = CommandType.Text;
            SqlDataAdapter l_oAdapter = new SqlDataAdapter(l_oCommand);
            l_oDataSet = new DataSet();
            SqlCommandBuilder l_oBuilder = new SqlCommandBuilder(l_oAdapter);
            l_oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            l_oAdapter.Fill(l_oDataSet, "LineItemsIntegrationData");

            if (l_oDataSet.Tables[0].Rows.Count > 0)
            {
                l_bExisting = true;
                l_oRow = l_oDataSet.Tables[0].Rows[0];
            }
            else
            {
                l_oRow = l_oDataSet.Tables[0].NewRow();
                l_oRow["LineItemID"] = lineItemID;
                l_bExisting = false;
            }
            // Zip.ZipData is applied to whatever string is passed; nothing here checks for null or
            // empty first.
            l_oRow["IntegrationDataComp"] = Zip.ZipData(integrationData);

            if (!l_bExisting)
            {
                l_oDataSet.Tables[0].Rows.Add(l_oRow);
            }
            l_oAdapter.Update(l_oDataSet, "LineItemsIntegrationData");
        }

        /// <summary>
        /// Joins the color list into one comma-separated string, passes it through Zip.ZipData and
        /// upserts it into the line item's LineItemsColor row. The select, change-or-add and Update
        /// sequence matches the other save methods. The list must not be null, because its Count is
        /// read.
        /// </summary>
        private void SaveLineItemsColor(List<string> colors, Guid lineItemID, SqlConnection pplusConn)
        {

            DataSet l_oDataSet;
            DataRow l_oRow;
            bool l_bExisting = false;
            SqlCommand l_oCommand = new SqlCommand("Select ID, LineItemID, LineColorComp from LineItemsColor where LineItemID = @LineItemID", pplusConn);
            SqlParameter l_oParm = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
            l_oParm.Value = lineItemID;
            l_oCommand.Parameters.Add(l_oParm);
            l_oCommand.CommandTimeout = CommandTimeOut;
            l_oCommand.CommandType = CommandType.Text;
            SqlDataAdapter l_oAdapter = new SqlDataAdapter(l_oCommand);
            l_oDataSet = new DataSet();
            SqlCommandBuilder l_oBuilder = new SqlCommandBuilder(l_oAdapter);
            l_oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            l_oAdapter.Fill(l_oDataSet, "LineItemsColor");

            if (l_oDataSet.Tables[0].Rows.Count > 0)
            {
                l_bExisting = true;
                l_oRow = l_oDataSet.Tables[0].Rows[0];
            }
            else
            {
                l_oRow = l_oDataSet.Tables[0].NewRow();
                l_oRow["LineItemID"] = lineItemID;
                l_bExisting = false;
            }
            // Builds the joined string: for example ["Red", "Blue", "Oak"] becomes "Red,Blue,Oak",
            // one entry gives that entry alone, and an empty list leaves "", which is still zipped
            // and saved.
            string allColors = "";
            for (int i = 0; i < colors.Count; i++)
            {
                if (i == 0)
                {
                    allColors = colors[i];
                }
                else
                {
                    allColors += "," + colors[i];
                }
            }
            l_oRow["LineColorComp"] = Zip.ZipData(allColors);
            if (!l_bExisting)
            {
                l_oDataSet.Tables[0].Rows.Add(l_oRow);
            }
            l_oAdapter.Update(l_oDataSet, "LineItemsColor");

        }

        /// <summary>
        /// Upserts the special-order unit row from the line item's special-order properties, using
        /// the same change-or-add and Update sequence. Each property is mapped to one column. Empty
        /// strings and arrays, DateTime.MinValue dates and a missing lead time become DBNull. Flags
        /// and enums are stored as integers, and large text fields are passed through Zip.ZipData.
        /// </summary>
        private void SaveLineItemsSpecialOrderUnit(clsLineItem oLI, SqlConnection pplusConn, Guid lineItemID)
        {
            DataSet l_oDataSet;
            DataRow l_oRow;
            bool l_bExisting = false;
            // Select * brings back every column, so the generated UPDATE and INSERT cover all of
            // them. Every column assigned below must exist in this table, or the DataRow indexer
            // throws.
            SqlCommand l_oCommand = new SqlCommand("Select * from LineItemsSpecialOrderUnit where LineItemID = @LineItemID", pplusConn);
            SqlParameter l_oParm = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
            l_oParm.Value = lineItemID;
            l_oCommand.Parameters.Add(l_oParm);
            l_oCommand.CommandTimeout = CommandTimeOut;
            l_oCommand.CommandType = CommandType.Text;
            SqlDataAdapter l_oAdapter = new SqlDataAdapter(l_oCommand);
            l_oDataSet = new DataSet();
            SqlCommandBuilder l_oBuilder = new SqlCommandBuilder(l_oAdapter);
            l_oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            l_oAdapter.Fill(l_oDataSet, "LineItemsSpecialOrderUnit");

            if (l_oDataSet.Tables[0].Rows.Count > 0)
            {
                l_bExisting = true;
                l_oRow = l_oDataSet.Tables[0].Rows[0];
            }
            else
            {
                l_oRow = l_oDataSet.Tables[0].NewRow();
                l_oRow["LineItemID"] = lineItemID;
                l_bExisting = false;
            }
            // This field is tested after trimming, so a whitespace-only document is saved as
            // DBNull. The internal notes check that follows uses IsNullOrEmpty, so whitespace-only
            // notes are zipped and kept.
            if (oLI.SpecialOrderChangesDocument != null && oLI.SpecialOrderChangesDocument.Trim().Length > 0)
            {
                l_oRow["SpecialOrderChangesDocumentComp"] = Zip.ZipData(oLI.SpecialOrderChangesDocument);
            }
            else
            {
                l_oRow["SpecialOrderChangesDocumentComp"] = System.DBNull.Value;
            }
            if (!String.IsNullOrEmpty(oLI.SpecialOrderChangesInternalNotes))
            {
                l_oRow["SpecialOrderChangesInternalNotesComp"] = Zip.ZipData(oLI.SpecialOrderChangesInternalNotes);
            }
            else
            {
                l_oRow["SpecialOrderChangesInternalNotesComp"] = System.DBNull.Value;
            }
            // Convert.ToInt32 turns the value into the integer the column holds; for a bool, true
            // becomes 1 and false becomes 0.
            l_oRow["SpecialOrderApproval"] = Convert.ToInt32(oLI.SpecialOrderApproval);
            // DateTime.MinValue stands for no date and is written as DBNull. The same test is used
            // for the approval date, the email-sent date and the special order date.
            if (oLI.SpecialOrderExpireDate != System.DateTime.MinValue)
            {
                l_oRow["SpecialOrderExpireDate"] = oLI.SpecialOrderExpireDate;
            }
            else
            {
                l_oRow["SpecialOrderExpireDate"] = System.DBNull.Value;
            }
            l_oRow["SpecialOrderCanCopy"] = Convert.ToInt32(oLI.SpecialOrderCanCopy);
            if (oLI.SpecialOrderIntegrationData != null && oLI.SpecialOrderIntegrationData.Length > 0)
            {
                l_oRow["SpecialOrderIntegrationDataComp"] = Zip.ZipData(oLI.SpecialOrderIntegrationData);
            }
            else
            {
                l_oRow["SpecialOrderIntegrationDataComp"] = System.DBNull.Value;
            }
            // The native drawing bytes are stored as given, with no Zip call, even though the
            // column name ends in Comp.
            if (oLI.SpecialUnitDrawingNative != null && oLI.SpecialUnitDrawingNative.Length > 0)
            {
                l_oRow["SpecialUnitDrawingComp"] = oLI.SpecialUnitDrawingNative;
            }
            else
            {
                l_oRow["SpecialUnitDrawingComp"] = System.DBNull.Value;
            }
            if (oLI.SpecialOrderBOM != null && oLI.SpecialOrderBOM.Length > 0)
            {
                l_oRow["SpecialOrderBOMComp"] = Zip.ZipData(oLI.SpecialOrderBOM);
            }
            else
            {
                l_oRow["SpecialOrderBOMComp"] = System.DBNull.Value;
            }
            if (oLI.SpecialOrderRouting != null && oLI.SpecialOrderRouting.Length > 0)
            {
                l_oRow["SpecialOrderRoutingComp"] = Zip.ZipData(oLI.SpecialOrderRouting);
            }
            else
            {
                l_oRow["SpecialOrderRoutingComp"] = System.DBNull.Value;
            }
            if (oLI.SpecialOrderApprovalDate != System.DateTime.MinValue)
            {
                l_oRow["SpecialOrderApprovalDate"] = oLI.SpecialOrderApprovalDate;
            }
            else
            {
                l_oRow["SpecialOrderApprovalDate"] = System.DBNull.Value;
            }
            l_oRow["SpecialUnitPricingSet"] = Convert.ToInt32(oLI.SpecialUnitPricingSet);
            if (oLI.SpecialOrderEmailSent != System.DateTime.MinValue)
            {
                l_oRow["SpecialOrderEmailSent"] = oLI.SpecialOrderEmailSent;
            }
            else
            {
                l_oRow["SpecialOrderEmailSent"] = System.DBNull.Value;
            }
            l_oRow["SpecialOrderOpened"] = Convert.ToInt32(oLI.SpecialOrderOpened);
            // The column name has no Comp suffix, but the value is still passed through
            // Zip.ZipData.
            if (oLI.SpecialOrderChangesNotApproved != null && oLI.SpecialOrderChangesNotApproved.Length > 0)
            {
                l_oRow["SpecialOrderChangesNotApproved"] = Zip.ZipData(oLI.SpecialOrderChangesNotApproved); 
            }
            else
            {
                l_oRow["SpecialOrderChangesNotApproved"] = System.DBNull.Value;
            }
            l_oRow["SpecialUnitDrawingSet"] = Convert.ToInt32(oLI.SpecialUnitDrawingSet);
            if (oLI.SpecialOrderAttachementFileName != null && oLI.SpecialOrderAttachementFileName.Length > 0)
            {
                l_oRow["SpecialOrderAttachmentFileName"] = oLI.SpecialOrderAttachementFileName;
            }
            else
            {
                l_oRow["SpecialOrderAttachmentFileName"] = System.DBNull.Value;
            }
            // The attachment bytes are stored unzipped, and the file name above is stored as plain
            // text.
            if (oLI.SpecialOrderAttachmentData != null && oLI.SpecialOrderAttachmentData.Length > 0)
            {
                l_oRow["SpecialOrderAttachmentData"] = oLI.SpecialOrderAttachmentData;
            }
            else
            {
                l_oRow["SpecialOrderAttachmentData"] = System.DBNull.Value;
            }
            if (oLI.SpecialOrderDate != System.DateTime.MinValue)
            {
                l_oRow["SpecialOrderDate"] = oLI.SpecialOrderDate;
            }
            else
            {
                l_oRow["SpecialOrderDate"] = System.DBNull.Value;
            }
            l_oRow["SpecialOrderWorkStatus"] = Convert.ToInt32(oLI.SpecialOrderWorkStatus);
            l_oRow["SpecialOrderSchedulingType"] = Convert.ToInt32(oLI.SpecialOrderSchedulingType);
            l_oRow["SpecialOrderQuantityReapproval"] = Convert.ToInt32(oLI.SpecialOrderQuantityReapproval);
            if (oLI.SpecialOrderExtraFieldsXml != null && oLI.SpecialOrderExtraFieldsXml.Length > 0)
            {
                l_oRow["SpecialOrderExtraFieldsXmlComp"] = Zip.ZipData(oLI.SpecialOrderExtraFieldsXml);
            }
            else
            {
                l_oRow["SpecialOrderExtraFieldsXmlComp"] = System.DBNull.Value;
            }
            l_oRow["SpecialOrderProcessComplete"] = Convert.ToInt32(oLI.SpecialOrderProcessComplete);
            l_oRow["SpecialOrderStatusIDOriginal"] = Convert.ToInt32(oLI.SpecialOrderStatusIDOriginal);
            if (oLI.SpecialOrderCustomField1 != null && oLI.SpecialOrderCustomField1.Length > 0)
            {
                l_oRow["SpecialOrderCustomField1"] = oLI.SpecialOrderCustomField1;
            }
            else
            {
                l_oRow["SpecialOrderCustomField1"] = System.DBNull.Value;
            }
            if (oLI.SpecialOrderCustomField2 != null && oLI.SpecialOrderCustomField2.Length > 0)
            {
                // Values longer than 50 characters are cut to the first 50. For example, a
                // 63-character value keeps characters 0 to 49. CustomField1 gets no such limit.
                if (oLI.SpecialOrderCustomField2.Length <= 50)
                {
                    l_oRow["SpecialOrderCustomField2"] = oLI.SpecialOrderCustomField2;
                }
                else
                {
                    l_oRow["SpecialOrderCustomField2"] = oLI.SpecialOrderCustomField2.Substring(0, 50);
                }
            }
            else
            {
                l_oRow["SpecialOrderCustomField2"] = System.DBNull.Value;
            }
            // These values are assigned directly, with no empty-to-DBNull mapping, so whatever the
            // properties hold goes into the row as is.
            l_oRow["SpecialOrderStatusID"] = oLI.SpecialOrderStatusID;
            l_oRow["OnceSpecialOrderApproved"] = Convert.ToBoolean(oLI.OnceSpecialOrderApproved);

            l_oRow["SpecialOrderGlass"] = oLI.SpecialOrderGlass;
            l_oRow["SpecialOrderGrilles"] = oLI.SpecialOrderGrilles;
            l_oRow["SpecialOrderAccessory"] = oLI.SpecialOrderAccessory;
            l_oRow["SpecialOrderOther"] = oLI.SpecialOrderOther;
            l_oRow["SpecialOrderSize"] = oLI.SpecialOrderSize;
            l_oRow["SpecialOrderWoodType"] = oLI.SpecialOrderWoodType;
            // The lead time is nullable; when it has no value, DBNull is written instead.
            if (oLI.SpecialOrderLeadTime.HasValue)
            {
                l_oRow["SpecialOrderLeadTime"] = oLI.SpecialOrderLeadTime;
            }
            else
            {
                l_oRow["SpecialOrderLeadTime"] = System.DBNull.Value;                
            }

            if (!l_bExisting)
            {
                l_oDataSet.Tables[0].Rows.Add(l_oRow);
            }
            l_oAdapter.Update(l_oDataSet, "LineItemsSpecialOrderUnit");
        }

        /// <summary>
        /// Upserts the line item's drawing image row. When the line item has an image, it is
        /// encoded as PNG, passed through Zip.ZipData and stored. QuoteLastModified is written
        /// every time.
        /// </summary>
        private void SaveLineItemsUnitDrawingImage(clsLineItem oLI, SqlConnection pplusConn, Guid lineItemID, DateTime quoteLastModified)
        {
            DataSet l_oDataSet;
            DataRow l_oRow;
            bool l_bExisting = false;
            SqlCommand l_oCommand = new SqlCommand("Select ID, LineItemID, UnitDrawingImage, QuoteLastModified from LineItemsUnitDrawingImage where LineItemID = @LineItemID", pplusConn);
            SqlParameter l_oParm = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
            l_oParm.Value = lineItemID;
            l_oCommand.Parameters.Add(l_oParm);
            l_oCommand.CommandTimeout = CommandTimeOut;
            l_oCommand.CommandType = CommandType.Text;
            SqlDataAdapter l_oAdapter = new SqlDataAdapter(l_oCommand);
            l_oDataSet = new DataSet();
            SqlCommandBuilder l_oBuilder = new SqlCommandBuilder(l_oAdapter);
            l_oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            l_oAdapter.Fill(l_oDataSet, "LineItemsUnitDrawingImage");

            if (l_oDataSet.Tables[0].Rows.Count > 0)
            {
                l_bExisting = true;
                l_oRow = l_oDataSet.Tables[0].Rows[0];
            }
            else
            {
                l_oRow = l_oDataSet.Tables[0].NewRow();
                l_oRow["LineItemID"] = lineItemID;
                l_bExisting = false;
            }
            // With no image, UnitDrawingImage is not touched. An existing row keeps its previous
            // image, and a new row gets whatever the column's default is, while QuoteLastModified
            // is still updated.
            if (oLI.GetImage() != null)
            {
                // The image is saved into a memory stream as PNG. The stream is then rewound to
                // position 0 so its whole length can be copied into a byte array of the same size.
                System.IO.MemoryStream MS = new System.IO.MemoryStream();
                oLI.GetImage().Save(MS, System.Drawing.Imaging.ImageFormat.Png);
                byte[] ImageBytes = new byte[MS.Length];
                MS.Position = 0;
                MS.Read(ImageBytes, 0, Convert.ToInt32(MS.Length));

                l_oRow["UnitDrawingImage"] = Zip.ZipData(ImageBytes);
            }
            l_oRow["QuoteLastModified"] = quoteLastModified;
            if (!l_bExisting)
            {
                l_oDataSet.Tables[0].Rows.Add(l_oRow);
            }
            l_oAdapter.Update(l_oDataSet, "LineItemsUnitDrawingImage");
        }

        /// <summary>
        /// Saves the notes through a stored procedure, passing the line item ID and the output of
        /// Zip.ZipData on the notes string.
        /// </summary>
        private void SaveLineItemsNotes(String Notes, Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand l_oCommand = new SqlCommand("dbo.SaveLineItemsNotes", pplusConn);
            l_oCommand.CommandType = CommandType.StoredProcedure;
            l_oCommand.Parameters.AddWithValue("@LineItemID", lineItemID);
            l_oCommand.Parameters.AddWithValue("@Notes", Zip.ZipData(Notes));
            l_oCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Stores the attribute-history XML for the master's current unit-configuration hash.
        /// Nothing is sent when the master has no Unit configurator. Otherwise the serialization
        /// from AttributeDisplayData is zipped and passed with the hash code and check digit, which
        /// together identify the hash row to update.
        /// </summary>
        private void AddAttributeHistoryXMLToUnitConfigHash(clsLineItemMaster oIM, SqlConnection pplusConn)
        {
            AttributeDisplayData xfg = null;
            // The Unit configurator's ID selects which configuration AttributeDisplayData
            // describes. The two false arguments are passed as is.
            if (oIM.ConfiguratorTypeCount(ConfiguratorTypes.Unit) > 0)
                xfg = new AttributeDisplayData(oIM, oIM.GetConfiguratorID(ConfiguratorTypes.Unit), false, false);

            if (xfg != null)
            {
                SqlCommand oCommand = new SqlCommand("UpdateAttributeHistoryXMLHash", pplusConn);
                oCommand.CommandTimeout = CommandTimeOut;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@HashCode", oIM.UnitConfigurationHashCode);
                oCommand.Parameters.AddWithValue("@checksum", oIM.UnitConfigurationHashCheckDigit);
                oCommand.Parameters.AddWithValue("@UnitConfigurationHistory", Zip.ZipData(xfg.GetSerialization(true)));
                oCommand.ExecuteNonQuery();
            }
        }

        /// <summary>A parameter lineitemMasterID is optional</summary>
        /// <returns>This corresponds to AttributeDisplayData type upon deserialization</returns>
        private string LoadAttributeHistoryXML(Guid lineitemMasterID, string hashCode, int checkDigit, SqlConnection pplusConn)
        {
            // With neither a hash code nor a master ID, nothing can be looked up, so an empty
            // string is returned without touching the database.
            if (string.IsNullOrEmpty(hashCode) && (lineitemMasterID == Guid.Empty))
                return string.Empty;
            
            string resStr = string.Empty;
            using (SqlCommand oCommand = new SqlCommand("GetAttributeHistoryXML", pplusConn))
            {
                oCommand.CommandTimeout = CommandTimeOut;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@LineitemMasterID", lineitemMasterID);
                oCommand.Parameters.AddWithValue("@CheckDigit", checkDigit);
                // A null hash code is sent as an empty string, so the procedure always receives a
                // non-null value. The master ID may be Guid.Empty when only the hash is known.
                oCommand.Parameters.AddWithValue("@HashCode", hashCode ?? string.Empty);

                using (SqlDataReader dr = oCommand.ExecuteReader())
                {
                    // Only the first column of the first row is read. No row, a DBNull value or a
                    // zero-length byte array all leave the result as the empty string.
                    if (dr.Read() && !dr.IsDBNull(0))
                    {
                        byte[] data = (byte[])dr[0];
                        if ((data != null) && (data.Length != 0))
                            resStr = Zip.UnZipData(data);
                    }
                }
            }
            return resStr;
        }   // LoadAttributeHistoryXML

        /// <summary>
        /// if <param name="oldUnitConfigHashCode"/> is null then the result xml strings is set to null,
        /// so calling function can decide how to treat this situation
        /// </summary>
        private void LoadOldAndNewAttributeHistoryXML(clsLineItemMaster lim, string oldUnitConfigHashCode, int oldUnitConfigChecksum, out string oldAttributeXML, out string newAttributeXML, SqlConnection conn)
        {
            // Both outputs start as null and stay null unless the old hash is given and differs
            // from the master's current hash. The caller therefore gets null, not an empty string,
            // when there is nothing to compare.
            newAttributeXML = null;
            oldAttributeXML = null;

            // Either part differing is enough. For example, an old hash "A1" with checksum 3
            // against a current hash "A1" with checksum 4 still loads both XML strings, while
            // "A1"/3 against "A1"/3 loads neither.
            if ((oldUnitConfigHashCode != null)
                && ((lim.UnitConfigurationHashCode != oldUnitConfigHashCode)
                || (lim.UnitConfigurationHashCheckDigit != oldUnitConfigChecksum)))
            {
                // The new XML is taken from the configuration in memory when it is loaded, which
                // needs a Unit configurator. If it is not loaded, the XML is read back from the
                // stored hash when hashing is in use; otherwise an exception is thrown. A loaded
                // configuration with no Unit configurator leaves the new XML null, but the old XML
                // is still loaded.
                if (lim.IsUnitConfigurationLoaded)
                {
                    if (lim.ConfiguratorTypeCount(ConfiguratorTypes.Unit) > 0)
                    {
                        AttributeDisplayData xfg = new AttributeDisplayData(lim, lim.GetConfiguratorID(ConfiguratorTypes.Unit), false, false);
                        newAttributeXML = xfg.GetSerialization(true);
                    }
                }
                else if (UseUnitConfigHashing)
                {
                    // Guid.Empty is passed so the lookup goes by the current hash code and check
                    // digit alone.
                    byte[] newHash = m_oUnitConfigurationDataAccess.LoadAttributeHistoryXml(Guid.Empty, lim.UnitConfigurationHashCode, lim.UnitConfigurationHashCheckDigit, conn);
                    if ((newHash != null) && (newHash.Length > 0))
                        newAttributeXML = Zip.UnZipData(newHash);
                }
                else
                {
                    throw new Exception("LOGIC ERROR - the configuration is not loaded, and it cannot be loaded from the DB. This might mean that the HASH has been manually deleted from the database!");
                }

                // The old XML is looked up with the master's ID together with the old hash and
                // checksum. A missing or empty result leaves it null.
                byte[] oldHash = this.m_oUnitConfigurationDataAccess.LoadAttributeHistoryXml(lim.LineItemMasterID, oldUnitConfigHashCode, oldUnitConfigChecksum, conn);
                if ((oldHash != null) && (oldHash.Length > 0))
                    oldAttributeXML = Zip.UnZipData(oldHash);
            }
        }   // LoadOldAndNewAttributeHistoryXML

    #endregion

            #region Overrides of ARemoteDataAccessSQL

        /// <summary>
        /// Passes straight to the unit-configuration data access object; no connection is opened
        /// here.
        /// </summary>
        public override byte[] LoadUnitConfigHash(string hashCode, int checkDigit)
        {
            return m_oUnitConfigurationDataAccess.LoadUnitConfigHash(hashCode, checkDigit);
        }

        /// <summary>
        /// Opens a connection just for this call and disposes it once the static helper returns.
        /// </summary>
        private byte[] LoadUnitDrawingHash(string hashCode, int checkDigit)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                return RemoteDataAccessSQLStatic.LoadUnitDrawingHash(hashCode, checkDigit, conn, CommandTimeOut);
            }
        }

        private ClientNoteType GetClientNoteType(int ID)
        {
            // IDs 0 and 1 are built from the ClientNoteTypes enum, using the enum member's name as
            // the note type name, without a database call. Every other ID is read from the
            // ClientNoteTypes table.
            if (ID == 0 || ID == 1)
                return new ClientNoteType(ID, ((ClientNoteTypes)ID).ToString(), (ClientNoteTypes)ID);
            else
                return LoadClientNoteType(ID);
        }

        private ClientNoteType LoadClientNoteType(int ID)
        {
            // Uses its own connection rather than a caller's. If no row matches the ID, the
            // default-constructed ClientNoteType is returned, not null.
            ClientNoteType l_oTemp = new ClientNoteType();
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand l_oCommand = new SqlCommand("Select ID, Name, NoteType from ClientNoteTypes where ID = @ID", pplusConn))
                {
                    l_oCommand.CommandTimeout = CommandTimeOut;
                    l_oCommand.CommandType = System.Data.CommandType.Text;
                    l_oCommand.Parameters.AddWithValue("@ID", ID);
                    using (SqlDataReader dr = l_oCommand.ExecuteReader())
                    {
                        // Columns are read by position, so the order in the select (ID, Name,
                        // NoteType) must match these reads. A NULL Name would make GetString
                        // throw.
                        if (dr.Read())
                        {
                            l_oTemp.ID = dr.GetInt32(0);
                            l_oTemp.Name = dr.GetString(1);
                            l_oTemp.NoteType = (ClientNoteTypes)dr.GetInt32(2);
                        }
                    }
                }
            }
            return l_oTemp;
        }

        /// <summary>
        /// Passes straight to the unit-configuration data access object along with the flag for
        /// also checking attribute XML.
        /// </summary>
        public override bool UnitHashExists( string hashCode, int checkDigit, bool checkAttributeXML)
        {
            return m_oUnitConfigurationDataAccess.UnitHashExists(hashCode, checkDigit, checkAttributeXML);
        }

        /// <summary>
        /// Opens a connection just for this call and disposes it once the static helper returns.
        /// </summary>
        public override bool UnitDrawingHashExists(string hashCode, int checkDigit)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                return RemoteDataAccessSQLStatic.UnitDrawingHashExists(hashCode, checkDigit, conn, CommandTimeOut);                
            }
        }

        /// <summary>WARNING: returned POLineItem has not all properties filled in!</summary>
        private clsPOLineItem LoadPOLineItem(Guid lineItemID, SqlConnection pplusConn)
        {
            // The object is created before the query runs, so a line item with no PO row comes
            // back as a default clsPOLineItem, not null.
            clsPOLineItem poLineItem = new clsPOLineItem();
            SqlCommand loadPoLineItemCmd = new SqlCommand("LoadPOLineItem", pplusConn);
            loadPoLineItemCmd.CommandTimeout = CommandTimeOut;
            loadPoLineItemCmd.CommandType = System.Data.CommandType.StoredProcedure;
            
            SqlParameter lineItemIdParam = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
            lineItemIdParam.Value = lineItemID;
            loadPoLineItemCmd.Parameters.Add(lineItemIdParam);
            
            // Uses the caller's connection. The reader must be closed before that connection can
            // run another command, unless multiple active result sets are enabled.
            SqlDataReader dr = loadPoLineItemCmd.ExecuteReader();
            if(dr.Read())
            {
                // Columns are read by position, in the order the procedure returns them: 26 in
                // all, indexes 0 to 25. Adding, removing or reordering a column in the procedure
                // means changing these reads to match. The first 12 are read without a DBNull
                // check, so a NULL in any of them throws. The (int) casts also need the column to
                // be a SQL int, while Convert.ToBoolean accepts bit or numeric values.
                int index = 0;
                poLineItem.POLineItemID = (Guid)dr[index++];
                poLineItem.IntegrationStatus1 = Convert.ToBoolean(dr[index++]);
                poLineItem.IntegrationStatus2 = Convert.ToBoolean(dr[index++]);
                poLineItem.Invoiced = Convert.ToBoolean(dr[index++]);
                poLineItem.OrderQty = Convert.ToSingle(dr[index++]);
                poLineItem.OrginalTranslatedNumber = (int)dr[index++];
                poLineItem.RapidResponse = Convert.ToBoolean(dr[index++]);
                poLineItem.RapidResponseAllowed = Convert.ToBoolean(dr[index++]);
                poLineItem.Shippable = Convert.ToBoolean(dr[index++]);
                poLineItem.Shipped = Convert.ToBoolean(dr[index++]);
                poLineItem.StatusCode1 = (int)dr[index++];
                poLineItem.StatusCode2 = (int)dr[index++];

                // From index 12 onward, every column is optional: a DBNull leaves the property at
                // its default, and any other value is converted to the property's type.
                Object tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    poLineItem.RelatedOrderNumber = tempObj.ToString();
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    poLineItem.RelatedLineNumber = tempObj.ToString();
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    poLineItem.ErrorMessage1 = tempObj.ToString();
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    poLineItem.ErrorMessage2 = tempObj.ToString();
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    // Both special notes columns hold bytes that are turned back into text with
                    // Zip.UnZipData.
                    poLineItem.SpecialNotes = Zip.UnZipData((byte[])tempObj);
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    poLineItem.SpecialNotesSystem = Zip.UnZipData((byte[])tempObj);
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value) 
                {
                    poLineItem.RapidResponseCategoryID = (int)tempObj;
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.RapidResponseReasonID = (int)tempObj;
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.RapidResponseTypeID = (int)tempObj;
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.ShippingLabelNote = tempObj.ToString();
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.BookDate = (DateTime) tempObj;
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.RelatedInfoFromCopy = Convert.ToBoolean(tempObj);
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.BookDateDirty = Convert.ToBoolean(tempObj);
                }

                tempObj = dr[index++];
                if (tempObj != DBNull.Value)
                {
                    poLineItem.EstimatedArrivalDate = (DateTime)tempObj;
                }
            }
            // The reader is closed before the result is returned so that the caller's connection
            // is free for its next command.
            dr.Close();
            return poLineItem;
        }   // LoadPOLineItem
            #endregion
        }
    }
