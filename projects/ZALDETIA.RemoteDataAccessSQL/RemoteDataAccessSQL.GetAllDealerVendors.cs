using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Net.Mime;
using System.Transactions;
using System.Windows.Forms;
using System.Data.Odbc;

using ZALDETIA.ApplicationConfiguration;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.User;


using System.Windows.Forms.VisualStyles;
using System.Runtime.Caching;
using System.Web.UI.WebControls;
using TormeVex.DealerVendor;
using TormeVex.Brands;
using TormeVex;

namespace ZALDETIA.RemoteDataAccessSQL
{	
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region Dealer Vendor Queries
		public override DealerVendorDefinitionList GetAllDealerVendors()
		{
			DealerVendorDefinitionList VendorList = new DealerVendorDefinitionList();

			using (SqlConnection Connection = new SqlConnection())
			{
				Connection.ConnectionString = sDataBaseLocation;
				Connection.Open();

                using (SqlCommand Command = new SqlCommand("GetDealerVendors", Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader oRdr = Command.ExecuteReader())
                    {
                        while (oRdr.Read())
                        {
                            DealerVendorDefinition VendorDef = new DealerVendorDefinition();
                            VendorDef.ID = oRdr.GetInt32(0);
                            VendorDef.Name = oRdr.GetString(1);
                            // Columns 0 and 1 are read without a NULL check and throw if the
                            // procedure returns NULL there. Columns 2 to 5 are optional and keep
                            // their defaults when NULL.
                            if (!oRdr.IsDBNull(2))
                            {
                                // The status and type columns go through Convert.ToInt16 before
                                // the enum cast, so any integer column type the procedure returns
                                // is accepted. A value with no matching enum member is kept as is,
                                // with no check.
                                VendorDef.Status = (DealerVendorStatus)Convert.ToInt16(oRdr[2]);
                            }
                            if (!oRdr.IsDBNull(3))
                            {
                                VendorDef.Type = (DealerVendorType)Convert.ToInt16(oRdr[3]);
                            }
                            if (!oRdr.IsDBNull(4))
                            {
                                VendorDef.IconComp = (byte[])oRdr[4];
                            }

                            if (!oRdr.IsDBNull(5))
                            {
                                VendorDef.LoginRemotely = Convert.ToBoolean(oRdr[5]);
                            }

                            VendorList.Add(VendorDef);
                        }

                        oRdr.Close();
                    }
                }

				Connection.Close();
			}
			return VendorList;
		}

