/*
 * Reads discount data, preset discounts, configurator version details and brand IDs from SQL
 * Server, and writes line items and their child lines. Most public read methods open their own
 * connection from sDataBaseLocation. The private helpers and the connection-taking overloads work
 * on a connection the caller has already opened. SaveLineItem compares each line with a snapshot
 * of rows already stored for its master, of the kind GetExistingLineItems builds. That snapshot
 * decides the status updates and whether the line is inserted or updated, before related tables
 * are written and child lines are saved recursively. GetPKVersion fills its result from one reader
 * row and then calls GetPKVersionXML and GetBrandPKVersions for more data.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Runtime.Caching;
using System.Text;
using System.Xml.Serialization;
using ZALDETIA.IDataAccess;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using TormeVex.SeparationMode;
using System.Reflection;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Discounts

        /// <summary>
        /// Builds the discount list in two passes over one open connection. The first pass fills
        /// the base rows through a DataSet. The second pass streams DiscountsTranslations and
        /// attaches each row to its discount by ID.
        /// </summary>
        public override DiscountsList GetAllDiscounts()
        {
            DataSet discounts;
            DiscountsList allDiscounts = new DiscountsList();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT * FROM Discounts WITH (NOLOCK)", conn)
                {
                    CommandTimeout = CommandTimeOut,
                    CommandType = CommandType.Text
                })
                {
                    // When Fill is given an already open connection it leaves that connection
                    // open, so the translation reader below can run on the same conn.
                    SqlDataAdapter da = new SqlDataAdapter(cmd);

                    discounts = new DataSet();
                    da.Fill(discounts, "Discounts");

                    // This dictionary holds the same Discounts objects as allDiscounts, so
                    // translations added through it show up in the returned list. Two base rows
                    // with the same DiscountID make Add throw, and the whole call fails before any
                    // translation is read.
                    Dictionary<Guid, Discounts> localAllDiscounts = new Dictionary<Guid, Discounts>();
                    foreach (DataRow discount in discounts.Tables[0].Rows)
                    {
                        Discounts d = new Discounts(discount);
                        allDiscounts.Add(d);
                        localAllDiscounts.Add(d.DiscountID, d);
                    }

                    using (SqlCommand sqlCmd = new SqlCommand("SELECT * FROM DiscountsTranslations WITH (nolock)", conn))
                    {
                        sqlCmd.CommandTimeout = CommandTimeOut;
                        sqlCmd.CommandType = CommandType.Text;

                        using (SqlDataReader dr = sqlCmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // These direct casts throw if DiscountID or LCID is NULL or has a
                                // different column type, which aborts the whole load.
                                Guid discountID = (Guid)dr["DiscountID"];
                                int lcid = (int)dr["LCID"];

                                string translatedName = string.Empty;
                                string translatedDescription = string.Empty;

                                // A NULL column is left as an empty string, and the checks below
                                // then treat it as having no translation.
                                if (dr["DiscountName"] != DBNull.Value)
                                    translatedName = dr["DiscountName"].ToString();
                                if (dr["Description"] != DBNull.Value)
                                    translatedDescription = dr["Description"].ToString();

                                Discounts discount;
                                // A translation row whose DiscountID matches no discount leaves
                                // discount null and is skipped.
                                localAllDiscounts.TryGetValue(discountID, out discount);
                                if (discount != null)
                                {
                                    // Only the first non-empty name or description per LCID is
                                    // kept. A later duplicate for the same discount and LCID is
                                    // ignored instead of making Add throw.
                                    if (!String.IsNullOrEmpty(translatedName) && !discount.TranslatedNames.ContainsKey(lcid))
                                        discount.TranslatedNames.Add(lcid, translatedName);
                                    if (!string.IsNullOrEmpty(translatedDescription) && !discount.TranslatedDescriptions.ContainsKey(lcid))
                                        discount.TranslatedDescriptions.Add(lcid, translatedDescription);
                                }
                            }
                        }
                    }
                }
                conn.Close();
            }
            return allDiscounts;
        }

        /// <summary>
        /// Returns the preset rows as they are, in a DataSet whose single table is named
        /// PresetDiscounts and holds the three selected columns. Unlike the discounts query, it
        /// reads without NOLOCK.
        /// </summary>
        public override DataSet GetAllDiscountPresets()
        {
            DataSet discounts;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
               
                using (SqlCommand cmd = new SqlCommand("select PresetDiscountID, PresetName, DiscountPercent from PresetDiscounts", conn)
                {
                    CommandTimeout = CommandTimeOut,
                    CommandType = CommandType.Text
                })
                {
                    SqlDataAdapter da = new SqlDataAdapter(cmd);

                    discounts = new DataSet();
                    da.Fill(discounts, "PresetDiscounts");
                    conn.Close();
                }
            }
            return discounts;
        }

        /// <summary>
        /// Returns 0 when no preset has this ID, so callers cannot tell a missing preset from a
        /// real 0 percent preset. Only the first row is read. A stored 12.5 comes back as 12.5f,
        /// and a NULL DiscountPercent makes Convert.ToSingle throw InvalidCastException.
        /// </summary>
        public override float GetPresetPercent(Guid PresetID)
        {
            DataSet discounts;
            float percent = 0;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("select DiscountPercent from PresetDiscounts where PresetDiscountID = @PresetDiscountID", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@PresetDiscountID", PresetID);
                    SqlDataAdapter da = new SqlDataAdapter(cmd);

                    discounts = new DataSet();
                    // The table name given to Fill only labels the DataSet table. The result is
                    // read by position through Tables[0].
                    da.Fill(discounts, "Discounts2Clients");
                    if (discounts.Tables[0].Rows.Count > 0)
                    {
                        percent = Convert.ToSingle(discounts.Tables[0].Rows[0][0]);
                    }
                    conn.Close();
                }
            }
            return percent;
        }

        /// <summary>
        /// Returns an empty string when no preset matches. The direct string cast below throws if
        /// the stored presetname is NULL.
        /// </summary>
        public override string GetPresetName(Guid PresetID)
        {
            DataSet discounts;
            string name = "";            
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select presetname from presetdiscounts where PresetDiscountID = @PresetDiscountID", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@PresetDiscountID", PresetID);
                    SqlDataAdapter da = new SqlDataAdapter(cmd);

                    discounts = new DataSet();
                    da.Fill(discounts, "Discounts2Clients");
                    if (discounts.Tables[0].Rows.Count > 0)
                    {
                        name = (string)discounts.Tables[0].Rows[0][0];
                    }
                    conn.Close();
                }
            }
            return name;
        }

        /// <summary>
        /// The stored procedure receives the client ID and the LCID of the calling thread's current
        /// culture, so the language of the rows depends on which thread calls. The shape of the
        /// returned table is set by the procedure.
        /// </summary>
        public override DataSet GetDiscountInfoForClient(Guid ClientID)
        {
            DataSet discounts;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(
                    "dbo.GetDiscountsForClient",
                    conn))
                {
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    cmd.Parameters.AddWithValue("@LCID", CultureInfo.CurrentCulture.LCID);
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    
                    SqlDataAdapter da = new SqlDataAdapter(cmd);

                    discounts = new DataSet();
                    da.Fill(discounts, "Discounts2Clients");
                    conn.Close();
                }
            }
            return discounts;
        }

        /// <summary>
        /// Returns one row per discount assigned to the ship address. The INNER JOIN drops
        /// assignments whose discount row no longer exists.
        /// </summary>
        public override DataSet GetDiscountInfoForClientShipAddr(Guid ShipID)
        {
            DataSet discounts;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                StringBuilder cmdText = new StringBuilder();
                cmdText.AppendLine("SELECT D2CSA.*, D.DiscountName AS DiscountName, DT.LCID, DT.DiscountName AS TranslatedName");
                cmdText.AppendLine("FROM Discounts2ClientsShipAddresses D2CSA WITH (NOLOCK)");
                cmdText.AppendLine("INNER JOIN Discounts D WITH (NOLOCK) ON D.DiscountID = D2CSA.DiscountID");
                // The LCID test sits in the ON clause, so assignments without a translation in the
                // current culture are kept, with LCID and TranslatedName as NULL. The same test in
                // the WHERE clause would remove those rows.
                cmdText.AppendLine("LEFT JOIN DiscountsTranslations DT WITH (NOLOCK) ON D.DiscountID = DT.DiscountID AND DT.LCID = @LCID");
                cmdText.AppendLine("WHERE D2CSA.ClientShipAddressID = @ClientShipAddressID");

                using (SqlCommand cmd = new SqlCommand(cmdText.ToString(), conn)
                {
                    CommandTimeout = CommandTimeOut,
                    CommandType = CommandType.Text
                })
                {
                    cmd.Parameters.AddWithValue("ClientShipAddressID", ShipID);
                    cmd.Parameters.AddWithValue("LCID", CultureInfo.CurrentCulture.LCID);
                    SqlDataAdapter da = new SqlDataAdapter(cmd);

                    discounts = new DataSet();
                    da.Fill(discounts, "Discounts2ClientsShipAddresses");
                    conn.Close();
                }
            }
            return discounts;
        }

        #endregion Discounts

        /// <summary>
        /// Writes one line item and then its children, all on the caller's connection.
        /// existingLines is the snapshot of rows already stored for the master. A line missing from
        /// it counts as new, which drives both the status handling and the choice between insert
        /// and update. A null lineItem writes nothing.
        /// </summary>
        private void SaveLineItem(
            Guid lineItemMasterID, 
            clsLineItem lineItem, 
            SqlConnection conn,
            DateTime quoteLastModified,
            DateTime serverTime,
            List<LineItemExistingData> existingLines)
        {
            //if the lineItem is null then return
            if (lineItem == null)
                return;

            #region DeterminePriorState

            LineItemExistingData priorState = null;
            if (existingLines != null)
            {
                // SingleOrDefault throws InvalidOperationException if the snapshot holds two
                // entries with the same LineItemID.
                priorState = existingLines.SingleOrDefault(x => x.LineItemID == lineItem.LineItemID);
            }
            // A line that is not in the snapshot still gets a prior-state object, so the checks
            // below need no null tests.
            if (priorState == null)
                priorState = new LineItemExistingData(lineItem.LineItemID);

            #endregion

            #region updatelineitemstatus

            // The line is canceled now. If it was stored uncanceled, its inventory and status are
            // updated. If it was never stored, it is marked Deleted before the row parameters are
            // filled below. A line that was already stored as canceled takes neither branch.
            if (lineItem.Canceled == CanceledStatus.Line)
            {
                if (priorState.LineExists && priorState.Canceled == CanceledStatus.None)
                {
                    UpdateInventoryAndStatusForCanceledLine(lineItem, conn);
                }

                if (!priorState.LineExists)
                {
                    lineItem.ManufacturingStatus = (int)ScheduledStatus.Deleted;
                }
            }
            else
            {
                // The line is not canceled. If it was stored as Deleted, its manufacturing status
                // is updated. Otherwise the statuses are refreshed only when a configuration
                // exists and it uses SeparateAtTactical mode.
                if (priorState.ManufacturingStatus == ScheduledStatus.Deleted)
                {
                    UpdateLIManufacturingStatus(lineItem, conn);
                }
                else
                {
                    if (AppConfig != null && AppConfig.SeparationMode == SeparationMode.SeparateAtTactical)
                    {
                        UpdateCalnoVioLineItemStatuses(lineItem, conn);
                    }
                }
            }

            #endregion

            #region LINEITEMS table

            // The command is created without text, and one of the two Set...FromParameters calls
            // supplies the statement once the parameters are in place. ExecuteNonQuery must
            // therefore come after both the fill and the builder call. The existing-row flag from
            // the snapshot picks the update form.
            using (SqlCommand cmd = CreateCommand(conn, null, CommandType.Text))
            {
                SqlParameter itemIdParam = cmd.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);
                cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                // The stored LastModified is the server time, while quoteLastModified is what the
                // fill and the later helpers receive.
                cmd.Parameters.AddWithValue("@LastModified", serverTime);

                FillLineItemParameters(cmd, lineItem, quoteLastModified, priorState);
                if (priorState.LineExists)
                {
                    SetUpdateCommandFromParameters("LineItems", cmd, itemIdParam);
                }
                else
                {
                    SetInsertCommandFromParameters("LineItems", cmd);
                }

                cmd.ExecuteNonQuery();
            }

            // The hash entry is handled after the line row is written. Besides the line's current
            // hash and check digit, it receives the hash and check digit recorded in the snapshot.
            if (UseUnitConfigHashing)
            {
                RemoteDataAccessSQLStatic.EnsureUnitDrawingHashEntryExists(lineItem.UnitDrawingHashCode,
                                                        lineItem.UnitDrawingHashCheckDigit,
                                                        lineItem.SerializedDrawingPrimesNative,
                                                        conn,
                                                        CommandTimeOut,
                                                        priorState.UnitDrawingHashCode,
                                                        priorState.UnitDrawingHashCodeCheckDigit);
            }

            SaveLineItemSchemaVersionTwoTables(lineItem, conn, quoteLastModified);


            #endregion

            #region POLineItem Table

            // this is to take care of un-identified line items.
            if (lineItem.POLineItem.HaveData() || lineItem.ConfiguratorType == ConfiguratorTypes.UnIdentifiedUnit)
                SavePOLineItem(lineItem.POLineItem, lineItem.LineItemID, conn);

            #endregion

            #region TABLES THAT REQUIRE LINEITEMIDINT

            // The integer ID comes from the snapshot when it is there. Otherwise it is queried,
            // and for a new line that query runs after the insert above, so the row already
            // exists. Each helper below gets this value only if its deferred conversion has
            // completed and gets null otherwise. HasDeferredConversionCompleted is called once per
            // helper.
            long? lIDInt = priorState.LineItemIDInt;
            if (lIDInt.HasValue == false)
            {
                lIDInt = GetLineItemIDInt(lineItem.LineItemID, conn);
            }
            UpdateDiscounts(lineItem, conn, quoteLastModified);
            UpdatePricingMods(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.ExtendedPricing, conn) ? lIDInt : null, quoteLastModified);
            UpdateDiscountCodes(lineItem, conn, quoteLastModified);
            UpdatePricingModsCustomer(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.CustomerIntegration, conn) ? lIDInt : null, quoteLastModified);
            UpdateLineItemManagedAccessories(lineItem, conn);
            SaveLineItemSchemaIndependentFunctions(lineItem, conn);
            UpdateCostMods(lineItem, conn);
            UpdateLineItemPromotions(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.LineItemIDInt, conn) ? lIDInt : null);
            UpdateLineItemCustomerIntegrationData(lineItem, conn, quoteLastModified);
            SaveLineItemAppliedCustomerPromotions(lineItem, conn, HasDeferredConversionCompleted(DeferredConversion.LineItemIDInt, conn) ? lIDInt : null,
                !priorState.LineExists, quoteLastModified);


            #endregion

            // Each child is saved with the same master ID and snapshot, then linked to this line
            // as its parent. Nesting depth sets the recursion depth. A null LineItems collection
            // would make the foreach throw.
            foreach (clsLineItem childLine in lineItem.LineItems)
            {
                SaveLineItem(lineItemMasterID, childLine, conn, quoteLastModified, serverTime, existingLines);
                UpdateLineItemParentID(childLine.LineItemID, lineItem.LineItemID, conn);
            }
        }

        /// <summary>
        /// Deletes every child master stored under the parent that is not in childLines. The IDs
        /// are collected and the reader is closed before any delete runs, because an open reader
        /// blocks other commands on the same connection unless multiple active result sets are
        /// enabled.
        /// </summary>
        private void DeleteChildLineItemMastersNotInCollection(Guid parentLineItemMasterID, LineItemMasterList childLines, SqlConnection pplusConn)
        {
            List<Guid> missingChildIDs = new List<Guid>();
            using (SqlCommand pcmd = new SqlCommand("select lineitemmasterid from LineItemMaster where ParentLineItemMasterID = @ParentLineItemMasterID", pplusConn))
            {
                pcmd.Parameters.AddWithValue("@ParentLineItemMasterID", parentLineItemMasterID);
                List<Guid> childIDs = new List<Guid>();
                using (SqlDataReader resourceReader = pcmd.ExecuteReader())
                {
                    while (resourceReader.Read())
                    {
                        childIDs.Add(resourceReader.GetGuid(0));
                    }
                    resourceReader.Close();
                }

                foreach (Guid childID in childIDs)
                {
                    if (childLines.ContainsID(childID) == false)
                    {
                        // Any ID found under the parent in the database but absent from childLines
                        // is marked for deletion. Passing true to DeleteLineItemMaster below
                        // applies to each such master.
                        missingChildIDs.Add(childID);
                    }
                }
            }

            foreach (Guid missingID in missingChildIDs)
            {
                DeleteLineItemMaster(pplusConn, missingID, true);
            }
        }

        /// <summary>
        /// Opens a connection of its own and delegates to the overload that checks on an existing
        /// connection.
        /// </summary>
        public override bool LineItemMasterExists(Guid LineItemMasterID)
        {
            using (SqlConnection sqlConn = new SqlConnection(this.sDataBaseLocation))
            {
                sqlConn.Open();
                return LineItemMasterExists(LineItemMasterID, sqlConn);
            }
        }

        /// <summary>
        /// Returns true as soon as one matching row can be read. The reader is closed before
        /// returning, so the caller's connection is free for its next command.
        /// </summary>
        public bool LineItemMasterExists(Guid LineItemMasterID, SqlConnection pplusConn)
        {
            bool retValue = false;
            SqlCommand cmd = new SqlCommand("Select LineItemMasterID from LineItemMaster where LineItemMasterid = @LineItemMasterID", pplusConn)
            {
                CommandTimeout = CommandTimeOut,
                CommandType = CommandType.Text
            };
            cmd.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
            SqlDataReader dataReader = cmd.ExecuteReader();

            if (dataReader.Read())
            {
                retValue = true;
            }

            dataReader.Close();
            return retValue;
        }

        /// <summary>
        /// Loads the stored rows for a master, in the form SaveLineItem compares against. With
        /// onlyIDs set, only the two ID columns are read, and every other field keeps the value
        /// LineItemExistingData starts with.
        /// </summary>
        private List<LineItemExistingData> GetExistingLineItems(Guid lineItemMasterID, SqlConnection conn, bool onlyIDs)
        {
            List<LineItemExistingData> results = new List<LineItemExistingData>();
            string sql;
            if (HasDeferredConversionCompleted(DeferredConversion.LineItemIDInt, conn))
            {
                sql = @"SELECT LineItemID, LineItemIDInt";
            }
            else
            {
                // Before the conversion has completed, a NULL placeholder keeps LineItemIDInt at
                // ordinal 1, so the reader indexes below stay the same either way. With onlyIDs
                // false, the text becomes SELECT LineItemID, NULL AS LineItemIDInt, CanceledTiny,
                // ... FROM LineItems WHERE LineItemMasterID = @LineItemMasterID.
                sql = @"SELECT LineItemID, NULL AS LineItemIDInt";
            }
            if (!onlyIDs)
            {
                sql += ", CanceledTiny, ManufacturingStatus, UnitDrawingHashCode, UnitDrawingHashCodeCheckDigit, CreatedByInternalUser";
            }
            sql += " FROM LineItems WHERE LineItemMasterID = @LineItemMasterID";
            using (
                SqlCommand cmd = CreateCommand(
                    conn,
                    sql,
                    CommandType.Text))
            {
                cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Every row read here marks the line as existing, and that flag is what
                        // switches SaveLineItem to the update path.
                        LineItemExistingData prior = new LineItemExistingData(reader.GetGuid(0))
                        {
                            LineExists = true,
                            LineItemIDInt = reader.IsDBNull(1) ? (long?)null : reader.GetInt64(1)
                        };
                        if (!onlyIDs)
                        {
                           // A NULL status becomes 0 before the enum cast. Convert.ToInt32 accepts
                           // any numeric column type, where GetInt32 would require an int column.
                           prior.Canceled = (CanceledStatus)(reader.IsDBNull(2) ? 0 : Convert.ToInt32(reader[2]));
                           prior.ManufacturingStatus = (ScheduledStatus)(reader.IsDBNull(3) ? 0 : Convert.ToInt32(reader[3]));
                           prior.UnitDrawingHashCode = (reader.IsDBNull(4) ? (string)null : reader.GetString(4));
                           // GetString and GetInt32 need the columns to be exactly varchar-like
                           // and int. Any other type throws InvalidCastException.
                           prior.UnitDrawingHashCodeCheckDigit = (reader.IsDBNull(5) ? 0 : reader.GetInt32(5));
                           prior.CreatedByInternalUser = (reader.IsDBNull(6) ? (bool?)null : Convert.ToBoolean(reader[6]));
                        }
                        results.Add(prior);
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Deletes the row with this ID. Zero affected rows is not checked and raises no error.
        /// </summary>
        private void DeleteFaxQueueSecondary(Guid FaxQueueID, SqlConnection pplusConn)
        {
            SqlCommand cmd = new SqlCommand("delete from FaxQueueSecondary where ID = @ID", pplusConn);
            cmd.Parameters.AddWithValue("@ID", FaxQueueID);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Reads each row from the stored procedure into a status-ID object. No CommandTimeout is
        /// set, so SqlCommand's default of 30 seconds applies rather than CommandTimeOut.
        /// </summary>
        public AllPOLineItemStatusIDsForQuote GetAllPOLineItemStatusIDsForQuote(Guid QuoteID)
        {
            AllPOLineItemStatusIDsForQuote allIDs = new AllPOLineItemStatusIDsForQuote();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(
                        "GetAllPOLineItemStatusIDs",
                        conn))
                {
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    cmd.CommandType = CommandType.StoredProcedure;

                   using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // The -1 values passed to the constructor are overwritten right away.
                            // A NULL StatusCode1 or StatusCode2 makes Convert.ToInt32 throw.
                            POLineItemStatusCodeIDs POLstatus = new POLineItemStatusCodeIDs(-1, -1);
                            POLstatus.POLineItemID = (Guid)dr["POLineItemID"];
                            POLstatus.StatusCode1ID = Convert.ToInt32(dr["StatusCode1"]);
                            POLstatus.StatusCode2ID = Convert.ToInt32(dr["StatusCode2"]);
                            allIDs.Add(POLstatus);
                        }
                    }
                }
            }
            return allIDs;
        }

        #region Unit Wizard methods

        /// <summary>
        /// Passes a null LCID, which the overload below resolves.
        /// </summary>
        public override ConfiguratorStruct GetPKVersion(Guid ConfiguratorID, int PKVersion)
        {

            return GetPKVersion(ConfiguratorID, PKVersion, null);
        }

        /// <summary>
        /// Chooses the language. If a configuration exists with translated checking turned off,
        /// LCID becomes -1 and translations are ignored. Otherwise a null LCID takes the current
        /// culture, and an explicit LCID is kept.
        /// </summary>
        public override ConfiguratorStruct GetPKVersion(Guid ConfiguratorID, int PKVersion, int? LCID)
        {
            if (AppConfig != null && !AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                LCID = -1;
            }
            else if (LCID == null)
            {
                LCID = CultureInfo.CurrentCulture.LCID;
            }
            ConfiguratorStruct retStruct = null;
            SqlConnection conn = new SqlConnection();
            try
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                string cmdText;
                // -1 selects the query without the translation table. Only the other query has the
                // Translated columns, which is why every read of them below first checks LCID !=
                // -1.
                if (LCID == -1)
                {
                    cmdText = "Select Configurators.ConfiguratorID, " +
                        "ConfiguratorName, ConfiguratorType, AssemblyName, ClassName, LastUpdateCheck, TTL, " +
                        "Version, VersionID, Versions.PKVersion, WorkingPath, GlobalChanges, Preferences, " +
                        "localdataaccesstype, " +
                        "IncrementalPKType, CompiledPKDLLType " +
                        "FROM Configurators INNER JOIN " +
                        "Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID " +
                        "where Configurators.CurrentVersion = Versions.VersionID and Versions.Pkversion = @PKVersion order by fldorder";
                }
                else
                {
                    cmdText = "Select c.ConfiguratorID, c.ConfiguratorName, c.ConfiguratorType, c.AssemblyName, c.ClassName, c.LastUpdateCheck, c.TTL, ";
                        cmdText +=  "v.Version, v.VersionID, v.PKVersion, v.WorkingPath, c.GlobalChanges, tpg.GlobalChanges AS TranslatedGlobalChanges, c.Preferences, tpg.Preferences AS TranslatedPreferences, ";
                        cmdText +=  "v.localdataaccesstype, v.IncrementalPKType, v.CompiledPKDLLType ";
                        cmdText +=   "FROM Configurators c INNER JOIN Versions v ON c.ConfiguratorID = v.ConfiguratorID ";
                        cmdText +=   " LEFT JOIN TranslatedPrefsAndGCs tpg";
                        cmdText +=   " ON tpg.ConfiguratorID = c.ConfiguratorID AND tpg.LCID = @LCID";
                        cmdText += " WHERE c.CurrentVersion = v.VersionID and v.Pkversion = @PKVersion";
                        cmdText += " ORDER BY c.fldorder";

                }

                SqlCommand cmd = new SqlCommand(
                    cmdText,
                    conn);
                cmd.CommandType = CommandType.Text;
                cmd.CommandTimeout = CommandTimeOut;
                // PKVersion is sent as a string, so SQL Server converts it for the comparison.
                // @LCID is added even when the first query does not use it.
                cmd.Parameters.AddWithValue("@PKVersion", PKVersion.ToString());
                cmd.Parameters.AddWithValue("@LCID", LCID);
                SqlDataReader dr = cmd.ExecuteReader();
                // The query returns every configurator at this PKVersion, and the ID filter runs
                // here in code. If several rows matched, the last one would win, and each match
                // would trigger the two extra lookups.
                while (dr.Read())
                {
                    if ((Guid)dr["ConfiguratorID"] == ConfiguratorID)
                    {
                        retStruct = new ConfiguratorStruct();
                        retStruct.AssemblyName = (string)dr["AssemblyName"];
                        retStruct.ClassName = (string)dr["ClassName"];
                        retStruct.ConfiguratorID = (Guid)dr["ConfiguratorID"];
                        retStruct.ConfiguratorName = (string)dr["ConfiguratorName"];
                        // These casts throw if the column is NULL. Only IncrementalPKType,
                        // CompiledPKDLLType and LocalDataAccessType are guarded.
                        retStruct.LastUpdateCheck = (DateTime)dr["LastUpdateCheck"];
                        retStruct.TTL = (int)dr["TTL"];
                        retStruct.VersionNumber = (int)dr["Version"];
                        retStruct.Version = (Guid)dr["VersionID"];
                        retStruct.WorkingPath = (string)dr["WorkingPath"];
                        retStruct.PKVersion = (int)dr["PkVersion"];
                        retStruct.ConfiguratorType = (int)dr["ConfiguratorType"];
                        if (dr["IncrementalPKType"] != DBNull.Value)
                            retStruct.IncrementalPKType = (int)dr["IncrementalPKType"];
                        if (dr["CompiledPKDLLType"] != DBNull.Value)
                            retStruct.CompiledPKDLLType = (int)dr["CompiledPKDLLType"];
                        if (dr["LocalDataAccessType"] != DBNull.Value)
                            retStruct.LocalDataAccessType = (int)dr["LocalDataAccessType"];
                        // GetPKVersionXML opens a second connection, so it can run while this
                        // reader is still open.
                        retStruct.PKVersionXML = GetPKVersionXML(retStruct.ConfiguratorType, retStruct.PKVersion);
                        retStruct.BrandPKVersionInformation = GetBrandPKVersions(retStruct.ConfiguratorType, retStruct.PKVersion);
                        retStruct.BrandIDs = new List<int>(retStruct.BrandPKVersionInformation.Keys);

                        // Translated text is used only when it is non-NULL and non-empty. With
                        // LCID 1036 and an empty translated value, the base GlobalChanges is used,
                        // and if that is NULL too the value becomes an empty string.
                        if (LCID != -1 && dr["TranslatedGlobalChanges"] != DBNull.Value && dr["TranslatedGlobalChanges"].ToString() != "")
                        {
                            retStruct.GlobalChanges = (string)dr["TranslatedGlobalChanges"];
                        }
                        else if (dr["GlobalChanges"] != DBNull.Value)
                            retStruct.GlobalChanges = (string)dr["GlobalChanges"];
                        else
                            retStruct.GlobalChanges = "";
                        if (LCID != -1 && dr["TranslatedPreferences"] != DBNull.Value && dr["TranslatedPreferences"].ToString() != "")
                        {
                            retStruct.Preferences = (string)dr["TranslatedPreferences"];
                        }
                        else if (dr["Preferences"] != DBNull.Value)
                            retStruct.Preferences = (string)dr["Preferences"];
                        else
                            retStruct.Preferences = "";

                    }
                }
                dr.Close();
                conn.Close();
            }
            finally
            {
                // Disposal in finally releases the connection even when a cast or query throws
                // partway through.
                if (conn != null) ((IDisposable)conn).Dispose();
            }
            return retStruct;
        }

        public override string GetPKVersionXML(int ConfiguratorType, int PKVersion)
        {
            using (SqlConnection sqlConn = new SqlConnection())
            {
                sqlConn.ConnectionString = this.sDataBaseLocation;
                sqlConn.Open();
                return GetPKVersionXML(ConfiguratorType, PKVersion, sqlConn);
            }
        }

        /// <summary>
        /// Returns the DLL list XML from the first matching row. It returns an empty string both
        /// when no row matches and when the value is NULL.
        /// </summary>
        private string GetPKVersionXML(int ConfiguratorType, int PKVersion, SqlConnection conn)
        {
            string cmdText = "select DLLListXML from PKDLLList where ConfiguratorType = @ConfiguratorType and " +
                 "PKVersion = @PKVersion";
            using (SqlCommand cmd = new SqlCommand(cmdText,
                conn))
            {
                cmd.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                cmd.Parameters.AddWithValue("@PKVersion", PKVersion);
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read() && !dr.IsDBNull(0))
                        return dr.GetString(0);
                }
            }
            return string.Empty;
        }

        public override List<int> GetBrandIDs(int ConfiguratorType, int PKVersion)
        {
            List<int> brandIDs = new List<int>();
            // Only configurator type 0 is looked up. Any other type returns an empty list without
            // touching the database.
            if (ConfiguratorType == 0)
            {
                string cmdText = "SELECT BrandID FROM BrandVersions WHERE ConfiguratorType = @ConfiguratorType and " +
                    "PKVersion = @PKVersion";
                using (SqlConnection sqlConn = new SqlConnection())
                {
                    sqlConn.ConnectionString = this.sDataBaseLocation;
                    sqlConn.Open();
                    using (SqlCommand cmd = new SqlCommand(cmdText, sqlConn))
                    {
                        cmd.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                        cmd.Parameters.AddWithValue("@PKVersion", PKVersion);
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            // Every matching row is read, and NULL brand IDs are skipped.
                            while (dr.Read())
                            {
                                if (!dr.IsDBNull(0))
                                    brandIDs.Add(dr.GetInt32(0));
                            }
                            dr.Close();
                            sqlConn.Close();
                        }
                    }
                }
            }
            return brandIDs;
        }

        /// <summary>
        /// Returns each distinct BrandID across all configurator types and versions, skipping NULL.
        /// The int cast needs the column to be an int.
        /// </summary>
        public override List<int> GetBrandIDs()
        {
            var result = new List<int>();
            using (var connection = GetSqlConnection())
            {
                using (var command = new SqlCommand("SELECT DISTINCT BrandID FROM BrandVersions", connection))
                {
                    var reader = command.ExecuteReader();
                    while (reader.Read())
                    {
                        if (reader.IsDBNull(0) == false)
                        {
                            result.Add((int)reader["BrandID"]);
                        }
                    }
                    reader.Close();
                }
            }
            return result;
        }
        #endregion
    }
}
