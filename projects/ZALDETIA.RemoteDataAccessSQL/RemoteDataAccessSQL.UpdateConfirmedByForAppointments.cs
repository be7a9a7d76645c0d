using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using System.Transactions;
using System.Linq;
using System.Collections.Generic;
using System.Globalization;
using Newtonsoft.Json;
using CommonQuotation = TormeVex.Quotation;
using WeltaRia.Log;
using ResourceSchedulingClassLibrary;
using ParadigmPlusWebCommon = WeltaRia.WebCommon;
#pragma warning disable 612, 618
namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        public override void UpdateConfirmedByForAppointments(string appointmentIDs, System.Guid userID)
        {
            m_oResourceSchedulingDataAccess.UpdateConfirmedByForAppointments(appointmentIDs, userID);
        }

        #region >> Service Scheduler <<

        /// <summary>
        /// Methid to get the quote details corresponding to the scheduled tasks.
        /// </summary>
        /// <param name="SearchParameters">The search parameters object used for searching.</param>
        /// <returns>The data table containing quote details corresponding to the scheduled task.</returns>
        public override DataTable GetQuoteTaskSearchResults(AppointmentSearchFilter SearchParameters)
        {
            return m_oResourceSchedulingDataAccess.GetQuoteTaskSearchResults(SearchParameters);
        }

        /// <summary>
        /// Method to get the list of clients corresponding to scheduled tasks.
        /// </summary>
        /// <returns>Data table containing the list of clients.</returns>
        public override DataTable GetClientsForScheduledQuoteTasks()
        {
            return m_oResourceSchedulingDataAccess.GetClientsForScheduledQuoteTasks();
        }

        /// <summary>
        /// Method to get the across information about the quote and the service information.
        /// </summary>
        /// <param name="quoteWFTaskID">The QuoteWFTaskID corresponding to the service.</param>
        /// <param name="userContext">The userContext variable.</param>
        /// <returns>The ServiceInformation object containing the details.</returns>
        public override ServiceInformation GetScheduledTaskQuoteDetails(int quoteWFTaskID, int userContext)
        {
            return m_oResourceSchedulingDataAccess.GetScheduledTaskQuoteDetails(quoteWFTaskID, userContext);
        }

        /// <summary>
        /// Method to set the historical information of a quote into the passed in data table.
        /// </summary>
        /// <param name="quoteTaskID">The quotetaskid for which historical details need to be found out.</param>
        /// <param name="historicalInfo">The reference to the data table to be filled with the historical info.</param>
        public override void GetScheduledQuoteTaskHistory(int quoteTaskID, ref DataTable historicalInfo)
        {
            m_oResourceSchedulingDataAccess.GetScheduledQuoteTaskHistory(quoteTaskID, ref historicalInfo);
        }

        /// <summary>
        /// Method to get the resource scheduling search result basic information for a quote.
        /// </summary>
        /// <param name="quoteID">The ID of the quote.</param>
        /// <param name="connection">The sql connection to execute queries against(incase we want to operate on a transaction).</param>
        /// <returns>The data table containing the search results. This is basically the same query used for getting the search results for a normal resource scheduling search task. </returns>
        public override DataTable GetResourceSchedulingSearchResultInfoForQuote(Guid quoteID, SqlConnection connection)
        {
            return m_oResourceSchedulingDataAccess.GetResourceSchedulingSearchResultInfoForQuote(quoteID, connection);
        }
        #endregion
        /// <summary>
        /// Method to update the price protection status on the Quote level.
        /// </summary>
        /// <param name="quote">Quote containing the information on the status on price protection.</param>
        public bool UpdatePriceProtectionStatus(CommonQuotation.clsQuotation quote)
        {
            // Saves only the price protection fields; the dev fund fields are left out of the
            // call.
            return this.UpdatePriceProtectionAndDevFundStatuses(quote, true, false);
        }

        /// <summary>
        /// Updates the PriceProtectionAndDevFundStatus.
        /// </summary>
        /// <param name="oQuote">Quote containing the information on the status on price protection.</param>
        /// <param name="SavePriceProtectionStatusSpecifically">Indicates whether or not we should save the PriceProtectionStatus.</param>
        /// <param name="SaveDevFundSpecifically">Indicates whether or not we should save the DevFund Status.</param>
        /// <returns>True if updated successfully, False if not.</returns>
        public bool UpdatePriceProtectionAndDevFundStatuses(CommonQuotation.clsQuotation oQuote,
                                                            bool SavePriceProtectionStatusSpecifically, bool SaveDevFundSpecifically)
        {
            var bSuccessfullyUpdated = false;
            using (var oSqlConnection = this.GetSqlConnection())
            {
                using (var oCmd = new SqlCommand("UpdatePriceProtectionAndDevFundStatus", oSqlConnection))
                {
                    oCmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@QuoteID", oQuote.QuotationID);
                    // When a flag is false its parameters are not sent at all, so the stored
                    // procedure sees its own defaults for them; with both flags false only
                    // @QuoteID is passed.
                    if (SavePriceProtectionStatusSpecifically)
                    {
                        oCmd.Parameters.AddWithValue("@PriceProtectionStatus", Convert.ToByte(oQuote.PriceProtectionStatus));
                        oCmd.Parameters.AddWithValue("@PriceProtection", oQuote.PriceProtection);
                        oCmd.Parameters.AddWithValue("@PriceProtectionDate", oQuote.PriceProtectionDate);
                    }
                    if (SaveDevFundSpecifically)
                    {
                        oCmd.Parameters.AddWithValue("@DevFundStatus", Convert.ToByte(oQuote.DevFundStatus));
                        // DateTime.MinValue stands for "no date" on the quote and is stored as
                        // NULL rather than as a real date.
                        if (oQuote.DevFundDate != DateTime.MinValue)
                        {
                            oCmd.Parameters.AddWithValue("@DevFundDate", oQuote.DevFundDate);
                        }
                        else
                        {
                            oCmd.Parameters.AddWithValue("@DevFundDate", DBNull.Value);
                        }
                        oCmd.Parameters.AddWithValue("@DevFundEst", oQuote.DevFundEst);

                        // TFS#15389 - Custom stored procedure that needs to be executed as part of update of 
                        // the PriceProtectionAndDevFundStatus status.
                        if (this.AppConfig != null && this.AppConfig.CustomStoredProcedureToExecuteOnSQLSave != string.Empty)
                        {
                            this.ExecuteCustomStoredProcedureOnSQLSave(oQuote, oSqlConnection);
                        }
                    }

                    // Success means exactly one row affected; zero rows (unknown quote) or several
                    // rows both return false and skip the last-update stamp and download message
                    // below.
                    bSuccessfullyUpdated = (oCmd.ExecuteNonQuery() == 1);
                }
            }
            
            // The last-update time and download message are posted only after the connection is
            // disposed, and only for a successful update, so a failed save leaves both untouched.
            if (bSuccessfullyUpdated)
            {
                this.SetLastUpdateTime(oQuote.QuotationID, this.GetServerTime(), nameof(UpdatePriceProtectionAndDevFundStatuses));
                this.PostDownloadQuoteMessage(oQuote.QuotationID);
            }

            return bSuccessfullyUpdated;
        }

        /// <summary>
        /// Returns a list of all PKConformanceRules in the database
        /// </summary>
        /// <param name="activeOnly">If true, only returns active PKConformanceRules</param>
        /// <param name="context">Indicates where PKConformanceRules will be used</param>
        /// <returns></returns>
        public override TormeVex.PKConformanceRules.PKConformanceRuleList GetPKConformanceRules(bool activeOnly, TormeVex.PKConformanceRules.AvailableRuleContexts context)
        {
            TormeVex.PKConformanceRules.PKConformanceRuleList PKConformanceRules = new TormeVex.PKConformanceRules.PKConformanceRuleList();

            using (SqlConnection cn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("dbo.GetPKConformanceRules", cn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@ActiveOnly", activeOnly);

                //append the context
                switch (context)
                {
                    case CommonLibrary.PKConformanceRules.AvailableRuleContexts.PKDatabaseRules:
                        cmd.Parameters.AddWithValue("@ForPKDatabase", true);
                        break;

                    case CommonLibrary.PKConformanceRules.AvailableRuleContexts.PKTestRules:
                        cmd.Parameters.AddWithValue("@ForPKTests", true);
                        break;

                    case CommonLibrary.PKConformanceRules.AvailableRuleContexts.UnitTestRules:
                        cmd.Parameters.AddWithValue("@ForUnitTests", true);
                        break;
                }

                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        TormeVex.PKConformanceRules.PKConformanceRule rule = new TormeVex.PKConformanceRules.PKConformanceRule();

                        rule.FillFromDataReader(dr);
                        // Opens a separate connection per rule while this reader is still open, so
                        // a rule list of N rows costs N extra round trips; rule.ID must be set by
                        // FillFromDataReader or .Value throws.
                        rule.Parameters = GetPKConformanceRuleParameters(rule.ID.Value);

                        PKConformanceRules.Add(rule);
                    }
                }
            }

            return PKConformanceRules;
        }

        /// <summary>
        /// Returns all the parameters for the given PKConformanceRuleID
        /// </summary>
        /// <param name="PKConformanceRuleID">The ID of the rule to return the parameters for</param>
        /// <returns></returns>
        private TormeVex.PKConformanceRules.PKConformanceRuleParameterList GetPKConformanceRuleParameters(int PKConformanceRuleID)
        {
            TormeVex.PKConformanceRules.PKConformanceRuleParameterList parameters = new TormeVex.PKConformanceRules.PKConformanceRuleParameterList();

            using (SqlConnection cn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("GetPKConformanceRuleParametersForRule", cn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@PKConformanceRuleID", PKConformanceRuleID);

                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        TormeVex.PKConformanceRules.PKConformanceRuleParameter parameter = new TormeVex.PKConformanceRules.PKConformanceRuleParameter();

                        parameter.FillFromDataReader(dr);

                        parameters.Add(parameter);
                    }
                }
            }

            return parameters;
        }
        /// <summary>
        /// Returns a collection of all the ActiveReports that are PKTestReports and that have the Active property set to true
        /// </summary>
        /// <returns></returns>
        public override TormeVex.ActiveReportList GetAllPKTestActiveReports()
        {
            return GetAllActiveReportsByStoredProcedure("GetAllPKTestActiveReports");
        }

        /// <summary>
        /// Returns all the ActiveReports that are UnitTests as well as the ActiveReport associated with the configurator... that is the SalesMessageViewer
        /// </summary>
        /// <returns></returns>
        public override TormeVex.ActiveReportList GetAllUnitTestActiveReports()
        {
            return GetAllActiveReportsByStoredProcedure("GetAllUnitTestActiveReports");
        }

        /// <summary>
        /// Returns all the active reports for hte given Stored Procedure
        /// </summary>
        /// <param name="StoredProcedure"></param>
        /// <returns></returns>
        private TormeVex.ActiveReportList GetAllActiveReportsByStoredProcedure(string StoredProcedure)
        {
            TormeVex.ActiveReportList activeReports = new TormeVex.ActiveReportList();

            using (SqlConnection cn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand(StoredProcedure, cn))
            {
                cmd.CommandType = CommandType.StoredProcedure;

                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        TormeVex.ActiveReport report = new TormeVex.ActiveReport();

                        report.ID = Convert.ToString(dr["ReportID"]);
                        report.Name = Convert.ToString(dr["Name"]);
                        report.Description = Convert.ToString(dr["Description"]);
                        report.Definition = Convert.ToString(dr["XMLDefinition"]);
                        report.RecordSetPattern = Convert.ToString(dr["RecordSetPattern"]);
                        report.SubReport = Convert.ToBoolean(dr["SubReport"]);

                        // A NULL or whitespace-only options column leaves ReportOptionsXml at its
                        // default rather than setting it to an empty string.
                        if (dr["ReportOptionsXML"] != DBNull.Value && dr["ReportOptionsXML"].ToString().Trim().Length > 0)
                        {
                            report.ReportOptionsXml = dr["ReportOptionsXML"].ToString().Trim();
                        }

                        object o = dr["LayoutType"];
                        // A NULL LayoutType maps to Default; any other value is cast straight to
                        // the enum without a range check.
                        report.LayoutType = (o == DBNull.Value) ? CommonLibrary.ActiveReportLayoutType.Default : (CommonLibrary.ActiveReportLayoutType)Convert.ToInt32(o);

                        // If this active report uses the Responsive layout type, then it might have
                        // one or more script references attached to it.
                        if (report.LayoutType == CommonLibrary.ActiveReportLayoutType.Responsive)
                        {
                            // Script references are read only for Responsive layouts; any error
                            // reading the optional columns is swallowed, leaving whatever
                            // references were added before it.
                            try
                            {
                                report.ScriptReferences = new List<CommonLibrary.ScriptReference>();
                                if (dr["ScriptReference_Standard"] != DBNull.Value)
                                {
                                    report.ScriptReferences.Add(new CommonLibrary.ScriptReference() { FileName = dr["ScriptReference_Standard"].ToString(), ScriptReferenceType = CommonLibrary.ScriptReferenceType.Standard });
                                }

                                if (dr["ScriptReference_Custom"] != DBNull.Value)
                                {
                                    report.ScriptReferences.Add(new CommonLibrary.ScriptReference() { FileName = dr["ScriptReference_Custom"].ToString(), ScriptReferenceType = CommonLibrary.ScriptReferenceType.Custom });
                                }
                            }
                            catch { }
                        }

                        activeReports.Add(report);
                    }
                }
            }

            return activeReports;
        }

        /// <summary>
        /// Returns the ShipDateExclusions for the given quote
        /// </summary>
        /// <param name="quoteID">The ID of the quote to find the Ship Date Exclusions for</param>
        /// <returns></returns>
        private CommonLibrary.ShipDateExclusionDictionary GetShipDateExclusionsForQuote(Guid quoteID, SqlConnection connection)
        {
            CommonLibrary.ShipDateExclusionDictionary shipDateExclusionsForQuote = new CommonLibrary.ShipDateExclusionDictionary();

            using (SqlCommand cmd = new SqlCommand("dbo.GetShipDateExclusionsForQuote", connection))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);

                //Stores the list of ship dates - ID pairs coming from the database. Need this so we can then get messages for each excluded date...   tried a datatable but too slow.  Dictionary seemed to perform much better.
                Dictionary<long, DateTime> quoteShipDateExclusionIDs = new Dictionary<long, DateTime>();

                //First step is to load all the ship date exclusions for the quote
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        long id = (long)dr["ID"];
                        DateTime shipDate = (DateTime)dr["ShipDate"];

                        //store the id and ship date in the key value pair so we can then get the message list for that ship date
                        quoteShipDateExclusionIDs.Add(id, shipDate);


                        if (!shipDateExclusionsForQuote.ContainsKey(shipDate))
                        {
                            // Create new list of messages for this ship date
                            shipDateExclusionsForQuote.Add(shipDate, new CommonLibrary.ShipDateExclusionMessageList());
                        }
                    }
                }

                //Next we iterate over all ship dates and load the messages
                cmd.CommandText = "dbo.GetMessagesForQuoteShipDateExclusion";
                // Parameters are cleared and re-added because the same command object is reused
                // with a different procedure and parameter.
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@QuoteShipDateExclusionID", SqlDbType.BigInt);


                foreach (long quoteShipDateExclusionID in quoteShipDateExclusionIDs.Keys)
                {
                    DateTime shipDate = quoteShipDateExclusionIDs[quoteShipDateExclusionID];

                    //Preparing to execute message SP...
                    cmd.Parameters["@QuoteShipDateExclusionID"].Value = quoteShipDateExclusionID;

                    //Load this ship date exclusions messages...
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // ExclusionType
                            // 1 - ShipDateRelatedMessage (ShipDateError)
                            // 2 - MissingModelMessage
                            byte exclusionType = (byte)dr["ExclusionType"];
                            // Message XML is stored compressed and must be unzipped before the
                            // message object can deserialize it.
                            string messageXml = CommonLibrary.Zip.UnZipData((byte[])dr["MessageXMLComp"]);

                            CommonLibrary.AShipDateExclusionMessage oShipDateExclusionMessage = CommonLibrary.ShipDateExclusionsStatic.CreateShipDateExclusionMessage(
                                (CommonLibrary.ShipDateExclusionTypes)exclusionType); // Will be either ShipDateError or MissingModelError

                            // The message ID is kept because the next pass uses it to fetch the
                            // line items for this message.
                            oShipDateExclusionMessage.ID = (long)dr["ID"];
                            oShipDateExclusionMessage.LoadExtendedSerialization(messageXml);

                            shipDateExclusionsForQuote[shipDate].Add(oShipDateExclusionMessage);
                        }
                    }
                }

                // load the line item ids for the persisted Ship Date Exclusion Messages
                // Preparing to execute message SP...
                cmd.CommandText = "dbo.GetLineItemsForQuoteShipDateExclusionMessage";
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@QuoteShipDateExclusionMessageID", SqlDbType.BigInt);
                foreach (CommonLibrary.ShipDateExclusionMessageList shipDateExclusionMessageList in shipDateExclusionsForQuote.Values)
                {
                    foreach (CommonLibrary.AShipDateExclusionMessage oShipDateExclusionMessage in shipDateExclusionMessageList)
                    {
                        cmd.Parameters["@QuoteShipDateExclusionMessageID"].Value = oShipDateExclusionMessage.ID;

                        //Load this ship date exclusions messages...
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                oShipDateExclusionMessage.LineItemIDs.Add((Guid)dr["LineItemID"]);
                            }
                        }
                    }
                }
            }

            return shipDateExclusionsForQuote;
        }


        /// <summary>
        /// Deletes all quote ship date exclusions associated with the given line item
        /// </summary>
        /// <param name="lineItemID">The ID of the line item to delete the QuoteShipDateExclusionMessages for</param>
        private void DeleteLineItemQuoteShipDateExclusionMessages(Guid lineItemID, SqlConnection connection)
        {
            using (SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemQuoteShipDateExclusionMessages", connection))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmd.Parameters.AddWithValue("@LineItemID", lineItemID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Retrieves the transformation pk info.
        /// </summary>
        /// <returns>TransformationPKInfoList</returns>
        public override TormeVex.Brands.TransformationPKInfoList GetTransformationPKInfo()
        {
            var transformationPKInfo = new TormeVex.Brands.TransformationPKInfoList();
            // Only rows for configurator type 0 flagged as transformation releases are returned.
            var sqlQuery = "SELECT * FROM SynchronizedPKBrandVersionInfo WHERE ConfiguratorType = 0 AND IsTransformationRelease = 1"; // 0 (CPQ); 1 (DBE)
            using (var connection = this.GetSqlConnection())
            using (var sqlCmd = new SqlCommand(sqlQuery, connection))
            using (var reader = sqlCmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    var info = new TormeVex.Brands.TransformationPKInfo();
                    info.PKVersion = Convert.ToInt32(reader["PKVersion"]);
                    info.BrandID = Convert.ToInt32(reader["BrandID"]);
                    info.IsTransformationRelease = Convert.ToBoolean(reader["IsTransformationRelease"]);
                    info.DateReleased = (DateTime)reader["DateReleased"];
                    transformationPKInfo.Add(info);
                }
                reader.Close();
            }
            return transformationPKInfo;
        }

        /// <summary>
        /// Retrieves the Attribute Sign-Off Disclaimer from the server.
        /// </summary>
        /// <returns>Returns the Attribute Sign_Off Disclaimer</returns>
        public override string GetAttributeSignOffDisclaimer()
        {
            string sSignOffDisclaimer = string.Empty;
            // Determine DisclaimerExists
            using (SqlConnection cn = this.GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("AttributeSignOffDisclaimerGet", cn))
            {
                cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmd.CommandType = CommandType.StoredProcedure;
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    // Only the first column of the first row is read; no row or a NULL value
                    // yields an empty string.
                    if (dr.Read() && !dr.IsDBNull(0))
                    {
                        sSignOffDisclaimer = dr.GetString(0);
                    }
                }
            }

            return sSignOffDisclaimer;
        }

        /// <summary>
        /// Saves the AttributeSignOff disclaimer on the server.
        /// </summary>
        /// <param name="signOffDisclaimer">The AttributeSignOff Disclaimer.</param>
        public override void SaveAttributeSignOffDisclaimer(string signOffDisclaimer)
        {
            using (SqlConnection cn = this.GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("AttributeSignOffDisclaimerSave", cn))
            {
                cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@SignOffDisclaimer", signOffDisclaimer);
                cmd.ExecuteNonQuery();

                // Touches the users' last server update after saving so clients pick up the
                // changed disclaimer.
                this.UpdateUsersLastServerUpdate(cn, true);
            }
        }

        /// <summary>
        /// Deletes the Attribute SignOff Disclaimer
        /// </summary>
        public override void DeleteAttributeSignOffDisclaimer()
        {
            using (SqlConnection cn = this.GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("AttributeSignOffDisclaimerDelete", cn))
            {
                cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.ExecuteNonQuery();

                // Touches the users' last server update after deleting so clients pick up the
                // removal.
                this.UpdateUsersLastServerUpdate(cn, true);
            }
        }

        /// <summary>
        /// Gets the Status of the Client.
        /// </summary>
        /// <param name="ClientID">ID of the client.</param>
        /// <returns>A StatusType result.</returns>
        public override TormeVex.StatusTypes GetClientStatus(Guid ClientID)
        {
            // A client with no row or a NULL status is reported as Active.
            TormeVex.StatusTypes cStatus = TormeVex.StatusTypes.Active;
            string sSQL = "dbo.GetClientStatus";

            // Opens its own connection from the stored connection string instead of
            // GetSqlConnection.
            using (SqlConnection cn = new SqlConnection(this.sDataBaseLocation))
            {
                cn.Open();
                using (SqlCommand cmd = new SqlCommand(sSQL, cn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    object oResult = cmd.ExecuteScalar();
                    if (oResult != null && oResult != DBNull.Value)
                    {
                        cStatus = (TormeVex.StatusTypes)Convert.ToInt32(oResult);
                    }
                }
            }

            return cStatus;
        }

        /// <summary>
        /// Returns a list of groups that a user is a member of.
        /// </summary>
        /// <param name="UserID">ID of the user to get groups for.</param>
        /// <param name="PassWord">Password of the user.</param>
        /// <returns>GroupList of groups the user is a member of.</returns>
        public override TormeVex.GroupList GetGroups(Guid UserID, string PassWord)
        {
            TormeVex.GroupList groups = new TormeVex.GroupList();

            using (SqlConnection sqlConnection = this.GetSqlConnection())
            {
                try
                {
                    byte[] bytSalt = null;
                    byte[] bytHashedValue = null;

                    // Get the Salt for this user from the database
                    bytSalt = GetSavedSaltForUser(UserID, sqlConnection);
                    // With no saved salt the hashed value stays null and is passed as a null
                    // parameter to GetGroups.
                    if (bytSalt != null)
                    {
                        WeltaRia.WebCommon.Encryption.Data saltData = new WeltaRia.WebCommon.Encryption.Data(bytSalt);
                        // The password is encoded, then hashed with SHA256 together with the saved
                        // salt, and the hash is what GetGroups compares.
                        var passwordData = WeltaRia.WebCommon.Encryption.Data.EncodeAsCodePage1252OrUTF8BasedOnData(PassWord);
                        bytHashedValue = new WeltaRia.WebCommon.Encryption.Hash(WeltaRia.WebCommon.Encryption.Hash.Provider.SHA256)
                            .Calculate(passwordData, saltData)
                            .Bytes;
                    }

                    using (SqlCommand cmd = new SqlCommand("dbo.GetGroups", sqlConnection))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@UserID", UserID.ToString());
                        cmd.Parameters.AddWithValue("@CheckPassword", false);  // obsolete, now done thru salted and hashed checking
                        cmd.Parameters.AddWithValue("@HashedPassword", bytHashedValue);

                        TormeVex.Group g;
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.HasRows)
                            {
                                while (dr.Read())
                                {
                                    g = new TormeVex.Group();

                                    g.CanEditXML = (int)dr["groupCanEditXML"];
                                    g.Description = (string)dr["groupDescription"];
                                    g.GroupID = (Guid)dr["groupId"];
                                    g.Name = (string)dr["groupName"];
                                    g.SecurityLevel = (int)dr["groupSecurityLevel"];
                                    g.SecurityXML = (string)dr["groupSecurityXML"];

                                    groups.Add(g);
                                }
                            }
                        }

                    }
                }
                catch (Exception ex)
                {
                    // The rethrown exception carries only message, source and stack trace text;
                    // the original exception type and inner exception are lost.
                    throw new Exception(ex.Message + ex.Source + ex.StackTrace);
                }
            }

            return groups;
        }

        /// <summary>
        /// Retrieves Preferences and Global Changes for all configurators
        /// </summary>
        /// <param name="Configurators">List of configurator GUIDs</param>
        /// <param name="PreferencesXML">List of preferences in XML format</param>
        /// <param name="GlobalChangesXML">List of global changes in XML format</param>
        /// <param name="GlobalSeriesChangesXML">List of series global changes in XML format</param>
        /// <param name="PreferencesLastUpdated">List of datetime pref was last updated</param>
        /// <param name="GlobalChangesLastUpdated">List of datetime gc was last updated</param>
        /// <param name="GlobalSeriesChangesLastUpdated">List of datetime series gc was last updated</param>
        public override void GetPreferencesGlobalChanges(out System.Guid[] Configurators, out string[] PreferencesXML, out string[] GlobalChangesXML, out string[] GlobalSeriesChangesXML,
            out DateTime[] PreferencesLastUpdated, out DateTime[] GlobalChangesLastUpdated, out DateTime[] GlobalSeriesChangesLastUpdated)
        {
            //collections to hold our return values
            List<System.Guid> conlist = new List<System.Guid>();
            List<string> prefxmllist = new List<string>();
            List<string> gcxmllist = new List<string>();
            List<string> sergcxmllist = new List<string>();

            List<DateTime> preflist = new List<DateTime>();
            List<DateTime> gctlist = new List<DateTime>();
            List<DateTime> sergctlist = new List<DateTime>();

            string sSerializedValue;
            DateTime dtNull;
            object oResult;

            using (SqlConnection cn = this.GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("dbo.GetPreferencesGlobalChanges", cn))
            {

                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                // @LCID is sent only when translated preferences checking is enabled, using the
                // current thread culture.
                if (this.AppConfig != null && this.AppConfig.CheckForTranslatedPrefsGlobalChanges == true)
                {
                    cmd.Parameters.AddWithValue("@LCID", System.Globalization.CultureInfo.CurrentCulture.LCID);
                }
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        conlist.Add((Guid)dr["ConfiguratorID"]);

                        sSerializedValue = dr["Preferences"].ToString();
                        prefxmllist.Add(sSerializedValue);

                        sSerializedValue = dr["GlobalChanges"].ToString();
                        gcxmllist.Add(sSerializedValue);

                        oResult = dr["GlobalChangesSeries"];
                        // A NULL series global change becomes an empty string, while Preferences
                        // and GlobalChanges use ToString, which also gives an empty string for
                        // DBNull.
                        if (oResult == null || oResult == DBNull.Value)
                        {
                            sSerializedValue = string.Empty;
                        }
                        else
                        {
                            sSerializedValue = oResult.ToString();
                        }
                        sergcxmllist.Add(sSerializedValue);

                        // These two dates are converted directly, so a NULL in either column
                        // throws instead of being defaulted.
                        preflist.Add(Convert.ToDateTime(dr["PrefLastUpdated"]));
                        gctlist.Add(Convert.ToDateTime(dr["GCLastUpdated"]));

                        oResult = dr["GCSLastUpdated"];
                        if (oResult == null || oResult == DBNull.Value)
                        {
                            // A missing series date is reported as DateTime.MinValue.
                            dtNull = DateTime.MinValue;
                        }
                        else
                        {
                            dtNull = Convert.ToDateTime(oResult);
                        }
                        sergctlist.Add(dtNull);
                    }
                }
            }

            // All seven arrays are filled row by row, so index i in each refers to the same
            // configurator.
            Configurators = conlist.ToArray();
            PreferencesXML = prefxmllist.ToArray();
            GlobalChangesXML = gcxmllist.ToArray();
            GlobalSeriesChangesXML = sergcxmllist.ToArray();

            PreferencesLastUpdated = preflist.ToArray();
            GlobalChangesLastUpdated = gctlist.ToArray();
            GlobalSeriesChangesLastUpdated = sergctlist.ToArray();
        }

        /// <summary>
        /// Retrieves Preferences and Global Changes for all configurators
        /// </summary>
        /// <param name="Configurators">List of configurator GUIDs</param>
        /// <param name="PreferencesXML">List of preferences in XML format</param>
        /// <param name="GlobalChangesXML">List of global changes in XML format</param>
        /// <param name="GlobalSeriesChangesXML">List of series global changes in XML format</param>
        /// <param name="PreferencesLastUpdated">List of datetime pref was last updated</param>
        /// <param name="PreferencesLCIDS">List of translated prefs lcids</param>
        /// <param name="GlobalChangesLCIDS">List of translated global changes lcids</param>
        /// <param name="GlobalChangesLastUpdated">List of datetime gc was last updated</param>
        /// <param name="GlobalSeriesChangesLastUpdated">List of datetime series gc was last updated</param>
        public override void GetPreferencesGlobalChangesTranslation(out System.Guid[] Configurators, out string[] PreferencesXML, out string[] GlobalChangesXML, out string[] GlobalSeriesChangesXML,
            out DateTime[] PreferencesLastUpdated, out DateTime[] GlobalChangesLastUpdated, out DateTime[] GlobalSeriesChangesLastUpdated, out int[] PreferencesLCIDS, out int[] GlobalChangesLCIDS)
        {

            // Loads the same data as the untranslated call, then adds LCIDs for the configurators
            // returned.
            GetPreferencesGlobalChanges(out Configurators, out PreferencesXML, out GlobalChangesXML, out GlobalSeriesChangesXML,
                                        out PreferencesLastUpdated, out GlobalChangesLastUpdated, out GlobalSeriesChangesLastUpdated);

            List<int> prefLCIDlist = new List<int>();
            List<int> gcLCIDlist = new List<int>();

            // With no configurators no query runs and both LCID arrays come back empty.
            if (Configurators.GetLength(0) > 0)
            {
                using (SqlConnection cn = this.GetSqlConnection())
                {
                    // Builds one named parameter per configurator; for three configurators
                    // sConfigParams becomes "@ConfiguratorID0,@ConfiguratorID1,@ConfiguratorID2".
                    // sConfigList is used only for logging.
                    string sConfigList = String.Format("'{0}'", Configurators[0]);
                    string sConfigParams = "@ConfiguratorID0";
                    for (int i = 1; i < Configurators.Count(); i++)
                    {
                        sConfigList += String.Format(",'{0}'", Configurators[i]);
                        sConfigParams += ",@ConfiguratorID" + i;
                    }

                    // AppConfig is checked for null here, like the checks in
                    // GetPreferencesGlobalChanges.
                    if (this.AppConfig != null && this.AppConfig.EnableConfiguratorPreferencesHashcodeLogging)
                    {
                        string sLogDir = System.Reflection.Assembly.GetAssembly(typeof(RemoteDataAccessSQL)).Location;
                        // Cuts the assembly path back to its folder, so the log file sits next to
                        // the assembly.
                        sLogDir = sLogDir.Substring(0, sLogDir.LastIndexOf("\\"));

                        LogUtility oLogUitlity = new LogUtility(sLogDir, "GlobalChangeError.log", false, WeltaRia.Log.LogUtility.ErrorSeverityLevel.Debug);
                        oLogUitlity.PostMessage("In RemoteDataAccessSQL.GetPreferencesGlobalChangesTranslation(), sConfigList='" + sConfigList + "'.");
                    }

                    // The LCID lists are not aligned with Configurators: each row returned adds
                    // one entry, so a configurator may contribute zero or several LCIDs.
                    using (SqlCommand lcidCmd = new SqlCommand("SELECT LCID FROM dbo.TranslatedPrefsAndGCs WHERE ConfiguratorID IN (" + sConfigParams + ")", cn))
                    {
                        for (int i = 0; i < Configurators.Length; i++)
                        {
                            lcidCmd.Parameters.AddWithValue("@ConfiguratorID" + i, Configurators[i]);
                        }

                        using (SqlDataReader lcidDR = lcidCmd.ExecuteReader())
                        {
                            while (lcidDR.Read())
                            {
                                prefLCIDlist.Add(Convert.ToInt32(lcidDR["LCID"]));
                            }
                        }
                    }
                    // Runs the same query again for the global changes list, so both LCID arrays
                    // hold the same values.
                    using (SqlCommand lcidCmd = new SqlCommand("SELECT LCID FROM dbo.TranslatedPrefsAndGCs WHERE ConfiguratorID IN (" + sConfigParams + ")", cn))
                    {
                        for (int i = 0; i < Configurators.Length; i++)
                        {
                            lcidCmd.Parameters.AddWithValue("@ConfiguratorID" + i, Configurators[i]);
                        }

                        using (SqlDataReader lcidDR = lcidCmd.ExecuteReader())
                        {
                            while (lcidDR.Read())
                            {
                                gcLCIDlist.Add(Convert.ToInt32(lcidDR["LCID"]));
                            }
                        }
                    }
                }
            }
            else
            {
                if (this.AppConfig != null && this.AppConfig.EnableConfiguratorPreferencesHashcodeLogging)
                {
                    string sLogDir = System.Reflection.Assembly.GetAssembly(typeof(RemoteDataAccessSQL)).Location;
                    sLogDir = sLogDir.Substring(0, sLogDir.LastIndexOf("\\"));

                    LogUtility oLogUitlity = new LogUtility(sLogDir, "GlobalChangeError.log", false, WeltaRia.Log.LogUtility.ErrorSeverityLevel.Debug);
                    oLogUitlity.PostMessage("In RemoteDataAccessSQL.GetPreferencesGlobalChangesTranslation(), the configurator length is zero.");
                }
            }

            PreferencesLCIDS = prefLCIDlist.ToArray();
            GlobalChangesLCIDS = gcLCIDlist.ToArray();
        }



        /// <summary>
        /// Returns the serialized list of Clients To Reports.
        /// </summary>
        /// <param name="ClientID">The client ID for which Clients To Reports has to be returned.</param>
        /// <returns>The Xml containing the association.</returns>
        public override string GetClientsToReports(Guid ClientID)
        {
            string sAssociations = string.Empty;

            using (SqlConnection cn = this.GetSqlConnection())
            {
                try
                {
                    StringBuilder sb = new StringBuilder();

                    using (XmlWriter writer = XmlWriter.Create(sb, TormeVex.XmlSettingHelper.GetSettings()))
                    {
                        using (SqlCommand cmd = new SqlCommand("dbo.GetClientsToReports", cn))
                        {
                            cmd.CommandType = System.Data.CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@ClientID", ClientID.ToString());
                            // Guid.Empty is sent as its own parameter for the procedure to compare
                            // against.
                            cmd.Parameters.AddWithValue("@EmptyGUID", Guid.Empty);

                            using (SqlDataReader dr = cmd.ExecuteReader())
                            {
                                // The root element is written even when no rows come back, giving
                                // an empty ClientsToReports element.
                                writer.WriteStartElement("ClientsToReports");
                                while (dr.Read())
                                {
                                    writer.WriteStartElement("ClientsToReport", null);
                                    writer.WriteStartElement("reportid", null);
                                    writer.WriteAttributeString("Value", System.Convert.ToString((Guid)dr["ReportID"]));
                                    writer.WriteEndElement();
                                    writer.WriteStartElement("clientid", null);
                                    writer.WriteAttributeString("Value", System.Convert.ToString((Guid)dr["ClientID"]));
                                    writer.WriteEndElement();
                                    writer.WriteEndElement();
                                }
                                writer.WriteEndElement();
                            }
                        }

                        // The writer is flushed and closed before reading the builder so the
                        // output is complete.
                        writer.Flush();
                        writer.Close();
                        sAssociations = sb.ToString();
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.Message + ex.Source + ex.StackTrace);
                }
            }

            return sAssociations;
        }

        /// <summary>
        /// Gets the Client-Reports association settings.
        /// </summary>
        /// <returns>XML containing the Client-Reports association settings.</returns>
        public override string GetClientsToReportsAssociationSetting()
        {
            string sReportAssociations = string.Empty;
            var reportAssociations = new ParadigmPlusWebCommon.ReportAssociations();
            using (SqlConnection cn = this.GetSqlConnection())
            {
                try
                {
                    using (SqlCommand cmd = new SqlCommand("GetClientsToReportsAssociationSetting", cn))
                    {
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        // The later assignment wins, so the procedure name runs as a text command;
                        // with no parameters, the name alone still runs the procedure.
                        cmd.CommandType = System.Data.CommandType.Text;
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var reportAssociation = new ParadigmPlusWebCommon.ReportAssociation();
                                reportAssociation.ReportID = reader.GetGuid(0);
                                // A NULL second column means the report has no associations; any
                                // non-NULL value counts as having them.
                                if (reader.IsDBNull(1))
                                {
                                    reportAssociation.HasAssoications = false;
                                }
                                else
                                {
                                    reportAssociation.HasAssoications = true;
                                }

                                reportAssociations.Add(reportAssociation);
                            }
                        }
                    }

                    // Convert the reportAssociations to XML.
                    sReportAssociations = reportAssociations.GetSerialization();
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.Message + ex.Source + ex.StackTrace);
                }
            }

            return sReportAssociations;
        }
    }
}
