/*
 * Reads and writes integration log entries, log sources, applications, security settings and
 * groups in a SQL Server database through ADO.NET. Most public methods open their own
 * SqlConnection using sDataBaseLocation as the connection string, run one command, and turn each
 * reader row into a domain object through a private Fill helper that reads columns by name. The
 * log search builds its WHERE clause piece by piece from whichever fields of the search object are
 * set, using a flag to choose between "where" and "and". The two-argument update methods pick
 * UPDATE or INSERT from a bool, hold m_oLockObject while their connection is open, and forward the
 * change through a send method when SyncUserMasterDataToERP is on. The group update also refreshes
 * Users rows and the engineer flag on the same connection.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using ZALDETIA.IDataAccess;
using System.Text;
using ZALDETIA.IntegrationLog;
using System.Collections.Generic;
using TormeVex;


namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region IDataAccess Members


		public override IntegrationLogList GetAllIntegrationLogEntries(IntegrationLogSearch search)
		{
			// If no rows match, this empty list is returned rather than null.
			IntegrationLogList arrLog = new IntegrationLogList();

			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();


                string sSQL;
                // Holds only the filters that pass their values as SqlParameter (dates, message,
                // quote number); the type, source and integration ID filters write their numbers
                // straight into the SQL text instead.
                List<SqlParameter> parameters = new List<SqlParameter>();

                if (search == null)
                {
                    // The left joins keep log rows that have no matching source or quote; for
                    // those rows Name and QuoteNumber come back as DBNull, which
                    // FillIntegrationLogSearchObject checks before reading.
                    sSQL = "select IntegrationLog.*, IntegrationLogSource.Name, Quotes.QuoteNumber from IntegrationLog with (nolock) "
                           + "left join IntegrationLogSource with (nolock) on IntegrationLogSource.SourceID = IntegrationLog.Source "
                           + "left join quotes with (nolock) on quotes.quoteid = IntegrationLog.QuoteID order by TransactionID desc, CreationDate desc";
                }
                else
                {
                    // bWhere records whether " where " has been written yet: the first active
                    // filter writes it and every later one writes " and ", so the order of the
                    // blocks below only changes the order of the conditions.
                    bool bWhere = false;
                    sSQL = "select IntegrationLog.*, IntegrationLogSource.Name, Quotes.QuoteNumber from IntegrationLog with (nolock) "
                           + "left join IntegrationLogSource with (nolock) on IntegrationLogSource.SourceID = IntegrationLog.Source "
                           + "left join quotes with (nolock) on quotes.quoteid = IntegrationLog.QuoteID ";
                    

                    // The date range is applied only when both bounds are set; if just one bound
                    // is set, no date filter is added at all. Both bounds are inclusive.
                    if (search.CreationDateEnd != DateTime.MinValue
                            && search.CreationDateStart != DateTime.MinValue)
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " IntegrationLog.CreationDate >= @CreationDateStart and IntegrationLog.CreationDate <= @CreationDateEnd";
                        parameters.Add(new SqlParameter("@CreationDateStart", search.CreationDateStart));
                        parameters.Add(new SqlParameter("@CreationDateEnd", search.CreationDateEnd));
                    }


                    // ALL means no type filter; any other value is converted to its integer and
                    // compared with the Type column.
                    if (search.IntegrationLogType != IntegrationLogTypeSearch.ALL)
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " IntegrationLog.Type = " + Convert.ToInt32(search.IntegrationLogType).ToString();
                    }

                    // A Source of zero or less adds no filter.
                    if (search.Source > 0)
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " IntegrationLog.Source = " + search.Source.ToString();
                    }

                    // A message that is null, empty or only whitespace adds no filter. Otherwise
                    // the text goes through SearchString before it is bound to the LIKE parameter.
                    if (search.Message != null && search.Message.Trim().Length > 0)
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " IntegrationLog.Message like @Message";
                        parameters.Add(new SqlParameter("@Message", this.SearchString(search.Message)));
                    }

                    // This condition tests a column of the left-joined Quotes table, so log rows
                    // with no linked quote can never match it.
                    if (!string.IsNullOrEmpty(search.QuoteNumber))
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " Quotes.QuoteNumber = @QuoteNumber";
                        parameters.Add(new SqlParameter("@QuoteNumber", this.SearchString(search.QuoteNumber)));
                    }
                    // This also filters on the joined Quotes row, so log entries without a quote
                    // are dropped whenever this value is above zero.
                    if (search.IntegrationIDINT > 0)
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " Quotes.IntegrationIDINT = " + search.IntegrationIDINT.ToString();
                    }
                    if (search.IntegrationIDINT2 > 0)
                    {
                        if (!bWhere)
                        {
                            sSQL += " where ";
                            bWhere = true;
                        }
                        else
                        {
                            sSQL += " and ";
                        }
                        sSQL += " Quotes.IntegrationIDINT2 = " + search.IntegrationIDINT2.ToString();
                    }

                    // Appended after every filter so that ORDER BY always follows the WHERE
                    // clause.
                    sSQL += " order by TransactionID desc, CreationDate desc";
					
				}




                using (SqlCommand cmd = new SqlCommand(sSQL, conn))
                {
                    // The list may be empty when only numeric filters are set, or when search is
                    // null.
                    cmd.Parameters.AddRange(parameters.ToArray());
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // FillIntegrationLogSearchObject needs the Name and QuoteNumber
                            // columns, which only the joined query above supplies.
                            arrLog.Add(FillIntegrationLogSearchObject(dr));
                        }
                        dr.Close();
                    }
                }
			}

			return arrLog;
		}

		/// <summary>
		/// Returns null when no row has this ID; only the first row is read. It uses
		/// FillIntegrationLogObject because this query has no joined Name or QuoteNumber columns.
		/// </summary>
		public override IntegrationLog.IntegrationLog GetIntegrationLog(int ID)
		{
			IntegrationLog.IntegrationLog log = null;

			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("select * from IntegrationLog where ID = " + ID.ToString(), conn))
				{
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						if (dr.Read())
						{
							log = this.FillIntegrationLogObject(dr);
						}
						dr.Close();

					}
				}
			}

			return log;
		}

		/// <summary>
		/// Returns every source ordered by name, one object per row, or an empty list.
		/// </summary>
		public override IntegrationLogSourceList GetIntegrationLogSources()
		{
			IntegrationLogSourceList arrLog = new IntegrationLogSourceList();

			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("select SourceID, Name from IntegrationLogSource order by name", conn))
				{
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							arrLog.Add(this.FillIntegrationSourceLogObject(dr));
						}
						dr.Close();

					}
				}
			}

			return arrLog;
		}

		

		/// <summary>
		/// A CreationDate of DateTime.MinValue tells the insert to let the server stamp the row
		/// with GetDate(); otherwise the given date is stored. A QuoteID of Guid.Empty is stored as
		/// NULL.
		/// </summary>
		public override void AddIntegrationLog(IntegrationLog.IntegrationLog log)
		{
			using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
			{

				conn.Open();

                StringBuilder sb = new StringBuilder();
                sb.AppendLine("Insert into IntegrationLog ");
				sb.AppendLine("(TransactionID, CreationDate, Type, Message, Source, QuoteID)");
                sb.AppendLine("Values (@TransactionID,");
                // This test must stay in step with the one at the parameter stage: the
                // @CreationDate placeholder and its parameter are added only together, and a
                // placeholder without its parameter would make the command fail.
                if (log.CreationDate != DateTime.MinValue)
                    sb.Append("@CreationDate,");
                else
                    sb.Append("GetDate(),");
                sb.Append("@Type, @Message, @Source, @QuoteID)");
				
				using (SqlCommand cmd = new SqlCommand(sb.ToString(), conn))
				{

					cmd.Parameters.AddWithValue("@TransactionID", log.TransactionID);

                    if (log.CreationDate != DateTime.MinValue)
                        cmd.Parameters.AddWithValue("@CreationDate", log.CreationDate);

					cmd.Parameters.AddWithValue("@Type", Convert.ToInt32(log.IntegrationLogType));
					cmd.Parameters.AddWithValue("@Message", log.Message);
					cmd.Parameters.AddWithValue("@Source", log.Source);

					// Guid.Empty stands for "no quote" and is written as DBNull so the column
					// holds NULL.
					if (log.QuoteID != Guid.Empty)
						cmd.Parameters.AddWithValue("@QuoteID", log.QuoteID);
					else
						cmd.Parameters.AddWithValue("@QuoteID", DBNull.Value);

					cmd.ExecuteNonQuery();

				}
			}
		}

		/// <summary>
		/// Runs the getIntegrationTransactionID stored procedure and returns the int in the first
		/// column of its first row. It returns 0 when the procedure yields no row or a NULL.
		/// </summary>
		public override int GetIntegrationLogTransactionID()
		{
			int tid = 0;
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("getIntegrationTransactionID", conn))
				{
					cmd.CommandType = System.Data.CommandType.StoredProcedure;
					cmd.CommandTimeout = CommandTimeOut;
					
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						if(dr.Read() && !dr.IsDBNull(0))
						{
							tid = dr.GetInt32(0);
						}
						dr.Close();
					}

				}
			}
			return tid;
		}

		#endregion

		/// <summary>
		/// Both columns are cast directly, so a NULL SourceID or Name would throw
		/// InvalidCastException.
		/// </summary>
		private IntegrationLogSource FillIntegrationSourceLogObject(SqlDataReader r)
		{
			IntegrationLogSource log = new IntegrationLogSource();
			log.ID = (int)r["SourceID"];
			log.Name = (string)r["Name"];
			return log;
		}

        /// <summary>
        /// The nullable columns are checked for DBNull first. ProcessDate, QuoteID and ID are cast
        /// directly, so a NULL in any of them throws.
        /// </summary>
        private ServerProcessingAudit FillServerAuditLogSearchObject(SqlDataReader r)
        {
            ServerProcessingAudit log = new ServerProcessingAudit();

            if (r["ProcessAction"] != DBNull.Value)
                log.Action = (int)r["ProcessAction"];
            if (r["Message"] != DBNull.Value)
                log.Message = (string)r["Message"];
            log.ProcessDate = (DateTime)r["ProcessDate"];
            log.QuoteID = (Guid)r["QuoteID"];
            log.ID = (Guid)r["ID"];
            if (r["QuoteNumber"] != DBNull.Value)
                log.QuoteNumber = (string)r["QuoteNumber"];

            if (r["ThreadID"] != DBNull.Value)
                log.ThreadID = (int)r["ThreadID"];
            if (r["TimeInQueue"] != DBNull.Value)
                log.TimeInQueue = (int)r["TimeInQueue"];

            return log;

        }

		/// <summary>
		/// CreationDate, ID, Type, Message, Source and TransactionID are cast without a DBNull
		/// check, so they must be non-null. Only SourceName and QuoteNumber, which come from the
		/// left joins, may be missing.
		/// </summary>
		private IntegrationLogSearchResult FillIntegrationLogSearchObject(SqlDataReader r)
		{
			IntegrationLogSearchResult log = new IntegrationLogSearchResult();
			log.CreationDate = (DateTime)r["CreationDate"];
			log.ID = (int)r["ID"];
			log.IntegrationLogType = (IntegrationLogType)r["Type"];
			log.Message = (string)r["Message"];
			log.Source = (int)r["Source"];
			log.TransactionID = (int)r["TransactionID"];
			if (r["Name"] != DBNull.Value)
				log.SourceName = (string)r["Name"];
            if (r["QuoteNumber"] != DBNull.Value)
                log.QuoteNumber = (string)r["QuoteNumber"];
            return log;
		}

		/// <summary>
		/// Maps the same base columns as the search mapper but skips the joined ones, so it works
		/// on a plain "select *" from IntegrationLog.
		/// </summary>
		private IntegrationLog.IntegrationLog FillIntegrationLogObject(SqlDataReader r)
		{
			IntegrationLog.IntegrationLog log = new IntegrationLog.IntegrationLog();
			log.CreationDate = (DateTime)r["CreationDate"];
			log.ID = (int)r["ID"];
			log.IntegrationLogType = (IntegrationLogType)r["Type"];
			log.Message = (string)r["Message"];
			log.Source = (int)r["Source"];
			log.TransactionID = (int)r["TransactionID"];

			return log;
		}

		/// <summary>
		/// Passes sourceName to the GetIntegrationSourceID stored procedure and returns the first
		/// column of its first row. It returns 0 when nothing comes back or the value is NULL.
		/// </summary>
		public override int GetIntegrationSourceID(string sourceName)
		{
			int id = 0;
				
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("GetIntegrationSourceID", conn))
				{
					cmd.CommandType = System.Data.CommandType.StoredProcedure;
					cmd.CommandTimeout = CommandTimeOut;
					cmd.Parameters.AddWithValue("SourceName", sourceName);

					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						if (dr.Read() && !dr.IsDBNull(0))
						{
							id = dr.GetInt32(0);
						}
						dr.Close();
					}

				}
			}
			return id;
		}

        #region Applications, SecuritySettings, and GroupSecuritys

        /// <summary>
        /// Returns every applications row with no ORDER BY, so the order depends on the server.
        /// </summary>
        public override ApplicationsList GetApplications()
        {
            ApplicationsList arrRemoteCounties = new ApplicationsList();

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select * from applications ", conn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Applications app = FillApplications(dr);
                            arrRemoteCounties.Add(app);
                        }
                        dr.Close();
                    }
                }
            }

            return arrRemoteCounties;
        }

        /// <summary>
        /// Only ApplicationID is required; every other column is optional. AllUsers goes through
        /// Convert.ToInt16, so a stored value outside the short range throws OverflowException.
        /// </summary>
        private Applications FillApplications(SqlDataReader dr)
        {
            Applications app = new Applications();
            app.ApplicationID = (System.Guid)dr["ApplicationID"];
            if (dr["Name"] != DBNull.Value)
            {
                app.ApplicationName = Convert.ToString(dr["Name"]);
            }
            if (dr["InstallName"] != DBNull.Value)
            {
                app.InstallName = Convert.ToString(dr["InstallName"]);
            }
            if (dr["BasePath"] != DBNull.Value)
            {
                app.BasePath = Convert.ToString(dr["BasePath"]);
            }
            if (dr["AllUsers"] != DBNull.Value)
            {
                app.AllUsers = (int)Convert.ToInt16(dr["AllUsers"]);
            }
            if (dr["NumberOfLicenses"] != DBNull.Value)
            {
                app.NumberOfLicenses = Convert.ToInt32(dr["NumberOfLicenses"]);
            }
            return app;
        }

        /// <summary>
        /// Never returns null: when no setting has this name, a new, empty SecuritySettings is
        /// returned. If several rows share the name, only the first one read is used.
        /// </summary>
        private SecuritySettings GetSecuritySetting(string settingName)
        {
            SecuritySettings setting = new SecuritySettings();
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select * from SecuritySettings where name = @Name", conn))
                {
                    cmd.Parameters.AddWithValue("@Name", settingName);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            setting = FillSecuritySettings(dr);
                        }
                        dr.Close();
                    }
                }
            }
            return setting;
        }

        /// <summary>
        /// Returns all settings ordered by Name, each mapped by FillSecuritySettings.
        /// </summary>
        public override SecuritySettingsList GetSecuritySettings()
        {
            SecuritySettingsList arrRemoteCounties = new SecuritySettingsList();

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select * from SecuritySettings order by Name", conn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            SecuritySettings security = FillSecuritySettings(dr);
                            arrRemoteCounties.Add(security);
                        }
                        dr.Close();
                    }
                }
            }

            return arrRemoteCounties;
        }

        /// <summary>
        /// SecuritySettingID and ApplicationID are cast directly and must be non-null; the text
        /// columns stay unset when NULL.
        /// </summary>
        private SecuritySettings FillSecuritySettings(SqlDataReader dr)
        {
            SecuritySettings security = new SecuritySettings();

            security.SecuritySettingID = (System.Guid)dr["SecuritySettingID"];
            security.ApplicationID = (System.Guid)dr["ApplicationID"];
            if (dr["Name"] != DBNull.Value)
            {
                security.SecurityName = Convert.ToString(dr["Name"]);
            }
            if (dr["ShortDescription"] != DBNull.Value)
            {
                security.ShortDescription = Convert.ToString(dr["ShortDescription"]);
            }
            if (dr["LongDescription"] != DBNull.Value)
            {
                security.LongDescription = Convert.ToString(dr["LongDescription"]);
            }

            if (dr["VersionAdded"] != DBNull.Value)
            {
                security.VersionAdded = Convert.ToString(dr["VersionAdded"]);
            }

            return security;
        }

        /// <summary>
        /// Holds m_oLockObject while the connection is open, so calls that share that lock run one
        /// at a time.
        /// </summary>
        public override void UpdateSecuritySettings(TormeVex.SecuritySettings oSecuritySettings, bool bCanUpdate)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = this.sDataBaseLocation;
                    conn.Open();

                    UpdateSecuritySettings(conn, oSecuritySettings, bCanUpdate);
                }
            }
        }

        /// <summary>
        /// When bCanUpdate is true, an UPDATE is matched on both SecuritySettingID and
        /// ApplicationID, and if no row matches, nothing changes and nothing is inserted. When it
        /// is false, a new row is inserted. Null strings are written as empty strings, and
        /// VersionAdded is never written here.
        /// </summary>
        private void UpdateSecuritySettings(SqlConnection conn, TormeVex.SecuritySettings securitySetting, bool bCanUpdate)
        {
            string sql;
            if (bCanUpdate)
            {
                sql = @"Update SecuritySettings set Name=@Name,ShortDescription=@ShortDescription,LongDescription=@LongDescription where SecuritySettingID=@SecuritySettingID and ApplicationID=@ApplicationID";
            }
            else
            {
                sql = "Insert SecuritySettings (SecuritySettingID,ApplicationID,Name,ShortDescription,LongDescription) values (@SecuritySettingID,@ApplicationID,@Name,@ShortDescription,@LongDescription)";
            }

            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddWithValue("@SecuritySettingID", securitySetting.SecuritySettingID);
                cmd.Parameters.AddWithValue("@ApplicationID", securitySetting.ApplicationID);
                cmd.Parameters.AddWithValue("@Name", securitySetting.SecurityName == null ? string.Empty : securitySetting.SecurityName);
                cmd.Parameters.AddWithValue("@ShortDescription", securitySetting.ShortDescription == null ? string.Empty : securitySetting.ShortDescription);
                cmd.Parameters.AddWithValue("@LongDescription", securitySetting.LongDescription == null ? string.Empty : securitySetting.LongDescription);

                cmd.CommandTimeout = CommandTimeOut;

                cmd.ExecuteNonQuery();
            }

            // The update is forwarded only when syncing is on and the setting has no VersionAdded.
            // It runs after the database write, so an exception from the write prevents the send.
            if (this.AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP &&
                string.IsNullOrEmpty(securitySetting.VersionAdded))
                this.SendSecuritySettingUpdate(securitySetting);

        }

        /// <summary>
        /// Returns every group ordered by GroupName.
        /// </summary>
        public override GroupSecuritysList GetGroupSecuritys()
        {
            GroupSecuritysList arrRemoteCounties = new GroupSecuritysList();

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("select * from groups order by GroupName ", conn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            GroupSecuritys oGroupSecuritys = FillGroupSecuritys(dr);
                            arrRemoteCounties.Add(oGroupSecuritys);
                        }
                        dr.Close();
                    }
                }
            }

            return arrRemoteCounties;
        }

		/// <summary>
		/// Every matching row is read and the last one wins. The result is null when no group has
		/// this ID.
		/// </summary>
		private GroupSecuritys LoadGroup(Guid GroupID)
		{
			GroupSecuritys group = null;
			using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
			{
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("select * from groups WHERE GroupID=@GroupID", conn))
				{
					cmd.Parameters.AddWithValue("@GroupID", GroupID);

					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							group = FillGroupSecuritys(dr);
						}
						dr.Close();
					}
				}
			}
			return group;
		}

		/// <summary>
		/// groupSecurityLevel, groupCanEditXML and OrderBy are read through Convert.ToInt16, so
		/// values outside the short range throw. IntegrationID is cast directly to string.
		/// </summary>
		private GroupSecuritys FillGroupSecuritys(SqlDataReader dr)
		{
			GroupSecuritys oGroupSecuritys = new GroupSecuritys();

			oGroupSecuritys.GroupID = (Guid)dr["GroupID"];
			if (dr["groupName"] != DBNull.Value)
			{
				oGroupSecuritys.GroupName = Convert.ToString(dr["groupName"]);
			}

			if (dr["groupSecurityXML"] != DBNull.Value)
			{
				oGroupSecuritys.GroupSecurityXML = Convert.ToString(dr["groupSecurityXML"]);
			}
			if (dr["groupDescription"] != DBNull.Value)
			{
				oGroupSecuritys.GroupDescription = Convert.ToString(dr["groupDescription"]);
			}
			if (dr["groupSecurityLevel"] != DBNull.Value)
			{
				oGroupSecuritys.GroupSecurityLevel = (int)Convert.ToInt16(dr["groupSecurityLevel"]);
			}
			if (dr["groupCanEditXML"] != DBNull.Value)
			{
				oGroupSecuritys.GroupCanEditXML = (int)Convert.ToInt16(dr["groupCanEditXML"]);
			}
			if (dr["OrderBy"] != DBNull.Value)
			{
				oGroupSecuritys.OrderBy = (int)Convert.ToInt16(dr["OrderBy"]);
			}
			if (dr["IntegrationID"] != DBNull.Value)
			{
				oGroupSecuritys.IntegrationID = (string)dr["IntegrationID"];
			}

			return oGroupSecuritys;
		}

		/// <summary>
		/// Serialises group writes through m_oLockObject, the same lock the security setting update
		/// uses, and runs every step of the private overload on one connection.
		/// </summary>
		public override void UpdateGroupSecuritys(TormeVex.GroupSecuritys oGroupSecuritys, bool bCanUpdate)
		{
			lock (m_oLockObject)
			{
				using (SqlConnection conn = new SqlConnection())
				{
					conn.ConnectionString = this.sDataBaseLocation;
					conn.Open();

					UpdateGroupSecuritys(conn, oGroupSecuritys, bCanUpdate);
				}
			}
		}

		/// <summary>
		/// Runs up to four steps in order: the UPDATE or INSERT of the group, the optional send,
		/// the touch of LastUpdated on Users, and the engineer flag resync. An exception in any
		/// step stops the steps after it. With bCanUpdate true and no matching groupID, the update
		/// changes no row.
		/// </summary>
		private void UpdateGroupSecuritys(SqlConnection conn, TormeVex.GroupSecuritys oGroupSecuritys, bool bCanUpdate)
		{
			string sql;
			if (bCanUpdate)
			{
				sql = "Update Groups set groupName = @groupname "
					+ ", groupDescription = @groupDescription "
					+ ", groupSecurityLevel = @groupSecurityLevel "
					+ ", groupCanEditXML = @groupCanEditXML "
					+ ", OrderBy = @OrderBy "
					+ ", groupSecurityXML = @groupSecurityXML "
					+ ", integrationID = @IntegrationID "
					+ " where groupID = @GroupID";
			}
			else
			{
				sql = "Insert Groups (groupId,groupName,groupDescription,groupSecurityLevel,groupCanEditXML,OrderBy,GroupSecurityXML,integrationID)  "
					+ "values (@GroupID, @groupname, @groupDescription, @groupSecurityLevel, @groupCanEditXML, @OrderBy, @groupSecurityXML, @integrationID)";
			}

			using (SqlCommand cmd = new SqlCommand(sql, conn))
			{
				cmd.CommandTimeout = CommandTimeOut;
				cmd.Parameters.AddWithValue("@GroupID", oGroupSecuritys.GroupID);
				cmd.Parameters.AddWithValue("@groupname", oGroupSecuritys.GroupName);
				cmd.Parameters.AddWithValue("@groupDescription", oGroupSecuritys.GroupDescription);
				cmd.Parameters.AddWithValue("@groupSecurityLevel", oGroupSecuritys.GroupSecurityLevel);
				cmd.Parameters.AddWithValue("@groupCanEditXML", oGroupSecuritys.GroupCanEditXML);
				cmd.Parameters.AddWithValue("@OrderBy", oGroupSecuritys.OrderBy);
				cmd.Parameters.AddWithValue("@groupSecurityXML", oGroupSecuritys.GroupSecurityXML);
				// An empty or null IntegrationID is stored as NULL rather than as an empty string.
				if(!string.IsNullOrEmpty(oGroupSecuritys.IntegrationID))
					cmd.Parameters.AddWithValue("@IntegrationID", oGroupSecuritys.IntegrationID);
				else
					cmd.Parameters.AddWithValue("@IntegrationID", DBNull.Value);
				cmd.ExecuteNonQuery();
			}
			// The send happens after the group row is written, but before the Users rows and the
			// engineer flag are updated.
			if (base.AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
			{
				SendGroupUpdate(oGroupSecuritys);
			}

			//update any user where this group is set for last updated -- 
            // this will allow any application that depends on user roles - including the pricing on the Qrieter to force a security update.

            sql = @"UPDATE Users SET LastUpdated=GetDate() WHERE GroupId=@GroupID";
            // Uses the same open connection and GroupID. When no users belong to the group, it
            // affects zero rows.
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@GroupID", oGroupSecuritys.GroupID);
                cmd.ExecuteNonQuery();
            }

			//if this group is engineering force a re-sync of the engineer flag on the users table
			UpdateEngineerFlagOnUsers(conn, oGroupSecuritys.GroupID);
		}

		/// <summary>
		/// An empty Guid returns an empty list without touching the database. Otherwise, one
		/// username is returned per row of the GetUsersInGroup stored procedure; Convert.ToString
		/// turns a DBNull username into an empty string.
		/// </summary>
		public override List<string> GetUsersInGroup(Guid groupID)
		{
			List<string> list = new List<string>();

			if (groupID == Guid.Empty)
				return list;

			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("dbo.GetUsersInGroup", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@GroupID", groupID);
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							list.Add(Convert.ToString(dr["Username"]));
						}
						dr.Close();
					}
				}
			}
			return list;
		}

		/// <summary>
		/// An empty Guid is ignored. The delete notification is sent only after the DeleteGroup
		/// stored procedure completes without an exception, while the connection is still open.
		/// </summary>
		public override void DeleteGroup(Guid groupID)
		{
			if (groupID == Guid.Empty)
				return;

			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("dbo.DeleteGroup", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@GroupID", groupID);
					cmd.ExecuteNonQuery();
					if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
					{
						SendGroupDelete(groupID);
					}
				}
			}
		}

        /// <summary>
        /// Delegates to the four-argument UpdateSecuritySettings overload, passing the setting name
        /// and null for the other three arguments.
        /// </summary>
        public override void DeleteSecuritySettings(string settingName)
        {
            UpdateSecuritySettings(settingName, null, null, null);
        }

        #endregion
	}
}
