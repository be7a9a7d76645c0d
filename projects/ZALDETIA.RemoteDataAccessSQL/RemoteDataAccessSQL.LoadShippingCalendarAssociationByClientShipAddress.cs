using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Net.Http;
using System.Transactions;
using System.Web;
using System.Web.UI;

using TormeVex;
using TormeVex.Brands;

namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// This class handles data access to the data base.
	/// </summary>
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		public override List<CommonLibrary.ClientShippingCalendarAssociation> LoadShippingCalendarAssociationByClientShipAddress(Guid ClientShipAddressID)
		{
			Guid ClientID = Guid.Empty;
			Guid ShippingCalendarAssociationKey = Guid.Empty;
			Guid ShipBranchID = Guid.Empty; ;
			Guid clientShipAddressID1 = Guid.Empty;
			List<ClientShippingCalendarAssociation> clientShippingCalendarAssociationList = new List<ClientShippingCalendarAssociation>();
			Guid emptyGuid = Guid.Empty;
			// An empty Guid skips the database call and returns an empty list.
			if (!emptyGuid.Equals(ClientShipAddressID))
			{
				using (SqlConnection conn = GetSqlConnection())
				{
					using (SqlCommand cmd = new SqlCommand("dbo.LoadShippingCalendarAssociationByClientShipAddress", conn))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						cmd.Parameters.Add(new SqlParameter("ClientShipAddressID", ClientShipAddressID));
						using (SqlDataReader dr = cmd.ExecuteReader())
						{
							// The locals are declared outside the loop and are reset for each
							// row. A NULL column therefore gives an empty Guid.
							while (dr.Read())
							{
								ClientID = Guid.Empty;
								ShippingCalendarAssociationKey = Guid.Empty;
								ShipBranchID = Guid.Empty;
								clientShipAddressID1 = Guid.Empty;
								if (dr["ClientID"] != DBNull.Value)
									ClientID = (Guid)dr["ClientID"];
								if (dr["ShippingCalendarID"] != DBNull.Value)
									ShippingCalendarAssociationKey = (Guid)dr["ShippingCalendarID"];
								if (dr["ShippingBranchID"] != DBNull.Value)
									ShipBranchID = (Guid)dr["ShippingBranchID"];
								if (dr["ClientShipAddressID"] != DBNull.Value)
									clientShipAddressID1 = (Guid)dr["ClientShipAddressID"];
								clientShippingCalendarAssociationList.Add(new ClientShippingCalendarAssociation(ClientID, ShippingCalendarAssociationKey, ShipBranchID, clientShipAddressID1));
							}
						}
					}
				}
			}
			return clientShippingCalendarAssociationList;
		}//LoadShippingCalendarAssociationByClientShipAddress

		public override bool SaveShippingCalendarAssociation(string ShippingCalendarAssociationData)
		{
			bool Success = false;
			using (TransactionScope transactionScope = new TransactionScope())
			{
				using (SqlConnection conn = GetSqlConnection())
				{
					using (SqlCommand cmd = new SqlCommand("dbo.SaveShippingCalendarAssociation", conn))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						cmd.Parameters.Add(new SqlParameter("@ShippingCalendarAssociationData", ShippingCalendarAssociationData));

						try
						{
							cmd.ExecuteScalar();
							Success = true;
							transactionScope.Complete();
						}
						catch (Exception ex)
						{
							System.Diagnostics.Trace.TraceError(ex.ToString());
						}
						// Complete is reached only when the procedure call succeeded, and the
						// result is reported through the return value.
					}
				}
			}
			return Success;
		}//SaveShippingCalendarAssociation  
		
		public override List<CommonLibrary.ShippingCalendarRow> GetDatesForLineItemsFromShippingCalendar(Guid ClientShipID, Guid ShippingBranchID1, Guid ManufacturingBranchID)
		{
			List<CommonLibrary.ShippingCalendarRow> returnDates = new List<ShippingCalendarRow>();
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand("dbo.[GetShippingDatesFromShippingCalendar]", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.Add(new SqlParameter("ClientShipAddressID", ClientShipID));
					cmd.Parameters.Add(new SqlParameter("ShippingBranchID", ShippingBranchID1));
					cmd.Parameters.Add(new SqlParameter("ManufacturingBranchID", ManufacturingBranchID));
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							DateTime shipDate = new DateTime();
							DateTime loadDate = new DateTime();
							DateTime completionDate = new DateTime();

							// The flag is set to true when any of the three dates is NULL or fails
							// to parse. A row is added only when the flag stayed false, so rows
							// with an incomplete set of dates are dropped.
							bool allDatesValid = false;

							if (dr["ShipDate"] != DBNull.Value)
							{
								// Values are turned into text and parsed back under the current
								// culture rather than cast directly.
								if (!DateTime.TryParse(dr["ShipDate"].ToString(),out shipDate))
								{
									allDatesValid = true;
								}
							}
							else
							{
								allDatesValid = true;
							}
							if (dr["LoadDate"] != DBNull.Value)
							{
								if (!DateTime.TryParse(dr["LoadDate"].ToString(), out loadDate))
								{
									allDatesValid = true;
								}
							}
							else
							{
								allDatesValid = true;
							}
							if (dr["CompletionDate"] != DBNull.Value)
							{
								if (!DateTime.TryParse(dr["CompletionDate"].ToString(), out completionDate))
								{
									allDatesValid = true;
								}
							}
							else
							{
								allDatesValid = true;
							}

							if(!allDatesValid)
							{
								// Rows built here carry an empty Guid and 0 in their first two
								// fields. Only the three dates come from the reader.
								returnDates.Add(new ShippingCalendarRow(Guid.Empty, 0, completionDate, loadDate, shipDate));
							}
						}
					}
				}
			}

			return returnDates;
		}//GetDatesForLineItemsFromShippingCalendar 


		#region Public Sync

		/// <summary>
		/// Gets the publish versions for brand
		/// </summary>
		/// <param name="brandID">Brand ID for publish versions</param>
		/// <returns></returns>
		public override List<int> GetPublishVersionsForBrand(int brandID)
		{
			List<int> publish = new List<int>();
			// NOLOCK reads may see uncommitted rows. GROUP BY removes duplicate publish versions,
			// and the list is newest first.
			string queryString = "SELECT PublishVersion FROM BrandVersions WITH (NOLOCK)";
			queryString += Environment.NewLine + "WHERE BrandID = @BrandID AND PublishVersion IS NOT NULL";
			queryString += Environment.NewLine + "GROUP BY PublishVersion ORDER BY PublishVersion DESC ";

			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand(queryString, conn))
				{
					comm.Parameters.AddWithValue("@BrandID", brandID);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						while (reader.Read())
						{
							if (reader["PublishVersion"] != DBNull.Value)
							{
								publish.Add(Convert.ToInt32(reader["PublishVersion"]));
							}
						}
					}
				}
			}
			return publish;
		}//GetPublishVersionsForBrand

		/// <summary>
		/// Gets the information for a brand and version in the database
		/// </summary>
		/// <param name="brandID">brandID to get info for</param>
		/// <param name="versionNumber">publish version number</param>
		/// <param name="downloadedDate">date it was downloaded</param>
		/// <param name="publishDate">date it was originally published</param>
		/// <param name="brandPkVersion">Brand PK version</param>
		/// <returns>True if the calls succeed</returns>
		public override bool GetPublishInfoForBrandAndVersion(int brandID, int versionNumber, out DateTime downloadedDate, out DateTime publishDate, out int brandPkVersion)
		{
			downloadedDate = DateTime.MinValue;
			publishDate = DateTime.MinValue;
			brandPkVersion = -1;
			using (SqlConnection conn = GetSqlConnection())
			{
				// The newest download date is read for this brand and version. A row with a NULL
				// date makes the method return false before the publish lookup runs.
				using (SqlCommand comm = new SqlCommand("SELECT TOP 1 DownloadDate FROM DownloadedVersions WITH (NOLOCK) WHERE LocalBrandID = @BrandID AND VersionNumber = @VersionNumber ORDER BY DownloadDate DESC", conn))
				{
					comm.Parameters.AddWithValue("@BrandID", brandID);
					comm.Parameters.AddWithValue("@VersionNumber", versionNumber);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						if (reader.Read())
						{
							if (reader["DownloadDate"] != DBNull.Value)
							{
								downloadedDate = Convert.ToDateTime(reader["DownloadDate"]);
							}
							else
							{
								return false;
							}
						}
					}
				}
				// When several PK versions share a publish version, the highest BrandPKVersion is
				// taken. A NULL BrandPKVersion makes the method return false, while a NULL
				// PublishDate leaves MinValue.
				using (SqlCommand comm = new SqlCommand("SELECT TOP 1 PublishDate, BrandPKVersion FROM BrandVersions WITH (NOLOCK) WHERE BrandID = @BrandID AND PublishVersion = @VersionNumber ORDER BY BrandPKVersion DESC", conn))
				{
					comm.Parameters.AddWithValue("@BrandID", brandID);
					comm.Parameters.AddWithValue("@VersionNumber", versionNumber);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						if (reader.Read())
						{
							if (reader["BrandPKVersion"] != DBNull.Value)
							{
								brandPkVersion = Convert.ToInt32(reader["BrandPKVersion"]);
							}
							else
							{
								return false;
							}
							if (reader["PublishDate"] != DBNull.Value)
							{
								publishDate = Convert.ToDateTime(reader["PublishDate"]);
							}
						}
					}
				}
			}
			// True only when a PK version of 0 or higher was found. If there was no download row
			// at all, the method still gets here, and downloadedDate stays MinValue.
			if (brandPkVersion >= 0)
			{
				return true;
			}
			return false;
		}//GetPublishInfoForBrandAndVersion

		/// <summary>
		/// Check to see if a PK version is using the same publish version as another pkVersion
		/// </summary>
		/// <param name="PkSourceVersion"></param>
		/// <param name="pkDestinationVersion"></param>
		/// <param name="brandID"></param>
		/// <returns></returns>
		private bool IsUsingTheSamePublishVersion(int PkSourceVersion, int pkDestinationVersion, int brandID)
		{
			SqlCommand comm;
			bool IsSame = false;
			string queryString = @"SELECT 
                                        (SELECT PublishVersion FROM dbo.BrandVersions WHERE BrandID=@BrandID and PKVersion =@Version1)
                                       -(SELECT PublishVersion FROM dbo.BrandVersions WHERE BrandID=@BrandID and PKVersion =@Version2) 
                                 AS Num";
			using (SqlConnection conn = GetSqlConnection())
			{
				using (comm = new SqlCommand(queryString, conn))
				{
					comm.Parameters.AddWithValue("@BrandID", brandID);
					comm.Parameters.AddWithValue("@Version1", PkSourceVersion);
					comm.Parameters.AddWithValue("@Version2", pkDestinationVersion);
					comm.CommandType = CommandType.Text;
					object o = comm.ExecuteScalar();
					// The query subtracts the two publish versions and returns NULL when either PK
					// version has no row. A difference of 0 means the two share a publish version,
					// and NULL counts as not the same.
					if (o != DBNull.Value && int.Parse(o.ToString()) == 0)
					{
						IsSame = true;
					}
				}//using
			}//using
			return IsSame;
		}//IsUsingTheSamePublishVersion

		/// <summary>
		/// Gets the latest PkVersion for a given brand by the brand ID
		/// </summary>
		/// <param name="brandID">BrandID to get PK version for</param>
		/// <returns></returns>
		private int GetMaxBrandPKVersionByBrand(int brandID)
		{
			SqlCommand comm;
			SqlDataReader reader;
			// -1 is returned when the brand has no versions, because MAX over no rows yields NULL.
			int maxVersion = -1;
			string queryString = "SELECT MAX(BrandPKVersion) FROM BrandVersions WHERE BrandID = @BrandID";
			using (SqlConnection conn = GetSqlConnection())
			{
				using (comm = new SqlCommand(queryString, conn))
				{
					comm.Parameters.AddWithValue("@BrandID", brandID);
					comm.CommandType = CommandType.Text;
					using (reader = comm.ExecuteReader())
					{
						if (reader.Read() && reader[0] != DBNull.Value)
						{
							maxVersion = Convert.ToInt32(reader[0]);
						}
					}
				}//using
			}//using
			return maxVersion;
		}//GetMaxBrandPKVersionByBrand

		/// <summary>
		/// Gets the clients for a given PK version and brand.
		/// Need to take into account for filtering rules which are also based on publish version
		/// </summary>
		/// <param name="pkVersion">PK version</param>
		/// <param name="brandID">brandID</param>
		/// <returns></returns>
		public override List<CommonLibrary.Clients> GetClientsForPKVersionAndBrand(int pkVersion, int brandID)
		{
			// clientEmails is the value to return
			List<Clients> clientEmails = new List<Clients>();

			int publishVersion = GetPublishVersion(brandID, pkVersion);
			// With filtering rules disabled, only the newest PK version of the brand goes out, and
			// it goes to all active clients of the brand. Any older PK version gets an empty list.
			if (!CatalogVersionFilteringRulesEnabled)
			{
				if (pkVersion != GetMaxBrandPKVersionByBrand(brandID))
				{
					// If we are not enabling filtering rules we do not want to send this out if it is any other version
					return clientEmails;
				}
				else
				{
					return GetClientsForBrand(brandID);
				}
			}

			// get all rules for a brand
			List<VersionFilterRuleForAdmin> versionFilterRules = LoadBrandVersionFilterRulesForBrand(brandID, 0);

			// only get rules where startdate <= now and enddate >= now
			for (int i = 0; i < versionFilterRules.Count; i++)
			{
				VersionFilterRuleForAdmin rule = versionFilterRules[i];
				// Rules outside their start and end window are removed in place. The index is
				// stepped back after each removal so the element that shifts into slot i is still
				// checked.
				if (rule.StartDate > DateTime.Now || rule.EndDate < DateTime.Now)
				{
					versionFilterRules.RemoveAt(i);
					i--;
				}
			}

			// no current rules, no clients
			if (versionFilterRules.Count == 0)
			{
				return clientEmails;
			}

			// these are the rules which match of the source version of PK
			List<VersionFilterRuleForAdmin> versionFilterRuleActives = new List<VersionFilterRuleForAdmin>();
			HashSet<Guid> clientIDsWithPKsNotToSend = new HashSet<Guid>();
			// update pk filters - can't send catalog versions greater than publish version
			foreach (VersionFilterRuleForAdmin rule in versionFilterRules)
			{
				// A rule for a newer PK version blocks this version only when that newer version
				// maps to a different publish version. Newer PK versions on the same publish
				// version do not block. An all-clients blocking rule returns an empty list at
				// once.
				if (rule.BrandVersion > pkVersion && GetPublishVersion(brandID, rule.BrandVersion) != publishVersion)
				{
					if (rule.AllClients)
					{
						return clientEmails;
					}
					else
					{
						// get the rule
						VersionFilterRule fullRule = LoadBrandVersionFilterRule(rule.RuleID, true);

						// get clients & client groupings
						foreach (Guid clientID in fullRule.ClientIds)
						{
							if (!clientIDsWithPKsNotToSend.Contains(clientID))
							{
								clientIDsWithPKsNotToSend.Add(clientID);
							}
						}
						foreach (Guid clientGroupingID in fullRule.ClientGroupingIds)
						{
							// update clients to owning clientids
							List<Guid> clientIDs = GetClientsForClientGrouping(clientGroupingID);

							foreach (Guid clientID in clientIDs)
							{
								if (!clientIDsWithPKsNotToSend.Contains(clientID))
								{
									clientIDsWithPKsNotToSend.Add(clientID);
								}
							}
						}
					}
				}
				// A rule counts as active for this version when it targets this PK version or an
				// older one that shares the same publish version. For example, a rule on PK 5
				// applies to PK 7 when both map to the same publish version.
				if (rule.BrandVersion <= pkVersion && IsUsingTheSamePublishVersion(rule.BrandVersion, pkVersion, brandID))
				{
					if (DateTime.Now < rule.EndDate && DateTime.Now > rule.StartDate)
					{
						// The shortcut that returns every client of the brand is taken only after
						// all rules have been visited and no exclusion was collected.
						versionFilterRuleActives.Add(rule);
					}
				}
			}
			// no active rules for this version, no clients
			if (versionFilterRuleActives.Count == 0)
			{
				return clientEmails;
			}
			if (clientIDsWithPKsNotToSend.Count == 0 && versionFilterRuleActives.Exists(r => r.AllClients))
			{
				return GetClientsForBrand(brandID);
			}

			List<Clients> copyClientEmails = GetClientsForBrand(brandID);
			HashSet<Guid> clientIDsWithPKsToSend = new HashSet<Guid>();
			// determine clients we want to keep for no catalog limit
			bool AllClientsNoFilter = false;
			foreach (VersionFilterRuleForAdmin rule in versionFilterRuleActives)
			{
				VersionFilterRule fullRule = LoadBrandVersionFilterRule(rule.RuleID, true);
				if (rule.AllClients)
				{
					AllClientsNoFilter = true;
				}
				foreach (Guid clientID in fullRule.ClientIds)
				{
					if (!clientIDsWithPKsToSend.Contains(clientID))
					{
						clientIDsWithPKsToSend.Add(clientID);
					}
				}
				foreach (Guid clientGroupingID in fullRule.ClientGroupingIds)
				{
					// update clients to owning clientids
					List<Guid> clientIDs = GetClientsForClientGrouping(clientGroupingID);

					foreach (Guid clientID in clientIDs)
					{
						if (!clientIDsWithPKsToSend.Contains(clientID))
						{
							clientIDsWithPKsToSend.Add(clientID);
						}
					}
				}
			}

			// keep the clients allowed by the active rules
			foreach (Clients email in copyClientEmails)
			{
				// A client is kept when an active rule allows it, either through an all-clients
				// rule or by being listed directly or through a grouping. The client is then
				// dropped if any blocking rule collected it.
				if (AllClientsNoFilter || clientIDsWithPKsToSend.Contains(email.ClientID))
				{
					// skip clients excluded by newer versions
					if (!clientIDsWithPKsNotToSend.Contains(email.ClientID))
					{
						clientEmails.Add(email);
					}
				}
			}
			return clientEmails;
		}//GetClientsForPKVersionAndBrand

		/// <summary>
		/// Get all client IDs for a client grouping ID
		/// </summary>
		/// <param name="clientGroupingID">clientGroupingID to look up</param>
		/// <returns></returns>
		public override List<Guid> GetClientsForClientGrouping(Guid clientGroupingID)
		{
			List<Guid> clientIDs = new List<Guid>();
			string queryString = "SELECT ClientID FROM ClientsToClientGroupings WITH (NOLOCK) WHERE ClientGroupingID = @ClientGroupingID";
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand(queryString, conn))
				{
					comm.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						while (reader.Read())
						{
							if (reader["ClientID"] != DBNull.Value)
							{
								clientIDs.Add((Guid)reader["ClientID"]);
							}
						}
					}
				}
			}
			return clientIDs;
		}

		/// <summary>
		/// Gets all active clients for a given brand
		/// </summary>
		/// <param name="brandID">brandID to get clients for</param>
		/// <returns></returns>
		public override List<Clients> GetClientsForBrand(int brandID)
		{
			List<Clients> clients = new List<Clients>();
			string SQLString = "SELECT C.ClientID, C.ClientName FROM Clients C WITH (NOLOCK)";
			// The status value is an integer enum constant joined into the text, not user input,
			// while the brand ID is passed as a parameter.
			SQLString = SQLString + " INNER JOIN ClientsToBrands CTB WITH (NOLOCK) ON CTB.ClientID = C.ClientID WHERE BrandID = @BrandID AND C.Status = " + (int)Client.eStatus.Active;
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand(SQLString, conn))
				{
					comm.Parameters.AddWithValue("@BrandID", brandID);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						while (reader.Read())
						{
							// Rows with a NULL name are skipped along with rows with a NULL ID.
							if (reader["ClientID"] != DBNull.Value && reader["ClientName"] != DBNull.Value)
							{
								Clients c = new Clients();
								c.ClientName = reader["ClientName"].ToString();
								c.ClientID = (Guid)reader["ClientID"];
								clients.Add(c);
							}
						}
					}
				}
			}
			return clients;
		}//GetClientsForBrand

		/// <summary>
		/// Gets all brands for a client
		/// </summary>
		/// <param name="clientID">clientID to get brands info for</param>
		/// <returns></returns>
		public override CPBrandList GetBrandsAndVersionsForClient(Guid clientID)
		{
			CPBrandList brands = new CPBrandList();
			// Each brand linked to the client is listed once with its highest PK version.
			string queryString = "SELECT BV.BrandID, MAX(BV.BrandPKVersion) as BrandPKVersion";
			queryString += " FROM BrandVersions BV WITH (NOLOCK)";
			queryString += " INNER JOIN ClientsToBrands CTB WITH (NOLOCK) ON BV.BrandID = CTB.BrandID";
			queryString += " WHERE CTB.ClientID = @ClientID";
			queryString += " GROUP BY BV.BrandID";
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand comm = new SqlCommand(queryString, conn))
				{
					comm.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						while (reader.Read())
						{
							if (reader["BrandID"] != DBNull.Value && reader["BrandPKVersion"] != DBNull.Value)
							{
								CPBrand brand = new CPBrand();
								brand.BrandID = Convert.ToInt32(reader["BrandID"]);
								brand.BrandPKVersion = Convert.ToInt32(reader["BrandPKVersion"]);
								brands.Add(brand);
							}
						}
					}
				}
			}
			return brands;
		}//GetBrandsAndVersionsForClient

		/// <summary>
		/// Gets the machine PK download information for a given client by ID
		/// </summary>
		/// <param name="clientID">Client ID to get download information for</param>
		/// <returns>Dictionary of machineID to download info</returns>
		public override Dictionary<Guid, MachineDownloadInformation> GetMachinePKDownloadInformationFromClient(Guid clientID)
		{
			// this is the end result to be returned
			Dictionary<Guid, MachineDownloadInformation> machineToDownloadInformation = new Dictionary<Guid, MachineDownloadInformation>();

			// these are used to get CPFR logging information
			// dictionary is focused on (machineID[brandID[cpfrVersion
			Dictionary<Guid, Dictionary<int, int>> machineIDToDownloadInfo = new Dictionary<Guid, Dictionary<int, int>>();
			// The first name seen for each machine is kept and later rows are ignored.
			Dictionary<Guid, string> machineToMachineName = new Dictionary<Guid, string>();

			using (SqlConnection conn = GetSqlConnection())
			{
				// this just gets the cpfr version from logging
				using (SqlCommand comm = new SqlCommand(
					"SELECT LOG.BrandID, MAX(LOG.CPFRVersion) as CPFRVersion, LOG.MachineID, M.MachineName FROM AutoLoaderCPFRLogging LOG WITH (NOLOCK)" + Environment.NewLine +
					"INNER JOIN Machines M WITH (NOLOCK) ON LOG.MachineID = M.MachineID" + Environment.NewLine +

					"WHERE M.MachineID IN (" + Environment.NewLine +
					"    SELECT MachineID" + Environment.NewLine +
					"    FROM UsersToMachines WITH (NOLOCK)" + Environment.NewLine +
					"    WHERE UserID IN ("+ Environment.NewLine +
					"        SELECT UserID" + Environment.NewLine +
					"        FROM Users WITH (NOLOCK)" + Environment.NewLine +
					"        WHERE UserName IN (" + Environment.NewLine +
					"            SELECT IntegrationID" + Environment.NewLine +
					"            FROM Clients WITH (NOLOCK)" + Environment.NewLine +
					"            WHERE ClientID = @ClientID)))" + Environment.NewLine +
					"GROUP BY LOG.MachineID, LOG.BrandID, M.MachineName"
					, conn))
				{
					comm.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						while (reader.Read())
						{
							// basic null checks and make sure we can get the guid id of the machine and it's name
							if (reader["MachineID"] != DBNull.Value && reader["BrandID"] != DBNull.Value && reader["CPFRVersion"] != DBNull.Value && reader["MachineName"] != DBNull.Value)
							{
								// The machine ID goes through ToString and the Guid constructor,
								// so it works whether the column comes back as a uniqueidentifier
								// or as text.
								Guid machineID = new Guid(reader["MachineID"].ToString());
								if (!machineIDToDownloadInfo.ContainsKey(machineID))
								{
									machineIDToDownloadInfo.Add(machineID, new Dictionary<int, int>());
								}
								Dictionary<int, int> brandsToCPFRVersions = machineIDToDownloadInfo[machineID];
								int brandID = Convert.ToInt32(reader["BrandID"]);
								int cpfrVersion = Convert.ToInt32(reader["CPFRVersion"]);
								// The query groups by brand, so each machine and brand pair should
								// appear only once. If it appears again, the first CPFR version is
								// kept.
								if (!brandsToCPFRVersions.ContainsKey(brandID))
								{
									brandsToCPFRVersions.Add(brandID, cpfrVersion);
								}
								string machineName = reader["MachineName"].ToString();
								if (!machineToMachineName.ContainsKey(machineID))
								{
									machineToMachineName.Add(machineID, machineName);
								}
							}
						}
					}
				}

				// this gets all downloaded information on the brands and pk versions
				// the publish version is only used if the version has a publish version
				using (SqlCommand comm = new SqlCommand(
					"SELECT LOG.MachineID, LOG.BrandID, LOG.BrandVersion, M.MachineName, M.AutoloaderLastStarted," + Environment.NewLine +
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
					"ORDER BY LOG.MachineID, LOG.BrandID, LOG.BrandVersion"
					, conn))
				{
					comm.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader reader = comm.ExecuteReader())
					{
						// Rows come ordered by machine, brand and PK version, so each brand's list
						// is built in ascending PK order.
						while (reader.Read() == true)
						{
							Guid machineID = Guid.Empty;
							// Get machine data
							if (reader["MachineID"] != DBNull.Value)
							{
								machineID = new Guid(reader["MachineID"].ToString());
								
								// information to store pk information
								AutoloaderDownloadInformation adi = new AutoloaderDownloadInformation();
								if (reader["BrandID"] != DBNull.Value)
								{
									adi.BrandID = Convert.ToInt32(reader["BrandID"]);
								}
								if (reader["BrandVersion"] != DBNull.Value)
								{
									adi.BrandPKVersion = Convert.ToInt32(reader["BrandVersion"]);
								}
								if (reader["PublishVersion"] != DBNull.Value)
								{
									adi.PublishVersion = Convert.ToInt32(reader["PublishVersion"]);
								}
								else
								{
									// no publish version
									adi.PublishVersion = -1;
								}
								// get cpfr download information if it exists
								if (machineIDToDownloadInfo.ContainsKey(machineID) && machineIDToDownloadInfo[machineID].ContainsKey(adi.BrandID))
								{
									adi.CPFRVersion = machineIDToDownloadInfo[machineID][adi.BrandID];
								}
								else
								{
									// -1 marks that no CPFR logging exists for this machine and
									// brand.
									adi.CPFRVersion = -1;
								}

								// create machine download information if necessary
								MachineDownloadInformation mdi;
								if (!machineToDownloadInformation.ContainsKey(machineID))
								{
									MachineDownloadInformation newMDI = new MachineDownloadInformation();
									newMDI.MachineID = machineID;
									// Machine name and last start are taken from the first row
									// seen for the machine.
									if (reader["MachineName"] != DBNull.Value)
									{
										newMDI.MachineName = reader["MachineName"].ToString();
									}
									if (reader["AutoloaderLastStarted"] != DBNull.Value)
									{
										newMDI.AutoloaderLastStarted = Convert.ToDateTime(reader["AutoloaderLastStarted"]);
									}
									newMDI.BrandsToDownloads = new Dictionary<int, AutoloaderDownloadInformationList>();
									machineToDownloadInformation.Add(machineID, newMDI);
								}

								mdi = machineToDownloadInformation[machineID];
								// add pk version to correct machine download information object
								if (!mdi.BrandsToDownloads.ContainsKey(adi.BrandID))
								{
									AutoloaderDownloadInformationList adiList = new AutoloaderDownloadInformationList();
									mdi.BrandsToDownloads.Add(adi.BrandID, adiList);
								}

								mdi.BrandsToDownloads[adi.BrandID].Add(adi);
							}
						}
					}
				}

				// This is the logic to find a brand that has cpfr information, but has not downloaded a pk
				foreach (KeyValuePair<Guid, Dictionary<int, int>> pair in machineIDToDownloadInfo)
				{
					// key is machineID, value is brand to cpfrversion dictionary
					Guid tempID = pair.Key;
					MachineDownloadInformation mdi;
					if (!machineToDownloadInformation.ContainsKey(tempID))
					{
						// this machine has cpfr but there is no machine pk download info for it
						MachineDownloadInformation newMDI = new MachineDownloadInformation();
						newMDI.MachineID = tempID;
						// The name lookup cannot miss here, because both dictionaries are filled
						// from the same rows of the first query.
						newMDI.MachineName = machineToMachineName[tempID];
						newMDI.BrandsToDownloads = new Dictionary<int, AutoloaderDownloadInformationList>();

						// The first reader has been disposed by this point, so this command can
						// reuse the open connection.
						using (SqlCommand comm_2 = new SqlCommand("SELECT AutoloaderLastStarted FROM Machines WITH (NOLOCK) WHERE MachineID = @MachineID", conn))
						{
							comm_2.Parameters.AddWithValue("@MachineID", tempID);
							using (SqlDataReader reader = comm_2.ExecuteReader())
							{
								if (reader.Read())
								{
									if (reader["AutoloaderLastStarted"] != DBNull.Value)
									{
										newMDI.AutoloaderLastStarted = Convert.ToDateTime(reader["AutoloaderLastStarted"]);
									}
								}
							}
						}

						machineToDownloadInformation.Add(tempID, newMDI);
					}
					mdi = machineToDownloadInformation[tempID];

					// this inner iteration is going through the cpfr brands and adding them to the dictionary of 
					// brands to downloaded versions to download information
					foreach (KeyValuePair<int, int> brandToCPFRInfo in pair.Value)
					{
						int brandID = brandToCPFRInfo.Key;
						int cpfrVersion = brandToCPFRInfo.Value;
						if (!mdi.BrandsToDownloads.ContainsKey(brandID))
						{
							AutoloaderDownloadInformationList adiList = new AutoloaderDownloadInformationList();
							AutoloaderDownloadInformation info = new AutoloaderDownloadInformation();
							info.CPFRVersion = cpfrVersion;
							info.BrandID = brandID;
							info.BrandPKVersion = -1;
							info.PublishVersion = -1;

							adiList.Add(info);

							mdi.BrandsToDownloads.Add(brandID, adiList);
						}
					}
				}
			}
			return machineToDownloadInformation;
		}


		#endregion

		public override DataSet LoadTranslationData(string Table, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo)
		{
			// Every identifier is bracket-quoted before it is joined into the SQL text. The
			// translation table name is the base table name with "Translations" appended.
			string QuotedTable = QuoteName(Table);
			string TranslationTable = QuoteName(string.Format("{0}Translations", Table));
			string query = "SELECT ";
			foreach (string KeyColumn in KeyColumns) query += string.Format("{0}.{1},", QuotedTable, QuoteName(KeyColumn));
			foreach (string TranslationColumn in TranslationColumns)
			{
				// Each translation column is selected twice. The base value is aliased as Default
				// plus the column name, and the translated value keeps the plain column name.
				query += string.Format("{0}.{1} AS {2},", QuotedTable, QuoteName(TranslationColumn), QuoteName("Default" + TranslationColumn));
				query += string.Format("{0}.{1},", TranslationTable, QuoteName(TranslationColumn));
			}//foreach
			// The trailing comma is trimmed. If both column lists are empty, the SELECT has no
			// columns.
			query = query.TrimEnd(',');

			query += string.Format(" FROM {0} LEFT OUTER JOIN {1} ON ", QuotedTable, TranslationTable);
			bool first = true;
			foreach (string KeyColumn in KeyColumns)
			{
				if (!first) query += " And ";
				query += string.Format("{0}.{1} = {2}.{1}", QuotedTable, QuoteName(KeyColumn), TranslationTable);
				first = false;
			}//foreach
			// The LCID is placed in the ON clause, not a WHERE clause, so base rows without a
			// translation in this culture are kept with NULL translations.
			query += string.Format(" AND {0}.LCID = {1}", TranslationTable, CultureInfo.LCID);

			//Get only the current data
			if (Table == CommonLibrary.TranslationTables.Stocks.ToString()) query += " WHERE Status is NULL OR Status = 0";

			DataSet dataset = new DataSet();
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand(query, conn))
				{
					cmd.CommandType = CommandType.Text;
					using (SqlDataAdapter da = new SqlDataAdapter(cmd))
					{
						// AddWithKey brings the primary key into the DataSet schema, so later
						// edits can locate rows.
						da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
						da.Fill(dataset, "TranslationEdit");
					}
				}
			}

			return dataset;
		}//LoadTranslationData

		private static string QuoteName(string name)
		{
			// A closing bracket inside a name is doubled so it cannot end the quoted identifier.
			// For example, a]b becomes [a]]b], and null becomes [].
			return "[" + (name ?? string.Empty).Replace("]", "]]") + "]";
		}//QuoteName
	}//class RemoteDataAccessSQL
}//namespace
