/*
 * Reads and writes job sites, test groups and tests in SQL Server, turning reader rows into
 * JobSite, PKTestGroup, PKTest and price-mod objects. Most public methods open their own
 * connection from sDataBaseLocation or GetSqlConnection, run one query, map the rows, and let the
 * using block close the connection on return. GetPKTest reads its main row first and then passes
 * the same open connection to private loaders for price mods, customer price mods, line attributes
 * and nomenclature data, so those helpers depend on a connection the caller already opened.
 * Lookups by name first resolve an integer ID and then call the ID overload. When no row is found,
 * the methods return an empty object, zero, Guid.Empty or false instead of throwing.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    
    using TormeVex;
    using Newtonsoft.Json;
    


    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region"Private Support Routines"

        /// <summary>
        /// Builds a JobSite from the row the reader is already on, so the caller must have called
        /// Read and got true. JobSiteID is unboxed straight to Guid, so that column must be
        /// non-null. IntegrationID goes through Convert.ToString with no null check, which turns
        /// DBNull into an empty string. Every other column is copied only when it is not DBNull,
        /// and otherwise the property keeps its default. Every named column must be in the result
        /// set, or the reader indexer throws IndexOutOfRangeException.
        /// </summary>
        private JobSite FillJobSite(SqlDataReader dr)
        {
            JobSite J = new JobSite();
            J.JobSiteID = (Guid)dr["JobSiteID"];
            J.IntegrationID = Convert.ToString(dr["IntegrationID"]);
            if (dr["IntegrationID2"] != DBNull.Value) J.IntegrationID2 = Convert.ToString(dr["IntegrationID2"]);
            if (dr["IntegrationID3"] != DBNull.Value) J.IntegrationID3 = Convert.ToString(dr["IntegrationID3"]);
            if (dr["Description"] != DBNull.Value) J.Description = Convert.ToString(dr["Description"]);
            if (dr["Address1"] != DBNull.Value) J.Address1 = Convert.ToString(dr["Address1"]);
            if (dr["Address2"] != DBNull.Value) J.Address2 = Convert.ToString(dr["Address2"]);
            if (dr["Address3"] != DBNull.Value) J.Address3 = Convert.ToString(dr["Address3"]);
            if (dr["Notes"] != DBNull.Value) J.Notes = Convert.ToString(dr["Notes"]);
            if (dr["City"] != DBNull.Value) J.City = Convert.ToString(dr["City"]);
            if (dr["State"] != DBNull.Value) J.State = Convert.ToString(dr["State"]);
            if (dr["Zip"] != DBNull.Value) J.Zip = Convert.ToString(dr["Zip"]);
            if (dr["ProjectID"] != DBNull.Value) J.ProjectID = Convert.ToString(dr["ProjectID"]);
            if (dr["LotNumber"] != DBNull.Value) J.LotNumber = Convert.ToString(dr["LotNumber"]);
            if (dr["Building"] != DBNull.Value) J.Building = Convert.ToString(dr["Building"]);
            if (dr["HouseType"] != DBNull.Value) J.HouseType = Convert.ToString(dr["HouseType"]);
            if (dr["JurisdictionCode"] != DBNull.Value) J.JurisdictionCode = Convert.ToString(dr["JurisdictionCode"]);
            if (dr["PermitNumber"] != DBNull.Value) J.PermitNumber = Convert.ToString(dr["PermitNumber"]);
            // This is a direct unbox to the enum, so the boxed column value must already be of the
            // enum's underlying integer type. A value of another integer width throws
            // InvalidCastException here, while the string and date columns are converted instead.
            if (dr["Status"] != DBNull.Value) J.Status = (JobStatusTypes)dr["Status"];
            if (dr["CreationDate"] != DBNull.Value) J.CreationDate = Convert.ToDateTime(dr["CreationDate"]);
            if (dr["FirstShipmentDate"] != DBNull.Value) J.FirstShipmentDate = Convert.ToDateTime(dr["FirstShipmentDate"]);
            if (dr["LastShipmentDate"] != DBNull.Value) J.LastShipmentDate = Convert.ToDateTime(dr["LastShipmentDate"]);
            if (dr["AgentCode"] != DBNull.Value) J.AgentCode = Convert.ToString(dr["AgentCode"]);
            if (dr["AgentName"] != DBNull.Value) J.AgentName = Convert.ToString(dr["AgentName"]);
            if (dr["GeneralContractor"] != DBNull.Value) J.GeneralContractor = Convert.ToString(dr["GeneralContractor"]);
            if (dr["PropertyOwner"] != DBNull.Value) J.PropertyOwner = Convert.ToString(dr["PropertyOwner"]);
            if (dr["County"] != DBNull.Value) J.County = Convert.ToString(dr["County"]);
            // The notice status uses the same direct unbox as Status, so the column's stored
            // integer type must match the enum's underlying type.
            if (dr["NoticeStatusCode"] != DBNull.Value) J.NoticeStatusCode = (JobNoticeStatusTypes)dr["NoticeStatusCode"];
            if (dr["NoticeNumber"] != DBNull.Value) J.NoticeNumber = Convert.ToString(dr["NoticeNumber"]);
            if (dr["NoticeDateSent"] != DBNull.Value) J.NoticeDateSent = Convert.ToDateTime(dr["NoticeDateSent"]);
            if (dr["NoticeDateReceived"] != DBNull.Value) J.NoticeDateReceived = Convert.ToDateTime(dr["NoticeDateReceived"]);
            if (dr["SalesTaxCode"] != DBNull.Value) J.SalesTaxCode = Convert.ToString(dr["SalesTaxCode"]);
            return J;
        }

        #endregion




        #region "PKTestGroup"
        /// <summary>
        /// Passes Guid.Empty as the user, which the full overload sends as NULL, so no brand
        /// filtering is applied.
        /// </summary>
        public override PKTestGroupList GetAllPKTestGroups(Guid clientID, int busSegID, string marketSegID)
        {
            return GetAllPKTestGroups(clientID, busSegID, marketSegID, Guid.Empty);
        }
        /// <summary>
        /// Returns the groups that fit the given business and market segment, where a group whose
        /// segment column is NULL counts as a match for any value. Results are ordered by ClientID
        /// and then Name. The client filter and the user brand filter apply only when the matching
        /// Guid is non-empty. Each row is mapped by CreatePKTestGroupFromReader, and an empty list
        /// comes back when nothing matches.
        /// </summary>
        public override PKTestGroupList GetAllPKTestGroups(Guid clientID, int busSegID, string marketSegID, Guid userID)
        {
            PKTestGroupList groupList = new PKTestGroupList();

            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                // With a user set, a group is left out if any of its tests has a brand that exists
                // in Brands but is not linked to that user in UsersToBrands. A NULL test brand is
                // treated as brand 0. For example, if the user is linked only to brand 5, a group
                // with tests of brands 5 and 7 is dropped because 7 is unlinked. A group whose
                // tests all have brand 5 is kept.
                SqlCommand command = new SqlCommand("Select g.PKTestGroupID, g.ConfiguratorType, g.Name, g.ClientID, g.Manufacturer, g.BusinessSegmentID, g.ConfiguratorClass, g.MarketSegmentID, g.PKTestGroupType from PKTestGroup g where  (g.BusinessSegmentID IS NULL OR g.BusinessSegmentID = @BusSegID) AND (g.MarketSegmentID IS NULL OR g.MarketSegmentID = @MarketSegID) AND (@ClientID IS NULL OR g.ClientID = @ClientID) and (@UserID IS NULL OR g.PKTestGroupID not in  (" +
                    "Select T.PKTestGroupID from PKTest t where ISNULL(t.BrandID,0) in (Select B.BrandID From Brands B where B.BrandID not in  (" +
                    "select UTB.BrandID from UsersToBrands utb where utb.UserID = @UserID)))) order by g.ClientID, g.Name", pplusConn);

                // Guid.Empty is sent as DBNull so that "@UserID IS NULL" is true and the whole
                // brand subquery is skipped.
                if (userID == Guid.Empty)
                {
                    command.Parameters.AddWithValue("@UserID", DBNull.Value);
                }
                else
                {
                    command.Parameters.AddWithValue("@UserID", userID);
                }
                // In the same way, an empty client Guid becomes NULL and turns off the ClientID
                // filter, so groups of every client are returned.
                if (clientID == Guid.Empty)
                {
                    command.Parameters.AddWithValue("@ClientID", DBNull.Value);
                }
                else
                {
                    command.Parameters.AddWithValue("@ClientID", clientID);
                }
                // busSegID is always sent as a real value, so the only groups that pass are those
                // with this exact segment or a NULL segment. Passing 0 does not turn the filter
                // off.
                command.Parameters.AddWithValue("@BusSegID", busSegID);
                // A null marketSegID is sent as DBNull so the parameter still has a value.
                command.Parameters.AddWithValue("@MarketSegID", (object)marketSegID ?? DBNull.Value);
                // The mapper reads the first six columns by position, so the order of the SELECT
                // list above must stay in step with CreatePKTestGroupFromReader.
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        groupList.Add(CreatePKTestGroupFromReader(reader));
                    }
                    reader.Close();
                }
                pplusConn.Close();
            }

            return groupList;
        }

        /// <summary>
        /// Maps one row in the column order used by GetAllPKTestGroups. Ordinals 0 to 2 (ID, type,
        /// name) are read with typed getters and no null check, so those columns must be non-null.
        /// Ordinals 3 to 5 are copied only when present. The last three fields are read by column
        /// name rather than position.
        /// </summary>
        private PKTestGroup CreatePKTestGroupFromReader(SqlDataReader r)
        {
            PKTestGroup newGroup = new PKTestGroup();

            newGroup.PKTestGroupID = r.GetInt32(0);
            newGroup.ConfiguratorType = (ConfiguratorTypes)r.GetInt32(1);
            newGroup.Name = r.GetString(2);
            if (!r.IsDBNull(3))
            {
                newGroup.ClientID = r.GetGuid(3);
            }
            if (!r.IsDBNull(4))
            {
                newGroup.Manufacturer = r.GetBoolean(4);
            }
            if (!r.IsDBNull(5))
            {
                newGroup.BusinessSegmentID = r.GetInt32(5);
            }
            if (r["MarketSegmentID"] != DBNull.Value)
            {
                // ToString is used instead of a typed getter, so the market segment comes back as
                // text whatever the column's SQL type is.
                newGroup.MarketSegmentID = r["MarketSegmentID"].ToString();
            }
            // ConfiguratorClass is unboxed directly, so its column type must match the enum's
            // underlying type.
            if (r["ConfiguratorClass"] != DBNull.Value)
                newGroup.ConfiguratorClass = (ConfiguratorClasses)r["ConfiguratorClass"];

            // AddPKTestGroup writes this column as a byte. Convert.ToInt32 widens that boxed byte
            // before the enum cast, where a direct unbox to an int-based enum would throw.
            if (r["PKTestGroupType"] != DBNull.Value)
                newGroup.PKTestGroupType = (PKTestGroupTypes)Convert.ToInt32(r["PKTestGroupType"]);

            return newGroup;
        }

        /// <summary>
        /// Resolves the name to an ID and then loads the group by that ID. If no name matches, the
        /// ID is 0 and GetPKTestGroup(0) returns an empty group unless some row really has ID 0.
        /// </summary>
        public override PKTestGroup GetPKTestGroup(string Name, Guid clientID)
        {
            int groupID = this.GetPKTestGroupID(Name, clientID);
            return this.GetPKTestGroup(groupID);
        }

        /// <summary>
        /// Returns the ID of the first group with this name, limited to the client when a non-empty
        /// client Guid is given and searched across all clients otherwise. There is no ORDER BY, so
        /// when several groups share a name the row returned is whichever the server yields first.
        /// It returns 0 when nothing matches. Name.ToString() throws NullReferenceException if Name
        /// is null.
        /// </summary>
        private int GetPKTestGroupID(string Name, Guid clientID)
        {
            int groupID = 0;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query;
                if (clientID != Guid.Empty)
                {
                    // The client Guid is written into the SQL as a quoted literal. Guid.ToString
                    // gives the hyphenated form that SQL Server accepts for uniqueidentifier
                    // comparison.
                    query = "select PKTestGroupID from PKTestGroup where clientid = '" + clientID.ToString() + "' and Name = @Name";
                }
                else
                {
                    query = "select PKTestGroupID from PKTestGroup where Name = @Name";
                }

                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    command.Parameters.AddWithValue("@Name", Name.ToString());
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            groupID = reader.GetInt32(0);
                        }
                    }
                }
            }

            return groupID;
        }

        /// <summary>
        /// Loads a single group by ID and returns a new, unfilled PKTestGroup when no row matches.
        /// BusinessSegmentID and MarketSegmentID are not selected here, so on this path those
        /// properties stay at their defaults. ClientID is read with GetGuid and no null check, so
        /// the method expects the row to have a client.
        /// </summary>
        public override PKTestGroup GetPKTestGroup(int ID)
        {
            PKTestGroup newGroup = new PKTestGroup();
            // The commands below run on this connection straight away, so GetSqlConnection must
            // return it already open.
            using (SqlConnection pplusConn  = this.GetSqlConnection())
            {
                string query = "select PKTestGroupID, ConfiguratorType, Name, clientid, Manufacturer, ConfiguratorClass, PKTestGroupType from PKTestGroup where PKTestGroupID = @PKTestGroupID";

                using (SqlCommand command = this.CreateCommand(pplusConn, query, CommandType.Text))
                {
                    command.Parameters.AddWithValue("@PKTestGroupID", ID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            newGroup.PKTestGroupID = reader.GetInt32(0);
                            newGroup.ConfiguratorType = (ConfiguratorTypes)reader.GetInt32(1);
                            newGroup.Name = reader.GetString(2);
                            newGroup.ClientID = reader.GetGuid(3);
                            if (!reader.IsDBNull(4))
                            {
                                newGroup.Manufacturer = reader.GetBoolean(4);
                            }
                            if (reader["ConfiguratorClass"] != DBNull.Value)
                                newGroup.ConfiguratorClass = (ConfiguratorClasses)reader["ConfiguratorClass"];

                            if (reader["PKTestGroupType"] != DBNull.Value)
                                newGroup.PKTestGroupType = (PKTestGroupTypes)Convert.ToInt32(reader["PKTestGroupType"]);
                        }
                    }
                }
            }
            return newGroup;
        }

        /// <summary>
        /// Reports whether a group row with this ID exists. A true result from the first Read is
        /// enough, and the row's value is not used.
        /// </summary>
        public override bool PKGroupExists(int PKTestGroupID)
        {
            bool exists = false;
            using (SqlConnection pplusConn  = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query = "select PKTestGroupID from PKTestGroup where PKTestGroupID = " + PKTestGroupID.ToString();
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            exists = true;
                        }
                    }
                }
            }
            return exists;
        }


        /// <summary>
        /// Uses the same client-scoped or global name match as GetPKTestGroupID, but reports only
        /// whether any row matched. A null Name throws NullReferenceException.
        /// </summary>
        public override bool PKGroupExists(string Name, Guid clientID)
        {
            bool exists = false;

            using (SqlConnection pplusConn  = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query;
                if (clientID != Guid.Empty)
                {
                    query = "select PKTestGroupID from PKTestGroup where clientid = '" + clientID.ToString() + "' and Name = @Name";
                }
                else
                {
                    query = "select PKTestGroupID from PKTestGroup where Name = @Name";
                }
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    command.Parameters.AddWithValue("@Name", Name.ToString());
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            exists = true;
                        }
                    }
                }
            }

            return exists;
        }

        /// <summary>
        /// Reports whether a test with this ID exists, using the same first-Read check as
        /// PKGroupExists.
        /// </summary>
        public override bool PKTestExists(int PKTestID)
        {
            bool exists = false;
            using (SqlConnection pplusConn  = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query = "select PKTestID from pktest where pktestid = " + PKTestID.ToString();
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            exists = true;
                        }
                    }
                }
            }
            return exists;
        }

        /// <summary>
        /// Returns the group's ClientID. Guid.Empty comes back both when the group is missing and
        /// when its ClientID is NULL, so a caller cannot tell the two cases apart from the result.
        /// </summary>
        public override Guid GetClientIDFromPKGroup(int PKTestGroupID)
        {
            Guid id = Guid.Empty;
            using (SqlConnection pplusConn  = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query = "select ClientID from PKTestGroup where PKtestGroupID = " + PKTestGroupID.ToString();
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                id = reader.GetGuid(0);
                            }
                        }
                    }
                }
            }
            return id;
        }


        /// <summary>
        /// With a non-empty client, the query joins PKTest to PKTestGroup and filters on clientid
        /// and the test name. Without a client, it matches the name across every test. Either way,
        /// any matching row makes the result true.
        /// </summary>
        public override bool PKTestExists(string Name, Guid clientID)
        {
            bool exists = false;
            using (SqlConnection pplusConn  = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query;
                if (clientID != Guid.Empty)
                {
                    query = "select PKTestID from pktest inner join PKTestGroup on PKTestGroup.PKTestGroupID = PKTest.PKTestGroupID where clientid = '" + clientID.ToString() + "' and pktest.Name = @Name";
                }
                else
                {
                    query = "select PKTestID from pktest where Name = @Name";
                }
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    command.Parameters.AddWithValue("@Name", Name.ToString());
                    using (SqlDataReader reader = command.ExecuteReader())
                    {

                        if (reader.Read())
                        {
                            exists = true;
                        }
                    }
                }
            }
            return exists;
        }

        /// <summary>
        /// Inserts or updates a group through a DataSet. It loads the row whose ID equals
        /// Group.PKTestGroupID, overwrites its columns (or fills a new row when none is found), and
        /// lets the adapter write the change back. It returns the existing ID after an update or
        /// the new identity after an insert. For example, a group with ID 0 and no row 0 is
        /// inserted, and the value from GetIdentity, such as 42, is returned.
        /// </summary>
        public override int AddPKTestGroup(PKTestGroup Group)
        {
            int groupID = 0;
            using (SqlConnection pplusConn  = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query = "SELECT PKTestGroup.* FROM PKTestGroup where PKTestGroupID = " + Group.PKTestGroupID;
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    command.CommandType = CommandType.Text;
                    command.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;

                    SqlDataAdapter DA = new SqlDataAdapter(command);
                    // The builder attaches itself to the adapter and produces INSERT and UPDATE
                    // commands from the single-table SELECT. It has to exist before DA.Update is
                    // called, or Update has no commands to run.
                    SqlCommandBuilder SCB = new SqlCommandBuilder(DA);
                    // This is set before Fill so the filled table carries the primary key and
                    // identity settings. That lets a new row leave the identity column for the
                    // server to fill and lets the builder key its UPDATE on the existing row.
                    DA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    DataSet DS = new DataSet();
                    bool exists;

                    DA.Fill(DS, "PKTestGroup");

                    DataRow newdr;
                    // Finding a row means the group is updated in place. Otherwise a detached new
                    // row is filled and added before Update.
                    if (DS.Tables[0].Rows.Count > 0)
                    {
                        newdr = DS.Tables[0].Rows[0];
                        exists = true;
                    }
                    else
                    {
                        newdr = DS.Tables[0].NewRow();
                        exists = false;
                    }
                    newdr["ConfiguratorType"] = Convert.ToInt32(Group.ConfiguratorType);
                    newdr["Name"] = Group.Name;
                    newdr["ClientID"] = Group.ClientID;
                    newdr["Manufacturer"] = Group.Manufacturer;
                    newdr["BusinessSegmentID"] = Group.BusinessSegmentID;
                    // An empty or null MarketSegmentID leaves the column untouched. A new row
                    // keeps DBNull there, and an existing row keeps the value it already had.
                    if (!string.IsNullOrEmpty(Group.MarketSegmentID))
                        newdr["MarketSegmentID"] = Group.MarketSegmentID;
                    newdr["ConfiguratorClass"] = Convert.ToInt32(Group.ConfiguratorClass);
                    // The Configurator type is stored as NULL and every other type as a byte. The
                    // readers leave PKTestGroupType at its default when they see NULL.
                    if (Group.PKTestGroupType == PKTestGroupTypes.Configurator)
                        newdr["PKTestGroupType"] = DBNull.Value;
                    else
                        newdr["PKTestGroupType"] = (byte)Group.PKTestGroupType;
                    if (!exists)
                    {
                        DS.Tables[0].Rows.Add(newdr);
                    }
                    // Update sends an INSERT for a row in the Added state and an UPDATE for a
                    // Modified one, using the commands built by SqlCommandBuilder.
                    DA.Update(DS, "PKTestGroup");
                    if (exists)
                    {
                        groupID = Group.PKTestGroupID;
                    }
                    else
                    {
                        // This must run on the same connection right after the insert, because
                        // @@IDENTITY is scoped to the current session.
                        groupID = GetIdentity(pplusConn);
                    }
                }
            }
            return groupID;
        }

        private int GetIdentity(SqlConnection pplusConn)
        {
            int ID = 0;

            SqlCommand command = new SqlCommand("select @@Identity as newid", pplusConn);
            SqlDataReader reader = command.ExecuteReader();
            if (reader.Read())
            {
                if (!reader.IsDBNull(0))
                {
                    ID = Convert.ToInt32(reader[0]);
                }
            }
            reader.Close();
            return ID;
        }

        /// <summary>
        /// Deletes the group row with this ID. Nothing is reported if no row exists.
        /// </summary>
        public override void DeletePKTestGroup(int ID)
        {
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query = "delete FROM PKTestGroup where PKTestGroupID = " + ID.ToString();
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    command.ExecuteNonQuery();
                }
            }
        }


        #endregion

        #region "PKTest Methods"

        /// <summary>
        /// Loads a lighter view of every test in one group, ordered by PKTestID, and can also load
        /// each test's price mods. For each row it calls GetPKTestGroup, which opens its own
        /// connection and queries the group again, so a group with N tests costs N extra group
        /// queries that all return the same name. BOM, drawing and configuration blobs are not read
        /// here.
        /// </summary>
        public override PKTestList GetAllPKTestsLimitedInfo(int PKTestGroupID, Boolean includePriceMods)
        {
            PKTestList pktests = new PKTestList();
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                string query = "select PKTestID, Name, Price, PKTestGroupID, PKVersion, MaxRunTime, CustomerListPrice, BrandID, EDIImported, WidthDisplayName, HeightDisplayName " +
                               "from PKTest where PKTestGroupID = " + PKTestGroupID.ToString() + " order by PKTestID";
                using (SqlCommand command = new SqlCommand(query, pplusConn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PKTest newTest = new PKTest();
                            newTest.PKTestID = reader.GetInt32(0);
                            newTest.Name = reader.GetString(1);
                            newTest.Price = Convert.ToDouble(reader[2]);
                            newTest.PKTestGroupID = reader.GetInt32(3);
                            newTest.PKTestGroupName = this.GetPKTestGroup(newTest.PKTestGroupID).Name;
                            newTest.PKVersion = reader.GetInt32(4);
                            if (!reader.IsDBNull(5))
                            {
                                newTest.MaxRunTime = reader.GetInt32(5);
                            }
                            if (!reader.IsDBNull(6))
                            {
                                newTest.PriceCustomer = Convert.ToDouble(reader[6]);
                            }
                            if (!reader.IsDBNull(7))
                            {
                                newTest.BrandID = Convert.ToInt32(reader[7]);
                            }
                            if (reader["EDIImported"] != DBNull.Value)
                            {
                                newTest.EDIImported = Convert.ToBoolean(reader["EDIImported"]);
                            }
                            if (reader["WidthDisplayName"] != DBNull.Value)
                            {
                                newTest.WidthDisplayName = (string)reader["WidthDisplayName"];
                            }
                            if (reader["HeightDisplayName"] != DBNull.Value)
                            {
                                newTest.HeightDisplayName = (string)reader["HeightDisplayName"];
                            }
                            pktests.Add(newTest);
                        }
                    }
                }
                // Price mods are loaded only after the reader's using block has closed it. A
                // connection without MARS cannot run a second command while a reader is still open
                // on it.
                if (includePriceMods)
                {
                    foreach (PKTest pktest in pktests)
                    {
                        pktest.PriceMods = this.GetPKTestPriceMods(pktest.PKTestID, pplusConn);
                    }
                }
            }

            return pktests;
        }

        /// <summary>
        /// Uses the lighter list only to collect the test IDs, then loads each test in full through
        /// GetPKTest, which opens its own connection and runs its own set of queries for every
        /// test.
        /// </summary>
        public override PKTestList GetAllPKTests(int ID)
        {
            PKTestList pktests = new PKTestList();
            foreach (PKTest pkTest in GetAllPKTestsLimitedInfo(ID, false))
            {
                pktests.Add(this.GetPKTest(pkTest.PKTestID));
            }
            return pktests;
        }
        /// <summary>
        /// Resolves the test ID from the name within the group through GetPKTestID, then loads the
        /// full test by that ID.
        /// </summary>
        public override PKTest GetPKTest(string Name, int GroupID)
        {
            int testID = this.GetPKTestID(Name, GroupID);
            return this.GetPKTest(testID);
        }

        /// <summary>
        /// Loads one test in full. It reads the PKTest row left-joined to its group and its QA
        /// snapshot, so a missing group or snapshot shows up as NULL columns rather than a missing
        /// row. After the reader closes, four more loaders run on the same connection. If no test
        /// row is found, the object keeps its defaults, but those loaders still run with whatever
        /// PKTestID the new object holds.
        /// </summary>
        public override PKTest GetPKTest(int ID)
        {
            PKTest newPKTest = new PKTest();
            using (SqlConnection pplusConn  = this.GetSqlConnection())
            {
                // Most fields below are read by ordinal, so the order of this SELECT list is part
                // of the mapping. Adding or moving a column shifts every later index.
                string query = "select t.PKTestID, t.Name, t.Price, t.PKTestGroupID, t.UnitConfiguration, t.PKVersion, t.SyncPrice, t.comment, t.BOM, " +
                               "t.Drawing, t.MaxRunTime, t.productcode, t.CustomerListPrice, t.PartNumber, t.BOMOverRide, t.BrandID, t.EDIImported, t.WidthDisplayName, t.HeightDisplayName, t.BaselineSessionID, " +
                               "t.ConfiguratorContext, t.ClientID, g.ClientID as PKTestGroupClientID, g.Name as PKTestGroupName, " +
                               "s.QASnapshot " +
                               "from PKTest t left join PKTestGroup g on g.PKTestGroupID = t.PKTestGroupID " +
                               "left join PKTestQASnapshot s on s.PKTestID = t.PKTestID " + 
                               "where t.PKTestID = @PKTestID";
                using (SqlCommand command = this.CreateCommand(pplusConn, query, CommandType.Text))
                {
                    command.Parameters.AddWithValue("@PKTestID", ID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            newPKTest.PKTestID = reader.GetInt32(0);
                            newPKTest.Name = reader.GetString(1);
                            newPKTest.Price = Convert.ToDouble(reader[2]);
                            newPKTest.PKTestGroupID = reader.GetInt32(3);
                            if (!reader.IsDBNull(4))
                            {
                                newPKTest.UnitConfigurationNative = (byte[])reader[4];
                            }
                            newPKTest.PKVersion = reader.GetInt32(5);
                            // The column is read as a non-null integer, and any nonzero value
                            // becomes true.
                            newPKTest.SyncPrice = Convert.ToBoolean(reader.GetInt32(6));

                            if (!reader.IsDBNull(7))
                            {
                                newPKTest.Comment = reader.GetString(7);
                            }
                            if (!reader.IsDBNull(8))
                            {
                                newPKTest.BOMNative = (byte[])reader[8];
                            }
                            if (!reader.IsDBNull(9))
                            {
                                newPKTest.DrawingNative = (byte[])reader[9];
                            }
                            if (!reader.IsDBNull(10))
                            {
                                newPKTest.MaxRunTime = reader.GetInt32(10);
                            }
                            if (!reader.IsDBNull(11))
                            {
                                newPKTest.ProductCode = reader.GetString(11);
                            }
                            if (!reader.IsDBNull(12))
                            {
                                newPKTest.PriceCustomer = Convert.ToDouble(reader[12]);
                            }

                            // RemoteDataAccessSQL.STD_LIM_FIELDS is used here as the ordinal for
                            // PartNumber, so its value has to match PartNumber's position in the
                            // SELECT list.
                            if (!reader.IsDBNull(RemoteDataAccessSQL.STD_LIM_FIELDS))
                            {
                                newPKTest.PartNumber = Convert.ToInt32(reader[RemoteDataAccessSQL.STD_LIM_FIELDS]);
                            }
                            if (!reader.IsDBNull(14))
                            {
                                newPKTest.BOMOverRide = Convert.ToBoolean(reader[14]);
                            }
                            if (!reader.IsDBNull(15))
                            {
                                newPKTest.BrandID = Convert.ToInt32(reader[15]);
                            }
                            if (reader["EDIImported"] != DBNull.Value)
                            {
                                newPKTest.EDIImported = Convert.ToBoolean(reader["EDIImported"]);
                            }
                            if (reader["WidthDisplayName"] != DBNull.Value)
                            {
                                newPKTest.WidthDisplayName = (string)reader["WidthDisplayName"];
                            }
                            if (reader["HeightDisplayName"] != DBNull.Value)
                            {
                                newPKTest.HeightDisplayName = (string)reader["HeightDisplayName"];
                            }
                            if (!reader.IsDBNull(19))
                            {
                                newPKTest.BaselineSessionID = reader.GetInt32(19);
                            }
                            // When ConfiguratorContext is NULL, the code sets NotSet explicitly
                            // instead of leaving the enum at its default.
                            if (reader["ConfiguratorContext"] != DBNull.Value)
                            {
                                newPKTest.ConfiguratorContext = (WebConfiguratorContext)Convert.ToInt32(reader["ConfiguratorContext"]);
                            }
                            else
                            {
                                newPKTest.ConfiguratorContext = WebConfiguratorContext.NotSet;
                            }
                            // The test's own ClientID comes first. The group's ClientID at ordinal
                            // 22 is used only when the test's value is NULL or Guid.Empty. For
                            // example, a test with a NULL client in a group owned by client G gets
                            // G.
                            if (!reader.IsDBNull(21))
                            {
                                newPKTest.ClientID = reader.GetGuid(21);
                            }
                            if (newPKTest.ClientID == Guid.Empty && !reader.IsDBNull(22))
                            {
                                newPKTest.ClientID = reader.GetGuid(22);
                            }
                            // A test with no matching group, where the left join yields NULL, gets
                            // an empty group name instead of null.
                            newPKTest.PKTestGroupName = reader.IsDBNull(23) ? string.Empty : reader.GetString(23);

                            // The snapshot bytes pass through Zip.UnZipData, and the result is
                            // stored as QASnapshot. A test with no snapshot row leaves the
                            // property unset.
                            if (!reader.IsDBNull(24))
                            {
                                newPKTest.QASnapshot = Zip.UnZipData((byte[]) reader[24]);
                            }

                        }

                    }
                }
                // These loaders reuse the open connection only after the main reader has been
                // disposed, so each one runs its command on a free connection.
                newPKTest.PriceMods = this.GetPKTestPriceMods(newPKTest.PKTestID, pplusConn);
                newPKTest.PriceModsCustomer = this.GetPKTestPriceModsCustomer(newPKTest.PKTestID, pplusConn);
                newPKTest.LinePKAttributes = this.LoadPKTestTotalLinePKAttributes(newPKTest.PKTestID, pplusConn);
                newPKTest.NomenclaturePKTestData = this.GetNomenclatureTestResultData(newPKTest.PKTestID, pplusConn);
            }
            return newPKTest;
        }

        /// <summary>
        /// Loads a test's price mods in ModOrder order on a connection the caller opened and still
        /// owns. ModValue goes through Convert.ToSingle before being widened to double, so it keeps
        /// only float precision; for example, 0.1 comes back as about 0.10000000149. ModVisible is
        /// an integer where any nonzero value means visible.
        /// </summary>
        private PKTestPriceModList GetPKTestPriceMods(int ID, SqlConnection pplusConn)
        {
            PKTestPriceModList priceMods = new PKTestPriceModList();
            string query = "select PriceModID, ModName, ModValue, ModVisible, ModOrder, LineItemNumber from PKTestPriceMods " +
                           "where PKTestID = @ID order by modorder";
            using (SqlCommand command = this.CreateCommand(pplusConn, query, CommandType.Text))
            {
                command.Parameters.AddWithValue("@ID", ID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        PKTestPriceMod newMod = new PKTestPriceMod();
                        newMod.PriceModID = reader.GetInt32(0);
                        newMod.ModName = reader.GetString(1);
                        newMod.ModValue = (double)Convert.ToSingle(reader[2]);
                        newMod.ModVisible = Convert.ToBoolean(reader.GetInt32(3));
                        newMod.ModOrder = reader.GetInt32(4);
                        newMod.LineItemNumber = reader.GetInt32(5);
                        priceMods.Add(newMod);
                    }
                }
            }
            return priceMods;
        }
        /// <summary>
        /// Works the same way as GetPKTestPriceMods, with the same mapping and ordering, but reads
        /// the customer list table PKTestPriceModsCustomerList.
        /// </summary>
        private PKTestPriceModList GetPKTestPriceModsCustomer(int ID, SqlConnection pplusConn)
        {
            PKTestPriceModList priceMods = new PKTestPriceModList();
            string query = "select PriceModID, ModName, ModValue, ModVisible, ModOrder, LineItemNumber from PKTestPriceModsCustomerList " +
                           "where PKTestID = @ID order by modorder";
            using (SqlCommand command = this.CreateCommand(pplusConn, query, CommandType.Text))
            {
                command.Parameters.AddWithValue("@ID", ID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        PKTestPriceMod newMod = new PKTestPriceMod();
                        newMod.PriceModID = reader.GetInt32(0);
                        newMod.ModName = reader.GetString(1);
                        newMod.ModValue = (double)Convert.ToSingle(reader[2]);
                        newMod.ModVisible = Convert.ToBoolean(reader.GetInt32(3));
                        newMod.ModOrder = reader.GetInt32(4);
                        newMod.LineItemNumber = reader.GetInt32(5);
                        priceMods.Add(newMod);
                    }
                }
            }
            return priceMods;
        }
        /// <summary>
        /// Deletes every nomenclature row for the given test on the caller's open connection. It
        /// runs no check first, so a test with no rows simply affects nothing.
        /// </summary>
        private void DeleteNomenclature(int ID, SqlConnection pplusConn)
        {
            string query = "DELETE FROM PKTestNomenclature where PKTestID = @TestCaseID";
            using (SqlCommand command = new SqlCommand(query, pplusConn))
            {
                command.Parameters.AddWithValue("@TestCaseID", ID);
                command.ExecuteNonQuery();
            }
        }

        #endregion
    }


}
