/*
 * Reads and writes brand, client, machine and translation data in SQL Server for a remote data
 * access layer. Each public query runs as a delegate passed to m_oRetry.ExecuteWithRetry, which
 * supplies the connection and, for some calls, a transaction. GetClientsForPKVersionAndBrand ties
 * the other members together: it reads publish versions, the brand's highest PK version, catalog
 * filter rules, client groupings and active brand clients, and each of these is its own retry
 * call. Machine download information is built in three passes over CPFR logs, PK logs and a
 * per-machine follow-up query. Translation rows are read by joining a table to its "Translations"
 * companion table for one culture, and saved back row by row inside one transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.Caching;

using System.Data.SqlClient;
using System.Windows.Forms;
using FENMERO.ParadigmSqlRetry.SqlServer;
using System.Linq;

using ZALDETIA.LogUtility;
using ZALDETIA.Calendar;
using ZALDETIA.UnitConfigurationDataAccess;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using R1.ResourceSchedulingClassLibrary;
using R1.UpdatePKBusinessLogic;
using System.Security.Cryptography;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns the brand's distinct non-null publish versions, newest first; GROUP BY collapses
        /// duplicates, so rows 3, 5, 5 and NULL yield [5, 3], and a brand with no rows yields an
        /// empty list.
        /// </summary>
        public override List<int> GetPublishVersionsForBrand(int brandID)
        {
			return m_oRetry.ExecuteWithRetry<List<int>>(delegate(SqlConnection conn)
            {
                // The list is created inside the delegate, so each run of it starts empty instead
                // of adding to rows from an earlier run.
                List<int> oPublishVersions = new List<int>(); 
                string strCommand = 
					"SELECT PublishVersion FROM BrandVersions WITH (NOLOCK)" + Environment.NewLine +
                    "WHERE BrandID = @BrandID AND PublishVersion IS NOT NULL" + Environment.NewLine +
                    "GROUP BY PublishVersion ORDER BY PublishVersion DESC ";
                using (SqlCommand cmd = new SqlCommand(strCommand, conn))
                {
                    cmd.Parameters.AddWithValue("@BrandID", brandID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            if ((rdr["PublishVersion"] != DBNull.Value))
                                oPublishVersions.Add(Convert.ToInt32(rdr["PublishVersion"]));
                        }
                    }
                }
                return oPublishVersions;
            });
        }
        /// <summary>
        /// Returns true only when a BrandVersions row for this publish version has a non-null
        /// BrandPKVersion. The out values are the latest download date, that row's publish date and
        /// the highest BrandPKVersion. A value that is not found stays DateTime.MinValue or -1.
        /// </summary>
        public override bool GetPublishInfoForBrandAndVersion(int brandID, int versionNumber, out DateTime downloadedDate, out DateTime publishDate, out int brandPkVersion)
        {
            // Out parameters cannot be used inside an anonymous method, so the delegate writes
            // these locals and they are copied to the out parameters after the call.
            DateTime downloadedDatetemp = DateTime.MinValue;
            DateTime publishDatetemp = DateTime.MinValue;
            int brandPkVersiontemp = -1;

			bool result= m_oRetry.ExecuteWithRetry<bool>(delegate(SqlConnection conn)
			{
				// Reset at the start of the delegate so a repeated run does not keep values from
				// an earlier, interrupted run.
				downloadedDatetemp = DateTime.MinValue;
				publishDatetemp = DateTime.MinValue;
				brandPkVersiontemp = -1;

				// Picks the most recent download of this version for the brand.
				string strCommand =
					"SELECT TOP 1 DownloadDate FROM DownloadedVersions WITH (NOLOCK) WHERE LocalBrandID = @BrandID AND VersionNumber = @VersionNumber ORDER BY DownloadDate DESC";
				using (SqlCommand cmd = new SqlCommand(strCommand, conn))
				{
					cmd.Parameters.AddWithValue("@BrandID", brandID);
					cmd.Parameters.AddWithValue("@VersionNumber", versionNumber);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						// If there is no download row, the date stays MinValue and the second
						// query still runs; a row whose date is NULL ends the call with false.
						if (rdr.Read())
						{
							if ((rdr["DownloadDate"] != DBNull.Value))
								downloadedDatetemp = Convert.ToDateTime(rdr["DownloadDate"]);
							else
								return false;
						}
					}
				}

				// Among BrandVersions rows carrying this publish version, takes the one with the
				// highest BrandPKVersion.
				strCommand = "SELECT TOP 1 PublishDate, BrandPKVersion FROM BrandVersions WITH (NOLOCK) WHERE BrandID = @BrandID AND PublishVersion = @VersionNumber ORDER BY BrandPKVersion DESC";
				using (SqlCommand cmd = new SqlCommand(strCommand, conn))
				{
					cmd.Parameters.AddWithValue("@BrandID", brandID);
					cmd.Parameters.AddWithValue("@VersionNumber", versionNumber);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						if (rdr.Read())
						{
							// A NULL PK version fails the lookup, but a NULL publish date is
							// accepted and left at MinValue.
							if ((rdr["BrandPKVersion"] != DBNull.Value))
								brandPkVersiontemp = Convert.ToInt32(rdr["BrandPKVersion"]);
							else
								return false;

							if ((rdr["PublishDate"] != DBNull.Value))
								publishDatetemp = Convert.ToDateTime(rdr["PublishDate"]);
						}
					}
				}

				// -1 is the sentinel for "no BrandVersions row read", so any real PK version of
				// zero or more counts as found.
				if (brandPkVersiontemp >= 0)
					return true;
				return false;
			});

            downloadedDate = downloadedDatetemp;
            publishDate = publishDatetemp;
            brandPkVersion = brandPkVersiontemp;
            return result;
        }
        /// <summary>
        /// Decides which active clients of the brand may receive this PK version. With filtering
        /// off, only the brand's newest PK version goes to every active client. With filtering on,
        /// the date-valid rules at or below pkVersion that share its publish version allow clients.
        /// Rules above it with another publish version exclude their clients, because those clients
        /// already move to the newer catalog.
        /// </summary>
        public override List<Clients> GetClientsForPKVersionAndBrand(int pkVersion, int brandID)
        {
            List<Clients> clients = new List<Clients>();
            int publishVersion = GetPublishVersion(brandID, pkVersion);

            // Example without rules: if the brand's highest PK version is 12, pkVersion 11 gets an
            // empty list and pkVersion 12 gets every active client of the brand.
            if (!CatalogVersionFilteringRulesEnabled)
            {
                if (pkVersion != GetMaxBrandPKVersionByBrand(brandID))
                    return clients;

                return GetClientsForBrand(brandID);
            }
            
            // Rules outside their start and end dates are removed first. For [A expired, B], A is
            // removed at index 0, and i drops to -1 and then rises to 0, so B is still checked.
            List<VersionFilterRuleForAdmin> brandVersionFilterRules = LoadBrandVersionFilterRulesForBrand(brandID, VersionType.Catalog);
            for (int i = 0; i < brandVersionFilterRules.Count; i++)
            {
                VersionFilterRuleForAdmin vfr = brandVersionFilterRules[i];
                if (vfr.StartDate > DateTime.Now || vfr.EndDate < DateTime.Now)
                {
                    brandVersionFilterRules.RemoveAt(i);
                    i--;//-- It is `moving one down` since we removed one
                    continue;
                }
            }

            // With filtering on, a brand with no date-valid rule sends this version to no client
            // at all.
            if (brandVersionFilterRules.Count == 0)
                return clients;

            #region Checking if this version is an allow rule
            List<VersionFilterRuleForAdmin> allowRules = new List<VersionFilterRuleForAdmin>();

            //-- This hashset houses all of the clients that we should disallow in the allow rules.
            HashSet<Guid> clientIDsToIgnoreInAllowRule = new HashSet<Guid>();

            // Each rule either adds clients to the exclusion set (higher PK version, different
            // publish version) or becomes an allow rule (same or lower PK version, same publish
            // version). A higher rule that shares pkVersion's publish version has no effect.
            foreach (VersionFilterRuleForAdmin brandVersionFilterRule in brandVersionFilterRules)
            {
                if (brandVersionFilterRule.BrandVersion > pkVersion) //Checking if rule's version is higher and is a different version from the current pkVersion's version
                {
                    if (GetPublishVersion(brandID, brandVersionFilterRule.BrandVersion) != publishVersion)
                    {
                        // A higher-version rule for all clients means every client takes the newer
                        // publish version, so nobody receives this one.
                        if (brandVersionFilterRule.AllClients)
                            return clients;

                        VersionFilterRule nextRule = LoadBrandVersionFilterRule(brandVersionFilterRule.RuleID, true);
                        foreach (Guid clientID in nextRule.ClientIds)
                        {
                            if (!clientIDsToIgnoreInAllowRule.Contains(clientID))
                                clientIDsToIgnoreInAllowRule.Add(clientID);
                        }
                        foreach (Guid clientGroupingID in nextRule.ClientGroupingIds)
                        {
                            foreach (Guid clientID in GetClientsForClientGrouping(clientGroupingID))
                            {
                                if (!clientIDsToIgnoreInAllowRule.Contains(clientID))
                                    clientIDsToIgnoreInAllowRule.Add(clientID);
                            }
                        }
                    }
                }

                // IsUsingTheSamePublishVersion gives false when either PK version has no
                // BrandVersions row, so such rules are neither allow nor exclusion rules here.
                if (brandVersionFilterRule.BrandVersion <= pkVersion && IsUsingTheSamePublishVersion(brandVersionFilterRule.BrandVersion,
                        pkVersion, brandID)) //Checking if rule's version is lower than current pk, and if they are both using same publish version. If the publish version is different we don't deal with it because it catalog already receive the new publish version which override this rule.
                {
                    if (DateTime.Now < brandVersionFilterRule.EndDate && DateTime.Now > brandVersionFilterRule.StartDate)
                    {
                        // An all-clients allow rule short-circuits to the whole brand only while
                        // no client is excluded yet and no rule for a higher PK version exists
                        // that could exclude clients in a later iteration.
                        if (brandVersionFilterRule.AllClients && clientIDsToIgnoreInAllowRule.Count == 0
                            && !brandVersionFilterRules.Any(r => r.BrandVersion > pkVersion))
                            return GetClientsForBrand(brandID);

                        // Allow rules are only collected here; their client lists are expanded
                        // after the loop, once every exclusion is known.
                        allowRules.Add(brandVersionFilterRule);
                    }
                }
            }

            // Without an allow rule the version is treated as not released to anyone.
            if (allowRules.Count == 0)
                return clients;
            #endregion Checking if this version is an allow rule

            //-- If it is an allow rule, then based on the criteria set by the user (because of this being an add-on we only want clients to be able to catalog both pkversions)
            //   we load all the clients who we allow them to receive this catalog
            List<Clients> clientsForBrand = GetClientsForBrand(brandID);
            // Union of the clients named directly by the allow rules and of the members of their
            // client groupings; duplicates are dropped by the set checks.
            HashSet<Guid> clientIDsForAllowRule = new HashSet<Guid>();
            bool hasAllClients = false;
            foreach (VersionFilterRuleForAdmin allowRule in allowRules)
            {
                VersionFilterRule rule = LoadBrandVersionFilterRule(allowRule.RuleID, true);
                // Any all-clients allow rule makes every active client of the brand a candidate,
                // whatever the listed IDs are.
                if (allowRule.AllClients)
                {
                    hasAllClients = true;
                }

                foreach (Guid clientID in rule.ClientIds)
                {
                    if (!clientIDsForAllowRule.Contains(clientID))
                        clientIDsForAllowRule.Add(clientID);
                }
                foreach (Guid clientGroupingID in rule.ClientGroupingIds)
                {
                    foreach (Guid clientID in GetClientsForClientGrouping(clientGroupingID))
                    {
                        if (!clientIDsForAllowRule.Contains(clientID))
                            clientIDsForAllowRule.Add(clientID);
                    }
                }
            }

            //-- Finally we check to see if the client should be put on the list of clients being able to catalog this version
            foreach (Clients eachClient in clientsForBrand)
            {
                // A client is added if it is a candidate and not excluded. Example: allowed {A,
                // B}, excluded {B}, brand clients A, B, C gives [A]. Clients that are not active
                // never appear, because the list comes from GetClientsForBrand.
                if (hasAllClients || clientIDsForAllowRule.Contains(eachClient.ClientID))
                {
                    if (!clientIDsToIgnoreInAllowRule.Contains(eachClient.ClientID))
                        clients.Add(eachClient);
                }
            }
            return clients;
        }

        /// <summary>
        /// Subtracts the publish version of one PK version from the other in a single scalar query.
        /// If either subquery finds no row, the difference is NULL, ExecuteScalar yields DBNull and
        /// the result is false. Example: 7 − 7 = 0 gives true, 8 − 7 = 1 gives false.
        /// </summary>
        private bool IsUsingTheSamePublishVersion(int PkSourceVersion, int pkDestinationVersion, int brandID)
        {
            return m_oRetry.ExecuteWithRetry<bool>(delegate (SqlConnection conn)
            {
                bool result = false;
                using (SqlCommand command = new SqlCommand("SELECT \r\n                                        (SELECT PublishVersion FROM dbo.BrandVersions WHERE BrandID=@BrandID and PKVersion =@Version1)\r\n                                       -(SELECT PublishVersion FROM dbo.BrandVersions WHERE BrandID=@BrandID and PKVersion =@Version2) \r\n                                 AS Num", conn))
                {
                    command.Parameters.AddWithValue("@BrandID", brandID);
                    command.Parameters.AddWithValue("@Version1", PkSourceVersion);
                    command.Parameters.AddWithValue("@Version2", pkDestinationVersion);
                    command.CommandType = CommandType.Text;
                    object value = command.ExecuteScalar();
                    // The outer SELECT has no FROM clause, so it always returns one row; a missing
                    // version shows up as DBNull, not as null.
                    if (value != DBNull.Value && int.Parse(value.ToString()) == 0)
                        result = true;
                }
                return result;
            });
        }

        /// <summary>
        /// MAX over no rows is NULL, so a brand without versions gives -1, which no caller's
        /// pkVersion of zero or more can match.
        /// </summary>
        private int GetMaxBrandPKVersionByBrand(int brandID)
        {
			return m_oRetry.ExecuteWithRetry<int>(delegate(SqlConnection conn)
			{
				int version = -1;

				using (SqlCommand cmd = new SqlCommand("SELECT MAX(BrandPKVersion) FROM BrandVersions WHERE BrandID = @BrandID", conn))
				{
					cmd.Parameters.AddWithValue("@BrandID", brandID);
					cmd.CommandType = CommandType.Text;

					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read() && !reader.IsDBNull(0))
							version = Convert.ToInt32(reader[0]);
					}
				}
				return version;
			});
		}

		/// <summary>
		/// Wraps the overload that takes a connection and a transaction in its own retry call; that
		/// overload can also be called directly with a connection and transaction the caller
		/// already holds.
		/// </summary>
		public override List<Guid> GetClientsForClientGrouping(Guid clientGroupingID)
        {
			return m_oRetry.ExecuteWithRetry<List<Guid>>(delegate(SqlConnection conn, SqlTransaction trans)
            {
                return GetClientsForClientGrouping(clientGroupingID, conn, trans);
            });
        }

		/// <summary>
		/// Returns the client IDs in one grouping; NULL IDs are skipped, duplicates are kept, and
		/// an unknown grouping gives an empty list.
		/// </summary>
		private List<Guid> GetClientsForClientGrouping(Guid clientGroupingID, SqlConnection conn, SqlTransaction trans)
        {
            List<Guid> clientIds = new List<Guid>();

            string Qry = "SELECT ClientID FROM ClientsToClientGroupings WITH (NOLOCK) WHERE ClientGroupingID = @ClientGroupingID";
            using (SqlCommand cmd = new SqlCommand(Qry, conn, trans))
            {
                cmd.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        if (rdr["ClientID"] != DBNull.Value)
                        {
                            clientIds.Add((Guid)rdr["ClientID"]);
                        }
                    }
                }
            }
            return clientIds;
        }

		/// <summary>
		/// Lists only clients whose status is Active, with the enum value written into the SQL as
		/// an integer literal. Rows with a NULL ID or name are skipped.
		/// </summary>
		public override List<Clients> GetClientsForBrand(int brandID)
        {
			return m_oRetry.ExecuteWithRetry<List<Clients>>(delegate(SqlConnection conn)
            {
				List<Clients> clients = new List<Clients>();

                string commandString = "SELECT C.ClientID, C.ClientName FROM Clients C WITH (NOLOCK)";
                commandString += " INNER JOIN ClientsToBrands CTB WITH (NOLOCK) ON CTB.ClientID = C.ClientID WHERE BrandID = @BrandID AND C.Status = " + (int)Clients.ClientStatus.Active;

                using (SqlCommand cmd = new SqlCommand(commandString, conn))
                {
                    cmd.Parameters.AddWithValue("@BrandID", brandID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            if (rdr["ClientID"] != DBNull.Value && rdr["ClientName"] != DBNull.Value)
                            {
                                Clients newClient = new Clients();
                                newClient.ClientName = rdr["ClientName"].ToString();
                                newClient.ClientID = (Guid)rdr["ClientID"];
                                clients.Add(newClient);
                            }
                        }
                    }
                }
				return clients;
			});
		}

        /// <summary>
        /// One entry per brand linked to the client, carrying that brand's highest BrandPKVersion;
        /// the inner join leaves out brands that have no BrandVersions rows.
        /// </summary>
        public override CommonLibrary.Brands.CPBrandList GetBrandsAndVersionsForClient(Guid clientID)
        {
			return m_oRetry.ExecuteWithRetry<CommonLibrary.Brands.CPBrandList>(delegate(SqlConnection conn)
			{
				CommonLibrary.Brands.CPBrandList brands = new CommonLibrary.Brands.CPBrandList();
				string commandString = "SELECT BV.BrandID, MAX(BV.BrandPKVersion) as BrandPKVersion";
				commandString += " FROM BrandVersions BV WITH (NOLOCK)";
				commandString += " INNER JOIN ClientsToBrands CTB WITH (NOLOCK) ON BV.BrandID = CTB.BrandID";
				commandString += " WHERE CTB.ClientID = @ClientID";
				commandString += " GROUP BY BV.BrandID";
				using (SqlCommand cmd = new SqlCommand(commandString, conn))
				{
					cmd.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						while (rdr.Read())
						{
							if (rdr["BrandID"] != DBNull.Value && rdr["BrandPKVersion"] != DBNull.Value)
							{
								CommonLibrary.Brands.CPBrand newBrand = new CommonLibrary.Brands.CPBrand();
								newBrand.BrandID = Convert.ToInt32(rdr["BrandID"]);
								newBrand.BrandPKVersion = Convert.ToInt32(rdr["BrandPKVersion"]);
								brands.Add(newBrand);
							}
						}
					}
				}

				return brands;
			});
		}

        /// <summary>
        /// Maps each machine of the client to its per-brand download state. Machines are found
        /// through the client's IntegrationID matched to Users.UserName and then UsersToMachines.
        /// Pass one reads the highest CPFR version per machine and brand. Pass two turns each PK
        /// log row into an entry. Pass three adds placeholders for brands that only have CPFR logs.
        /// </summary>
        public override Dictionary<Guid, CommonLibrary.Brands.MachineDownloadInformation> GetMachinePKDownloadInformationFromClient(Guid clientID)
        {
			return m_oRetry.ExecuteWithRetry<Dictionary<Guid, CommonLibrary.Brands.MachineDownloadInformation>>(delegate(SqlConnection conn)
			{
				Dictionary<Guid, CommonLibrary.Brands.MachineDownloadInformation> dictionary = new Dictionary<Guid, CommonLibrary.Brands.MachineDownloadInformation>();
				// machineInformation maps machine to brand to highest CPFR version;
				// machineNameInformation keeps the machine name for machines that only appear in
				// pass one.
				Dictionary<Guid, Dictionary<int, int>> machineInformation = new Dictionary<Guid, Dictionary<int, int>>();
				Dictionary<Guid, string> machineNameInformation = new Dictionary<Guid, string>();

				string commandString = "SELECT LOG.BrandID, MAX(LOG.CPFRVersion) as CPFRVersion, LOG.MachineID, M.MachineName FROM AutoLoaderCPFRLogging LOG WITH (NOLOCK)" + Environment.NewLine +
										"INNER JOIN Machines M WITH (NOLOCK) ON LOG.MachineID = M.MachineID" + Environment.NewLine +
										"WHERE M.MachineID IN (" + Environment.NewLine +
										"    SELECT MachineID" + Environment.NewLine +
										"    FROM UsersToMachines WITH (NOLOCK)" + Environment.NewLine +
										"    WHERE UserID IN (" + Environment.NewLine +
										"        SELECT UserID" + Environment.NewLine +
										"        FROM Users WITH (NOLOCK)" + Environment.NewLine +
										"        WHERE UserName IN (" + Environment.NewLine +
										"            SELECT IntegrationID" + Environment.NewLine +
										"            FROM Clients WITH (NOLOCK)" + Environment.NewLine +
										"            WHERE ClientID = @ClientID)))" + Environment.NewLine +
										"GROUP BY LOG.MachineID, LOG.BrandID, M.MachineName";
				using (SqlCommand cmd = new SqlCommand(commandString, conn))
				{
					cmd.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						while (rdr.Read())
						{
							if (rdr["MachineID"] != DBNull.Value && rdr["BrandID"] != DBNull.Value &&
								rdr["CPFRVersion"] != DBNull.Value && rdr["MachineName"] != DBNull.Value)
							{
								Guid machineID = new Guid(rdr["MachineID"].ToString());
								if (!machineInformation.ContainsKey(machineID))
									machineInformation.Add(machineID, new Dictionary<int, int>());
								Dictionary<int, int> brandIdToCPFRVersion = machineInformation[machineID];
								int brandID = Convert.ToInt32(rdr["BrandID"]);
								int cpfrVersion = Convert.ToInt32(rdr["CPFRVersion"]);
								// If a machine and brand pair comes back in more than one row, the
								// first CPFR version read is kept.
								if (!brandIdToCPFRVersion.ContainsKey(brandID))
									brandIdToCPFRVersion.Add(brandID, cpfrVersion);
								string machineName = rdr["MachineName"].ToString();
								if (!machineNameInformation.ContainsKey(machineID))
									machineNameInformation.Add(machineID, machineName);
							}
						}
					}
				}

				// The subquery takes the highest publish version recorded for the logged brand and
				// PK version; NULL becomes -1 below.
				commandString = "SELECT LOG.MachineID, LOG.BrandID, LOG.BrandVersion, M.MachineName, M.AutoloaderLastStarted," + Environment.NewLine +
								"(SELECT MAX(PublishVersion) FROM BrandVersions WITH (NOLOCK) WHERE BrandID = LOG.BrandID AND BrandPKVersion = LOG.BrandVersion) as PublishVersion" + Environment.NewLine +
								"FROM AutoLoaderPKLogging LOG WITH (NOLOCK)" + Environment.NewLine +
								"INNER JOIN Machines M WITH (NOLOCK) ON LOG.MachineID = M.MachineID" + Environment.NewLine +
								"WHERE M.MachineID IN (" + Environment.NewLine +
								"    SELECT MachineID" + Environment.NewLine +
								"    FROM UsersToMachines WITH (NOLOCK)" + Environment.NewLine +
								"    WHERE UserID IN (" + Environment.NewLine +
								"        SELECT UserID" + Environment.NewLine +
								"        FROM Users WITH (NOLOCK)" + Environment.NewLine +
								"        WHERE UserName IN (" + Environment.NewLine +
								"            SELECT IntegrationID" + Environment.NewLine +
								"            FROM Clients WITH (NOLOCK)" + Environment.NewLine +
								"            WHERE ClientID = @ClientID)))" + Environment.NewLine +
								"ORDER BY LOG.MachineID, LOG.BrandID, LOG.BrandVersion";
				using (SqlCommand cmd = new SqlCommand(commandString, conn))
				{
					cmd.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						while (rdr.Read())
						{
							// Rows with a NULL MachineID are skipped entirely.
							Guid machineID = Guid.Empty;
							if (rdr["MachineID"] != DBNull.Value)
							{
								machineID = new Guid(rdr["MachineID"].ToString());
								CommonLibrary.Brands.AutoloaderDownloadInformation brand = new CommonLibrary.Brands.AutoloaderDownloadInformation();
								if (rdr["BrandID"] != DBNull.Value)
									brand.BrandID = Convert.ToInt32(rdr["BrandID"]);
								if (rdr["BrandVersion"] != DBNull.Value)
									brand.BrandPKVersion = Convert.ToInt32(rdr["BrandVersion"]);
								if (rdr["PublishVersion"] != DBNull.Value)
									brand.PublishVersion = Convert.ToInt32(rdr["PublishVersion"]);
								else
									brand.PublishVersion = -1;
								// The CPFR version from pass one is attached to each PK entry, or
								// -1 when that machine and brand pair has none.
								if (machineInformation.ContainsKey(machineID) && machineInformation[machineID].ContainsKey(brand.BrandID))
									brand.CPFRVersion = machineInformation[machineID][brand.BrandID];
								else
									brand.CPFRVersion = -1;
								// The machine entry is created from the first PK row seen for it,
								// which supplies the name and last-start time.
								if (!dictionary.ContainsKey(machineID))
								{
									CommonLibrary.Brands.MachineDownloadInformation newMachine = new CommonLibrary.Brands.MachineDownloadInformation();
									newMachine.MachineID = machineID;
									if (rdr["MachineName"] != DBNull.Value)
										newMachine.MachineName = rdr["MachineName"].ToString();
									if (rdr["AutoloaderLastStarted"] != DBNull.Value)
										newMachine.AutoloaderLastStarted = Convert.ToDateTime(rdr["AutoloaderLastStarted"]);
									newMachine.BrandsToDownloads = new Dictionary<int, CommonLibrary.Brands.AutoloaderDownloadInformationList>();
									dictionary.Add(machineID, newMachine);
								}
								CommonLibrary.Brands.MachineDownloadInformation machineInfo = dictionary[machineID];
								if (!machineInfo.BrandsToDownloads.ContainsKey(brand.BrandID))
								{
									CommonLibrary.Brands.AutoloaderDownloadInformationList brandsToVersions = new CommonLibrary.Brands.AutoloaderDownloadInformationList();
									machineInfo.BrandsToDownloads.Add(brand.BrandID, brandsToVersions);
								}
								// Each PK log row adds one entry to the brand's list, and ORDER BY
								// makes the entries go up by BrandVersion.
								machineInfo.BrandsToDownloads[brand.BrandID].Add(brand);
							}
						}
					}
				}

				// Example: a machine with CPFR logs for brand 1 (v4) and brand 2 (v6) and PK logs
				// for brand 1 versions 10 and 11 gets two brand-1 entries with CPFR 4, and one
				// brand-2 entry with PK and publish versions -1 and CPFR 6.
				foreach (KeyValuePair<Guid, Dictionary<int, int>> machineInfo in machineInformation)
				{
					Guid machineID = machineInfo.Key;
					CommonLibrary.Brands.MachineDownloadInformation machine;
					if (!dictionary.ContainsKey(machineID))
					{
						CommonLibrary.Brands.MachineDownloadInformation newMachine = new CommonLibrary.Brands.MachineDownloadInformation();
						newMachine.MachineID = machineID;
						// Both lookup dictionaries are filled in the same branch of pass one, so
						// every machine key here also has a name.
						newMachine.MachineName = machineNameInformation[machineID];
						newMachine.BrandsToDownloads = new Dictionary<int, CommonLibrary.Brands.AutoloaderDownloadInformationList>();
						// Machines that have no PK log rows get their AutoloaderLastStarted from a
						// separate query.
						commandString = "SELECT AutoloaderLastStarted FROM Machines WITH (NOLOCK) WHERE MachineID = @MachineID";
						using (SqlCommand cmd = new SqlCommand(commandString, conn))
						{
							cmd.Parameters.AddWithValue("@MachineID", machineID);
							using (SqlDataReader rdr = cmd.ExecuteReader())
							{
								if (rdr.Read() && rdr["AutoloaderLastStarted"] != DBNull.Value)
									newMachine.AutoloaderLastStarted = Convert.ToDateTime(rdr["AutoloaderLastStarted"]);
							}
						}
						dictionary.Add(machineID, newMachine);
					}
					machine = dictionary[machineID];
					foreach (KeyValuePair<int, int> pair in machineInfo.Value)
					{
						int brandID = pair.Key;
						int cpfrVersion = pair.Value;
						// Brands that already have PK entries keep them, since pass two already
						// set their CPFR version.
						if (!machine.BrandsToDownloads.ContainsKey(brandID))
						{
							CommonLibrary.Brands.AutoloaderDownloadInformationList brandToVersionList = new CommonLibrary.Brands.AutoloaderDownloadInformationList();
							CommonLibrary.Brands.AutoloaderDownloadInformation brand = new CommonLibrary.Brands.AutoloaderDownloadInformation();
							brand.CPFRVersion = cpfrVersion;
							brand.BrandID = brandID;
							brand.BrandPKVersion = -1;
							brand.PublishVersion = -1;
							brandToVersionList.Add(brand);
							machine.BrandsToDownloads.Add(brandID, brandToVersionList);
						}
					}
				}
				return dictionary;
			});
		}
		/// <summary>
		/// Returns base rows left-joined to the culture's translations. Each translation column
		/// appears twice: the base value as Default&lt;col&gt; and the translated value under its
		/// own name, NULL when no translation exists. Example: table Sounds, key ID, column Name
		/// and LCID 1036 give "SELECT Sounds.ID,Sounds.Name AS DefaultName,SoundsTranslations.Name
		/// FROM Sounds LEFT OUTER JOIN SoundsTranslations ON Sounds.ID = SoundsTranslations.ID AND
		/// SoundsTranslations.LCID = 1036".
		/// </summary>
		public override DataSet LoadTranslationData(string Table, List<string> KeyColumns, List<string> TranslationColumns, System.Globalization.CultureInfo CultureInfo)
        {
            return m_oRetry.ExecuteWithRetry<DataSet>(delegate(SqlConnection conn)
            {
                string TranslationTable = string.Format("{0}Translations", Table);
                string cmdQuery = "SELECT ";

                // Key Columns
                foreach (string keyCol in KeyColumns)
                    cmdQuery += string.Format("{0}.{1},", Table, keyCol);

                // Default Columns & Translated columns
                foreach (string transCol in TranslationColumns)
                {
                    cmdQuery += string.Format("{0}.{1} AS Default{1},", Table, transCol);
                    cmdQuery += string.Format("{0}.{1},", TranslationTable, transCol);
                }
                // Removes the comma left after the last column.
                cmdQuery = cmdQuery.TrimEnd(',');

                cmdQuery += string.Format(" FROM {0} LEFT OUTER JOIN {1} ON ", Table, TranslationTable);

                // Join
                bool first = true;
                foreach (string keyCol in KeyColumns)
                {
                    if (!first)
                    {
                        cmdQuery += " And ";
                    }
                    cmdQuery += string.Format("{0}.{1} = {2}.{1}", Table, keyCol, TranslationTable);
                    first = false;
                }
                // The LCID test sits in the ON clause rather than a WHERE clause, so base rows
                // without a translation in this culture are still returned.
                cmdQuery += string.Format(" AND {0}.LCID = {1}", TranslationTable, (int)(CultureInfo.LCID));
                if (Table == TranslationTables.PMS_Common_Sounds.ToString())
                    cmdQuery += " WHERE Status is NULL OR Status = 0";

                DataSet ds = new DataSet();
                using (SqlCommand cmd = new SqlCommand(cmdQuery, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    SqlDataAdapter Adapter = new SqlDataAdapter(cmd);
                    // AddWithKey also loads primary key information into the filled table.
                    Adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    Adapter.Fill(ds, "TranslationEdit");
                }
                return ds;
            });
        }
        /// <summary>
        /// For each incoming row, finds the matching translation row by key columns and LCID, then
        /// updates it or inserts a new one with the row's translation values. After that it deletes
        /// every translation row, in any culture, whose translation columns are all NULL or empty.
        /// All steps share one transaction.
        /// </summary>
        public override bool SaveTranslationData(string Table, DataTable data, List<string> KeyColumns, List<string> TranslationColumns, System.Globalization.CultureInfo CultureInfo)
        {
			return m_oRetry.ExecuteWithRetry<bool>(delegate(SqlConnection conn, SqlTransaction trans)
			{
				bool bRes = false;
				string TranslationTable = string.Format("{0}Translations", Table);

				foreach (DataRow dataRow in data.Rows)
				{
					string cmdSelect = string.Format("SELECT * FROM {0} WHERE ", TranslationTable);
					SqlCommand selectCommand = new SqlCommand(null, conn, trans);
					int keyIndex = 0;
					bool first = true;
					foreach (string keyCol in KeyColumns)
					{
						if (!first)
						{
							cmdSelect += " And ";
						}
						// Key values are bound as @Key0, @Key1, … in KeyColumns order and passed
						// as strings.
						string paramName = "@Key" + keyIndex;
						keyIndex++;
						cmdSelect += string.Format("{0}.{1} = {2}", TranslationTable, keyCol, paramName);
						selectCommand.Parameters.AddWithValue(paramName, dataRow[keyCol].ToString());
						first = false;
					}
					cmdSelect += string.Format(" AND {0}.LCID='{1}'", TranslationTable, CultureInfo.LCID);
					selectCommand.CommandText = cmdSelect;

					DataSet ds = new DataSet();
					SqlDataAdapter Adapter = new SqlDataAdapter(selectCommand);
					SqlCommandBuilder builder = new SqlCommandBuilder(Adapter);
					Adapter.Fill(ds, TranslationTable);

					DataRow drEdit;
					bool bInsert = false;
					if (ds.Tables[TranslationTable].Rows.Count > 0)
					{
						drEdit = ds.Tables[TranslationTable].Rows[0];
					}
					else
					{
						// A new row gets the key values and LCID first; it is added to the table
						// only after its translation columns are filled.
						drEdit = ds.Tables[TranslationTable].NewRow();
						foreach (string keyCol in KeyColumns)
						{
							drEdit[keyCol] = dataRow[keyCol];
						}
						drEdit["LCID"] = CultureInfo.LCID;
						bInsert = true;
					}

					foreach (string transCol in TranslationColumns)
					{
						drEdit[transCol] = dataRow[transCol];
					}

					if (bInsert)
					{
						ds.Tables[TranslationTable].Rows.Add(drEdit);
					}

					SqlCommandBuilder builder2 = new SqlCommandBuilder(Adapter);
					Adapter.UpdateCommand = builder2.GetUpdateCommand();
					// Sends the single insert or update for this row before moving on to the next
					// row.
					Adapter.Update(ds, TranslationTable);
				}

				// If any record were w no translstion data, then remove it.

				// Delete query
				string cmdQuery = string.Format("DELETE FROM {0} WHERE ", TranslationTable);

				// A row is deleted only when every translation column is empty. With columns Name
				// and Desc, Name '' and Desc NULL is deleted, but Name 'x' is kept.
				bool first2 = true;
				foreach (string transCol in TranslationColumns)
				{
					if (!first2)
						cmdQuery += " AND ";
					cmdQuery += string.Format(" ({0} IS NULL OR {0}='')", transCol);
					first2 = false;
				}

				SqlCommand cmdDelete = new SqlCommand(cmdQuery, conn, trans);
				cmdDelete.ExecuteNonQuery();
				// Runs inside the same transaction as the saves and the delete.
				UpdateUsersLastServerUpdate(conn, false, trans);
				return bRes;
			});
		}

        /// <summary>
        /// Returns true when the named table holds at least one row; COUNT(*) comes back as an int,
        /// which the cast relies on.
        /// </summary>
        public override bool IsTableNeedExport(string Table)
        {
            return m_oRetry.ExecuteWithRetry<bool>(delegate(SqlConnection conn)
            {
                string cmdString = string.Format("SELECT Count(*) FROM {0}", Table);
                int iRes = 0;
                using (SqlCommand cmd = new SqlCommand(cmdString, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    iRes = (int)(cmd.ExecuteScalar());
                }


                return (iRes > 0);
            });
        }
    }
}