        public override DealerVendorDefinitionList GetVendorList()
        {
            DealerVendorDefinitionList VendorList = new DealerVendorDefinitionList();

            using (SqlConnection Connection = new SqlConnection())
            {
                Connection.ConnectionString = sDataBaseLocation;
                Connection.Open();

                using (SqlCommand Command = new SqlCommand("GetDealerVendorsForUser", Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    // The result depends on the user and machine set on this instance, so the same
                    // vendor can carry different credentials, install location and cache settings
                    // on each machine.
                    Command.Parameters.AddWithValue("@UserID", gUserID);
                    Command.Parameters.AddWithValue("@MachineID", gMachineID);
                    using (SqlDataReader oRdr = Command.ExecuteReader())
                    {
                        while (oRdr.Read())
                        {
                            DealerVendorDefinition VendorDef = new DealerVendorDefinition();
                            VendorDef.ID = oRdr.GetInt32(0);
                            VendorDef.Name = oRdr.GetString(1);
                            if (!oRdr.IsDBNull(2))
                            {
                                VendorDef.UserName = oRdr.GetString(2);
                            }
                            if (!oRdr.IsDBNull(3))
                            {
                                VendorDef.Password = oRdr.GetString(3);
                            }
                            if (!oRdr.IsDBNull(4))
                            {
                                VendorDef.InstallLocation = oRdr.GetString(4);
                            }
                            if (!oRdr.IsDBNull(5))
                            {
                                VendorDef.EnableCaching = Convert.ToBoolean(oRdr[5]);
                            }
                            if (!oRdr.IsDBNull(6))
                            {
                                VendorDef.CachePriority = oRdr.GetInt32(6);
                            }
                            if (!oRdr.IsDBNull(7))
                            {
                                VendorDef.Type = (DealerVendorType)Convert.ToInt16(oRdr[7]);
                            }
                            if (!oRdr.IsDBNull(8))
                            {
                                VendorDef.IconComp = (byte[])oRdr[8];
                            }

                            if (!oRdr.IsDBNull(9))
                            {
                                VendorDef.LoginRemotely = Convert.ToBoolean(oRdr[9]);
                            }

                            VendorList.Add(VendorDef);
                        }

                        oRdr.Close();
                    }
                }

                Connection.Close();
            }
            return VendorList;
        }

        public override void SaveUserVendorSettings(
            TormeVex.DealerVendor.DealerVendorDefinition dealerVendor)
        {
            using (SqlConnection Connection = new SqlConnection())
            {
                Connection.ConnectionString = sDataBaseLocation;
                Connection.Open();

                using (SqlCommand Command = new SqlCommand("AddUpdateUserDealerVendorSettings", Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    // The (object) casts pick the AddWithValue(string, object) overload. A null
                    // UserName, Password or InstallLocation is passed as a null value rather than
                    // DBNull, and ADO.NET then treats the parameter as not supplied, so the
                    // procedure's default or a missing-parameter error applies.
                    Command.Parameters.AddWithValue("@DealerVendorID", (object)dealerVendor.ID);
                    Command.Parameters.AddWithValue("@UserID", (object)this.gUserID);
                    Command.Parameters.AddWithValue("@MachineID", (object)this.gMachineID);
                    Command.Parameters.AddWithValue("@UserName", (object)dealerVendor.UserName);
                    Command.Parameters.AddWithValue("@Password", (object)dealerVendor.Password);
                    Command.Parameters.AddWithValue("@InstallLocation", (object)dealerVendor.InstallLocation);
                    Command.Parameters.AddWithValue("@EnableCaching", (object)dealerVendor.EnableCaching);
                    Command.Parameters.AddWithValue("@CachePriority", (object)dealerVendor.CachePriority);
                    Command.ExecuteNonQuery();
                }

                Connection.Close();
            }
        }

		public override string GetDealerVendorName(int VendorID)
		{
			string strReturn = "";
			using (SqlConnection Connection = new SqlConnection())
			{
				// This uses m_sFENMEROConnectionNoEnlist and not sDataBaseLocation, unlike the other
				// vendor queries, so the lookup runs against a different connection string.
				Connection.ConnectionString = m_sFENMEROConnectionNoEnlist;
				Connection.Open();

                using (SqlCommand Command = new SqlCommand("GetDealerVendorName", Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.AddWithValue("@VendorID", VendorID);

                    using (SqlDataReader oRdr = Command.ExecuteReader())
                    {
                        // Only the first row is used. An unknown vendor ID returns an empty string
                        // rather than null.
                        if (oRdr.Read())
                        {
                            strReturn = oRdr.GetString(0);
                        }

                        oRdr.Close();
                   }        
                }

				Connection.Close();
			}

			return strReturn;
		}

        #endregion

        #region PK Vendors and DBs

        // GetPKVendors uses the SQLConnection from BrabeRen instead of creating its own.  This is due to the 
        //  fact that the database we're connecting to may not exist yet and SQL will create a before
        //  "Transaction Enlistment" entry in the MSDTC log.  This will cause any transaction from being able
        //  to commit until you go into the Component Services on the machine and clear out the entry in MSDTC logs.
        //  By reusing the SQLConnection object that should already be open (which 'should' be enlisted in a transaction)
        //  it gets around this problem.
        public static PKVendorList GetPKVendors(SqlConnection BraberenConnection, bool IncludeInactiveVendors,
            bool IncludeVendorsWithoutClientDB, bool UseSentinelDatabaseName)
        {
            // Runs on the caller's open connection and never opens or closes it, so the caller
            // owns its lifetime and any transaction it is enlisted in.
            PKVendorList PKVendorList = new PKVendorList(0);
            string strQuery = "SELECT ID,BackendName,VendorStatus,DatabaseName FROM PKVendors WITH (NOLOCK)";

            // The WHERE clause is built only from fixed text chosen by the two flags, never from
            // caller values. With both flags true there is no filter; with both false the result
            // is "VendorStatus = 1 AND (DatabaseName IS NOT NULL AND LEN(DatabaseName) > 0)".
            if (!IncludeInactiveVendors || !IncludeVendorsWithoutClientDB)
            {
                string strWhere = string.Empty;
                if (!IncludeInactiveVendors)
                    strWhere += "VendorStatus = 1";
                if (!IncludeVendorsWithoutClientDB)
                {
                    if (!string.IsNullOrEmpty(strWhere))
                        strWhere += " AND ";
                    strWhere += "(DatabaseName IS NOT NULL AND LEN(DatabaseName) > 0)";
                }
                strQuery += " WHERE " + strWhere;
            }

            using (SqlCommand Command = new SqlCommand(strQuery, BraberenConnection))
            {
                using (SqlDataReader oRdr = Command.ExecuteReader())
                {
                    while (oRdr.Read())
                    {
                        PKVendor VendorInfo = new PKVendor();

                        VendorInfo.ID = Convert.ToInt32(oRdr[0]);
                        VendorInfo.BackendName = (string)oRdr[1];
                        VendorInfo.VendorStatus = Convert.ToByte(oRdr[2]);
                        object oDatabase = oRdr[3];

                        // An empty or NULL DatabaseName leaves RemoteDatabaseName unset, which is
                        // how callers can tell a vendor has no client database when the query did
                        // not filter them out.
                        if ((oDatabase != null) && (oDatabase != DBNull.Value) && (oDatabase.ToString().Length > 0))
                        {
                            if (UseSentinelDatabaseName)
                                // Do not want to store the actual client's database name
                                // set its value to an indicator so the PKLibrary
                                // knows that it should load settings from the client database
                                VendorInfo.RemoteDatabaseName = "UsesClientDatabase";
                            else
                                VendorInfo.RemoteDatabaseName = oDatabase.ToString();
                        }

                        PKVendorList.Add(VendorInfo);
                    }
                }
            }

            return PKVendorList;
            
        }

        /// <summary>
        /// Queries BrabeRen for the list of active PK Vendors.
        /// </summary>
        /// <param name="OnlyUsingClientDB">Only return the vendors that have a client database</param>
        /// <returns>The active PK Vendors with their client database names</returns>
        public override WeltaRia.WebCommon.PKVendorList GetActivePKVendors(bool OnlyUsingClientDB)
        {
            PKVendorList PKVendorList;

            using (SqlConnection oBrabeRenConnection = new SqlConnection(sDataBaseLocation))
            {
                oBrabeRenConnection.Open();
                // Passing false for IncludeInactiveVendors keeps only VendorStatus = 1.
                // OnlyUsingClientDB is inverted because the callee's flag asks to include vendors
                // without a client database. The real database names are returned, since the
                // sentinel flag is false.
                PKVendorList = GetPKVendors(oBrabeRenConnection, false,
                    !OnlyUsingClientDB, false);
            }
            return PKVendorList;

        }

        /// <summary>
        /// Gets a (Paradigm Plus) remote data access object for a specific vendor's client database
        /// which contiains all their stock unit libraries
        /// </summary>
        /// <param name="vendor">The vendor that we are loading their client database for</param>
        /// <returns>
        /// A RemoteDataAccessSQL object which specificially contains the data (ie. stock units) for the 
        /// requested vendor 
        /// </returns>
        public override IDataAccess.IDataAccess GetPKVendorDataAccess(ParadigmPlus.WebCommon.PKVendor vendor)
        {
            // Client data access objects are cached per vendor ID and shared by all callers, so
            // one vendor's database is initialized only once per instance. The lookup, creation
            // and insert run under m_oLockObject so two threads asking for the same vendor cannot
            // both create and Add, which would throw on the duplicate key.
            RemoteDataAccessSQL retVal;
            lock (m_oLockObject)
            {
                //  Initialize the vendor client list
                if (m_oPKVendorClientDAs == null)
                {
                    m_oPKVendorClientDAs = new Dictionary<int, RemoteDataAccessSQL>();
                }

                //  If we've already loaded and initialized the requested client db stuff
                //      just return it to the caller
                if (!m_oPKVendorClientDAs.TryGetValue(vendor.ID, out retVal))
                {
                    //  We did not have the requested vendor's client db stuff already
                    //      loaded.  Create it now

                    //  We need to change the database name
                    SqlConnectionStringBuilder sqlBuilder = new SqlConnectionStringBuilder(this.sDataBaseLocation);
                    // Only the catalog is swapped; server, credentials and other settings come
                    // from this instance's connection string. If RemoteDatabaseName holds the
                    // sentinel "UsesClientDatabase" from GetPKVendors, that text becomes the
                    // catalog name, so vendors passed here should come from a call made with
                    // UseSentinelDatabaseName false.
                    sqlBuilder.InitialCatalog = vendor.RemoteDatabaseName;

                    //  Create the PK vendor's client data
                    retVal = new RemoteDataAccessSQL();
                    // RunningFromApplication is copied before Initialize, so the new object sees
                    // the same value while it initializes.
                    retVal.RunningFromApplication = this.RunningFromApplication;
                    retVal.Initialize(true, sqlBuilder.ToString(), this.AppConfig, true, null);
                    m_oPKVendorClientDAs.Add(vendor.ID, retVal);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Gets a (Paradigm Plus) remote data access object for a specific vendor's client database
        /// which contiains all their stock unit libraries
        /// </summary>
        /// <param name="vendorID">The ddatabase id of the vendor that we are loading their client database for</param>
        /// <returns>
        /// A RemoteDataAccessSQL object which specificially contains the data (ie. stock units) for the 
        /// requested vendor 
        /// </returns>
        public IDataAccess.IDataAccess GetPKVendorDataAccess(int vendorID)
        {
            //  Return the already created DA object for the vendor if there is one
            lock (m_oLockObject)
            {
                if (m_oPKVendorClientDAs != null)
                {
                    // This check reads the cache under m_oLockObject, like the overload it
                    // falls back to, which does all its cache work under the lock.
                    if (m_oPKVendorClientDAs.ContainsKey(vendorID))
                    {
                        return m_oPKVendorClientDAs[vendorID];
                    }
                }
            }
            //  User did not already have the DA object created for the client.
            //  Get the information that we need to go grab the PK vendor
            //  extension information and choose the PK vendor that we were given
            //  a ID for.
          
            PKVendorList vendors = GetActivePKVendors(true);
            // The list holds only active vendors with a client database, so an inactive vendor, or
            // one without a database name, ends with a null return even if its ID exists.
            foreach (PKVendor vendor in vendors)
            {
                if (vendor.ID == vendorID)
                {
                    //  Load the DA object for that PKVendor's database
                    return GetPKVendorDataAccess(vendor);
                }
            }

            //  If we end up here it means either the requested vendor doesn't exist
            //  or the active PK vendors list didn't include their client database
            //  because it was inactive or because they didn't have a client db
            //  in the currently active (PK) server config.
            return null;
        }

		#endregion

		#region PK Vendor to Client Link Queries
		// Returns a dictionary of PKVendorIDs to PKVendor ClientIDs (is a Guid value)
		// Client is identified by the passed in Parmm
		//
		// NOTE:
		// This is a Hack to fake out PK into -thinking- it is a Dealer Vendor.
		// The GUIDs returned here are really
		// the ID from the PKClient table in the Client Database
		public override Dictionary<int, Guid> GetPKVendorClientIDs(System.Guid clientID)
		{
			Dictionary<int, System.Guid > retVal = new Dictionary<int, System.Guid>(0);

			//  Get all the Client Ids from the VendorClient Db
			using (SqlConnection oSqlConn = new SqlConnection(this.sDataBaseLocation))
			{
				oSqlConn.Open();
				using (SqlCommand oClientIds = new SqlCommand("GetClientsToPKVendorClients", oSqlConn))
				{
					oClientIds.CommandType = CommandType.StoredProcedure;
					oClientIds.Parameters.AddWithValue("@UserID", DBNull.Value);
					oClientIds.Parameters.AddWithValue("@ClientID", clientID);
					oClientIds.Parameters.AddWithValue("@PKVendorID", DBNull.Value);
					using (SqlDataReader oRdr = oClientIds.ExecuteReader())
					{
						while (oRdr.Read())
						{
							// Add throws if the procedure returns two rows for the same
							// PKVendorID. The direct casts also throw on NULL in either column.
							retVal.Add((int)oRdr["PKVendorID"], (Guid)oRdr["PKVendorClientID"]);
						}
					}
				}
			}

			return retVal;
		}

		// Returns a dictionary of PKVendorIDs to PKVendor ClientShipAddrIDs (is a Guid value)
		// Client is identified by the passed in Parmm
		//
		// NOTE:
		// This is a Hack to fake out PK into -thinking- it is a Dealer Vendor.
		// The GUIDs returned here are really
		// the ID from the PKShipAddrs table in the Client Database
		public override Dictionary<int, Guid> GetPKVendorClientShipIDs(Guid clientShipID)
		{
			Dictionary<int, System.Guid > retVal = new Dictionary<int, System.Guid>(0);

			//  Get all the ClientShip Ids from the VendorClient Db
			using (SqlConnection oSqlConn = new SqlConnection(this.sDataBaseLocation))
			{
				oSqlConn.Open();
				using (SqlCommand oClientShipIds = new SqlCommand("GetClientShipAddrsToPKVendorClientShipAddrs", oSqlConn))
				{
					oClientShipIds.CommandType = CommandType.StoredProcedure;
					oClientShipIds.Parameters.AddWithValue("@ShipID", clientShipID);
					oClientShipIds.Parameters.AddWithValue("@PKVendorID", DBNull.Value);
					using (SqlDataReader oRdr = oClientShipIds.ExecuteReader())
					{
						while (oRdr.Read())
						{
							// Same rule as above: duplicate PKVendorID rows or NULL IDs make this
							// throw instead of being skipped.
							retVal.Add((int)oRdr["PKVendorID"], (Guid)oRdr["PKVendorClientShipAddressID"]);
						}
					}
				}
			}

			return retVal;
		}

		#endregion

		#region Output Error Methods

		public override OutputErrorList OutputErrors
        {
			get
			{
				// A new empty list is returned on every read, so errors added to the returned
				// object are not kept between calls.
				return new OutputErrorList();
			}
		}

		public override void ClearOutputErrors()
		{
		}

        public override string GetMachineName(Guid MachineID)
        {
            string strReturn = "";

            using (SqlConnection Connection = new SqlConnection())
            {
                Connection.ConnectionString = sDataBaseLocation;
                Connection.Open();

                using (SqlCommand Command = new SqlCommand("dbo.GetMachineName", Connection))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.AddWithValue("@MachineID", MachineID);

                    using (SqlDataReader oRdr = Command.ExecuteReader())
                    {
                        if (oRdr.Read())
                        {
                            if (!oRdr.IsDBNull(0))
                            {
                                strReturn = oRdr.GetString(0);
                            }
                        }

                        oRdr.Close();
                    }
                }

                Connection.Close();
            }

            return strReturn;
        }

        public override void DeleteClientShipping(Guid ID)
        {
            using (SqlConnection Connection = new SqlConnection())
            {
                Connection.ConnectionString = sDataBaseLocation;
                Connection.Open();

                string strQuery = "DELETE FROM ClientsShipAddresses WHERE ID = @ShipID";

                using (SqlCommand Cmd = new SqlCommand(strQuery, Connection))
                {
                    Cmd.Parameters.AddWithValue("@ShipID", ID);
                    Cmd.CommandTimeout = CommandTimeOut;
                    Cmd.ExecuteNonQuery();
                }

                Connection.Close();
            }

            // The ERP delete notice is sent only after the local delete has run and its connection
            // is closed. If the SQL delete throws, nothing is sent.
            if (AppConfig.DataSyncConfiguration.SyncClientDataToERP)
            {
                SendClientShipAddressDelete(ID);
            }
        }

        #endregion

        #region Brands
        /// <summary>
		/// Return a list of brand info
		/// </summary>
		/// <param name="ActiveBrandsOnly">only return records with a brand status = active</param>
		public override CPBrandList GetAllBrands(bool ActiveBrandsOnly)
		{
			CPBrandList brandInfoList = new CPBrandList();
			// The whole read runs under m_oLockObject, so brand queries are serialized with the
			// quote verification calls on this instance.
			lock (m_oLockObject)
			{
				CPBrand brandInfo = null;
				using(SqlConnection oSqlConn = new SqlConnection(this.sDataBaseLocation))
				{
					oSqlConn.Open();
					using(SqlCommand oSqlCmd = new SqlCommand("dbo.GetAllBrands", oSqlConn))
					{
						oSqlCmd.CommandType = CommandType.StoredProcedure;
						oSqlCmd.Parameters.AddWithValue("@ActiveBrandsOnly", ActiveBrandsOnly);

						using(SqlDataReader Reader = oSqlCmd.ExecuteReader())
						{
							while(Reader.Read())
							{
								brandInfo = new CPBrand();

								// BrandID and DisplayName are required. A NULL BrandID makes
								// int.Parse throw. A NULL DisplayName becomes an empty string
								// because DBNull.ToString() returns empty.
								brandInfo.BrandID = int.Parse(Reader["BrandID"].ToString());
								brandInfo.DisplayName = Reader["DisplayName"].ToString();

								if(Reader["BrandStatus"] != DBNull.Value)
									brandInfo.Status = (BrandStatus)int.Parse(Reader["BrandStatus"].ToString());

								if(Reader["PKVendorBackendName"] != DBNull.Value)
									brandInfo.PKVendorBackendName = Reader["PKVendorBackendName"].ToString();

								if (Reader["ProductTreeImageLocation"] != DBNull.Value)
									brandInfo.ProductTreeImageLocation = Reader["ProductTreeImageLocation"].ToString();

    							brandInfoList.Add(brandInfo);
							}
						}
					}
				}
			}

			return brandInfoList;
		}
		/// <summary>
		/// Get the brand name associated with the passed in brand id
		/// </summary>
		/// <param name="BrandID">Brand ID to use in the query</param>
		public override string GetBrandName(int ConfiguratorType, int PKVersion, int BrandID)
		{
            lock (m_oLockObject)
            {
                string brandName = string.Empty;
                using (SqlConnection oSqlConn = new SqlConnection(this.sDataBaseLocation))
                {
                    oSqlConn.Open();
                    using (SqlCommand oSqlCmd = new SqlCommand("dbo.GetBrandName", oSqlConn))
                    {
                        oSqlCmd.CommandType = CommandType.StoredProcedure;
                        oSqlCmd.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                        oSqlCmd.Parameters.AddWithValue("@PKVersion", PKVersion);
                        oSqlCmd.Parameters.AddWithValue("@BrandID", BrandID);

                        using (SqlDataReader oRdr = oSqlCmd.ExecuteReader())
                        {
                            // Only the first row counts. No match, or a NULL name, returns
                            // string.Empty.
                            if (oRdr.Read())
                            {
                                if (!oRdr.IsDBNull(0))
                                    brandName = oRdr.GetString(0);
                            }

                            oRdr.Close();
                        }
                    }

                    oSqlConn.Close();
                }
                return brandName;
            }
        }

        #endregion

		#region Quote Verification Queries
		public override void CreateQuoteVerificationHold(Guid QuoteID, Guid UserID,
			QuoteVerificationPendingActions PendAction)
		{
			lock(m_oLockObject)
			{
				using(SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();
					using(SqlCommand cmd = new SqlCommand("CreateQuoteVerificationHold", Connection))
					{
						cmd.CommandType = CommandType.StoredProcedure;

						cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[0].Value = QuoteID;

						cmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[1].Value = UserID;

						cmd.Parameters.Add("@PendAction", SqlDbType.TinyInt);
						// The enum is sent as a TinyInt, so its numeric values must fit in 0 to
						// 255 or the command fails when the value is converted.
						cmd.Parameters[2].Value = Convert.ToInt32(PendAction);

						cmd.CommandTimeout = CommandTimeOut;
						cmd.ExecuteNonQuery();

						Connection.Close();
					}
				}

				// The last-update stamp is written after the hold is created and outside its
				// connection, so a failure in the procedure skips the stamp. The two writes share
				// no transaction.
				SetLastUpdateTime(QuoteID, GetServerTime(), "CreateQuoteVerificationHold");
			}
        }

		/// <summary>
		/// Unlike create, remove and complete, cancelling writes no history entry and does not
		/// touch the quote's last-update time.
		/// </summary>
		public override void CancelQuoteVerificationHold(Guid QuoteID)
		{
			lock(m_oLockObject)
			{
				using (SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();

					using(SqlCommand cmd = new SqlCommand("CancelQuoteVerificationHold", Connection))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						
						cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[0].Value = QuoteID;						

						cmd.CommandTimeout = CommandTimeOut;
						cmd.ExecuteNonQuery();

						Connection.Close();
					}
				}
			}
        }

		public override void RemoveQuoteVerificationHold(Guid QuoteID, Guid UserID)
		{
			lock(m_oLockObject)
			{
				using (SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();

					using( SqlCommand cmd = new SqlCommand("RemoveQuoteVerificationHold", Connection))
					{
						cmd.CommandType = CommandType.StoredProcedure;

						cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[0].Value = QuoteID;

						cmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[1].Value = UserID;

						cmd.CommandTimeout = CommandTimeOut;
						cmd.ExecuteNonQuery();
					}

					HistoryEntry oHE = new HistoryEntry();
					oHE.ID = Guid.NewGuid();
					oHE.QuoteID = QuoteID;

					oHE.HistoryAction = HistoryAction.General;
					oHE.Note = "Quote verification hold removed";

					// History is saved on the same open connection right after the hold is
					// removed. DateTime.MinValue is passed as the time argument; its meaning is
					// set inside SaveQuoteHistory.
					SaveQuoteHistory(oHE, Connection, DateTime.MinValue);

					Connection.Close();
				}

				SetLastUpdateTime(QuoteID, GetServerTime(), "RemoveQuoteVerificationHold");
			}
        }
                
        /// <summary>
        /// Old and new master and minor numbers are the same values on purpose, so the entry
        /// records a regeneration at the current revision, not a change. The UserID argument is not
        /// used; the user name comes from this instance's gUserID.
        /// </summary>
        public override void AddLineItemMasterBomUpdateHistory(Guid QuoteID, Guid LineItemID, Guid UserID, int MasterNumber, int MinorNumber, int pkVersion)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection Connection = new SqlConnection(sDataBaseLocation))
                {
                    Connection.Open();

                    HistoryEntryLineItem oHE = new HistoryEntryLineItem(LineItemHistoryTypes.LineItemSummary);
                    oHE.ID = Guid.NewGuid();
                    oHE.QuoteID = QuoteID;
                    oHE.LineItemID = LineItemID;
                    oHE.MachineID = this.gMachineID;
                    oHE.Sequence = 1;
                    // An empty gUserID gets an empty user name and skips the lookup. The
                    // verification-hold method below does no such check.
                    if (this.gUserID != Guid.Empty)
                    {
                        oHE.UserName = this.GetUserName(this.gUserID);
                    }
                    else
                    {
                        oHE.UserName = String.Empty;
                    }
                    oHE.NewMasterNumber = MasterNumber;
                    oHE.NewMinorNumber = MinorNumber;
                    oHE.OldMasterNumber = MasterNumber;
                    oHE.OldMinorNumber = MinorNumber;
                
                    oHE.HistoryAction = HistoryAction.LineItemMasterBOMRegenerated;
                    oHE.Note = "BOM has been regenerated using PK [" + pkVersion.ToString() + "]";

                    this.SaveLineItemHistory(oHE, Connection, DateTime.MinValue);

                    Connection.Close();
                }
            }
        }

        public override void AddLineItemMasterVerificationHoldHistory(Guid QuoteID, Guid LineItemID, Guid UserID, int MasterNumber, int MinorNumber)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection Connection = new SqlConnection(sDataBaseLocation))
                {
                    Connection.Open();

                    HistoryEntryLineItem oHE = new HistoryEntryLineItem(LineItemHistoryTypes.LineItemSummary);
                    oHE.ID = Guid.NewGuid();
                    oHE.QuoteID = QuoteID;
                    oHE.LineItemID = LineItemID;
                    oHE.MachineID = this.gMachineID;
                    oHE.Sequence = 1;
                    oHE.UserName = this.GetUserName(this.gUserID);
                    oHE.NewMasterNumber = MasterNumber;
                    oHE.NewMinorNumber = MinorNumber;
                    oHE.OldMasterNumber = MasterNumber;
                    oHE.OldMinorNumber = MinorNumber;

                    oHE.HistoryAction = HistoryAction.LineItemMasterVerificationHoldCompleted;
                    oHE.Note = "verification hold completed";

                    this.SaveLineItemHistory(oHE, Connection, DateTime.MinValue);

                    Connection.Close();
                }
            }
        }

		public override void CompleteQuoteVerificationHold(Guid QuoteID, Guid UserID)
		{
			lock(m_oLockObject)
			{
				using (SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();

					// The private overload reuses this open connection, so the delete and the
					// history insert run on one connection. They are still separate commands with
					// no shared transaction.
					DeleteQuoteVerificationHold(QuoteID, Connection);

					HistoryEntry oHE = new HistoryEntry();
					oHE.ID = Guid.NewGuid();
					oHE.QuoteID = QuoteID;					

					oHE.HistoryAction = HistoryAction.General;
					oHE.Note = "Quote verification hold completed";

					SaveQuoteHistory(oHE, Connection, DateTime.MinValue);
					// This runs while the connection above is still open. The connection is closed
					// only when the using block disposes it.
					SetLastUpdateTime(QuoteID, GetServerTime(), "CompleteQuoteVerificationHold");
				}
			}
		}

		public override void DeleteQuoteVerificationHold(Guid QuoteID)
		{
			lock(m_oLockObject)
			{
				using (SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();

					DeleteQuoteVerificationHold(QuoteID, Connection);
					
					Connection.Close();
				}
			}
		}

		private void DeleteQuoteVerificationHold(Guid QuoteID, SqlConnection oConn)
		{
			// The lock is re-entrant on the same thread, so taking it again here is harmless when
			// a public caller already holds it.
			lock(m_oLockObject)
			{
                using (SqlCommand cmd = new SqlCommand("DeleteQuoteVerificationHold", oConn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                    cmd.Parameters[0].Value = QuoteID;

                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.ExecuteNonQuery();
                }
			}
		}	

		public override QuoteVerificationPendingActions GetQuoteVerificationPendingActionForQuote(Guid QuoteID)
		{
			lock(m_oLockObject)
			{
				// Stays NoAction when the quote has no pending hold row. Only the first row's
				// Action is read, and a NULL Action would make Convert.ToByte throw.
				QuoteVerificationPendingActions retVal = QuoteVerificationPendingActions.NoAction;
				using(SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();

					using( SqlCommand cmd = new SqlCommand("GetQuoteVerificationPendingActionForQuote", Connection))
					{
						cmd.CommandType = CommandType.StoredProcedure;

						cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[0].Value = QuoteID;

						cmd.CommandTimeout = CommandTimeOut;
						using(SqlDataReader oRdr = cmd.ExecuteReader())
						{
							if(oRdr.Read())
							{
								retVal = (QuoteVerificationPendingActions)Convert.ToByte(oRdr["Action"]);
							}

							oRdr.Close();
						}

						Connection.Close();
					}
				}

				return retVal;
			}
        }

		public override void SetLineItemMasterVerificationStatusFields(Guid LineItemMasterID, QuoteVerificationStatuses Status, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID)
		{
			lock(m_oLockObject)
			{
				using(SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{
					Connection.Open();
					using(SqlCommand cmd = new SqlCommand("SetLineItemMasterVerificationStatusFields", Connection))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.StoredProcedure;

						CreateParams(cmd, "@LineItemMasterID", SqlDbType.UniqueIdentifier, LineItemMasterID);
						// Status is narrowed with Convert.ToByte, which throws OverflowException
						// for enum values outside 0 to 255 before the command runs.
						CreateParams(cmd, "@VerificationStatus", SqlDbType.TinyInt, Convert.ToByte(Status));
						CreateParams(cmd, "@VerificationStatusUserID", SqlDbType.UniqueIdentifier, VerificationStatusModifiedUserID);
						CreateParams(cmd, "@VerificationCompletedUserID", SqlDbType.UniqueIdentifier, VerificationCompletedUserID);

						cmd.ExecuteNonQuery();
						Connection.Close();
					}
				}
			}
		}

		/// <summary>
		/// Same parameters as the line-item version, but this one also refreshes the quote's
		/// last-update time after the write succeeds.
		/// </summary>
		public override void SetQuoteVerificationStatusFields(Guid QuoteID, QuoteVerificationStatuses Status, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID)
		{
			lock(m_oLockObject)
			{
				using(SqlConnection Connection = new SqlConnection(sDataBaseLocation))
				{					
					Connection.Open();
					using(SqlCommand cmd = new SqlCommand("SetQuoteVerificationStatusFields", Connection))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.StoredProcedure;
						
						CreateParams(cmd, "@QuoteID", SqlDbType.UniqueIdentifier, QuoteID);
						CreateParams(cmd, "@VerificationStatus", SqlDbType.TinyInt, Convert.ToByte(Status));
						CreateParams(cmd, "@VerificationStatusUserID", SqlDbType.UniqueIdentifier, VerificationStatusModifiedUserID);
						CreateParams(cmd, "@VerificationCompletedUserID", SqlDbType.UniqueIdentifier, VerificationCompletedUserID);

						cmd.ExecuteNonQuery();

						Connection.Close();
					}
				}

				SetLastUpdateTime(QuoteID, GetServerTime(), "SetQuoteVerificationStatusFields");
			}
        }
		#endregion
	}
}
