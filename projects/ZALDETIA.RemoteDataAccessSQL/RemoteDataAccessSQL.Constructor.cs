/*
 * Sets up and tears down a SQL Server data access object, sends delete messages for removed
 * entities, and runs stored procedures for log, machine, user and dealer vendor data. Initialize
 * runs the base initialization, stores a copy of the connection string with Enlist turned off, and
 * creates the resource scheduling, stock unit and unit configuration helpers. Dispose frees the
 * stock unit helper and each per-vendor instance in m_oPKVendorClientDAs; ClearCache and
 * ClearPKCache pass the call on to those per-vendor instances only. Each query method opens its
 * own connection from sDataBaseLocation, runs one procedure, reads result columns by position into
 * display records and returns the list. Each delete sender builds a key type, a string key and a
 * relative API path and passes all three to SendDeleteMessage.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using SeparationMode = TormeVex.SeparationMode;
using TormeVex.NameValue;
using TormeVex.DealerVendor;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.User;
using ResourceSchedulingDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Constructor
        /// <summary>
        /// The stock unit helper is created here, not in Initialize, so Initialize can set it up
        /// and Dispose can free it on the same instance without building it again.
        /// </summary>
        public RemoteDataAccessSQL()
        {
            m_oSKUDataAccess = new SKURemoteDataAccessSQL(); // initialize a new object of the SKURemoteDataAccessSQL class
        }
        #endregion Constructor

        #region Fields
        private object m_oLockObject = new object();
        private object m_oUnitConfigHashLock = new object();
        
        private byte[] m_EncryptionKey = new byte[24];
        private byte[] m_EncryptionIV = new byte[24];
        
        /// <summary>
        /// Both caches start empty with each instance. With no comparer given, string keys are
        /// matched ordinally and case-sensitively, so "Abc" and "abc" are separate entries.
        /// </summary>
        private Dictionary<string, Guid> m_dicVersionIDs = new Dictionary<string, Guid>();
        private Dictionary<string, ConfiguratorStruct> m_dicVersionInfo = new Dictionary<string, ConfiguratorStruct>();


        /// <summary>
        /// For each contact, when forClient is true, the client-to-contact link delete is sent
        /// before the delete for the contact itself, so per contact the order is link, then
        /// contact. When forClient is false, only contact deletes go out. An empty list sends
        /// nothing. Both messages use the contact ID as their key, and clientID appears only in the
        /// link path's query string.
        /// </summary>
        public void SendClientContactsDelete(ClientContactList contacts, bool forClient, Guid clientID)
        {
            foreach (ClientContact oClientContact in contacts)
            {
                if (forClient)
                {
                    SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientContactClient, oClientContact.ClientContactID.ToString(), string.Format("fenmero/v1/clienttoclientcontact?clientId={0}&clientContactId={1}", clientID, oClientContact.ClientContactID));
                }
                SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientContact, oClientContact.ClientContactID.ToString(), "fenmero/v1/clientcontact/" + oClientContact.ClientContactID.ToString());
            }
        }
       
        /// <summary>
        /// Every Guid-based sender below uses the same pattern: the ID's default ToString form is
        /// both the message key and the last path segment, so the path looks like
        /// "fenmero/v1/shippingbranch/" followed by the hyphenated 36-character Guid text.
        /// </summary>
        public void SendShippingBranchDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ShippingBranch, ID.ToString(), "fenmero/v1/shippingbranch/" + ID.ToString());
        }

        public void SendShippingMethodDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ShippingMethod, ID.ToString(), "fenmero/v1/shippingMethod/" + ID.ToString());
        }

        public void SendShippingZoneDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ShippingZone, ID.ToString(), "fenmero/v1/shippingZone/" + ID.ToString());
        }

        public void SendSalesRepDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.SalesRep, ID.ToString(), "fenmero/v1/salesrep/" + ID.ToString());
        }

        public void SendPayTermsDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.PayTerms, ID.ToString(), "fenmero/v1/payterm/" + ID.ToString());
        }

        /// <summary>
        /// Integer IDs are written in their decimal form, so ID 42 gives the path
        /// "fenmero/v1/salesterritory/42".
        /// </summary>
        public void SendSalesTerritoryDelete(int ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.SalesTerritory, ID.ToString(), "fenmero/v1/salesterritory/" + ID.ToString());
        }

        /// <summary>
        /// Works like the other integer senders: order type 7 gives key "7" and path
        /// "fenmero/v1/ordertype/7".
        /// </summary>
        public void SendOrderTypeDelete(int orderTypeID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.OrderType, orderTypeID.ToString(), "fenmero/v1/ordertype/" + orderTypeID.ToString());
        }

        public void SendBusinessSegmentDelete(int ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.BusinessSegment, ID.ToString(), "fenmero/v1/businesssegment/" + ID.ToString());
        }

        public void SendClientTaxCodeDelete(int ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientTaxCode, ID.ToString(), "fenmero/v1/clientstaxcode/" + ID.ToString());
        }

        /// <summary>
        /// The discount ID, not the client ID, is the message key, so two deletes for the same
        /// discount on different clients carry the same key and differ only in the path's clientId
        /// value.
        /// </summary>
        public void SendDiscounts2ClientsDelete(Guid clientID, Guid discountID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.Discounts2Clients, discountID.ToString(), String.Format("fenmero/v1/discount2client/?clientId={0}&discountId={1}" , clientID, discountID));
        }

        /// <summary>
        /// Uses the same Discounts2Clients key type and the same discount ID key as the client
        /// variant. Only the path, which names the ship address through clientShipAddressId, tells
        /// the two apart.
        /// </summary>
        public void SendDiscounts2ClientsShipAddressesDelete(Guid clientShipAddressID, Guid discountID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.Discounts2Clients, discountID.ToString(), String.Format("fenmero/v1/discount2clientsshipaddress?discountId={0}&clientShipAddressId={1}", discountID, clientShipAddressID));
        }
        #endregion Fields

        #region Properties
        /// <summary>
        /// Returns the location of the database
        /// </summary>
        private string sDataBaseLocation
        {
            get { return ConnectionString; }
        }
        #endregion
        #region Initialization/Destruction
        /// <summary>
        /// When appConfig is null, the schema switch becomes false and the blob configuration is
        /// null, so Initialize falls back to a SQL-only unit configuration store. Otherwise both
        /// values come from appConfig.
        /// </summary>
        public override void Initialize(String overrideDataBaseLocation, clsApplicationConfiguration appConfig)
        {
            bool bSwitchToLatestSchemaVersion = (appConfig != null && appConfig.SwitchToLatestDBSchemaVersion);
            Initialize(false, overrideDataBaseLocation, appConfig, bSwitchToLatestSchemaVersion, appConfig?.UnitConfigurationBlobStorageConfiguration);
        }
        /// <summary>
        /// Lets the caller pass the schema switch and blob storage settings directly instead of
        /// reading them from appConfig. Both public entry points pass false for forPKVendor, so
        /// both create resource scheduling access.
        /// </summary>
        public void InitializeForPushOrders(String overrideDataBaseLocation, clsApplicationConfiguration appConfig, bool switchToLatestDBSchemaVersion, UnitConfigurationBlobStorageConfiguration unitConfigurationBlobStorageConfiguration)
        {
            Initialize(false, overrideDataBaseLocation, appConfig, switchToLatestDBSchemaVersion, unitConfigurationBlobStorageConfiguration);
        }
        /// <summary>
        /// The base initialization runs first, and the lines after it read ConnectionString
        /// (through sDataBaseLocation) and AppConfig only once it has finished.
        /// </summary>
        private void Initialize(bool forPKVendor, String overrideDataBaseLocation, clsApplicationConfiguration appConfig, bool switchToLatestDBSchemaVersion, UnitConfigurationBlobStorageConfiguration unitConfigurationBlobStorageConfiguration)
        {
            base.Initialize(overrideDataBaseLocation, appConfig);
            // Set right after base.Initialize, so the value given by the caller replaces whatever
            // state the base call left.
            base.SwitchToLatestDBSchemaVersion = switchToLatestDBSchemaVersion;
            SqlConnectionStringBuilder connectionBuilder = new SqlConnectionStringBuilder(sDataBaseLocation);
            // Enlist = false keeps connections opened with this string from joining an ambient
            // System.Transactions transaction automatically. The original connection string, used
            // by sDataBaseLocation, is left unchanged.
            connectionBuilder.Enlist = false;
            m_sFENMEROConnectionNoEnlist = connectionBuilder.ToString();

            if (!forPKVendor)
            {
                ResourceSchedulingConfiguration resourceScheduling;
                // Resource scheduling gets the app's scheduling settings together with the
                // connection string when both AppConfig and its settings exist, and only the
                // connection string otherwise. This test uses the AppConfig property, not the
                // appConfig argument.
                if (AppConfig != null && AppConfig.ResourceSchedulingConfiguration != null)
                {
                    resourceScheduling = new ResourceSchedulingConfiguration(AppConfig.ResourceSchedulingConfiguration, ConnectionString);
                }
                else
                {
                    resourceScheduling = new ResourceSchedulingConfiguration(ConnectionString);
                }
                m_oResourceSchedulingDataAccess = new ResourceSchedulingDataAccess.ResourceSchedulingDataAccess(resourceScheduling);
            }

            // Null when appConfig is null, because of the null-conditional access.
            m_oArchiveConfiguration = appConfig?.ArchiveConfiguraton;

            // Configure StockUnit Data Access
            m_oSKUDataAccess.Initialize(sDataBaseLocation);
            // Without blob settings, unit configurations use only the SQL store at
            // sDataBaseLocation. With them, a blob configuration built from the storage location,
            // unit configuration location, token and key is added next to the same SQL
            // configuration.
            if (unitConfigurationBlobStorageConfiguration == null)
            {
                m_oUnitConfigurationDataAccess = new FENMERO.UnitConfigurationDataAccess.DataAccess(
                    new FENMERO.UnitConfigurationDataAccess.Configuration(
                        new FENMERO.UnitConfigurationDataAccess.Configuration.SqlConfiguration(sDataBaseLocation))
                    );

            }
            else
            {
                m_oUnitConfigurationDataAccess = new FENMERO.UnitConfigurationDataAccess.DataAccess(
                    new FENMERO.UnitConfigurationDataAccess.Configuration(
                        new FENMERO.UnitConfigurationDataAccess.Configuration.SqlConfiguration(sDataBaseLocation),
                        new FENMERO.UnitConfigurationDataAccess.Configuration.BlobConfiguration(unitConfigurationBlobStorageConfiguration.StorageLocation.Convert(), unitConfigurationBlobStorageConfiguration.UnitConfigurationLocation, unitConfigurationBlobStorageConfiguration.UnitConfigurationToken, unitConfigurationBlobStorageConfiguration.UnitConfigurationKey))
                    );
            }
        }

        /// <summary>
        /// The per-vendor dictionary is set to null after its instances are disposed, so a second
        /// Dispose call skips that loop. The stock unit helper field is not cleared.
        /// </summary>
        public override void Dispose()
        {
            if (m_oSKUDataAccess != null)
            {
                m_oSKUDataAccess.Dispose();
            }

            if (m_oPKVendorClientDAs != null)
            {
                foreach (RemoteDataAccessSQL oPKVendorDA in m_oPKVendorClientDAs.Values)
                {
                    oPKVendorDA.Dispose();
                }
                m_oPKVendorClientDAs = null;
            }
        }

        /// <summary>
		/// Clear the cache.
		/// </summary>
        public override void ClearCache()
        {
            // Only the per-vendor instances are cleared here. When m_oPKVendorClientDAs is null,
            // the call does nothing.
            if (m_oPKVendorClientDAs != null)
            {
                foreach (RemoteDataAccessSQL oPKVendorDA in m_oPKVendorClientDAs.Values)
                {
                    oPKVendorDA.ClearCache();
                }
            }
        }
        /// <summary>
        /// Same forwarding as ClearCache, but calls ClearPKCache on each per-vendor instance.
        /// </summary>
        public override void ClearPKCache()
        {
            if (m_oPKVendorClientDAs != null)
            {
                foreach (RemoteDataAccessSQL oPKVendorDA in m_oPKVendorClientDAs.Values)
                {
                    oPKVendorDA.ClearPKCache();
                }
            }
        }
        #endregion

        #region Logging
        /// <summary>
        /// DateTime.MinValue is the default for an unset DateTime, so a search object whose start
        /// or stop date was never set throws here before any connection is opened.
        /// </summary>
        public override TokenRemotingMessageLogDisplayList GetTokenRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search)
        {
            TokenRemotingMessageLogDisplayList list = new TokenRemotingMessageLogDisplayList();

            if (search.StartDate == DateTime.MinValue || search.StopDate == DateTime.MinValue)
            {
                throw new Exception("ERROR - start/stop dates must be specified");
            }

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("dbo.GetTokenRemotingMessageLog", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                    command.Parameters.AddWithValue("@StartDate", GetValidSQLDateTime(search.StartDate));
                    command.Parameters.AddWithValue("@StopDate", GetValidSQLDateTime(search.StopDate));
                    // Optional filters are added only when set: a TokenID of zero or less, or a
                    // MachineID or UserID equal to Guid.Empty, means that parameter is not sent at
                    // all.
                    if (search.TokenID > 0)
                    {
                        command.Parameters.AddWithValue("@TokenID", search.TokenID);
                    }
                    if (search.MachineID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@MachineID", search.MachineID);
                    }
                    if (search.UserID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@UserID", search.UserID);
                    }

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TokenRemotingMessageLogDisplay record = new TokenRemotingMessageLogDisplay();
                            // Columns are read by position, so the procedure must return token ID
                            // (bigint), user name, machine name and entry date in that order. A
                            // null column leaves the record's property at its default.
                            if (!reader.IsDBNull(0))
                            {
                                record.TokenID = reader.GetInt64(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                record.UserName = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                record.MachineName = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                record.EntryDate = reader.GetDateTime(3);
                            }

                            list.Add(record);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }

        /// <summary>
        /// Uses the same date check and optional filters as the token log, plus the two web machine
        /// parameters below.
        /// </summary>
        public override ExceptionRemotingMessageLogDisplayList GetExceptionRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search)
        {
            ExceptionRemotingMessageLogDisplayList list = new ExceptionRemotingMessageLogDisplayList();

            if (search.StartDate == DateTime.MinValue || search.StopDate == DateTime.MinValue)
            {
                throw new Exception("ERROR - start/stop dates must be specified");
            }

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("dbo.GetExceptionRemotingMessageLog", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                    command.Parameters.AddWithValue("@StartDate", GetValidSQLDateTime(search.StartDate));
                    command.Parameters.AddWithValue("@StopDate", GetValidSQLDateTime(search.StopDate));
                    if (search.TokenID > 0)
                    {
                        command.Parameters.AddWithValue("@TokenID", search.TokenID);
                    }
                    if (search.MachineID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@MachineID", search.MachineID);
                    }
                    if (search.UserID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@UserID", search.UserID);
                    }
                    // The web braberen machine ID and name are always passed so the procedure
                    // can show a name for entries from that machine.
                    command.Parameters.AddWithValue("@WebBraberenMachineID", clsMachine.WEB_BRABEREN_MACHINE_ID);
                    command.Parameters.AddWithValue("@WebBraberenMachineName", CommonLibraryResources.Strings.WebBraberenMachineName);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ExceptionRemotingMessageLogDisplay record = new ExceptionRemotingMessageLogDisplay();
                            // Column 0 is read with no null check, so the procedure must always
                            // return a non-null int ID. The other five columns may be null.
                            record.ID = reader.GetInt32(0);
                            if (!reader.IsDBNull(1))
                            {
                                record.TokenID = reader.GetInt64(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                record.ErrorMessage = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                record.UserName = reader.GetString(3);
                            }
                            if (!reader.IsDBNull(4))
                            {
                                record.MachineName = reader.GetString(4);
                            }
                            if (!reader.IsDBNull(5))
                            {
                                record.EntryDate = reader.GetDateTime(5);
                            }

                            list.Add(record);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }

        /// <summary>
        /// Same pattern as the other log queries, with an extra event filter.
        /// </summary>
        public override AuditRemotingMessageLogDisplayList GetRemotingMessageLogForDisplay(AuditRemotingMessageLogSearch search)
        {
            AuditRemotingMessageLogDisplayList list = new AuditRemotingMessageLogDisplayList();

            if (search.StartDate == DateTime.MinValue || search.StopDate == DateTime.MinValue)
            {
                throw new Exception("ERROR - start/stop dates must be specified");
            }

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("dbo.GetAuditRemotingMessageLog", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                    command.Parameters.AddWithValue("@StartDate", GetValidSQLDateTime(search.StartDate));
                    command.Parameters.AddWithValue("@StopDate", GetValidSQLDateTime(search.StopDate));
                    if (search.TokenID > 0)
                    {
                        command.Parameters.AddWithValue("@TokenID", search.TokenID);
                    }
                    if (search.MachineID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@MachineID", search.MachineID);
                    }
                    if (search.UserID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@UserID", search.UserID);
                    }
                    // Event is compared with -1, so -1 or lower means no event filter, while 0 is
                    // sent as a real filter value.
                    if (search.Event > -1)
                    {
                        command.Parameters.AddWithValue("@Event", search.Event);
                    }

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            AuditRemotingMessageLogDisplay record = new AuditRemotingMessageLogDisplay();
                            // The ID arrives as a bigint and is narrowed with Convert.ToInt32,
                            // which throws OverflowException for values above Int32.MaxValue, such
                            // as 3,000,000,000.
                            record.ID = Convert.ToInt32(reader.GetInt64(0));
                            if (!reader.IsDBNull(1))
                            {
                                record.TokenID = reader.GetInt64(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                // Convert.ToInt32 on the raw value accepts any numeric column type
                                // the procedure returns, such as tinyint, smallint or int.
                                record.Event = Convert.ToInt32(reader[2]);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                record.UserName = reader.GetString(3);
                            }
                            if (!reader.IsDBNull(4))
                            {
                                record.MachineName = reader.GetString(4);
                            }
                            if (!reader.IsDBNull(5))
                            {
                                record.EntryDate = reader.GetDateTime(5);
                            }
                            list.Add(record);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }

        /// <summary>
        /// Same date check and optional filters as the other log queries, with an extra method name
        /// filter.
        /// </summary>
        public override FunctionRemotingMessageLogDisplayList GetRemotingMessageLogForDisplay(FunctionRemotingMessageLogSearch search)
        {
            FunctionRemotingMessageLogDisplayList list = new FunctionRemotingMessageLogDisplayList();

            if (search.StartDate == DateTime.MinValue || search.StopDate == DateTime.MinValue)
            {
                throw new Exception("ERROR - start/stop dates must be specified");
            }

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("dbo.GetFunctionAuditRemotingMessageLog", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                    command.Parameters.AddWithValue("@StartDate", GetValidSQLDateTime(search.StartDate));
                    command.Parameters.AddWithValue("@StopDate", GetValidSQLDateTime(search.StopDate));
                    if (search.TokenID > 0)
                    {
                        command.Parameters.AddWithValue("@TokenID", search.TokenID);
                    }
                    if (search.MachineID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@MachineID", search.MachineID);
                    }
                    if (search.UserID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@UserID", search.UserID);
                    }
                    // A null or empty MethodName sends no @MethodName parameter. Otherwise the
                    // name goes through SQLHelper.MakeSQLStatementSafeNoQuotes before being
                    // passed.
                    if (search.MethodName != null && search.MethodName.Length > 0)
                        command.Parameters.AddWithValue("@MethodName", SQLHelper.MakeSQLStatementSafeNoQuotes(search.MethodName));
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            FunctionRemotingMessageLogDisplay record = new FunctionRemotingMessageLogDisplay();
                            record.ID = reader.GetInt32(0);
                            if (!reader.IsDBNull(1))
                            {
                                record.TokenID = reader.GetInt64(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                record.MethodName = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                record.UserName = reader.GetString(3);
                            }
                            if (!reader.IsDBNull(4))
                            {
                                record.MachineName = reader.GetString(4);
                            }
                            if (!reader.IsDBNull(5))
                            {
                                record.EntryDate = reader.GetDateTime(5);
                            }

                            list.Add(record);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }

        /// <summary>
        /// Returns every detail row for one function audit ID. An ID with no rows gives an empty
        /// list, not an exception.
        /// </summary>
        public override BaseRemotingMessageLogDetailDisplayList GetRemotingMessageLogDetailForDisplay(int ID)
        {
            BaseRemotingMessageLogDetailDisplayList list = new BaseRemotingMessageLogDetailDisplayList();

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("GetRemotingMessageLogDetailForDisplay", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@RemoteSQLAccessFunctionAuditID", ID);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            BaseRemotingMessageLogDetailDisplay record = new BaseRemotingMessageLogDetailDisplay();
                            // Column 0 must be non-null. Its value is converted to Int16 and cast
                            // to RemotingMessageLogTypes, so a number with no matching enum member
                            // still becomes an enum value.
                            record.RemotingMessageLogType = (RemotingMessageLogTypes)(Int16)Convert.ToInt16(reader[0]);
                            if (!reader.IsDBNull(1))
                            {
                                record.EntryTime = reader.GetDateTime(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                // A non-null column 2 is cast to a byte array and loaded into the
                                // record's own DetailData object; no new object is assigned.
                                record.DetailData.LoadBinarySerialization((byte[])reader[2]);
                            }

                            list.Add(record);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }

        public SqlDateTime GetValidSQLDateTime(DateTime dt)
        {
            if (dt < SqlDateTime.MinValue)
            {
                return SqlDateTime.MinValue;
            }
            if (dt > SqlDateTime.MaxValue)
            {
                return SqlDateTime.MaxValue;
            }

            return dt;
        }
        #endregion

        #region Machine
        /// <summary>
        /// Columns 0 and 1 are read with no null checks, so each row must have a non-null Guid ID
        /// and a non-null name. A null in either throws while the list is being built.
        /// </summary>
        public override GuidNameList GetLimitedMachineList()
        {
            GuidNameList list = new GuidNameList();

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand cmdCommand = new SqlCommand("GetLimitedMachineList", connection))
                {
                    cmdCommand.CommandType = System.Data.CommandType.StoredProcedure;

                    using (SqlDataReader reader = cmdCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            GuidName oLocation = new GuidName();
                            oLocation.ID = reader.GetGuid(0);
                            oLocation.Name = reader.GetString(1);

                            list.Add(oLocation);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }

        /// <summary>
        /// Returns a GuidNameList of User Guids and User Names.
        /// </summary>
        /// <returns>GuidNameList of all Users in the database.</returns>
        public override GuidNameList GetLimitedUserList()
        {
            GuidNameList list = new GuidNameList();

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                // Follows the same single-procedure, two-column pattern as GetLimitedMachineList,
                // with the same non-null requirement on both columns.
                using (SqlCommand command = new SqlCommand("GetLimitedUserList", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            GuidName oLocation = new GuidName();
                            oLocation.ID = reader.GetGuid(0);
                            oLocation.Name = reader.GetString(1);

                            list.Add(oLocation);
                        }
                        reader.Close();
                    }
                }

                connection.Close();
            }

            return list;
        }
        #endregion Machine

        #region DealerVendor
        /// <summary>
        /// The procedure receives the ID, name, status, type and icon. UpdateUsersLastServerUpdate
        /// then runs on the same open connection, but only if the save finished without throwing.
        /// The two steps are not wrapped in a transaction here.
        /// </summary>
        public override void SaveDealerVendor(DealerVendorDefinition dv)
        {
            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                using (SqlCommand command = new SqlCommand("AddUpdateDealerVendor", connection))
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ID", dv.ID);
                    command.Parameters.AddWithValue("@Name", dv.Name);
                    command.Parameters.AddWithValue("@Status", dv.Status);
                    command.Parameters.AddWithValue("@VendorType", dv.Type);
                    // The icon parameter is given the Image type explicitly because AddWithValue
                    // cannot infer a SQL type from DBNull. This way a null icon is still sent as a
                    // typed binary null.
                    command.Parameters.Add("@IconComp", System.Data.SqlDbType.Image);

                    if (dv.IconComp != null)
                    {
                        command.Parameters["@IconComp"].Value = dv.IconComp;
                    }
                    else
                    {
                        command.Parameters["@IconComp"].Value = DBNull.Value;
                    }


                    command.ExecuteNonQuery();
                }

                UpdateUsersLastServerUpdate(connection);
                connection.Close();
            }
        }
        #endregion DealerVendor
    }
}
