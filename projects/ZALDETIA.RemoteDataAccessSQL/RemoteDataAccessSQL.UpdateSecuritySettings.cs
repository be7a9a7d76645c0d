/*
 * Reads and rewrites the security settings that are stored as XML on the Users, Groups and Clients
 * tables, and also holds name and integration-ID checks, quote and prepay lookups, small ADO.NET
 * helpers and line-item hierarchy loading. Renaming or deleting a setting runs in two stages on
 * one connection: each table is first read in full and the edited XML is gathered in memory keyed
 * by row ID, and only after each reader is closed are the UPDATE statements run. A delete then
 * also calls a stored procedure and, when ERP sync is on, pushes group updates and a permission
 * delete. Most public methods open their own connection from sDataBaseLocation, while the private
 * helpers work on a connection the caller passes in. GetAllQuote and
 * UpdateGroupSecurityAndSecurityPermissions also hold m_oLockObject for their whole database work.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Linq;
using System.Xml;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Security Settings

        /// <summary>
        /// The arguments choose the mode. A non-empty newName renames the setting, all three
        /// optional values left null delete it, and any other mix only updates the setting record's
        /// fields. Examples: ("Engineer") deletes; ("Engineer", "Tech") renames and keeps the
        /// descriptions; ("Engineer", "", "Short text") skips every XML pass, because isRename is
        /// false and newName is not null, and only changes the short description.
        /// </summary>
        public override void UpdateSecuritySettings(string settingName, string newName = null, string newShortDescription = null, string newLongDescription = null)
        {
            // Only an empty setting name returns here, before any connection is opened.
            if (settingName == "")
            {
                return;
            }

            // An empty newName does not count as a rename, so an empty string can never become an
            // element name.
            bool isRename = !string.IsNullOrEmpty(newName);
            // Delete needs all three optional values to be exactly null. Passing empty strings
            // gives a description-only update in which nothing changes.
            bool isDelete = newName == null &&
                            newShortDescription == null && newLongDescription == null;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                // Each table is read to the end before any UPDATE is run. An ADO.NET connection
                // allows only one open reader unless multiple active result sets are enabled, so
                // all writes wait until the three SELECT readers have been disposed.
                if (isRename || isDelete)
                {
                    // These dictionaries map a row ID to that row's rewritten XML. Only rows whose
                    // XML actually contained the setting are added, so the UPDATE passes below
                    // touch nothing else.
                    Dictionary<Guid, string> usersToUpdate = new Dictionary<Guid, string>();
                    Dictionary<Guid, string> groupsToUpdate = new Dictionary<Guid, string>();
                    Dictionary<Guid, string> clientsToUpdate = new Dictionary<Guid, string>();

                    using (SqlCommand cmd = new SqlCommand("SELECT UserID, SecurityXML FROM Users", conn))
                    {
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                // Rows with a NULL XML column are skipped. A row whose XML fails
                                // to parse or edit is skipped by the empty catch and stays
                                // unchanged.
                                if (rdr["SecurityXML"] != DBNull.Value)
                                {
                                    try
                                    {
                                        var doc = new XmlDocument();
                                        doc.LoadXml(rdr["SecurityXML"].ToString());
                                        // The setting name is used as an XPath expression relative
                                        // to the document's first node. Only the first matching
                                        // child is edited, so a duplicated setting element keeps
                                        // its other copies.
                                        var node = doc.FirstChild.SelectSingleNode(settingName);
                                        if (node != null)
                                        {
                                            if (isRename)
                                            {
                                                // A rename builds a new element and moves only the
                                                // first attribute across. The new element is
                                                // appended at the end of the root, not at the old
                                                // position. Example: <Engineer value="1" /> renamed
                                                // to Tech becomes <Tech value="1" /> as the last
                                                // child.
                                                var newNode = doc.CreateElement(newName);
                                                newNode.Attributes.Append(node.Attributes[0]);
                                                doc.FirstChild.AppendChild(newNode);
                                            }

                                            // The old element is removed for both a rename and a
                                            // delete, so after a rename only the new name remains
                                            // in this row.
                                            doc.FirstChild.RemoveChild(node);

                                            // The row ID is parsed from its text form so it can
                                            // act as the dictionary key and later as the
                                            // UniqueIdentifier parameter.
                                            var userid = Guid.Parse(rdr["UserID"].ToString());
                                            var sb = new StringBuilder();
                                            XmlWriterSettings settings = XmlSettingHelper.GetSettings();
                                            using (var writer = XmlWriter.Create(sb, settings))
                                            {
                                                // WriteContentTo writes the document's child nodes
                                                // with the helper's writer settings. Flush pushes
                                                // any buffered output into the StringBuilder before
                                                // it is read.
                                                doc.WriteContentTo(writer);
                                                writer.Flush();
                                                usersToUpdate.Add(userid, sb.ToString());
                                            }
                                        }
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                        }
                    }

                    // The Groups pass repeats the same read, edit and serialise steps on
                    // GroupSecurityXML. Its keys also drive the ERP group resend below.
                    using (SqlCommand cmd = new SqlCommand("SELECT GroupID, GroupSecurityXML FROM Groups", conn))
                    {
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                if (rdr["GroupSecurityXML"] != DBNull.Value)
                                {
                                    try
                                    {
                                        var doc = new XmlDocument();
                                        doc.LoadXml(rdr["GroupSecurityXML"].ToString());
                                        var node = doc.FirstChild.SelectSingleNode(settingName);
                                        if (node != null)
                                        {
                                            if (isRename)
                                            {
                                                var newNode = doc.CreateElement(newName);
                                                newNode.Attributes.Append(node.Attributes[0]);
                                                doc.FirstChild.AppendChild(newNode);
                                            }

                                            doc.FirstChild.RemoveChild(node);

                                            var groupid = Guid.Parse(rdr["GroupID"].ToString());
                                            var sb = new StringBuilder();
                                            XmlWriterSettings settings = XmlSettingHelper.GetSettings();
                                            using (var writer = XmlWriter.Create(sb, settings))
                                            {
                                                doc.WriteContentTo(writer);
                                                writer.Flush();
                                                groupsToUpdate.Add(groupid, sb.ToString());
                                            }
                                        }
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                        }
                    }

                    // The Clients pass repeats the same steps on ClientSecurityXML.
                    using (SqlCommand cmd = new SqlCommand("SELECT ClientID, ClientSecurityXML FROM Clients", conn))
                    {
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                if (rdr["ClientSecurityXML"] != DBNull.Value)
                                {
                                    try
                                    {
                                        XmlDocument doc = new XmlDocument();
                                        doc.LoadXml(rdr["ClientSecurityXML"].ToString());
                                        var node = doc.FirstChild.SelectSingleNode(settingName);
                                        if (node != null)
                                        {
                                            if (isRename)
                                            {
                                                var newNode = doc.CreateElement(newName);
                                                newNode.Attributes.Append(node.Attributes[0]);
                                                doc.FirstChild.AppendChild(newNode);
                                            }

                                            doc.FirstChild.RemoveChild(node);

                                            var clientId = Guid.Parse(rdr["ClientID"].ToString());
                                            var sb = new StringBuilder();
                                            XmlWriterSettings settings = XmlSettingHelper.GetSettings();
                                            using (var writer = XmlWriter.Create(sb, settings))
                                            {
                                                doc.WriteContentTo(writer);
                                                writer.Flush();
                                                clientsToUpdate.Add(clientId, sb.ToString());
                                            }
                                        }
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                        }
                    }

                    // One parameterised command is prepared and reused for every changed user, and
                    // only the two values change per row. Users and Clients also stamp LastUpdated
                    // with the server time, while the Groups update below does not.
                    if (usersToUpdate.Count > 0)
                    {
                        using (
                            var cmd =
                                new SqlCommand(
                                    "UPDATE Users SET SecurityXML = @SecurityXML, LastUpdated = GETDATE() WHERE UserID = @UserID",
                                    conn))
                        {
                            // The XML goes in as a Text parameter, so its length is not limited by
                            // a fixed NVarChar size.
                            cmd.Parameters.Add(new SqlParameter("@SecurityXML", SqlDbType.Text));
                            cmd.Parameters.Add(new SqlParameter("@UserID", SqlDbType.UniqueIdentifier));
                            foreach (var pair in usersToUpdate)
                            {
                                cmd.Parameters["@SecurityXML"].Value = pair.Value;
                                cmd.Parameters["@UserID"].Value = pair.Key;
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }

                    if (groupsToUpdate.Count > 0)
                    {
                        using (
                            var cmd =
                                new SqlCommand("UPDATE Groups SET GroupSecurityXML = @SecurityXML WHERE GroupID = @GroupID",
                                    conn))
                        {
                            cmd.Parameters.Add(new SqlParameter("@SecurityXML", SqlDbType.Text));
                            cmd.Parameters.Add(new SqlParameter("@GroupID", SqlDbType.UniqueIdentifier));
                            foreach (var pair in groupsToUpdate)
                            {
                                cmd.Parameters["@SecurityXML"].Value = pair.Value;
                                cmd.Parameters["@GroupID"].Value = pair.Key;
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }

                    if (clientsToUpdate.Count > 0)
                    {
                        using (
                            var cmd =
                                new SqlCommand(
                                    "UPDATE Clients SET ClientSecurityXML = @SecurityXML, LastUpdated = GETDATE() WHERE ClientID = @ClientID",
                                    conn))
                        {
                            cmd.Parameters.Add(new SqlParameter("@SecurityXML", SqlDbType.Text));
                            cmd.Parameters.Add(new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier));
                            foreach (var pair in clientsToUpdate)
                            {
                                cmd.Parameters["@SecurityXML"].Value = pair.Value;
                                cmd.Parameters["@ClientID"].Value = pair.Key;
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }

                    // The delete branch runs after the per-row XML edits have been written, so the
                    // stored procedure runs on data that no longer holds the setting in any row
                    // that parsed.
                    if (isDelete)
                    {
                        // Call a Stored Proc that deletes the security settings from all xmls
                        using (SqlCommand cmd = new SqlCommand("dbo.DeleteSecuritySettings", conn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@SecSetting", settingName);
                            cmd.ExecuteNonQuery();
                        }

                        // With ERP sync on, only the groups whose XML held the setting are
                        // reloaded and resent, followed by one permission-delete message for the
                        // setting name. Changed users and clients are not sent here.
                        if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP == true)
                        {
                            foreach (var groupId in groupsToUpdate.Keys)
                            {
                                // A group that LoadGroup cannot return, for example one removed
                                // since the read, is skipped.
                                GroupSecuritys oGroup = LoadGroup(groupId);
                                if (oGroup != null)
                                {
                                    SendGroupUpdate(oGroup); // Send the group update in case it is the only thing we are updating
                                }
                            }

                            SendSecurityPermissionDelete(settingName);
                        }
                    }
                }

                // Renames and description-only updates load the stored setting, overwrite only the
                // fields that were given a non-empty value, and save it through the
                // connection-based overload on the same open connection. Example: a rename with
                // null descriptions changes SecurityName and leaves both descriptions as stored.
                if (isDelete == false)
                {
                    SecuritySettings setting = GetSecuritySetting(settingName);
                    if (string.IsNullOrEmpty(newName) == false)
                    {
                        setting.SecurityName = newName;
                    }

                    if (string.IsNullOrEmpty(newShortDescription) == false)
                    {
                        setting.ShortDescription = newShortDescription;
                    }

                    if (string.IsNullOrEmpty(newLongDescription) == false)
                    {
                        setting.LongDescription = newLongDescription;
                    }

                    UpdateSecuritySettings(conn, setting, true);
                }
            }

        }

        /// <summary>
        /// Rewrites every user, group and client security XML so that each child appears once and
        /// the root is normalised. Example: &lt;X&gt;&lt;A value="1" /&gt;&lt;A value="1"
        /// /&gt;&lt;B value="0" /&gt;&lt;/X&gt; becomes &lt;ZALDETIASecurity&gt;&lt;A value="1"
        /// /&gt;&lt;B value="0" /&gt;&lt;/ZALDETIASecurity&gt;. Children that differ in any
        /// attribute, such as &lt;A value="1" /&gt; and &lt;A value="0" /&gt;, are both kept. Every
        /// row is written back, including rows that were already clean.
        /// </summary>
        public override void CleanUpDuplicateSecuritySettings()
        {
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                // Fill reads all rows into a DataTable and closes its reader before the loop,
                // which lets the per-row UPDATE commands run on the same connection while the
                // table is being iterated.
                SqlDataAdapter da = new SqlDataAdapter(new SqlCommand("SELECT UserID, SecurityXML FROM Users WITH (NOLOCK)", conn));
                DataTable tbl = new DataTable();
                da.Fill(tbl);

                foreach (DataRow dr in tbl.Rows)
                {
                    if (dr["SecurityXML"] != DBNull.Value)
                    {
                        string sSecSettings = Convert.ToString(dr["SecurityXML"]);
                        // The empty list is replaced at once by the parser's result. An XML string
                        // that fails to parse throws out of the method and stops the cleanup
                        // partway through the table.
                        ArrayList settingsList = new ArrayList();
                        settingsList = ParseSecuritySettingNames(sSecSettings);
                        // The root is always written back as ZALDETIASecurity, whatever the stored
                        // root was named. Only the child elements carry over.
                        sSecSettings = "<ZALDETIASecurity />";
                        if (settingsList.Count > 0)
                        {
                            sSecSettings = "<ZALDETIASecurity>";
                            foreach (string sett in settingsList)//Rebuilding the security setting XML without duplicates
                            {
                                sSecSettings += sett;
                            }
                            sSecSettings += "</ZALDETIASecurity>";
                        }

                        // The rebuilt XML is stored in the DataRow only so the UPDATE below can
                        // read it. The DataTable itself is never saved back through the adapter.
                        dr["SecurityXML"] = sSecSettings;
                    }
                    else
                    {
                        // A NULL XML column is turned into an empty root element, so after cleanup
                        // no row in the three tables has NULL security XML.
                        dr["SecurityXML"] = "<ZALDETIASecurity />";
                    }
                    // A new command is built for each row and sent at once. There is no
                    // transaction, so rows already updated stay changed if a later row fails.
                    SqlCommand cmd = new SqlCommand("UPDATE Users SET SecurityXML = @SecurityXML WHERE UserID = @UserID", conn);
                    cmd.Parameters.AddWithValue("@SecurityXML", Convert.ToString(dr["SecurityXML"]));
                    cmd.Parameters.AddWithValue("@UserID", dr["UserID"]);
                    cmd.ExecuteNonQuery();
                }

                // The Groups pass applies the same rebuild to GroupSecurityXML.
                da = new SqlDataAdapter(new SqlCommand("SELECT GroupID, GroupSecurityXML FROM Groups WITH (NOLOCK)", conn));
                tbl = new DataTable();
                da.Fill(tbl);

                foreach (DataRow dr in tbl.Rows)
                {
                    if (dr["GroupSecurityXML"] != DBNull.Value)
                    {
                        string sSecSettings = Convert.ToString(dr["GroupSecurityXML"]);
                        ArrayList settingsList = new ArrayList();
                        settingsList = ParseSecuritySettingNames(sSecSettings);
                        sSecSettings = "<ZALDETIASecurity />";
                        if (settingsList.Count > 0)
                        {
                            sSecSettings = "<ZALDETIASecurity>";
                            foreach (string sett in settingsList)//Rebuilding the security setting XML without duplicates
                            {
                                sSecSettings += sett;
                            }
                            sSecSettings += "</ZALDETIASecurity>";
                        }

                        dr["GroupSecurityXML"] = sSecSettings;
                    }
                    else
                    {
                        dr["GroupSecurityXML"] = "<ZALDETIASecurity />";
                    }
                    SqlCommand cmd = new SqlCommand("UPDATE Groups SET GroupSecurityXML = @GroupSecurityXML WHERE GroupID = @GroupID", conn);
                    cmd.Parameters.AddWithValue("@GroupSecurityXML", Convert.ToString(dr["GroupSecurityXML"]));
                    cmd.Parameters.AddWithValue("@GroupID", dr["GroupID"]);
                    cmd.ExecuteNonQuery();
                }

                // The Clients pass applies the same rebuild to ClientSecurityXML.
                da = new SqlDataAdapter(new SqlCommand("SELECT ClientID, ClientSecurityXML FROM Clients WITH (NOLOCK)", conn));
                tbl = new DataTable();
                da.Fill(tbl);

                foreach (DataRow dr in tbl.Rows)
                {
                    if (dr["ClientSecurityXML"] != DBNull.Value)
                    {
                        string sSecSettings = Convert.ToString(dr["ClientSecurityXML"]);
                        ArrayList settingsList = new ArrayList();
                        settingsList = ParseSecuritySettingNames(sSecSettings);
                        sSecSettings = "<ZALDETIASecurity />";
                        if (settingsList.Count > 0)
                        {
                            sSecSettings = "<ZALDETIASecurity>";
                            foreach (string sett in settingsList)//Rebuilding the security setting XML without duplicates
                            {
                                sSecSettings += sett;
                            }
                            sSecSettings += "</ZALDETIASecurity>";
                        }

                        dr["ClientSecurityXML"] = sSecSettings;
                    }
                    else
                    {
                        dr["ClientSecurityXML"] = "<ZALDETIASecurity />";
                    }
                    SqlCommand cmd = new SqlCommand("UPDATE Clients SET ClientSecurityXML = @ClientSecurityXML WHERE ClientID = @ClientID", conn);
                    cmd.Parameters.AddWithValue("@ClientSecurityXML", Convert.ToString(dr["ClientSecurityXML"]));
                    cmd.Parameters.AddWithValue("@ClientID", dr["ClientID"]);

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns the full OuterXml of each child node of the root, in document order, leaving out
        /// any child whose text exactly matches one already collected. The empty string yields an
        /// empty list without parsing. These are whole element strings, not bare names, which is
        /// why the caller can join them to rebuild the XML.
        /// </summary>
        private ArrayList ParseSecuritySettingNames(string xml)
        {
            ArrayList secSettingNames = new ArrayList();
            if (xml != "")
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(xml);
                XmlElement root = doc.DocumentElement;

                // Enumerating the root yields every child node, not only elements, so comments or
                // text directly under the root are also kept once each.
                foreach (XmlNode Node in root)
                {
                    // The duplicate check is an exact, case-sensitive string comparison on the
                    // serialised node, so attribute order and quoting affect what counts as a
                    // duplicate.
                    if (!secSettingNames.Contains(Node.OuterXml))
                    {
                        secSettingNames.Add(Node.OuterXml);
                    }
                }
            }

            return secSettingNames;
        }

        /// <summary>
        /// Opens a connection and hands it to the static overload, so callers that already hold a
        /// connection can call that overload directly.
        /// </summary>
        public override void UpdateEngineerFlagOnUsers(Guid GroupID)
        {
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                UpdateEngineerFlagOnUsers(conn, GroupID);
            }
        }

        /// <summary>
        /// Copies a group's engineer flag onto its users unless a user's own XML explicitly sets
        /// the opposite value. If the group's XML contains the exact text for Engineer value 1,
        /// users are set to 1 except those whose XML holds Engineer value 0. Otherwise users are
        /// set to 0 except those whose XML holds Engineer value 1. Users with NULL XML always
        /// follow the group.
        /// </summary>
        private static void UpdateEngineerFlagOnUsers(SqlConnection conn, Guid GroupID)
        {
            int isEnginner;
            // The match is a textual LIKE on one exact serialisation, so only XML written with
            // that spacing and quoting is recognised.
            string sSQL = @"SELECT Count(*) FROM Groups WHERE groupSecurityXML like '%<Engineer value=""1"" />%' AND GroupId=@GroupID";
            using (SqlCommand cmd = new SqlCommand(sSQL, conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                // Count(*) comes back as an int, so the direct cast holds. A count of 1 marks the
                // group as an engineer group, and any other count takes the else branch.
                isEnginner = (int)cmd.ExecuteScalar();
            }
            //Updating the engineer flag on the user as we are updating the securityxml on the group.
            if (isEnginner == 1)
            {
                sSQL =
                    @"UPDATE Users SET Engineer=1 WHERE GroupId=@GroupID AND (SecurityXML IS NULL OR SecurityXML Not Like '%<Engineer value=""0"" />%')";
            }
            else
            {
                sSQL =
                    @"UPDATE Users SET Engineer=0 WHERE GroupId=@GroupID AND (SecurityXML IS NULL OR SecurityXML Not Like '%<Engineer value=""1"" />%')";
            }

            // This second command keeps the default timeout, not CommandTimeOut.
            using (SqlCommand cmd = new SqlCommand(sSQL, conn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Inside the lock and on one connection, the method clears every GroupsToSecuritySettings
        /// row for the group and saves each new setting. It then inserts one link row per checked
        /// setting carrying that setting's value, and finally saves the group itself. The steps are
        /// separate commands with no transaction around them.
        /// </summary>
        public override void UpdateGroupSecurityAndSecurityPermissions(GroupSecuritys group, SecuritySettingsList newSettings, SecuritySettingsList checkedSettings)
        {
            Guid groupid = group.GroupID;
            lock (m_oLockObject)
            {
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = sDataBaseLocation;
                    conn.Open();
                    using (SqlCommand cmd = new SqlCommand("Delete GroupsToSecuritySettings where GroupId=@GroupID", conn))
                    {
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.Parameters.AddWithValue("@GroupID", groupid);
                        cmd.ExecuteNonQuery();
                    }
                    // New settings are written before the link rows are inserted, so a checked
                    // setting that is also in newSettings already has its setting row when its
                    // link is added.
                    foreach (SecuritySettings settings in newSettings)
                    {
                        UpdateSecuritySettings(conn, settings, false);
                    }
                    foreach (SecuritySettings settings in checkedSettings)
                    {
                        Int16 groupValue;
                        // The TryParse result is ignored. A value that is not numeric or falls
                        // outside Int16, such as "abc" or "40000", leaves groupValue at 0 and
                        // stores 0.
                        Int16.TryParse(settings.Value, out groupValue);
                        using (
                            SqlCommand cmd =
                                new SqlCommand(
                                    "Insert GroupsToSecuritySettings(GroupId,SecuritySettingID,GroupValue) Values(@GroupID,@SecuritySettingID,@GroupValue)",
                                    conn))
                        {
                            cmd.CommandTimeout = CommandTimeOut;
                            cmd.Parameters.AddWithValue("@GroupID", groupid);
                            cmd.Parameters.AddWithValue("@SecuritySettingID", settings.SecuritySettingID);
                            cmd.Parameters.AddWithValue("@GroupValue", Convert.ToInt32(groupValue));

                            cmd.ExecuteNonQuery();
                        }
                    }

                    UpdateGroupSecuritys(conn, group, true);
                }
            }
        }

        /// <summary>
        /// Returns true when a security setting with this name exists. A non-empty
        /// SecuritySettingID leaves that setting out, so a setting being edited does not clash with
        /// its own name. Example: saving setting S under its current name returns false, while a
        /// new setting (Guid.Empty) with a taken name returns true. Whether names match
        /// case-insensitively depends on the column collation.
        /// </summary>
        public override bool ValidateSecuritySettings(string sName, Guid SecuritySettingID)
        {
            bool bValueExists = false;
            string sSQL = "";

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                sSQL = "SELECT Name FROM SecuritySettings WHERE Name = @Name";
                if (SecuritySettingID != Guid.Empty)
                {
                    // The extra clause and its parameter are added under the same condition, so
                    // the SQL text and the parameter list always agree.
                    sSQL = sSQL + " and SecuritySettingID <> @SettingID";
                }

                using (SqlCommand cmd = new SqlCommand(sSQL, conn))
                {
                    cmd.Parameters.AddWithValue("@Name", sName);
                    if (SecuritySettingID != Guid.Empty)
                    {
                        cmd.Parameters.AddWithValue("@SettingID", SecuritySettingID);
                    }

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        // Only the existence of a first row matters, so the loop stops after one
                        // read.
                        while (rdr.Read())
                        {
                            bValueExists = true;
                            break;
                        }
                    }
                }
            }
            return bValueExists;
        }

        /// <summary>
        /// Returns true when any group already has exactly this name. There is no ID exclusion, so
        /// a group being saved under its current name also reports true.
        /// </summary>
        public override bool ValidateGroups(string sName)
        {
            bool bValueExists = false;

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT GroupName FROM Groups WHERE GroupName=@GroupName", conn))
                {
                    cmd.Parameters.AddWithValue("@GroupName", sName);

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            bValueExists = true;
                        }
                    }
                }
            }
            return bValueExists;
        }

        /// <summary>
        /// Reports whether other groups use the same integration ID and returns their names sorted
        /// alphabetically. A non-empty groupID leaves that group out. The out list is always
        /// created, so callers get an empty list rather than null when there is no duplicate.
        /// </summary>
        public override bool DuplicateGroupIntegrationID(Guid groupID, string integrationID, out List<string> duplicateGroupNames)
        {
            bool bDuplicate = false;
            duplicateGroupNames = new List<string>();
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                SqlCommand cmd;
                if (groupID == Guid.Empty)
                {
                    cmd = new SqlCommand("SELECT groupname from groups where integrationid = @IntegrationID order by groupname", conn);
                    cmd.Parameters.AddWithValue("@IntegrationID", integrationID);
                }
                else
                {
                    cmd = new SqlCommand("SELECT groupname from groups where integrationid = @integrationID and groupid <> @GroupID order by groupname", conn);
                    cmd.Parameters.AddWithValue("@IntegrationID", integrationID);
                    cmd.Parameters.AddWithValue("@GroupID", groupID);
                }

                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        bDuplicate = true;
                        duplicateGroupNames.Add(rdr.GetString(0));
                    }
                    rdr.Close();
                }
                conn.Close();

                return bDuplicate;
            }
        }

        #endregion

        #region Quote Methods

        /// <summary>
        /// Returns QuoteHeaderComp and QuoteID for the given quote IDs. The base WHERE 1=0 matches
        /// nothing, so an empty list still returns a table with both columns and no rows. Each ID
        /// adds one quoted value to an IN clause. Example: two IDs give "Where 1=0 OR QuoteID IN
        /// ('id1','id2')".
        /// </summary>
        public override DataTable GetAllQuote(List<Guid> QuoteID)
        {
            lock (m_oLockObject)
            {
                string sSQL = null;
                using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
                {
                    conn.Open();
                    // The command is created while sSQL is still null, and its text is assigned
                    // only once the full statement has been built.
                    SqlCommand cmd = new SqlCommand(sSQL, conn);
                    sSQL = @" Select QuoteHeaderComp, QuoteID From Quotes With(NoLock) Where 1=0 ";

                    if (QuoteID.Count > 0)
                    {
                        sSQL = sSQL + " OR QuoteID IN ('" + QuoteID[0] + "'";
                        for (int i = 1; i < QuoteID.Count; i++)
                        {
                            sSQL = sSQL + ",'" + QuoteID[i] + "'";
                        }
                        sSQL += ") ";
                    }

                    cmd.CommandText = sSQL;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;

                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    DataTable tbl = new DataTable();
                    da.Fill(tbl);

                    return tbl;
                }
            }
        }

        /// <summary>
        /// Returns false when the client does not exist or PrepayStatus is NULL, and otherwise true
        /// for any non-zero value. GetInt16 expects the column to be a smallint.
        /// </summary>
        public override bool GetPrepayStatus(Guid ClientID)
        {
            bool status = false;
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("select PrepayStatus from clients With(NoLock) where clientid = @ClientID", conn))
                {
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read() && !rdr.IsDBNull(0))
                        {
                            status = Convert.ToBoolean(rdr.GetInt16(0));
                        }
                    }
                }
            }
            return status;
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Sets a fixed 60-second timeout. CreateCommand uses it, so commands built there do not
        /// follow CommandTimeOut.
        /// </summary>
        protected void SetCommandTimeOut(ref SqlCommand oSqlCommand)
        {
            oSqlCommand.CommandTimeout = 60;
        }

        /// <summary>
        /// The Close helpers take their argument by ref, so they both dispose the object and clear
        /// the caller's variable. A second call on the same variable then does nothing.
        /// </summary>
        private void CloseCommand(ref SqlCommand oSqlCommand)
        {
            if (oSqlCommand != null)
            {
                oSqlCommand.Dispose();
                oSqlCommand = null;
            }
        }

        private void CloseTransaction(ref SqlTransaction oSqlTransaction)
        {
            if (oSqlTransaction != null)
            {
                oSqlTransaction.Dispose();
                oSqlTransaction = null;
            }
        }

        /// <summary>
        /// Commit does not dispose or clear the transaction, so the caller still needs
        /// CloseTransaction afterwards. A null transaction is ignored.
        /// </summary>
        private void TransactionCommit(ref SqlTransaction oSqlTransaction)
        {
            if (oSqlTransaction != null)
            {
                oSqlTransaction.Commit();
            }
        }

        /// <summary>
        /// Like commit, rollback leaves disposal to CloseTransaction and does nothing for null.
        /// </summary>
        private void TransactionRollback(ref SqlTransaction oSqlTransaction)
        {
            if (oSqlTransaction != null)
            {
                oSqlTransaction.Rollback();
            }
        }

        /// <summary>
        /// The connection must already be open. The new transaction is returned through the ref
        /// argument.
        /// </summary>
        private void BeginTransaction(SqlConnection oSqlConnection, ref SqlTransaction oSqlTransaction)
        {
            oSqlTransaction = oSqlConnection.BeginTransaction();
        }

        /// <summary>
        /// Builds a command with the 60-second timeout on the given connection and attaches the
        /// transaction only when one is given. SqlCommand requires this whenever the connection has
        /// a pending local transaction.
        /// </summary>
        private void CreateCommand(ref SqlCommand oSqlCommand, SqlConnection oSqlConnection, SqlTransaction oSqlTransaction)
        {
            oSqlCommand = new SqlCommand();
            this.SetCommandTimeOut(ref oSqlCommand);
            oSqlCommand.Connection = oSqlConnection;

            if (oSqlTransaction != null)
            {
                oSqlCommand.Transaction = oSqlTransaction;
            }
        }

        private void CloseDataAdapter(ref SqlDataAdapter oSqlDataAdapter)
        {
            if (oSqlDataAdapter != null)
            {
                oSqlDataAdapter.Dispose();
                oSqlDataAdapter = null;
            }
        }

        private void CloseCommandBuilder(ref SqlCommandBuilder oSqlCommandBuilder)
        {
            if (oSqlCommandBuilder != null)
            {
                oSqlCommandBuilder.Dispose();
                oSqlCommandBuilder = null;
            }
        }

        /// <summary>
        /// Readers are closed rather than disposed, which frees the connection for its next
        /// command.
        /// </summary>
        private void CloseDataReader(ref SqlDataReader oSqlDataReader)
        {
            if (oSqlDataReader != null)
            {
                oSqlDataReader.Close();
                oSqlDataReader = null;
            }
        }

        private void CloseDataTable(ref DataTable oDataTable)
        {
            if (oDataTable != null)
            {
                oDataTable.Dispose();
                oDataTable = null;
            }
        }

        private void CloseDataSet(ref DataSet oDataSet)
        {
            if (oDataSet != null)
            {
                oDataSet.Dispose();
                oDataSet = null;
            }
        }

        /// <summary>
        /// Adds a typed parameter and then sets its value by looking it up again by name.
        /// </summary>
        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        #endregion

        #region Line Item

        /// <summary>
        /// Runs the stored procedure on the connection the caller supplies. The caller keeps that
        /// connection open and owns its lifetime.
        /// </summary>
        private void UpdateLineItemParentID(Guid lineItemID, Guid parentID, SqlConnection pplusConn)
        {
            using (SqlCommand cmd = new SqlCommand("dbo.UpdateLineItemParentID", pplusConn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@LineItemID", lineItemID);
                cmd.Parameters.AddWithValue("@ParentID", parentID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns Guid.Empty when no line item has the given ID.
        /// </summary>
        public override Guid GetLineItemMasterID(Guid lineItemID)
        {
            Guid lineItemMasterID = Guid.Empty;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select lineitemmasterid from lineitems where lineitemid = @LineItemID", conn))
                {
                    SqlParameter param = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
                    param.Value = lineItemID;
                    cmd.Parameters.Add(param);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            lineItemMasterID = rdr.GetGuid(0);
                        }
                    }
                }
            }

            return lineItemMasterID;
        }

        /// <summary>
        /// Works in two phases. It first reads all child IDs and closes the reader, then fully
        /// loads each child through LoadLineItem on the same connection, because a connection
        /// cannot run other commands while a reader is open. Each child starts with
        /// OriginalLineItemID equal to its LineItemID.
        /// </summary>
        private LineItemList LoadChildLineItems(Guid lineItemID, QuoteRowSchemaVersions quoteRowSchemaVersion, SqlConnection pplusConn, LineItemTables lineItemTablesInUse, LineLoadingOptions loadingOptions)
        {
            LineItemList lineItemList = new LineItemList();
            using (SqlCommand cmd = new SqlCommand("dbo.LoadChildLineItems", pplusConn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@LineItemID", lineItemID);
                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        clsLineItem lineItem = new clsLineItem();
                        Guid childLineItemID = rdr.GetGuid(0);
                        lineItem.LineItemID = childLineItemID;
                        lineItem.OriginalLineItemID = childLineItemID;
                        lineItemList.Add(lineItem);
                    }
                }
            }

            foreach (clsLineItem lineItem in lineItemList)
            {
                LoadLineItem(lineItem, quoteRowSchemaVersion, pplusConn, lineItemTablesInUse, loadingOptions);
            }

            return lineItemList;
        }

        /// <summary>
        /// Takes one of three paths. With respectDataLoadedFlag set and the list already loaded, a
        /// non-recursive call returns at once, and a recursive call skips the query for this level
        /// and only recurses into the children already held. In every other case the list is marked
        /// loaded and the children are queried in LineNumber order, fully loaded, optionally
        /// recursed into, and appended. The list is not cleared first, so rows are added to
        /// whatever it already holds.
        /// </summary>
        public override void LoadChildLineItemMasters(LineItemMasterList childLineItemMasters, Guid lineItemMasterID, bool loadChildrenofChild, bool respectDataLoadedFlag)
        {
            if (respectDataLoadedFlag && loadChildrenofChild == false && childLineItemMasters.DataLoaded)
            {
                return;
            }
            // If both are still true, was the data loaded prior.  This is now called by the Recursive method which loops through all lineitemmaster
            if (respectDataLoadedFlag & loadChildrenofChild && childLineItemMasters.DataLoaded)
            {
                foreach (clsLineItemMaster child in childLineItemMasters)
                {
                    LoadChildLineItemMasters(child, loadChildrenofChild, respectDataLoadedFlag);
                }
                return;
            }

            childLineItemMasters.DataLoaded = true;
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                // The command is built before conn.Open, which is allowed because it only executes
                // after the connection has been opened.
                using (SqlCommand cmd = new SqlCommand("select lineitemMasterid from lineitemMaster where ParentLineItemMasterID = @LineItemMasterID order by LineNumber", conn))
                {
                    cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);

                    conn.Open();
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            clsLineItemMaster child = new clsLineItemMaster();
                            child.LineItemMasterID = rdr.GetGuid(0);
                            LoadLineItemMaster(ref child); // need to load the whole lineItemMaster
                            if (loadChildrenofChild)
                            {
                                // Recursion is depth-first, so a child's whole subtree loads
                                // before the next sibling row is read. Each nested call opens its
                                // own connection while this reader stays open, so one connection
                                // is open for each level of depth.
                                LoadChildLineItemMasters(child, loadChildrenofChild, respectDataLoadedFlag);
                            }
                            childLineItemMasters.Add(child);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Uses the master's own child list and ID, so each master's DataLoaded flag belongs to
        /// that master's child collection.
        /// </summary>
        public override void LoadChildLineItemMasters(clsLineItemMaster lineItemMaster, bool loadChildrenofChild, bool respectDataLoadedFlag)
        {
            LoadChildLineItemMasters(lineItemMaster.LineItemMasters, lineItemMaster.LineItemMasterID, loadChildrenofChild, respectDataLoadedFlag);
        }

        #endregion

    }
}
