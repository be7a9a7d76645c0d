/*
 * Rewrites the stored application rights of a group or of a user, and binds quote fields to SQL
 * parameters. SaveGroupsToApps and SaveUsersToApps follow the same path under one lock. When ERP
 * sync is on, they first read the rights already stored. They then call a delete stored procedure
 * and build one batch of INSERT statements, one for every known application whose name matches a
 * set flag. Finally they report the granted and withdrawn ids to ERP. The read must come before
 * the delete, because the withdrawn list is the prior rows minus those granted again;
 * FillQuotes2Parameters adds quote values to a caller's command, turning sentinel values into
 * database NULL.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Replaces the group's application rights with the ones chosen by the six flags.
        /// Applications whose names match none of the branches below are never inserted. With ERP
        /// sync on, any right the group held on them ends up in the withdrawn list.
        /// </summary>
        public override void SaveGroupsToApps(Guid GroupID, bool BrabeRen, bool CalnoVio, bool PKTools, bool CreateNewPK, bool EMU, bool CacheManager)
        {
            // Ids granted in this call, in the order their insert statements are built; the
            // position of an id in this list is also the suffix of its @ApplicationID parameter.
            List<Guid> lstGrantList = new List<Guid>();
            // Starts as the rights stored before the delete, filled only when ERP sync is on. It
            // shrinks as apps are granted again, so it ends holding the rights this call
            // withdraws.
            List<Guid> lstRemovedList = new List<Guid>();

            // The whole read, delete, insert and report sequence runs while holding m_oLockObject,
            // so it cannot interleave with other code that locks the same object.
            lock (m_oLockObject)
            {
                using (SqlConnection oConn = new SqlConnection())
                {
                    oConn.ConnectionString = sDataBaseLocation;
                    oConn.Open();
                    if (oConn != null)
                    {
                        // The prior rights are read only when ERP sync is on, because only the ERP
                        // report uses them; with sync off the withdrawn list stays empty.
                        if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                        {
                            using (SqlCommand selectFromGroupsToApplications = new SqlCommand("SELECT ApplicationID FROM GroupsToApplications WHERE GroupID = @GroupID", oConn))
                            {
                                selectFromGroupsToApplications.CommandTimeout = CommandTimeOut;
                                selectFromGroupsToApplications.CommandType = CommandType.Text;
                                selectFromGroupsToApplications.Parameters.AddWithValue("@GroupID", GroupID);

                                // Must run before the delete below, since afterwards the prior
                                // rows are gone. A NULL ApplicationID reads as an empty string,
                                // which makes Guid.Parse throw.
                                SqlDataReader reader = selectFromGroupsToApplications.ExecuteReader();
                                while (reader.Read())
                                {
                                    lstRemovedList.Add(Guid.Parse(reader["ApplicationID"].ToString()));
                                }

                                // Closing the reader frees the connection for the commands that
                                // follow, since a connection serves only one open reader at a time
                                // unless multiple active result sets are enabled.
                                reader.Close();
                            }
                        }

                        string sSQL = "";
                        // Called with only the group id and before any insert, so the inserts that
                        // follow rebuild the group's rights from the flags.
                        using (SqlCommand cmd = new SqlCommand("DeleteGroupsToApps", oConn))
                        {
                            cmd.CommandTimeout = CommandTimeOut;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@GroupID", GroupID);
                            cmd.ExecuteNonQuery();
                        }


                        ApplicationsList oApps = new ApplicationsList();
                        // The list returned by GetApplications replaces the empty one created
                        // above; its order sets the order of the insert statements and of the
                        // parameter suffixes.
                        oApps = GetApplications();

                        string sHead = "INSERT INTO GroupsToApplications (GroupID, ApplicationID) ";
                        string sBody;
                        for (int i = 0; i < oApps.Count; i++)
                        {
                            Applications oApplication = oApps[i];

                            // The suffix is the grant count before this app is added, so suffixes
                            // run 0, 1, 2 in grant order with no gaps. For example, take apps
                            // braberen, emu and pktools with BrabeRen and PKTools set and EMU
                            // clear: braberen gets @ApplicationID0, emu is skipped, and pktools
                            // gets @ApplicationID1, matching j = 0 and 1 in the binding loop.
                            sBody = "VALUES (@GroupID, @ApplicationID" + lstGrantList.Count.ToString() + ")";

                            // Names are compared after trimming and lowercasing, so " BrabeRen "
                            // also matches; a null ApplicationName throws here.
                            if (oApplication.ApplicationName.Trim().ToLower().CompareTo("braberen") == 0)
                            {
                                if (BrabeRen)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        // Statements are appended with no separator between them,
                                        // forming one batch that runs as a single command below.
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        // List.Remove drops only the first matching id, so an app
                                        // granted again leaves the withdrawn list.
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("calnovio") == 0 || oApplication.ApplicationName.Trim().ToLower().CompareTo("scheduler") == 0)
                            {
                                if (CalnoVio)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("pktools") == 0)
                            {
                                if (PKTools)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("createnewpk") == 0)
                            {
                                if (CreateNewPK)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("emu") == 0)
                            {
                                if (EMU)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("cachemanager") == 0)
                            {
                                if (CacheManager)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                        }
                        // When no flag leads to a grant, the group is left with no rows and no
                        // insert runs. Withdrawn rights are still reported to ERP in that case.
                        if (sSQL.Length > 0)
                        {
                            // One command runs the whole batch; all inserts share the single
                            // @GroupID value and each has its own @ApplicationIDn.
                            using (SqlCommand cmd = new SqlCommand(sSQL, oConn))
                            {
                                cmd.CommandType = CommandType.Text;
                                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                                // Binds ids in list order, which matches the suffixes chosen when
                                // each statement was built.
                                for (int j = 0; j < lstGrantList.Count; j++)
                                {
                                    cmd.Parameters.AddWithValue("@ApplicationID" + j.ToString(), lstGrantList[j]);
                                }
                                cmd.ExecuteNonQuery();

                                if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                                {
                                    // The granted list holds every app granted now, including ones
                                    // the group already had before this call, not only the new
                                    // ones.
                                    SendGroupToApplicationUpdate(GroupID, lstGrantList, lstRemovedList);
                                }
                            }
                        }
                        else if (lstRemovedList.Count > 0 && AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                        {
                            SendGroupToApplicationUpdate(GroupID, lstGrantList, lstRemovedList);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same read, delete, insert and report sequence as SaveGroupsToApps, applied to
        /// UsersToApplications for one user, with identical flags and name matching.
        /// </summary>
        public override void SaveUsersToApps(Guid UserID, bool BrabeRen, bool CalnoVio, bool PKTools, bool CreateNewPK, bool EMU, bool CacheManager)
        {
            lock (m_oLockObject)
            {
                // As in SaveGroupsToApps: ids granted now in suffix order, and prior rights minus
                // those granted again; both are locals, so creating them inside the lock changes
                // nothing.
                List<Guid> lstGrantList = new List<Guid>();
                List<Guid> lstRemovedList = new List<Guid>();

                using (SqlConnection oConn = new SqlConnection())
                {
                    oConn.ConnectionString = sDataBaseLocation;
                    oConn.Open();
                    if (oConn != null)
                    {
                        string sSQL = "";

                        if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                        {
                            using (SqlCommand selectFromUsersToApplications = new SqlCommand("SELECT ApplicationID FROM UsersToApplications WHERE UserID = @UserID", oConn))
                            {
                                selectFromUsersToApplications.CommandTimeout = CommandTimeOut;
                                selectFromUsersToApplications.CommandType = CommandType.Text;
                                selectFromUsersToApplications.Parameters.AddWithValue("@UserID", UserID);

                                // Reads the user's prior rights before DeleteUsersToApps runs,
                                // since afterwards those rows are gone.
                                SqlDataReader reader = selectFromUsersToApplications.ExecuteReader();
                                while (reader.Read())
                                {
                                    lstRemovedList.Add(Guid.Parse(reader["ApplicationID"].ToString()));
                                }

                                reader.Close();
                            }
                        }

                        // Runs before any insert, so the user's rights are rebuilt only from the
                        // flags that follow.
                        using (SqlCommand cmd = new SqlCommand("DeleteUsersToApps", oConn))
                        {
                            cmd.CommandTimeout = CommandTimeOut;
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@UserID", UserID);
                            cmd.ExecuteNonQuery();
                        }

                        ApplicationsList oApps = new ApplicationsList();
                        oApps = GetApplications();

                        string sHead = "INSERT INTO UsersToApplications (UserID, ApplicationID) ";
                        string sBody;
                        for (int i = 0; i < oApps.Count; i++)
                        {
                            Applications oApplication = oApps[i];

                            // The suffix comes from the grant count before the add, so the first
                            // granted app binds to @ApplicationID0 and the next to
                            // @ApplicationID1.
                            sBody = "VALUES (@UserID, @ApplicationID" + lstGrantList.Count.ToString() + ")";

                            if (oApplication.ApplicationName.Trim().ToLower().CompareTo("braberen") == 0)
                            {
                                if (BrabeRen)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("calnovio") == 0 || oApplication.ApplicationName.Trim().ToLower().CompareTo("scheduler") == 0)
                            {
                                if (CalnoVio)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("pktools") == 0)
                            {
                                if (PKTools)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("createnewpk") == 0)
                            {
                                if (CreateNewPK)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("emu") == 0)
                            {
                                if (EMU)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                            else if (oApplication.ApplicationName.Trim().ToLower().CompareTo("cachemanager") == 0)
                            {
                                if (CacheManager)
                                {
                                    if (oApplication.ApplicationID.ToString().Length > 0)
                                    {
                                        sSQL += sHead + sBody;
                                        lstGrantList.Add(oApplication.ApplicationID);
                                        lstRemovedList.Remove(oApplication.ApplicationID);
                                    }
                                }
                            }
                        }
                        // When nothing is granted, no insert runs, but withdrawn rights are still
                        // reported to ERP.
                        if (sSQL.Length > 0)
                        {
                            // Runs every built insert as one batch with a single @UserID and one
                            // @ApplicationIDn per grant.
                            using (SqlCommand cmd = new SqlCommand(sSQL, oConn))
                            {
                                cmd.CommandType = CommandType.Text;
                                cmd.Parameters.AddWithValue("@UserID", UserID);
                                for (int j = 0; j < lstGrantList.Count; j++)
                                {
                                    cmd.Parameters.AddWithValue("@ApplicationID" + j.ToString(), lstGrantList[j]);
                                }
                                cmd.ExecuteNonQuery();

                                if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                                {
                                    // Reports the full granted set, plus the rights the user held
                                    // before that were not granted again.
                                    SendUserToAppUpdate(UserID, lstGrantList, lstRemovedList);
                                }
                            }
                        }
                        else if (lstRemovedList.Count > 0 && AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                        {
                            // Reached only when no app was granted, so the report carries an empty
                            // granted list and only withdrawals.
                            SendUserToAppUpdate(UserID, lstGrantList, lstRemovedList);
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds quote values as parameters to a command the caller built, whose SQL must refer to
        /// these parameter names. Sentinel values become database NULL: Guid.Empty,
        /// DateTime.MinValue, and a WebCustomerID of zero or below.
        /// </summary>
        private void FillQuotes2Parameters(SqlCommand cmd, clsQuotation quote, DateTime quoteLastModified)
        {
            // The value is converted to int while the parameter is typed TinyInt, so it must lie
            // in 0 to 255 when the command runs.
            cmd.Parameters.Add("@HashCodeTypeVersion", SqlDbType.TinyInt).Value = Convert.ToInt32(quote.HashCodeTypeVersion);
            // Guid.Empty marks a missing build token and is sent as NULL instead of as a Guid
            // value.
            if (quote.MyBuildTokenId != System.Guid.Empty)
            {
                cmd.Parameters.Add("@MyBuildTokenId", SqlDbType.UniqueIdentifier).Value = quote.MyBuildTokenId;
            }
            else
            {
                cmd.Parameters.Add("@MyBuildTokenId", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
            }

            cmd.Parameters.AddWithValue("@QuoteLastModified", SqlDbType.SmallDateTime).Value = quoteLastModified;
            // DateTime.MinValue marks an unset lock expiration and is sent as NULL; any other time
            // is passed through unchanged.
            object oPriceLockExpiration = (quote.PriceLockExpiration == DateTime.MinValue) ? (object)DBNull.Value : (object)quote.PriceLockExpiration;
            cmd.Parameters.AddWithValue("@PriceLockExpiration", SqlDbType.SmallDateTime).Value = oPriceLockExpiration;

            // Same rule as the expiration: DateTime.MinValue means no reference time and becomes
            // NULL.
            object oPriceLockReference = (quote.PriceLockReference == DateTime.MinValue) ? (object)DBNull.Value : (object)quote.PriceLockReference;
            cmd.Parameters.AddWithValue("@PriceLockReference", SqlDbType.SmallDateTime).Value = oPriceLockReference;
            // Only positive ids are sent: -1 and 0 both become NULL, while 7 is sent as 7.
            object oWebCustomerID = (quote.WebCustomerID <= 0) ? (object)DBNull.Value : (object)quote.WebCustomerID;
            cmd.Parameters.AddWithValue("@WebCustomerID", SqlDbType.Int).Value = oWebCustomerID;
        }
    }
}
