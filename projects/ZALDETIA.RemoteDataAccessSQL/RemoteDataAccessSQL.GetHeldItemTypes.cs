/*
 * Reads and writes held-item types, per-line held items and retentions, client retention defaults,
 * and several user, client, localization and sales-rep lookups against SQL Server. Public members
 * run their work inside m_oRetry.ExecuteWithRetry, which hands the lambda either a connection or a
 * connection plus transaction. The private Load/Save helpers for a single line item instead use a
 * connection and transaction the caller already holds. Quote-wide loaders collect every matching
 * row inside the retried block as (LineItemID, item) pairs, and only afterward attach them to line
 * objects found in childLineMapping. Saves send optional stored-procedure parameters only when a
 * value differs from its default, and write the returned key back onto each object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.LogUtility;
using ZALDETIA.UpdatePK;
using WeltaRia.WebCommon;
using FENMERO.ParadigmSqlRetry.SqlServer;
using System.Linq;
using static WeltaRia.WebCommon.Encryption;
using System.Security.Cryptography;
using ZALDETIA.WebServicesCommon;
using System.Web.UI.WebControls;
using Calendar.Objects;
using ZALDETIA.BaseCampIntegrationLibrary;
using System.Xml.Serialization;
using MindFusion.Diagnostics;
using Newtonsoft.Json;
using ZALDETIA.ResourceSchedulingClassLibrary;
using Quotation = TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns every row of HeldItemTypes as a HeldItemTypeList. The query has no ORDER BY, so
        /// rows come back in whatever order the server returns them. An empty table yields an empty
        /// list, not null.
        /// </summary>
        public override HeldItemTypeList GetHeldItemTypes()
        {
            return m_oRetry.ExecuteWithRetry<HeldItemTypeList>((conn) =>
            {
                // Created inside the lambda so that each run of it starts from an empty list.
                HeldItemTypeList lHeldItemTypes = new HeldItemTypeList();

                SqlCommand oCommand = new SqlCommand("SELECT * From HeldItemTypes", conn);
                oCommand.CommandType = CommandType.Text;
                oCommand.CommandTimeout = CommandTimeOut;
                using (SqlDataReader reader = oCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        HeldItemType oHeldItemType = new HeldItemType();
                        // HeldItemTypeID and Name are read without a DBNull check. A NULL Name
                        // becomes an empty string, because DBNull.ToString returns String.Empty. A
                        // NULL HeldItemTypeID makes Convert.ToInt32 throw.
                        oHeldItemType.HeldItemTypeID = Convert.ToInt32(reader["HeldItemTypeID"]);
                        oHeldItemType.Name = reader["Name"].ToString();
                        // The column stores the inverse of Active, so Inactive = 1 gives Active =
                        // false. When Inactive is NULL, the property keeps whatever value
                        // HeldItemType assigns on construction.
                        if (reader["Inactive"] != System.DBNull.Value)
                            oHeldItemType.Active = !Convert.ToBoolean(reader["Inactive"]);
                        lHeldItemTypes.Add(oHeldItemType);
                    }
                }
                return lHeldItemTypes;
            });
        }

        /// <summary>
        /// Saves each held-item type through the SaveHeldItemType procedure inside one transaction,
        /// writing the returned key back onto the object. Returns true whenever the loop and the
        /// final update complete; this method has no false path of its own.
        /// </summary>
        public override bool SaveHeldItemTypes(HeldItemTypeList lHeldItems)
        {
            return m_oRetry.ExecuteWithRetry<bool>((conn, trans) =>
            {
                foreach (HeldItemType oHeldItem in lHeldItems)
                {
                    SqlCommand oCommand = new SqlCommand("SaveHeldItemType", conn, trans);
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.CommandTimeout = CommandTimeOut;
                    // A positive ID is passed to the procedure. For zero or negative IDs the
                    // parameter is omitted, and the procedure's own default for @HeldItemTypeID
                    // applies.
                    if (oHeldItem.HeldItemTypeID > 0)
                        oCommand.Parameters.AddWithValue("@HeldItemTypeID", oHeldItem.HeldItemTypeID);
                    oCommand.Parameters.AddWithValue("@Name", oHeldItem.Name);
                    // Only the inactive case is sent. Example: Active = false sends @Inactive =
                    // true, while Active = true sends no @Inactive at all, so the procedure's
                    // default decides the stored value.
                    if (!oHeldItem.Active)
                        oCommand.Parameters.AddWithValue("@Inactive", true);
                    // The procedure must return the key as the first column of its first row,
                    // typed as int. The direct cast throws on a null or non-int result.
                    oHeldItem.HeldItemTypeID = (int)oCommand.ExecuteScalar();
                }
                // Runs on the same connection and transaction as the saves above, so it commits or
                // rolls back together with them.
                UpdateUsersLastServerUpdate(conn, true, trans);
                return true;
            });
        }

        /// <summary>
        /// Loads held items for every line item of a quote in one query. Each item is attached to
        /// the line object found in childLineMapping under its LineItemID.
        /// </summary>
        private void LoadQuoteLineItemHeldItems(Guid QuoteID, Dictionary<Guid, LineItemMetaData> childLineMapping)
        {
            List<Tuple<Guid, LineItemHeldItem>> liHeldItems = null;

            m_oRetry.ExecuteWithRetry((conn) =>
            {
                // Reset at the start of the lambda, so that if it runs again, no rows from an
                // earlier run are carried over.
                liHeldItems = new List<Tuple<Guid, LineItemHeldItem>>();
                using (SqlCommand oCommand = conn.CreateCommand())
                {
                    // Joins through LineItems to LineItemMaster so the quote filter can be
                    // applied, and HIT.Name supplies the Name that ReadLineItemHeldItem reads.
                    // Ordering by HeldItemTypeID fills each line's HeldItems in ascending type
                    // order, because the list below is walked in row order. NOLOCK hints read
                    // without shared locks and can return uncommitted rows.
                    oCommand.CommandText = "SELECT LIHI.*,HIT.Name " +
                        "FROM LineItemHeldItems LIHI WITH (NOLOCK) " +
                        "INNER JOIN HeldItemTypes HIT WITH (NOLOCK) ON HIT.HeldItemTypeID = LIHI.HeldItemTypeID " +
                        "INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LIHI.LineItemID " +
                        "INNER JOIN LineItemMaster LIM ON LIM.LineItemMasterID = LI.LineItemMasterID " +
                        "WHERE LIM.QuoteID = @QuoteID " +
                        "ORDER BY LIHI.HeldItemTypeID";
                    oCommand.CommandTimeout = CommandTimeOut;
                    oCommand.Parameters.AddWithValue("@QuoteID", QuoteID);
                    using (SqlDataReader oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            // A direct cast, so LineItemID must be a non-NULL uniqueidentifier
                            // column.
                            Guid currentLineID = (Guid)oReader["LineItemID"];
                            liHeldItems.Add(new Tuple<Guid, LineItemHeldItem>(currentLineID, ReadLineItemHeldItem(oReader)));
                        }
                    }
                }
            });

            // Attaching happens only after the query block has finished, so line objects are
            // changed once, from one complete result set. Rows whose LineItemID is not a key in
            // childLineMapping are skipped silently. HeldItems is never cleared, so loading the
            // same quote twice appends duplicates.
            foreach (Tuple<Guid, LineItemHeldItem> currentHILine in liHeldItems)
            {
                if (childLineMapping.TryGetValue(currentHILine.Item1, out LineItemMetaData lineInfo))
                {
                    lineInfo.LineItemObject.HeldItems.Add(currentHILine.Item2);
                }
            }
        }

        /// <summary>
        /// Single-line variant. It uses the caller's open connection with no retry and no
        /// transaction, and appends to oLI.HeldItems without clearing it first.
        /// </summary>
        private void LoadLineItemHeldItems(clsLineItem oLI, SqlConnection pplusConn)
        {
            using (SqlCommand oCommand = pplusConn.CreateCommand())
            {
                oCommand.CommandText = "SELECT LIHI.*,HIT.Name " +
                    "FROM LineItemHeldItems LIHI WITH (NOLOCK) " +
                    "INNER JOIN HeldItemTypes HIT WITH (NOLOCK) ON HIT.HeldItemTypeID = LIHI.HeldItemTypeID " +
                    "INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LIHI.LineItemID " +
                    "WHERE LI.LineItemID = @LineItemID ORDER BY LIHI.HeldItemTypeID";
                oCommand.CommandTimeout = CommandTimeOut;
                oCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        oLI.HeldItems.Add(ReadLineItemHeldItem(oReader));
                    }
                }
            }
        }

        /// <summary>
        /// Maps one row from either held-item query onto a LineItemHeldItem. The reader must expose
        /// LineItemHeldItemID, HeldItemTypeID, Name, Selected, DeliveryMethod, TiedToRetention,
        /// Status and AppointmentID.
        /// </summary>
        private LineItemHeldItem ReadLineItemHeldItem(SqlDataReader reader)
        {
            LineItemHeldItem oLHI = new LineItemHeldItem();
            oLHI.LineItemHeldItemID = Convert.ToInt32(reader["LineItemHeldItemID"]);
            oLHI.HeldItemTypeID = Convert.ToInt32(reader["HeldItemTypeID"]);
            oLHI.Name = reader["Name"].ToString();
            // Selected is the only optional column given an explicit fallback, false. For the
            // other optional columns, a NULL leaves the property at the value set by the
            // LineItemHeldItem constructor.
            if (reader["Selected"] != System.DBNull.Value)
                oLHI.Selected = Convert.ToBoolean(reader["Selected"]);
            else
                oLHI.Selected = false;
            // The integer is cast to the enum without checking that it names a defined member, so
            // an unknown stored value is carried through as is.
            if (reader["DeliveryMethod"] != System.DBNull.Value)
                oLHI.DeliveryMethod = (HeldItemDeliveryMethods)Convert.ToInt32(reader["DeliveryMethod"]);
            if (reader["TiedToRetention"] != System.DBNull.Value)
                oLHI.TiedToRetention = Convert.ToBoolean(reader["TiedToRetention"]);
            if (reader["Status"] != System.DBNull.Value)
                oLHI.Status = (HeldItemStatuses)Convert.ToInt32(reader["Status"]);
            if (reader["AppointmentID"] != System.DBNull.Value)
                oLHI.AppointmentID = Convert.ToInt32(reader["AppointmentID"]);
            return oLHI;
        }

        /// <summary>
        /// Saves each held item of oLI through the SaveLineItemHeldItem procedure on the caller's
        /// connection and transaction, and stores the returned key on the item.
        /// </summary>
        private void SaveLineItemHeldItems(clsLineItem oLI, SqlConnection pplusConn, SqlTransaction trans)
        {
            foreach (LineItemHeldItem oHeldItem in oLI.HeldItems)
            {
                SqlCommand oCommand = new SqlCommand("SaveLineItemHeldItem", pplusConn, trans);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.CommandTimeout = CommandTimeOut;
                // Like the optional parameters below, the ID is sent only when it differs from its
                // default. Example: with ID = 0, Selected = false, DeliveryMethod = NotSet,
                // TiedToRetention = false, Status = None and AppointmentID = 0, only
                // @HeldItemTypeID and @LineItemID are sent. What the row then stores for the rest
                // depends on the procedure's parameter defaults.
                if (oHeldItem.LineItemHeldItemID > 0)
                    oCommand.Parameters.AddWithValue("@LineItemHeldItemID", oHeldItem.LineItemHeldItemID);
                oCommand.Parameters.AddWithValue("@HeldItemTypeID", oHeldItem.HeldItemTypeID);
                oCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                if (oHeldItem.Selected)
                    oCommand.Parameters.AddWithValue("@Selected", oHeldItem.Selected);
                if (oHeldItem.DeliveryMethod != HeldItemDeliveryMethods.NotSet)
                    oCommand.Parameters.AddWithValue("@DeliveryMethod", (int)oHeldItem.DeliveryMethod);
                if (oHeldItem.TiedToRetention)
                    oCommand.Parameters.AddWithValue("@TiedToRetention", oHeldItem.TiedToRetention);
                if (oHeldItem.Status != HeldItemStatuses.None)
                    oCommand.Parameters.AddWithValue("@Status", (int)oHeldItem.Status);
                if (oHeldItem.AppointmentID>0)
                    oCommand.Parameters.AddWithValue("@AppointmentID", oHeldItem.AppointmentID);
                // Written back so that the next save of this item passes a positive
                // @LineItemHeldItemID.
                oHeldItem.LineItemHeldItemID = (int)oCommand.ExecuteScalar();
            }
        }

        #region Retention

        /// <summary>
        /// Reads a client's retention bill-date timespan and default held-item delivery method. A
        /// missing client row or NULL columns yield 0 and NotSet.
        /// </summary>
        public override void GetClientRetentionDefaults(Guid gClientID, out int iRetentionBillDateTimespan, out HeldItemDeliveryMethods eDeliveryMethod)
        {
            // C# does not allow a lambda to capture out parameters. The lambda therefore writes
            // these locals, and the out parameters are assigned from them after it returns.
            int iRetentionBillDateTimespantemp = 0;
            HeldItemDeliveryMethods eDeliveryMethodtemp = HeldItemDeliveryMethods.NotSet;

            m_oRetry.ExecuteWithRetry((conn) =>
            {
                // Reset inside the lambda so each run starts from the defaults, even if an earlier
                // run had already read values.
                iRetentionBillDateTimespantemp = 0;
                eDeliveryMethodtemp = HeldItemDeliveryMethods.NotSet;
                string sSQL = "SELECT RetentionBillDateTimespan, DefaultHeldItemDeliveryMethod FROM Clients WITH (NOLOCK) " +
                    "WHERE ClientID = @ClientID";
                SqlCommand oCommand = new SqlCommand(sSQL, conn);
                // Typed explicitly as UniqueIdentifier here, whereas the similar queries below let
                // AddWithValue infer the type from the Guid.
                SqlParameter p = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                p.Value = gClientID;
                oCommand.Parameters.Add(p);
                oCommand.CommandType = CommandType.Text;
                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    // Only the first row is read; ClientID is expected to match at most one
                    // client.
                    if (oReader.Read())
                    {
                        if (oReader["RetentionBillDateTimespan"] != System.DBNull.Value)
                            iRetentionBillDateTimespantemp = Convert.ToInt32(oReader["RetentionBillDateTimespan"]);
                        if (oReader["DefaultHeldItemDeliveryMethod"] != System.DBNull.Value)
                            eDeliveryMethodtemp = (HeldItemDeliveryMethods)Convert.ToInt32(oReader["DefaultHeldItemDeliveryMethod"]);
                    }
                }
            });

            iRetentionBillDateTimespan = iRetentionBillDateTimespantemp;
            eDeliveryMethod = eDeliveryMethodtemp;
        }

        /// <summary>
        /// Returns the client's DefaultRetentionPct, or 0 when the client row is missing or the
        /// column is NULL. A caller cannot tell that case apart from a stored 0.
        /// </summary>
        public override float GetDefaultRetentionPct(Guid gClientID)
        {
            return m_oRetry.ExecuteWithRetry<float>((conn) =>
            {
                float result = 0;
                string sSQL = "SELECT DefaultRetentionPct FROM Clients WITH (NOLOCK) " +
                    "WHERE ClientID = @ClientID";
                SqlCommand oCommand = new SqlCommand(sSQL, conn);
                oCommand.Parameters.AddWithValue("@ClientID", gClientID);
                oCommand.CommandType = CommandType.Text;
                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    if (oReader.Read() && oReader["DefaultRetentionPct"] != System.DBNull.Value)
                    {
                        result = Convert.ToSingle(oReader["DefaultRetentionPct"]);
                    }
                }
                return result;
            });
        }

        /// <summary>
        /// Returns false both when RequiresRetention is false and when the client row or the value
        /// is absent.
        /// </summary>
        public override bool DoesClientRequireRetention(Guid gClientID)
        {
            return m_oRetry.ExecuteWithRetry<bool>((conn) =>
            {
                bool result = false;
                string sSQL = "SELECT RequiresRetention FROM Clients WITH (NOLOCK) " +
                    "WHERE ClientID = @ClientID";
                SqlCommand oCommand = new SqlCommand(sSQL, conn);
                oCommand.Parameters.AddWithValue("@ClientID", gClientID);
                oCommand.CommandType = CommandType.Text;
                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    if (oReader.Read() && oReader["RequiresRetention"] != System.DBNull.Value)
                    {
                        result = Convert.ToBoolean(oReader["RequiresRetention"]);
                    }
                }
                return result;
            });
        }

        /// <summary>
        /// Same shape as DoesClientRequireRetention, but keyed on the integer ID column of
        /// OrderTypes.
        /// </summary>
        public override bool DoesOrderTypeRequireRetention(int iOrderTypeID)
        {
            return m_oRetry.ExecuteWithRetry<bool>((conn) =>
            {
                bool result = false;
                string sSQL = "SELECT RequiresRetention FROM OrderTypes WITH (NOLOCK) " +
                    "WHERE ID = @ID";
                SqlCommand oCommand = new SqlCommand(sSQL, conn);
                oCommand.Parameters.AddWithValue("@ID", iOrderTypeID);
                oCommand.CommandType = CommandType.Text;
                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    if (oReader.Read() && oReader["RequiresRetention"] != System.DBNull.Value)
                    {
                        result = Convert.ToBoolean(oReader["RequiresRetention"]);
                    }
                }
                return result;
            });
        }

        /// <summary>
        /// Walks oLI.Retentions on the caller's transaction. Live entries are saved through
        /// SaveLineItemRetention and receive their returned key. Entries flagged Deleted are
        /// removed from LineItemRetentions by key, but they stay in oLI.Retentions; this method
        /// does not remove them from the list.
        /// </summary>
        private void SaveLineItemRetentions(clsLineItem oLI, SqlConnection pplusConn, SqlTransaction trans)
        {
            foreach (LineItemRetention oRetention in oLI.Retentions)
            {
                if (!oRetention.Deleted)
                {
                    SqlCommand oCommand = new SqlCommand("SaveLineItemRetention", pplusConn, trans);
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.CommandTimeout = CommandTimeOut;
                    // The property LineItemRetentionID maps to the @RetentionID parameter and the
                    // RetentionID column. It is sent only when positive.
                    if (oRetention.LineItemRetentionID > 0)
                        oCommand.Parameters.AddWithValue("@RetentionID", oRetention.LineItemRetentionID);
                    oCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                    // Percentage is always sent. The rest are sent only when set: OptionQuoteID
                    // and InvoiceID when not Guid.Empty, and Quantity and RetentionValue when
                    // greater than 0. Example: Quantity = 0 and RetentionValue = 12.5 send
                    // @RetentionValue = 12.5 and no @LineItemQuantity.
                    oCommand.Parameters.AddWithValue("@RetentionPercentage", oRetention.Percentage);
                    if (oRetention.OptionQuoteID != System.Guid.Empty)
                        oCommand.Parameters.AddWithValue("@OptionQuoteID", oRetention.OptionQuoteID);
                    if (oRetention.Quantity > 0)
                        oCommand.Parameters.AddWithValue("@LineItemQuantity", oRetention.Quantity);
                    if (oRetention.InvoiceID != System.Guid.Empty)
                        oCommand.Parameters.AddWithValue("@InvoiceID", oRetention.InvoiceID);
                    if (oRetention.RetentionValue > 0)
                        oCommand.Parameters.AddWithValue("@RetentionValue", oRetention.RetentionValue);
                    oRetention.LineItemRetentionID = (int)oCommand.ExecuteScalar();
                }
                else
                {
                    // Deletes by key alone. The row count from ExecuteNonQuery is not checked, so
                    // a key that matches no row passes without error.
                    SqlCommand oCommand = new SqlCommand("DELETE FROM LineItemRetentions WHERE RetentionID = @RetentionID", pplusConn, trans);
                    oCommand.Parameters.AddWithValue("@RetentionID", oRetention.LineItemRetentionID);
                    oCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Quote-wide loader for retentions, built like LoadQuoteLineItemHeldItems: rows are
        /// collected inside the retried block and attached to childLineMapping entries afterward.
        /// The query has no ORDER BY, so each line's retentions arrive in whatever order the server
        /// returns.
        /// </summary>
        private void LoadQuoteLineItemRetentions(Guid QuoteID, Dictionary<Guid, LineItemMetaData> childLineMapping)
        {
            List<Tuple<Guid, LineItemRetention>> liRetentions = null;

            m_oRetry.ExecuteWithRetry((conn) =>
            {
                // Reset inside the lambda so a rerun does not keep rows from an earlier run.
                liRetentions = new List<Tuple<Guid, LineItemRetention>>();

                using (SqlCommand oCommand = conn.CreateCommand())
                {
                    oCommand.CommandText = "SELECT LIR.* FROM LineItemRetentions LIR WITH (NOLOCK) " +
                        "INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LIR.LineItemID " +
                        "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID " +
                        "WHERE LIM.QuoteID = @QuoteID";
                    oCommand.CommandTimeout = CommandTimeOut;
                    oCommand.Parameters.AddWithValue("@QuoteID", QuoteID);
                    using (SqlDataReader oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            Guid currentLineID = (Guid)oReader["LineItemID"];
                            liRetentions.Add(new Tuple<Guid, LineItemRetention>(currentLineID, ReadLineItemRetention(oReader)));
                        }
                    }
                }
            });

            // Rows for line items absent from childLineMapping are dropped, and existing
            // Retentions entries are kept and appended to.
            foreach (Tuple<Guid, LineItemRetention> currentRetentionLine in liRetentions)
            {
                if (childLineMapping.TryGetValue(currentRetentionLine.Item1, out LineItemMetaData lineInfo))
                {
                    lineInfo.LineItemObject.Retentions.Add(currentRetentionLine.Item2);
                }
            }
        }

        /// <summary>
        /// Appends a single line's retentions using the caller's connection. There is no retry or
        /// transaction, and oLI.Retentions is not cleared first.
        /// </summary>
        private void LoadLineItemRetentions(clsLineItem oLI, SqlConnection pplusConn)
        {
            SqlCommand oRetentionCommand = new SqlCommand("SELECT * FROM LineItemRetentions WITH (NOLOCK) WHERE LineItemID = @LineItemID", pplusConn);
            oRetentionCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            oRetentionCommand.CommandTimeout = CommandTimeOut;
            using (SqlDataReader oRetentionReader = oRetentionCommand.ExecuteReader())
            {
                while (oRetentionReader.Read())
                {
                    oLI.Retentions.Add(ReadLineItemRetention(oRetentionReader));
                }
            }
        }

        /// <summary>
        /// Maps one LineItemRetentions row. RetentionID and RetentionPercentage are converted
        /// without a DBNull check, so those columns must be non-NULL. The four optional columns
        /// keep the constructor's values when NULL.
        /// </summary>
        private LineItemRetention ReadLineItemRetention(SqlDataReader reader)
        {
            LineItemRetention oRetention = new LineItemRetention();
            oRetention.LineItemRetentionID = Convert.ToInt32(reader["RetentionID"]);
            oRetention.Percentage = Convert.ToSingle(reader["RetentionPercentage"]);
            if (reader["OptionQuoteID"] != System.DBNull.Value)
                oRetention.OptionQuoteID = new Guid(reader["OptionQuoteID"].ToString());
            if (reader["LineItemQuantity"] != System.DBNull.Value)
                oRetention.Quantity = Convert.ToSingle(reader["LineItemQuantity"]);
            if (reader["InvoiceID"] != System.DBNull.Value)
                oRetention.InvoiceID = new Guid(reader["InvoiceID"].ToString());
            if (reader["RetentionValue"] != System.DBNull.Value)
                oRetention.RetentionValue = Convert.ToDouble(reader["RetentionValue"]);
            return oRetention;
        }

        #endregion

        /// <summary>
        /// Recomputes the stored password value for sUser from sNewPwd and the Salt already in
        /// users, then writes it with the ResetPassword procedure, all in one transaction. If the
        /// user is not found or the Salt is NULL, no update is made and no error is raised.
        /// </summary>
        public void ResetPassword(string sUser, string sNewPwd)
        {
            m_oRetry.ExecuteWithRetry(
                (conn, trans) =>
                {
                    Data oSalt = null;
                    using (SqlCommand cmd = new SqlCommand("Select Salt from users where UserName = @User", conn, trans))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.Parameters.AddWithValue("@User", sUser);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            if (reader.Read() && reader["Salt"] != System.DBNull.Value)
                            {
                                // The existing Salt bytes are reused as the salt input; only the
                                // password changes.
                                Data oPass = new Data { Bytes = (byte[])reader["Salt"] };
                                var pass = Data.EncodeAsCodePage1252OrUTF8BasedOnData(sNewPwd);
                                // oSalt receives the PBKDF2 output computed from the encoded new
                                // password and that salt. This output, not the salt, is what is
                                // passed as @NewPwd.
                                oSalt = new Hash(Hash.Provider.PBKDF2).Calculate(pass, oPass);
                            }
                            reader.Close();
                        }
                    }

                    // oSalt is still null when no salt was read, and that is what skips the
                    // update.
                    if (oSalt != null)
                    {
                        using (SqlCommand cmd3 = new SqlCommand("ResetPassword", conn, trans))
                        {
                            cmd3.CommandType = CommandType.StoredProcedure;
                            cmd3.CommandTimeout = CommandTimeOut;
                            cmd3.Parameters.AddWithValue("@User", sUser);
                            cmd3.Parameters.AddWithValue("@NewPwd", oSalt.Bytes);
                            cmd3.ExecuteNonQuery();
                        }
                    }
                });
        }

        public bool AddToRestoreQuoteQueue(Guid quoteID, Guid userID, Guid machineID)
        {
            return m_oRetry.ExecuteWithRetry<bool>((conn, trans) => {
                using (SqlCommand command = new SqlCommand("AddToRestoreQueue", conn, trans))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ID", Guid.NewGuid());
                    command.Parameters.AddWithValue("@QuoteID", quoteID);
                    command.Parameters.AddWithValue("@UserID", userID);
                    command.Parameters.AddWithValue("@MachineID", machineID);
                    command.ExecuteNonQuery();
                }
                return true;
            });
        }

        public override ClientDataList GetClientListForContactInfo(ClientsStruct ContactInfo)
        {
            return m_oRetry.ExecuteWithRetry<ClientDataList>((conn) =>
            {
                ClientDataList results = new ClientDataList();
                var procedureCommand = new SqlCommand("LoadClientsForNameOrAddressOrPhone", conn)
                { CommandType = CommandType.StoredProcedure, CommandTimeout = CommandTimeOut };
                procedureCommand.Parameters.AddWithValue("@BillName", ContactInfo.GenName);
                procedureCommand.Parameters.AddWithValue("@BillPhone", ContactInfo.GenPhone);
                procedureCommand.Parameters.AddWithValue("@BillAddress", ContactInfo.GenAddress);
                procedureCommand.Parameters.AddWithValue("@BillCity", ContactInfo.GenCity);
                procedureCommand.Parameters.AddWithValue("@BillState", ContactInfo.GenState);
                procedureCommand.Parameters.AddWithValue("@BillZip", ContactInfo.GenZip);
                using (SqlDataReader reader = procedureCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // NULL text columns become empty strings through DBNull.ToString. ClientID
                        // is parsed from its string form, so it must be non-NULL.
                        ClientData ad = new ClientData()
                        {
                            ClientID = new Guid(reader["ClientID"].ToString()),
                            ClientName = reader["ClientName"].ToString(),
                            BillName = reader["BillName"].ToString(),
                            BillAddress1 = reader["BillAddress1"].ToString(),
                            BillCity = reader["BillCity"].ToString(),
                            BillState = reader["BillState"].ToString(),
                            BillZip = reader["BillZip"].ToString(),
                            BillPhone = reader["BillPhone"].ToString(),
                            Email = reader["Email"].ToString()
                        };
                        results.Add(ad);
                    }
                }
                return results;
            });
        }

        /// <summary>
        /// Calls InsertUsersToClientsRecord for the user and client pair inside a transaction. It
        /// returns nothing and reports no result to the caller.
        /// </summary>
        public void InsertUsersToClientsRecord(Guid UserID, Guid ClientID)
        {
            m_oRetry.ExecuteWithRetry((conn, trans) =>
            {
                var procedureCommand = new SqlCommand("InsertUsersToClientsRecord", conn, trans)
                { CommandType = CommandType.StoredProcedure, CommandTimeout = CommandTimeOut };
                procedureCommand.Parameters.AddWithValue("@UserID", UserID);
                procedureCommand.Parameters.AddWithValue("@ClientID", ClientID);
                procedureCommand.ExecuteNonQuery();
            });
        }

        /// <summary>
        /// Builds one FENMEROCulture per row returned by dbo.GetLocalizations. Columns are read by
        /// position, so the procedure must return them in this order: the integer passed first to
        /// FENMEROCulture, the right-to-left flag, then the default code page.
        /// </summary>
        public override FENMEROCultureList GetLocalizations()
        {
            return m_oRetry.ExecuteWithRetry<FENMEROCultureList>((conn) =>
            {
                FENMEROCultureList cultureList = new FENMEROCultureList();

                using (SqlCommand command = new SqlCommand("dbo.GetLocalizations", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            bool useRtl = false;
                            int? defaultCodePage = null;

                            // Column 1 is read as an int and turned into a bool: 0 gives false and
                            // any other value gives true. A NULL keeps false. GetInt32 requires
                            // the column to be SQL int.
                            if (!reader.IsDBNull(1))
                            {
                                useRtl = Convert.ToBoolean(reader.GetInt32(1));
                            }

                            // A NULL code page stays null rather than 0, so callers can tell "no
                            // default" apart from a stored value.
                            if (!reader.IsDBNull(2))
                            {
                                defaultCodePage = reader.GetInt32(2);
                            }

                            // Column 0 is read without a NULL check and must hold an int.
                            cultureList.Add(new FENMEROCulture(reader.GetInt32(0), useRtl, defaultCodePage));
                        }
                    }
                }

                return cultureList;
            });
        }

        /// <summary>
        /// Returns true when dbo.QuoteTaskHasAppointments returns at least one row for the task.
        /// The row's contents are never read, and an empty result gives false.
        /// </summary>
        public override bool QuoteTaskHasAppointments(int taskID)
        {
            return m_oRetry.ExecuteWithRetry<bool>((conn) =>
            {
                bool result = false;

                SqlCommand command = new SqlCommand("dbo.QuoteTaskHasAppointments", conn)
                {
                    CommandType = CommandType.StoredProcedure,
                    CommandTimeout = CommandTimeOut,
                    Parameters = {
                    {"@TaskID", SqlDbType.Int}
                    }
                };
                command.Parameters["@TaskID"].Value = taskID;
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    result = reader.Read();
                }
                return result;
            });
        }

        /// <summary>
        /// get sales rep id from sales rep code
        /// </summary>
        /// <param name="SalesRepCode"></param>
        /// <returns>return sales rep id from sales rep code or return Guid.Empty if no sales rep id found</returns>
        public override Guid GetSalesRepID(string SalesRepCode)
        {
            return m_oRetry.ExecuteWithRetry<Guid>((conn) =>
            {
                Guid result = Guid.Empty;

                SqlCommand command = new SqlCommand("GetSalesRepID", conn);
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("SalesRepCode", SalesRepCode);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    // Only the first row is read. A missing row and a NULL SalesRepID both leave
                    // Guid.Empty.
                    if (reader.Read() && reader["SalesRepID"] != System.DBNull.Value)
                    {
                        result = new Guid(reader["SalesRepID"].ToString());
                    }
                }
                return result;
            });
        }

        /// <summary>
        /// get sales reps info from user
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="SalesRepName"></param>
        /// <param name="SalesRepID"></param>
        public void GetSalesRepInfoForUser(Guid UserID, out string SalesRepName, out Guid SalesRepID)
        {
            // Locals stand in for the out parameters, which a lambda cannot capture. They are also
            // reset inside the lambda, so each run starts from empty values.
            string SalesRepNametemp = string.Empty;
            Guid SalesRepIDtemp = Guid.Empty;
            m_oRetry.ExecuteWithRetry((conn) =>
            {
                SalesRepIDtemp = Guid.Empty;
                SalesRepNametemp = string.Empty;
                using (SqlCommand command = new SqlCommand("SELECT SalesRepID, RepName FROM SalesRep WHERE UserID = @UserID", conn))
                {
                    command.Parameters.AddWithValue("@UserID", UserID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // Only the first SalesRep row for the user is used. With no row, the
                        // outputs are string.Empty and Guid.Empty. Each column falls back on its
                        // own, so a row with a NULL RepName still returns its SalesRepID.
                        if (reader.Read())
                        {
                            if (reader["SalesRepID"] != System.DBNull.Value)
                                SalesRepIDtemp = new Guid(reader["SalesRepID"].ToString());
                            if (reader["RepName"] != System.DBNull.Value)
                                SalesRepNametemp = reader["RepName"].ToString();
                        }
                    }
                }
            });
            SalesRepName = SalesRepNametemp;
            SalesRepID = SalesRepIDtemp;
        }

        /// <summary>
        /// Returns the reader's column names as a dictionary used as a set: every value is true,
        /// and a name that appears twice is kept once. Lookups use the default case-sensitive
        /// string comparer. Schema rows with a null or DBNull ColumnName are skipped.
        /// </summary>
        private Dictionary<string, bool> GetColumnNamesFromDataReader(SqlDataReader reader)
        {
            Dictionary<string, bool> results = new Dictionary<string, bool>();
            DataTable schemaTable = reader.GetSchemaTable();
            foreach (DataRow row in schemaTable.Rows)
            {
                if (row["ColumnName"] != null && row["ColumnName"] != DBNull.Value && !results.ContainsKey((string)row["ColumnName"]))
                {
                    results.Add((string)row["ColumnName"], true);
                }
            }
            return results;
        }
    }
}
