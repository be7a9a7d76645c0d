/*
 * Stores and loads editor data through ADO.NET, using three connection strings:
 * m_sBrabeRenConnectionString, m_sPPlusConnectionString and _partsConnectionString. Discount
 * deletion runs a stored procedure and can then add a row to ApiMessageQueue that describes an
 * HTTP call (path, method, JSON body) for later delivery. Client groupings come in two parallel
 * sets, PK tables on the PPlus connection and Part tables on the parts connection, and each set
 * has exists, save, delete, get, get-all and get-types operations. A grouping's Guid is used to
 * find its row, and the row's int ID keys its client and child-grouping link tables. Most methods
 * open and close their own connection; one GetUserName overload works on a connection the caller
 * supplies.
 */
using TormeVex;
using TormeVex.PKConformanceRules;
using WeltaRiaEditor.ClientDiscounts;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Security;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// A remote data access object for the Paradigm Plus WebEditors
    /// </summary>
    public partial class EditorRemoteDataAccess:IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// The stored procedure runs and its connection is disposed before the ERP message is
        /// queued, and the two writes share no transaction. If the procedure throws, no message is
        /// queued; if queuing throws, the local delete has already happened.
        /// </summary>
        public void DeleteDiscount(Guid discountID, bool syncToErp)
        {
            using (SqlConnection cnn = new SqlConnection(m_sBrabeRenConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("DeleteDiscount", cnn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@DiscountID", discountID);
                    cmd.ExecuteNonQuery();
                }
            }
            //Delete discount from ERP
            if (syncToErp)
            {
                // Only a row in ApiMessageQueue is written here; no HTTP call is made by this
                // method.
                SendDeleteDiscountMessage(discountID);
            }
        }

        /// <summary>
        /// Queues a POST of the discount's ID, description and name by writing a single
        /// ApiMessageQueue row on its own connection. It is public, while the DELETE variant is
        /// private and reached through DeleteDiscount.
        /// </summary>
        public void SendPostDiscountMessage(Discount discount)
        {
            // GETUTCDATE() sets FirstQueuedTime on the database server in UTC, so the client
            // machine's clock and time zone play no part.
            string sql = @"INSERT INTO ApiMessageQueue (FirstQueuedTime, KeyType, KeyValue, Path, ApiMethod, MethodData, TargetType) 
						   VALUES (GETUTCDATE(), @KeyType, @KeyValue, @Path, @ApiMethod, @MethodData, @TargetType)";
            using (SqlConnection scsCon = new SqlConnection(m_sBrabeRenConnectionString))
            {
                scsCon.Open();
                using (SqlCommand cmd = new SqlCommand(sql, scsCon))
                {
                    cmd.Parameters.AddWithValue("@KeyType", SeparationMode.ApiMessageKeyType.Discount);
                    // The ID is passed in the type that DiscountID has, whereas the DELETE row
                    // passes the string form. AddWithValue infers the SQL type from the .NET type,
                    // so the KeyValue parameter type differs between the two message kinds.
                    cmd.Parameters.AddWithValue("@KeyValue", discount.DiscountID);
                    // The POST path has no ID suffix; the ID travels in the JSON body instead.
                    cmd.Parameters.AddWithValue("@Path", "fenmero/v1/discount");
                    cmd.Parameters.AddWithValue("@ApiMethod", "POST");

					// The anonymous type limits the body to these three members. JsonConvert
					// writes them under these property names, for example {"DiscountID": ...,
					// "Description": ..., "DiscountName": ...}, and indented formatting adds line
					// breaks and spaces to the stored text.
					var discountInfo = new
					{
						DiscountID = discount.DiscountID,
						Description = discount.Description,
						DiscountName = discount.DiscountName
					};

					cmd.Parameters.AddWithValue("@MethodData", JsonConvert.SerializeObject(discountInfo, Newtonsoft.Json.Formatting.Indented));
                    cmd.Parameters.AddWithValue("@TargetType", SeparationMode.APIMessageAPITargetPathType.Integration);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Queues a DELETE for the given discount. The ID goes into both KeyValue and the path, and
        /// there is no body.
        /// </summary>
        private void SendDeleteDiscountMessage(Guid discountID)
        {
            string sql = @"INSERT INTO ApiMessageQueue (FirstQueuedTime, KeyType, KeyValue, Path, ApiMethod, MethodData, TargetType) 
						   VALUES (GETUTCDATE(), @KeyType, @KeyValue, @Path, @ApiMethod, @MethodData, @TargetType)";
            using (SqlConnection scsCon = new SqlConnection(m_sBrabeRenConnectionString))
            {
                scsCon.Open();
                using (SqlCommand cmd = new SqlCommand(sql, scsCon))
                {
                    cmd.Parameters.AddWithValue("@KeyType", SeparationMode.ApiMessageKeyType.Discount);
                    cmd.Parameters.AddWithValue("@KeyValue", discountID.ToString());
                    // Guid.ToString() with no format gives the 36-character hyphenated lowercase
                    // form, so the path becomes "fenmero/v1/discount/" followed by that text.
                    cmd.Parameters.AddWithValue("@Path", "fenmero/v1/discount/" + discountID.ToString());
                    cmd.Parameters.AddWithValue("@ApiMethod", "DELETE");
                    // DBNull.Value stores SQL NULL. A C# null given to AddWithValue would be
                    // treated as a parameter with no value supplied, and the insert would fail.
                    cmd.Parameters.AddWithValue("@MethodData", DBNull.Value);
                    cmd.Parameters.AddWithValue("@TargetType", SeparationMode.APIMessageAPITargetPathType.Integration);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Checks to see if a PK Client Grouping already exists with the given name
        /// </summary>
        /// <param name="ClientGroupingName">The name to check for</param>
        public bool DoesPKClientGroupingExist(string ClientGroupingName, string GroupType, Guid EditedGroupID)
        {
            // Returns false without touching the database when the name or the type is null or
            // empty. Otherwise it counts PK groupings with the same name and type. A non-empty
            // EditedGroupID leaves that grouping out of the count, so an edited grouping that
            // keeps its own name does not count as a duplicate of itself.
            bool bExists = false;

            if (!string.IsNullOrEmpty(ClientGroupingName) && !string.IsNullOrEmpty(GroupType))
            {
                using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
                {
                    cnn.Open();
                    using (SqlCommand cmd = new SqlCommand("SELECT Count(*) FROM PKClientGroupings WHERE GroupBackendName = @GroupBackendName " +
                        "and GroupType = @GroupType and (@EditedGroupID is null or ClientGroupingID <> @EditedGroupID)", cnn))
                    {
                        cmd.Parameters.AddWithValue("@GroupBackendName", ClientGroupingName);
                        cmd.Parameters.AddWithValue("@GroupType", GroupType);
                        // The type is set explicitly because the value may be DBNull, from which
                        // no type can be inferred. Guid.Empty becomes NULL, which makes
                        // "@EditedGroupID is null" true and turns off the exclusion, so every row
                        // with that name and type counts.
                        cmd.Parameters.Add("@EditedGroupID", SqlDbType.UniqueIdentifier).Value = (EditedGroupID == Guid.Empty ? DBNull.Value : (object)EditedGroupID);
                        // How the name is compared (for example, case sensitivity) follows the
                        // database collation, not .NET string rules.
                        if (Convert.ToInt32(cmd.ExecuteScalar()) > 0)
                            bExists = true;
                    }
                }
            }

            return bExists;
        }

        /// <summary>
        /// Saves a PK Client Grouping to the back-end (as a new one if <paramref name="grouping"/>.<see cref="ClientGroupingForAdmin.ClientGroupingID"/> is equal to <see cref="Guid.Empty"/>)
        /// </summary>
        /// <param name="grouping">The grouping to save</param>
        /// <param name="childGroups">The groupings to save as a part of the grouping</param>
        /// <param name="childClients">The clients to save as a part of the grouping</param>
        public void SavePKClientGrouping(ClientGroupingForAdmin grouping, ClientGroupingForAdminList childGroups, List<Clients> childClients)
        {
            // A new Guid is written into the caller's object before any database work, so the
            // object keeps that ID even if the save later throws and rolls back.
            if (grouping.ClientGroupingID == Guid.Empty)
            {
                grouping.ClientGroupingID = Guid.NewGuid();
            }

            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                // The header upsert, the link deletes and the link inserts all run in this
                // transaction. If any step throws, the using disposes the transaction without
                // Commit and SqlClient rolls everything back.
                using (SqlTransaction tx = cnn.BeginTransaction())
                using (SqlCommand cmd = new SqlCommand("update PKClientGroupings set GroupBackendName = @GroupBackendName, GroupType = @GroupType output INSERTED.ID " +
                    "where ClientGroupingID = @ClientGroupingID", cnn, tx))
                {
                    cmd.Parameters.AddWithValue("@ClientGroupingID", grouping.ClientGroupingID);
                    cmd.Parameters.AddWithValue("@GroupBackendName", grouping.GroupBackendName);
                    cmd.Parameters.AddWithValue("@GroupType", grouping.GroupType);
                    // UPDATE with OUTPUT INSERTED.ID returns the int ID of the matched row. When
                    // no row has this Guid, no row is output and ExecuteScalar returns null, which
                    // selects the insert branch.
                    object oResult = cmd.ExecuteScalar();
                    if (oResult == null || oResult == DBNull.Value)
                    {
                        // The insert reuses the three parameters already attached. The ID column
                        // is not supplied, and OUTPUT returns the value the database fills in.
                        cmd.CommandText = "insert into PKClientGroupings (ClientGroupingID, GroupBackendName, GroupType) output INSERTED.ID values (@ClientGroupingID, @GroupBackendName, @GroupType)";
                        oResult = cmd.ExecuteScalar();
                    }

                    // The link tables are keyed by this int ID, not by the Guid. Writing it to
                    // PKClientGroupID gives the caller the key a later read would use.
                    int nClientGroupingID = Convert.ToInt32(oResult);
                    grouping.PKClientGroupID = nClientGroupingID;

                    // Clearing and re-adding fixes the parameter order that the loops below rely
                    // on: index 0 is @PKClientGroupingID, 1 is @ChildID, 2 is @IntegrationID and 3
                    // is @IntegrationID2. Adding or reordering parameters shifts those indexes.
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@PKClientGroupingID", nClientGroupingID);
                    // Links are replaced rather than merged. Every existing client and
                    // child-grouping link is removed, and the lists passed in are then inserted,
                    // so empty lists leave the grouping with no members. A null list throws in its
                    // foreach, inside the transaction, so nothing is committed.
                    cmd.CommandText = "delete from PKClientGroupingsToClients where PKClientGroupingID = @PKClientGroupingID " +
                        "; delete from PKClientGroupingsToClientGroupings where PKClientGroupingID = @PKClientGroupingID";
                    cmd.ExecuteNonQuery();

                    // These are declared without values; each loop pass assigns them before it
                    // executes.
                    cmd.Parameters.Add("@ChildID", SqlDbType.UniqueIdentifier);
                    cmd.Parameters.Add("@IntegrationID", SqlDbType.NVarChar);
                    cmd.Parameters.Add("@IntegrationID2", SqlDbType.NVarChar);
                    cmd.CommandText = "insert into PKClientGroupingsToClients (PKClientGroupingID, ClientID, IntegrationID, IntegrationID2) values " +
                        "(@PKClientGroupingID, @ChildID, @IntegrationID, @IntegrationID2)";
                    foreach (Clients child in childClients)
                    {
                        // @ChildID takes the client's ClientID. Null or empty integration IDs are
                        // stored as NULL, so an empty string never reaches these columns.
                        cmd.Parameters[1].Value = child.ClientID;
                        cmd.Parameters[2].Value = (string.IsNullOrEmpty(child.IntegrationID) ? DBNull.Value : (object)child.IntegrationID);
                        cmd.Parameters[3].Value = (string.IsNullOrEmpty(child.IntegrationID2) ? DBNull.Value : (object)child.IntegrationID2);
                        cmd.ExecuteNonQuery();
                    }

                    // Only the command text changes; the same four parameters now carry each child
                    // grouping's Guid and integration IDs.
                    cmd.CommandText = "insert into PKClientGroupingsToClientGroupings (PKClientGroupingID, ClientGroupingID, IntegrationID, IntegrationID2) values " +
                        "(@PKClientGroupingID, @ChildID, @IntegrationID, @IntegrationID2)";
                    foreach (ClientGroupingForAdmin child in childGroups)
                    {
                        cmd.Parameters[1].Value = child.ClientGroupingID;
                        cmd.Parameters[2].Value = (string.IsNullOrEmpty(child.IntegrationID) ? DBNull.Value : (object)child.IntegrationID);
                        cmd.Parameters[3].Value = (string.IsNullOrEmpty(child.IntegrationID2) ? DBNull.Value : (object)child.IntegrationID2);
                        cmd.ExecuteNonQuery();
                    }
                    // Commit is reached only after every insert has succeeded.
                    tx.Commit();
                }
            }
        }

        /// <summary>
        /// Delete a Client Grouping from the back-end
        /// </summary>
        /// <param name="clientGroupingID">The ClientGroupingID of the grouping to delete</param>
        public void DeletePKClientGrouping(Guid clientGroupingID)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                // Three statements are sent in one batch with no explicit transaction. The link
                // deletes find rows through the header's int ID, so the header row must be removed
                // last; deleting it first would leave the subqueries with nothing to match. An
                // unknown Guid deletes nothing and raises no error.
                using (SqlCommand cmd = new SqlCommand("delete from PKClientGroupingsToClients where PKClientGroupingID in " +
                    "(select ID from PKClientGroupings where ClientGroupingID = @ClientGroupingID) " +
                    "; delete from PKClientGroupingsToClientGroupings where PKClientGroupingID in " +
                    "(select ID from PKClientGroupings where ClientGroupingID = @ClientGroupingID) " +
                    "; delete from PKClientGroupings where ClientGroupingID = @ClientGroupingID", cnn))
                {
                    cmd.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets a Client Grouping from the back-end, along with its child groupings and clients.
        /// </summary>
        /// <param name="clientGroupingID">The ClientGroupingID to retrieve</param>
        /// <param name="childGroups">An out for the child Grouping IDs are stored here</param>
        /// <param name="childClients">An out for the child Client IDs are stored here</param>
        /// <returns>A Client Grouping</returns>
        public ClientGroupingForAdmin GetPKClientGrouping(Guid clientGroupingID, out ClientGroupingList childGroups, out ClientGroupingList childClients)
        {
            // Both out lists start as null and stay null when no header row matches, and the
            // return value is then null as well.
            ClientGroupingForAdmin cga = null;
            childClients = null;
            childGroups = null;

            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                // nPKIndex stays 0 when no row is read, and the child queries run only when it is
                // above 0. A header whose ID is 0 or negative is therefore returned with null
                // child lists.
                int nPKIndex = 0;
                // NOLOCK reads without taking shared locks, so the result can include rows from a
                // save whose transaction has not yet committed.
                using (SqlCommand cmd = new SqlCommand("select ID, GroupBackendName, GroupType from PKClientGroupings with (NOLOCK) where ClientGroupingID = @ClientGroupingID", cnn))
                {
                    cmd.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
                    // Each reader is disposed before the next command runs on the same connection.
                    // Without multiple active result sets, a connection allows only one open
                    // reader.
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            nPKIndex = dr.GetInt32(0);
                            // GetString throws on SQL NULL, so GroupBackendName and GroupType must
                            // be non-null for this read to succeed.
                            cga = new ClientGroupingForAdmin() { ClientGroupingID = clientGroupingID, GroupBackendName = dr.GetString(1), GroupType = dr.GetString(2), PKClientGroupID = nPKIndex };
                        }
                    }
                }

                if (nPKIndex > 0)
                {
                    // The lists are created only after a header is found, so a grouping with no
                    // links comes back with empty lists rather than null ones.
                    childGroups = new ClientGroupingList();
                    childClients = new ClientGroupingList();

                    using (SqlCommand cmd = new SqlCommand("select ClientID, IntegrationID, IntegrationID2 from PKClientGroupingsToClients with (NOLOCK) where PKClientGroupingID = @PKClientGroupingID", cnn))
                    {
                        cmd.Parameters.AddWithValue("@PKClientGroupingID", nPKIndex);
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // Each client link is returned as a ClientGrouping whose
                                // ClientGroupingID holds the client's ID. A NULL IntegrationID
                                // becomes an empty string, but a NULL IntegrationID2 becomes null.
                                // Save maps both null and empty back to NULL.
                                childClients.Add(new ClientGrouping() { ClientGroupingID = dr.GetGuid(0), IntegrationID = dr.IsDBNull(1) ? string.Empty : dr.GetString(1), 
                                    IntegrationID2 = dr.IsDBNull(2) ? null : dr.GetString(2) });
                            }
                        }

                        // The command keeps its @PKClientGroupingID parameter, so only the text
                        // needs to change to read the child-grouping links.
                        cmd.CommandText = "select ClientGroupingID, IntegrationID, IntegrationID2 from PKClientGroupingsToClientGroupings with (NOLOCK) where PKClientGroupingID = @PKClientGroupingID";
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                childGroups.Add(new ClientGrouping() { ClientGroupingID = dr.GetGuid(0), IntegrationID = dr.IsDBNull(1) ? string.Empty : dr.GetString(1),
                                    IntegrationID2 = dr.IsDBNull(2) ? null : dr.GetString(2) });
                            }
                        }
                    }
                }
            }

            return cga;
        }

        /// <summary>
        /// Gets all the Client Groupings from the back-end
        /// </summary>
        /// <returns>A list of all Client Groupings</returns>
        public ClientGroupingForAdminList GetAllPKClientGroupings()
        {
            // Returns every PK grouping, unfiltered and without ORDER BY, so the order is whatever
            // the server yields. An empty table gives an empty list, and a NULL name or type makes
            // GetString throw.
            var cgs = new ClientGroupingForAdminList();

            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("select ClientGroupingID, GroupBackendName, GroupType, ID from PKClientGroupings", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            cgs.Add(new ClientGroupingForAdmin() { ClientGroupingID = dr.GetGuid(0), GroupBackendName = dr.GetString(1), GroupType = dr.GetString(2), PKClientGroupID = dr.GetInt32(3) });
                        }
                    }
                }
            }

            return cgs;
        }

        /// <summary>
        /// Gets all the Client Groupings from the back-end
        /// </summary>
        /// <returns>A list of all Client Groupings</returns>
        public ClientGroupingForAdminList GetAllBraberenClientGroupings()
        {
            // Reads the ClientGroupings table on the BrabeRen connection, not the PK or Part
            // tables. The "as string" reads turn SQL NULL into null instead of throwing, so NULL
            // names, types or integration IDs do not fail this method.
            var cgs = new ClientGroupingForAdminList();

            using (SqlConnection cnn = new SqlConnection(m_sBrabeRenConnectionString))
            {
                cnn.Open();
                // Rows whose Deleted flag is NULL or 0 both count as live; the BrabeRen table
                // returns integration IDs but no int ID, so PKClientGroupID stays unset.
                using (SqlCommand cmd = new SqlCommand("select ClientGroupingID, GroupBackendName, GroupType, IntegrationID, IntegrationID2 from ClientGroupings Where Deleted IS NULL or Deleted = 0", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            cgs.Add(new ClientGroupingForAdmin() { ClientGroupingID = dr.GetGuid(0), GroupBackendName = dr[1] as string, GroupType = dr[2] as string, IntegrationID = dr[3] as string, IntegrationID2 = dr[4] as string });
                        }
                    }
                }
            }

            return cgs;
        }

        /// <summary>
        /// Gets all the existing PK Client Grouping types from the back-end
        /// </summary>
        /// <returns>An array of all Client Grouping types</returns>
        public string[] GetAllPKClientGroupingTypes()
        {
            // DISTINCT with ORDER BY yields each group type once, sorted by the database
            // collation. With no groupings the result is an empty array, not null. A NULL
            // GroupType row would make GetString throw.
            List<string> lstGroupTypes = new List<string>();
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("select distinct GroupType from PKClientGroupings order by GroupType", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            lstGroupTypes.Add(dr.GetString(0));
                        }
                    }
                }
            }

            return lstGroupTypes.ToArray();
        }

        // Below are all the Part Client Groupings methods

        /// <summary>
        /// Checks to see if a Part Client Grouping already exists with the given name
        /// </summary>
        /// <param name="ClientGroupingName">The name to check for</param>
        public bool DoesPartClientGroupingExist(string ClientGroupingName, string GroupType, Guid EditedGroupID)
        {
            // Same duplicate check as the PK version, run against PartClientGroupings on the parts
            // connection. The rules for null or empty inputs and for Guid.Empty are the same.
            bool bExists = false;

            if (!string.IsNullOrEmpty(ClientGroupingName) && !string.IsNullOrEmpty(GroupType))
            {
                using (SqlConnection cnn = new SqlConnection(_partsConnectionString))
                {
                    cnn.Open();
                    using (SqlCommand cmd = new SqlCommand("SELECT Count(*) FROM PartClientGroupings WHERE GroupBackendName = @GroupBackendName " +
                        "and GroupType = @GroupType and (@EditedGroupID is null or ClientGroupingID <> @EditedGroupID)", cnn))
                    {
                        cmd.Parameters.AddWithValue("@GroupBackendName", ClientGroupingName);
                        cmd.Parameters.AddWithValue("@GroupType", GroupType);
                        cmd.Parameters.Add("@EditedGroupID", SqlDbType.UniqueIdentifier).Value = (EditedGroupID == Guid.Empty ? DBNull.Value : (object)EditedGroupID);
                        if (Convert.ToInt32(cmd.ExecuteScalar()) > 0)
                            bExists = true;
                    }
                }
            }

            return bExists;
        }

        /// <summary>
        /// Saves a Part Client Grouping to the back-end (as a new one if <paramref name="grouping"/>.<see cref="ClientGroupingForAdmin.ClientGroupingID"/> is equal to <see cref="Guid.Empty"/>)
        /// </summary>
        /// <param name="grouping">The grouping to save</param>
        /// <param name="childGroups">The groupings to save as a part of the grouping</param>
        /// <param name="childClients">The clients to save as a part of the grouping</param>
        public void SavePartClientGrouping(ClientGroupingForAdmin grouping, ClientGroupingForAdminList childGroups, List<Clients> childClients)
        {
            // Follows the PK save step by step, using the Part tables, the parts connection and a
            // @PartClientGroupingID key. A new Guid is assigned before the transaction starts.
            if (grouping.ClientGroupingID == Guid.Empty)
            {
                grouping.ClientGroupingID = Guid.NewGuid();
            }

            using (SqlConnection cnn = new SqlConnection(_partsConnectionString))
            {
                cnn.Open();
                using (SqlTransaction tx = cnn.BeginTransaction())
                using (SqlCommand cmd = new SqlCommand("update PartClientGroupings set GroupBackendName = @GroupBackendName, GroupType = @GroupType output INSERTED.ID " +
                    "where ClientGroupingID = @ClientGroupingID", cnn, tx))
                {
                    cmd.Parameters.AddWithValue("@ClientGroupingID", grouping.ClientGroupingID);
                    cmd.Parameters.AddWithValue("@GroupBackendName", grouping.GroupBackendName);
                    cmd.Parameters.AddWithValue("@GroupType", grouping.GroupType);
                    object oResult = cmd.ExecuteScalar();
                    if (oResult == null || oResult == DBNull.Value)
                    {
                        cmd.CommandText = "insert into PartClientGroupings (ClientGroupingID, GroupBackendName, GroupType) output INSERTED.ID values (@ClientGroupingID, @GroupBackendName, @GroupType)";
                        oResult = cmd.ExecuteScalar();
                    }

                    int nClientGroupingID = Convert.ToInt32(oResult);
                    // The Part table's int ID is also stored in PKClientGroupID, since the object
                    // has only that one int ID member.
                    grouping.PKClientGroupID = nClientGroupingID;

                    cmd.Parameters.Clear();
                    // After Clear, the parameter order the loops index into is 0
                    // @PartClientGroupingID, 1 @ChildID, 2 @IntegrationID, 3 @IntegrationID2.
                    cmd.Parameters.AddWithValue("@PartClientGroupingID", nClientGroupingID);
                    cmd.CommandText = "delete from PartClientGroupingsToClients where PartClientGroupingID = @PartClientGroupingID " +
                        "; delete from PartClientGroupingsToClientGroupings where PartClientGroupingID = @PartClientGroupingID";
                    cmd.ExecuteNonQuery();

                    cmd.Parameters.Add("@ChildID", SqlDbType.UniqueIdentifier);
                    // Integration IDs are typed VarChar here, where the PK save uses NVarChar, so
                    // characters outside the column's code page may not be stored as sent.
                    cmd.Parameters.Add("@IntegrationID", SqlDbType.VarChar);
                    cmd.Parameters.Add("@IntegrationID2", SqlDbType.VarChar);
                    cmd.CommandText = "insert into PartClientGroupingsToClients (PartClientGroupingID, ClientID, IntegrationID, IntegrationID2) values " +
                        "(@PartClientGroupingID, @ChildID, @IntegrationID, @IntegrationID2)";
                    // Links are replaced rather than merged. Empty lists clear the membership, and
                    // a null list throws inside the uncommitted transaction.
                    foreach (Clients child in childClients)
                    {
                        cmd.Parameters[1].Value = child.ClientID;
                        cmd.Parameters[2].Value = (string.IsNullOrEmpty(child.IntegrationID) ? DBNull.Value : (object)child.IntegrationID);
                        cmd.Parameters[3].Value = (string.IsNullOrEmpty(child.IntegrationID2) ? DBNull.Value : (object)child.IntegrationID2);
                        cmd.ExecuteNonQuery();
                    }

                    cmd.CommandText = "insert into PartClientGroupingsToClientGroupings (PartClientGroupingID, ClientGroupingID, IntegrationID, IntegrationID2) values " +
                        "(@PartClientGroupingID, @ChildID, @IntegrationID, @IntegrationID2)";
                    foreach (ClientGroupingForAdmin child in childGroups)
                    {
                        cmd.Parameters[1].Value = child.ClientGroupingID;
                        cmd.Parameters[2].Value = (string.IsNullOrEmpty(child.IntegrationID) ? DBNull.Value : (object)child.IntegrationID);
                        cmd.Parameters[3].Value = (string.IsNullOrEmpty(child.IntegrationID2) ? DBNull.Value : (object)child.IntegrationID2);
                        cmd.ExecuteNonQuery();
                    }
                    // Commit is reached only after every client and child-grouping insert has
                    // succeeded.
                    tx.Commit();
                }
            }
        }

        /// <summary>
        /// Delete a Client Grouping from the back-end
        /// </summary>
        /// <param name="clientGroupingID">The ClientGroupingID of the grouping to delete</param>
        public void DeletePartClientGrouping(Guid clientGroupingID)
        {
            using (SqlConnection cnn = new SqlConnection(_partsConnectionString))
            {
                cnn.Open();
                // As in the PK delete, the links go first and the header last, because the link
                // rows are found through the header's int ID. An unknown Guid deletes nothing
                // without an error.
                using (SqlCommand cmd = new SqlCommand("delete from PartClientGroupingsToClients where PartClientGroupingID in " +
                    "(select ID from PartClientGroupings where ClientGroupingID = @ClientGroupingID) " +
                    "; delete from PartClientGroupingsToClientGroupings where PartClientGroupingID in " +
                    "(select ID from PartClientGroupings where ClientGroupingID = @ClientGroupingID) " +
                    "; delete from PartClientGroupings where ClientGroupingID = @ClientGroupingID", cnn))
                {
                    cmd.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets a Client Grouping from the back-end, along with its child groupings and clients.
        /// </summary>
        /// <param name="clientGroupingID">The ClientGroupingID to retrieve</param>
        /// <param name="childGroups">An out for the child Grouping IDs are stored here</param>
        /// <param name="childClients">An out for the child Client IDs are stored here</param>
        /// <returns>A Client Grouping</returns>
        public ClientGroupingForAdmin GetPartClientGrouping(Guid clientGroupingID, out ClientGroupingList childGroups, out ClientGroupingList childClients)
        {
            // Both outs and the return value are null when no Part grouping has this Guid; the
            // child queries need a header ID above 0.
            ClientGroupingForAdmin cga = null;
            childClients = null;
            childGroups = null;

            using (SqlConnection cnn = new SqlConnection(_partsConnectionString))
            {
                cnn.Open();
                int nPKIndex = 0;
                // NOLOCK can return rows from uncommitted saves, and GetString requires a non-null
                // name and type.
                using (SqlCommand cmd = new SqlCommand("select ID, GroupBackendName, GroupType from PartClientGroupings with (NOLOCK) where ClientGroupingID = @ClientGroupingID", cnn))
                {
                    cmd.Parameters.AddWithValue("@ClientGroupingID", clientGroupingID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            nPKIndex = dr.GetInt32(0);
                            cga = new ClientGroupingForAdmin() { ClientGroupingID = clientGroupingID, GroupBackendName = dr.GetString(1), GroupType = dr.GetString(2), PKClientGroupID = nPKIndex };
                        }
                    }
                }

                if (nPKIndex > 0)
                {
                    childGroups = new ClientGroupingList();
                    childClients = new ClientGroupingList();

                    using (SqlCommand cmd = new SqlCommand("select ClientID, IntegrationID, IntegrationID2 from PartClientGroupingsToClients with (NOLOCK) where PartClientGroupingID = @PartClientGroupingID", cnn))
                    {
                        cmd.Parameters.AddWithValue("@PartClientGroupingID", nPKIndex);
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // A NULL IntegrationID is read as an empty string and a NULL
                                // IntegrationID2 as null, matching the PK read.
                                childClients.Add(new ClientGrouping() { ClientGroupingID = dr.GetGuid(0), IntegrationID = dr.IsDBNull(1) ? string.Empty : dr.GetString(1),
                                    IntegrationID2 = dr.IsDBNull(2) ? null : dr.GetString(2) });
                            }
                        }

                        // The reader above is already disposed, so this command can run on the
                        // same connection with the @PartClientGroupingID parameter it already has.
                        cmd.CommandText = "select ClientGroupingID, IntegrationID, IntegrationID2 from PartClientGroupingsToClientGroupings with (NOLOCK) where PartClientGroupingID = @PartClientGroupingID";
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                childGroups.Add(new ClientGrouping() { ClientGroupingID = dr.GetGuid(0), IntegrationID = dr.IsDBNull(1) ? string.Empty : dr.GetString(1),
                                    IntegrationID2 = dr.IsDBNull(2) ? null : dr.GetString(2) });
                            }
                        }
                    }
                }
            }

            return cga;
        }

        /// <summary>
        /// Gets all the Client Groupings from the back-end
        /// </summary>
        /// <returns>A list of all Client Groupings</returns>
        public ClientGroupingForAdminList GetAllPartClientGroupings()
        {
            // Returns every Part grouping, unfiltered and unordered. PKClientGroupID receives the
            // Part table's int ID, and NULL names or types make GetString throw.
            var cgs = new ClientGroupingForAdminList();

            using (SqlConnection cnn = new SqlConnection(_partsConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("select ClientGroupingID, GroupBackendName, GroupType, ID from PartClientGroupings", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            cgs.Add(new ClientGroupingForAdmin() { ClientGroupingID = dr.GetGuid(0), GroupBackendName = dr.GetString(1), GroupType = dr.GetString(2), PKClientGroupID = dr.GetInt32(3) });
                        }
                    }
                }
            }

            return cgs;
        }

        /// <summary>
        /// Gets all the existing Part Client Grouping types from the back-end
        /// </summary>
        /// <returns>An array of all Client Grouping types</returns>
        public string[] GetAllPartClientGroupingTypes()
        {
            // Returns the sorted distinct Part group types, or an empty array when the table is
            // empty.
            List<string> lstGroupTypes = new List<string>();
            using (SqlConnection cnn = new SqlConnection(_partsConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("select distinct GroupType from PartClientGroupings order by GroupType", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            lstGroupTypes.Add(dr.GetString(0));
                        }
                    }
                }
            }

            return lstGroupTypes.ToArray();
        }
                
        /// <summary>
        /// Gets the name of the given user
        /// </summary>
        /// <param name="UserID">The UserID identifier for the user</param>
        /// <returns>The username of identified user</returns>
        public string GetUserName(Guid UserID)
        {
            // Returns null at once when no BrabeRen connection string is set or the ID is
            // empty, without opening a connection.
            if (string.IsNullOrEmpty(m_sBrabeRenConnectionString) || UserID == Guid.Empty)
                return null;

            string sUserName = null;
            // The connection is not in a using block; the finally block closes it on every path,
            // including after a caught exception.
            SqlConnection cnn = new SqlConnection(m_sBrabeRenConnectionString);
            try
            {
                cnn.Open();
                SqlCommand cmd = new SqlCommand("select UserName from Users with (NOLOCK) where UserID = @UserID", cnn);
                cmd.Parameters.AddWithValue("@UserID", UserID);
                object oResult = cmd.ExecuteScalar();
                // A missing user and a NULL UserName both leave sUserName as null.
                if (oResult != null && oResult != DBNull.Value)
                {
                    sUserName = (string)oResult;
                }
            }
            catch
            {
                //Swallow errors...because if we couldn't look up the user name, so be it...we're returning null.
            }
            finally
            {
                // Close runs even when Open itself failed, and closing a connection that never
                // opened raises no error.
                cnn.Close();
            }

            // Null here can mean a missing user, a NULL name or a swallowed error, and the caller
            // cannot tell which.
            return sUserName;
        }

        /// <summary>
        /// Gets the name of the given user
        /// </summary>
        /// <param name="userID">The UserID identifier for the user</param>
        /// <param name="brabeRenConnection">Connection of any status to BrabeRen database</param>
        /// <returns>The username of identified user</returns>
        public string GetUserName(Guid userID, SqlConnection brabeRenConnection)
        {
            // The caller owns the connection. It is opened only when its state is Closed, any
            // other state is used as it is, and it is never closed here, so a connection opened by
            // this call stays open for the caller to close. Unlike the other overload, errors are
            // not caught.
            string sUserName = null;

            // The BrabeRen connection string is checked even though the query runs on the supplied
            // connection. A null connection with a non-empty ID throws when its State is read.
            if (!string.IsNullOrEmpty(m_sBrabeRenConnectionString) && userID != Guid.Empty)
            {
                if (brabeRenConnection.State == ConnectionState.Closed)
                    brabeRenConnection.Open();
                using (SqlCommand command = new SqlCommand("select UserName from Users with (NOLOCK) where UserID = @UserID", brabeRenConnection))
                {
                    command.Parameters.AddWithValue("@UserID", userID);
                    object result = command.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        sUserName = (string)result;
                    }
                }
            }

            return sUserName;
        }

        /// <summary>
        /// Gets all the PK Conformance Rules from the back-end for convenient caching and lookup in the Conformance Rule Manager
        /// </summary>
        /// <param name="activeOnly">True to only get active rules, false to get all.</param>
        /// <param name="context">Filter for the rule, based on context</param>
        /// <returns>A collection of rules</returns>
        public PKConformanceRuleList GetPKConformanceRules(bool activeOnly, AvailableRuleContexts context)
        {
            // Each rule is filled from the reader and then given its parameters through
            // GetPKConformanceRuleParameters. That call happens while the reader is still open,
            // once for each rule row. rule.ID.Value needs every filled rule to have an ID.
            PKConformanceRuleList allRules = new PKConformanceRuleList();
            using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
            {
                connection.Open();

                using (SqlCommand mainCommand = new SqlCommand("dbo.GetPKConformanceRules", connection))
                {
                    mainCommand.CommandType = CommandType.StoredProcedure;
                    mainCommand.Parameters.AddWithValue("@ActiveOnly", activeOnly);
                    // One context flag is added at most. Contexts not listed here send only
                    // @ActiveOnly, so any other flags take the procedure's own defaults.
                    switch (context)
                    {
                        case AvailableRuleContexts.PartsLibrary:
                            mainCommand.Parameters.AddWithValue("@ForPKDatabase", true);
                            break;
                        case AvailableRuleContexts.PKEditorPKTests:
                            mainCommand.Parameters.AddWithValue("@ForPKTests", true);
                            break;
                        case AvailableRuleContexts.PKEditorUnitTests:
                            mainCommand.Parameters.AddWithValue("@ForUnitTests", true);
                            break;
                    }
                    using (SqlDataReader mainReader = mainCommand.ExecuteReader())
                    {
                        while (mainReader.Read())
                        {
                            PKConformanceRule rule = new PKConformanceRule();
                            rule.FillFromDataReader(mainReader);
                            rule.Parameters = GetPKConformanceRuleParameters(rule.ID.Value);
                            allRules.Add(rule);
                        }
                    }
                }
            }

            return allRules;
        }
    }
}
