using TormeVex.Constants;
using ZALDETIA.IDataAccess;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		private bool AddOrSaveProject(CommonLibrary.Quotation.ProjectData project, out Int32 projectID, DateTime lastServerUpdate, SqlConnection pplusConn)
		{
			lock (m_oLockObject)
			{
				//An insert is done for a new project or if we don't know the id 
				//for an existing project
				Boolean fullSave = false;
				SqlDataReader reader = null;
				SqlCommand inscommand;
				//We only need to delete and regenerate the project answers when the
				//project hashcode doesn't match
				Boolean resaveProjectAnswers = false;
				Boolean projectSaved = false;

				//The number of characters we accept in our ProjectAnswers answerstring
				int allowedAnswerLength = 2000;
				
				projectID = project.ProjectID;

				// When projects are tied to opportunities, a project without a real opportunity
				// ("-1" or empty) is not written at all. True is still returned, so callers treat
				// it as saved.
				if (AppConfig is not null && AppConfig.ProjectLevelDataForOpportunities is true)
				{
					if (string.IsNullOrEmpty(project.OpportunityID) || project.OpportunityID == "-1")
					{
						return true;
					}
				}

				DateTime tempLastServerUpdate;
				Int32 tempHashCode = -1;
				// The stored hash stays -1 when the project has no row or its HashCode is NULL.
				// That forces the answers to be regenerated.
				GetProjectLastServerUpdateAndHashcode(project.ProjectID, out tempLastServerUpdate, out tempHashCode);

				//If there is no value for the hashcode, or the new value doesn't
				//match the stored one, save the project.
				resaveProjectAnswers = ((tempHashCode == -1) || (tempHashCode != project.GetHashCode()));

				//Determines whether this is an insert command or an update command
				fullSave = (projectID >= 0);

				//If the project has an invalid ID, but does have a name, then check if
				//the name exists in the database
				if (!fullSave)
				{
					// A negative ID means the caller does not know the row. Look it up by
					// opportunity or name so an existing project is updated instead of duplicated.
					projectID = GetProjectID(project.ProjectName, project.OpportunityID, AppConfig is not null && AppConfig.ProjectLevelDataForOpportunities);
					fullSave = (projectID >= 0);
				}

				//If this project already exists then generate the update command otherwise
				//generate an insert command
				if (fullSave)
				{
					//Id is verified valid, so pass it to the save
					inscommand = new SqlCommand("UpdateProject", pplusConn);
					inscommand.Parameters.AddWithValue("@ProjectID", projectID);
				}
				else
				{
					inscommand = new SqlCommand("AddProject", pplusConn);
				}

				// Add the parameters
				inscommand.Parameters.AddWithValue("@ProjectName", project.ProjectName);
				inscommand.Parameters.AddWithValue("@PriceOnTable", project.PriceOnTable);
				inscommand.Parameters.AddWithValue("@GainedEntry", project.GainedEntry);
				inscommand.Parameters.AddWithValue("@HashCode", project.GetHashCode().ToString());
				// The round trip through a "yyyy-MM-dd HH:mm:ss" string drops fractions of a
				// second, so 10:15:30.750 is stored as 10:15:30. The same format is used when
				// loading, so stored and loaded times compare equal at whole-second precision.
				inscommand.Parameters.AddWithValue("@LastServerUpdate", GetValidSQLDateTime(DateTime.ParseExact(lastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)));
				if (project.GainedEntryDate != DateTime.MinValue)
				{
					// This is the same whole-second truncation as LastServerUpdate.
					// DateTime.MinValue means "not set" and is sent as NULL instead.
					inscommand.Parameters.AddWithValue("@GainedEntryDate", DateTime.ParseExact(project.GainedEntryDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
				}
				else
				{
					inscommand.Parameters.AddWithValue("@GainedEntryDate", DBNull.Value);
				}

				//Only add the opportunity key if it is set
				if(!string.IsNullOrEmpty(project.OpportunityID))
				{
					inscommand.Parameters.AddWithValue("@OpportunityID", project.OpportunityID);
				}
				else
				{
					inscommand.Parameters.AddWithValue("@OpportunityID", DBNull.Value);
				}

				inscommand.CommandType = CommandType.StoredProcedure;
				inscommand.CommandTimeout = CommandTimeOut;

				// Both AddProject and UpdateProject are read as returning the project ID in the
				// first column of the first row. A NULL or missing row keeps the ID already known.
				using (reader = inscommand.ExecuteReader())
				{
				//Retrieve the new ID created by the insert statement.
					if (reader.Read() && reader["ProjectID"] != DBNull.Value)
					{
						projectID = reader.GetInt32(0);
					}

					//Save if there are no answers, because we will need the insert statement
					projectSaved = (project.Answers.Count == 0 || !resaveProjectAnswers);
				}

				if (!resaveProjectAnswers)
				{
					return projectSaved;
				}

				// Old answers are removed before the current ones are inserted, so a question
				// never ends up with two answers. This runs even for a new project, where it
				// deletes nothing.
				inscommand = new SqlCommand("DeleteProjectAnswers", pplusConn);
				inscommand.Parameters.AddWithValue("@ProjectID", projectID);
				inscommand.CommandType = CommandType.StoredProcedure;
				inscommand.ExecuteNonQuery();

				//Add Project Data
				if (project.Answers.Count > 0)
				{
					//Get ProjectsData Table
					DataSet ds = new DataSet();
					// "WHERE 1=0" returns no rows but gives the table schema. AddWithKey also
					// loads the key information that SqlCommandBuilder needs to generate the
					// INSERT used by DA.Update.
					inscommand = new SqlCommand("SELECT * FROM ProjectsData WHERE 1=0", pplusConn);
					inscommand.CommandType = CommandType.Text;
					using (SqlDataAdapter DA = new SqlDataAdapter(inscommand))
					{
						SqlCommandBuilder sqlBuilder = new SqlCommandBuilder(DA);

						DA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
						DA.Fill(ds, "ProjectsData");

						//Add ProjectAnswers
						foreach (CommonLibrary.Quotation.ProjectAnswer tempAnswer in project.Answers)
						{
							DataRow dr = ds.Tables[0].NewRow();
							dr["ProjectID"] = projectID;
							dr["QuestionID"] = tempAnswer.QuestionID;
							// Answers longer than the column allows are cut, not rejected. A
							// 2500-character answer is stored as its first 2000 characters.
							dr["Answer"] = (tempAnswer.Answer.Length > allowedAnswerLength ? tempAnswer.Answer.Substring(0, allowedAnswerLength) : tempAnswer.Answer);
							ds.Tables[0].Rows.Add(dr);
						}

						if (ds.Tables[0].Rows.Count > 0)
						{
							//Indicate that the project was saved
							projectSaved = true;
							DA.Update(ds, "ProjectsData");
						}
					}
				}

				//Since we are saving the record, call the record execution methods
				if (projectSaved)
				{
					// The custom procedure is told whether this was an update (1) or an insert
					// (0). It only runs when something was written.
					ExecuteCustomStoredProcedureOnProjectSQLSave(projectID, (fullSave ? 1 : 0), pplusConn);
				}

				return projectSaved;
			}
		}

		/// <summary>
		/// Load the project when given an id.
		/// </summary>
		/// <param name="projectID"></param>
		/// <returns></returns>
		public override CommonLibrary.Quotation.ProjectData LoadProject(Int32 projectID)
		{
			lock (m_oLockObject)
			{
				var retVal = new CommonLibrary.Quotation.ProjectData();

				// Make sure the project id is right
				if (projectID != -1)
				{
                    SqlDataReader reader;
					using (var pplusConn = GetSqlConnection())
					{
						var query = new SqlCommand("LoadProject", pplusConn) { CommandType = CommandType.StoredProcedure };
						query.Parameters.AddWithValue("@ProjectID", projectID);
						query.CommandTimeout = CommandTimeOut;

						using (reader = query.ExecuteReader())
						{
							if (reader.Read())
							{
								retVal.ProjectID = projectID;
								int pos = 0;

								// Load the record
								if (reader[pos] != DBNull.Value)
								{
									retVal.ProjectName = reader.GetString(pos);
								}

								if (reader[++pos] != DBNull.Value)
								{
									retVal.PriceOnTable = reader.GetByte(pos);
								}

								if (reader[++pos] != DBNull.Value)
								{
									retVal.GainedEntry = reader.GetBoolean(pos);
								}

								if (reader[++pos] != DBNull.Value)
								{
									retVal.LastServerUpdate = DateTime.ParseExact(reader.GetDateTime(pos).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
								}

								if (reader[++pos] != DBNull.Value)
								{
									retVal.GainedEntryDate = DateTime.ParseExact(reader.GetDateTime(pos).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
								}

								if (reader[++pos] != DBNull.Value)
								{
									retVal.OpportunityID = reader.GetString(pos);
								}
							}
						}

						var dataQuery = new SqlCommand("LoadProjectData", pplusConn) { CommandType = CommandType.StoredProcedure };
						dataQuery.Parameters.AddWithValue("@ProjectID", projectID);
						dataQuery.CommandTimeout = CommandTimeOut;

						using (reader = dataQuery.ExecuteReader())
						{
							while (reader.Read())
							{
								// Column 0 is skipped. The rows are expected as ProjectID,
								// QuestionID, Answer.
								int pos = 1;

								// Load the details
								var tempAnswer = new CommonLibrary.Quotation.ProjectAnswer();
								if (reader[pos] != DBNull.Value)
								{
									tempAnswer.QuestionID = reader.GetInt32(pos);
								}

								if (reader[++pos] != DBNull.Value)
								{
									tempAnswer.Answer = reader.GetString(pos);
								}

								// Add to the data response
								retVal.Answers.Add(tempAnswer);
							}
						}
					}
				}

				// Return the value
				return retVal;
			}
		}

		
		public override Boolean GetProjectLastServerUpdateAndHashcode(Int32 projectID, out DateTime lastUpdated, out Int32 hashCode)
		{
			lock (m_oLockObject)
			{
				var retVal = false;
				lastUpdated = DateTime.MinValue;
				hashCode = -1;
                SqlDataReader reader;
				using (var pplusConn = new SqlConnection())
				{
					pplusConn.ConnectionString = m_sFENMEROConnectionNoEnlist;
					pplusConn.Open();

					var query = new SqlCommand("GetProjectLastServerUpdateAndHashcode", pplusConn) { CommandType = CommandType.StoredProcedure };
					query.Parameters.AddWithValue("@ProjectID", projectID);
					query.CommandTimeout = CommandTimeOut;

					using (reader = query.ExecuteReader())
					{
						// There is at least one row, so pick the first
						if (reader.Read())
						{
							retVal = true;
							// The columns are read by position: LastServerUpdate first, HashCode
							// second. The hash is stored as text and parsed back to an int.
							if (reader["LastServerUpdate"] != DBNull.Value)
							{
								lastUpdated = DateTime.ParseExact(reader.GetDateTime(0).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
							}

							if (reader["HashCode"] != DBNull.Value)
							{
								hashCode = Convert.ToInt32(reader.GetString(1));
							}
						}
					}
				}

				return retVal;
			}
		}

		public override Int32 GetProjectID(string projectName, string opportunityID, Boolean UseOpportunityIDForProjects)
		{
			// The configuration setting overrides the caller's flag, so opportunity lookup is
			// always used when it is on.
			if (AppConfig is not null && AppConfig.ProjectLevelDataForOpportunities is true)
					UseOpportunityIDForProjects = true;

			if (UseOpportunityIDForProjects is true)
			{
				if (string.IsNullOrEmpty(opportunityID) || opportunityID == "-1")
				{
					return -1;
				}
			}

			// Invalid input returns -1 before the lock is taken and without opening a connection.
			if (string.IsNullOrEmpty(projectName))
			{
				return -1;
			}

			lock (m_oLockObject)
			{
				var retVal = -1;
                SqlDataReader reader;
				using (var pplusConn = new SqlConnection())
				{
					pplusConn.ConnectionString = this.m_sFENMEROConnectionNoEnlist;
					pplusConn.Open();

					SqlCommand query;

					if (UseOpportunityIDForProjects is true)
					{
						query = new SqlCommand("GetProjectIDForOpportunity", pplusConn);
						query.CommandType = CommandType.StoredProcedure;
						query.Parameters.AddWithValue("@OpportunityID", opportunityID);
						query.CommandTimeout = CommandTimeOut;
					}
					else
					{
						query = new SqlCommand("GetProjectID", pplusConn);
						query.CommandType = CommandType.StoredProcedure;
						query.Parameters.AddWithValue("@ProjectName", projectName);
						query.CommandTimeout = CommandTimeOut;
					}

					using (reader = query.ExecuteReader())
					{
						if (reader.Read() && reader["ProjectID"] != DBNull.Value)
						{
							retVal = reader.GetInt32(0);
						}
					}
				}
				return retVal;
			}
		}

		public override string GetProjectName(Int32 projectID)
		{
			lock (m_oLockObject)
			{
				var retVal = string.Empty;
                SqlDataReader reader;
				using (var pplusConn = GetSqlConnection())
				{
					var query = new SqlCommand("GetProjectName", pplusConn) { CommandType = CommandType.StoredProcedure };
					query.Parameters.AddWithValue("@ProjectID", projectID);
					query.CommandTimeout = CommandTimeOut;

					using (reader = query.ExecuteReader())
					{
						// There is at least one row, so pick the first
						if (reader.Read() && reader["ProjectName"] != DBNull.Value)
						{
							retVal = reader["ProjectName"].ToString();
						}
					}
				}
				return retVal;
			}
		}

		/// <summary>
		/// Removes any locks currently on the project.
		/// </summary>
		/// <param name="projectID"></param>
		/// <returns></returns>
		public override Boolean UnlockProject(Int32 projectID)
		{
			using (var pplusConn = GetSqlConnection())
			{
				return UnlockProject(projectID, pplusConn);
			}
		}

		private Boolean UnlockProject(Int32 projectID, SqlConnection pplusConn)
		{
			lock (m_oLockObject)
			{
				var retVal = false;
				
				var query = new SqlCommand("UnlockProject", pplusConn) { CommandType = CommandType.StoredProcedure };
				query.Parameters.AddWithValue("@ProjectID", projectID);
				query.CommandTimeout = CommandTimeOut;

				using (SqlDataReader reader = query.ExecuteReader())
				{
					// The unlock counts as successful only when the procedure returns a row whose
					// UserLock is NULL. No row means false.
					if (reader.Read() && reader["UserLock"] == DBNull.Value)
					{
						retVal = true;
					}
				}

				return retVal;
			}
		}

		/// <summary>
		/// Locks the project so only 1 user can modify a quote that uses the project.
		/// </summary>
		/// <param name="projectID"></param>
		/// <param name="userID"></param>
		/// <param name="stealLock"></param>
		/// <param name="prevLock"></param>
		/// <returns></returns>
		public override LockReason GetProjectLock(Int32 projectID, Guid userID, Boolean stealLock, out LockReason prevLock)
		{
			using (var pplusConn = GetSqlConnection())
			{
				return GetProjectLock(projectID, userID, stealLock, out prevLock, pplusConn);
			}
		}

		private LockReason GetProjectLock(Int32 projectID, Guid userID, Boolean stealLock, out LockReason prevLock, SqlConnection pplusConn)
		{
			lock (m_oLockObject)
			{
				var retVal = LockReason.NoAccess;

				Guid lockingUserID = Guid.Empty;
				Guid prevLockingUserID = Guid.Empty;
				prevLock = LockReason.NoAccess;
                SqlDataReader reader;
				var query = new SqlCommand("GetProjectLock", pplusConn);
				query.CommandType = CommandType.StoredProcedure;
				query.Parameters.AddWithValue("@ProjectID", projectID);
				query.Parameters.AddWithValue("@UserID", userID);
				query.Parameters.AddWithValue("@StealLock", stealLock);
				query.Parameters.Add("@PrevLockID", SqlDbType.UniqueIdentifier);
				query.Parameters["@PrevLockID"].Direction = ParameterDirection.Output;
				query.CommandTimeout = CommandTimeOut;

				using (reader = query.ExecuteReader())
				{
					if (reader.Read())
					{
						// An empty Guid as the lock holder marks a server-side process, not a
						// user.
						if (reader["UserLock"] != DBNull.Value)
						{
							lockingUserID = (Guid)reader["UserLock"];
							if (lockingUserID == Guid.Empty)
							{
								retVal = LockReason.ServerProcessing;
							}
							else if (lockingUserID == userID || lockingUserID == UserID)
							{
								retVal = LockReason.ForMe;
							}
							else
							{
								retVal = LockReason.Locked;
							}
						}
						else
						{
							retVal = LockReason.Available;
						}
					}
				}

				// Output parameters are only filled in after the reader is closed, so this value
				// must be read after the using block.
				object previousLock = query.Parameters["@PrevLockID"].Value;
				if (previousLock != null && previousLock != DBNull.Value)
				{
					prevLockingUserID = (Guid)previousLock;
					if (prevLockingUserID == Guid.Empty)
					{
						prevLock = LockReason.ServerProcessing;
					}
					else if (prevLockingUserID == userID)
					{
						prevLock = LockReason.ForMe;
					}
					else
					{
						prevLock = LockReason.Locked;
					}
				}
				else
				{
					prevLock = LockReason.Available;
				}

				return retVal;
			}
		}

		# region Quote Locking

		public override LockReason GetQuoteLock(Guid quoteID, Guid userID)
		{
			lock (m_oLockObject)
			{
				using (var sqlConn = GetSqlConnection())
				{
					// The code first tries to take the lock. If that fails, it reports who holds
					// it instead.
					if (LockQuoteExclusive(quoteID, userID, sqlConn))
					{
						return LockReason.ForMe;
					}
					return QuoteLocked(quoteID, userID, sqlConn);
				}
			}
		}

		/// <summary>
		/// Determines if the quote is locked, and if so, whether by the current user or another user
		/// (or no-one).
		/// </summary>
		/// <param name="quoteID"></param>
		/// <returns></returns>
		public override LockReason QuoteLocked(Guid quoteID)
		{
			using (var sqlConn = GetSqlConnection())
			{
				return QuoteLocked(quoteID, gUserID, sqlConn);
			}
		}

		private LockReason QuoteLocked(Guid quoteID, Guid userID, SqlConnection conn)
		{
			// A quote with no row stays NoAccess. If several rows come back, the last one decides.
			var retVal = LockReason.NoAccess;

			using (var command = this.CreateCommand(conn, "Select QuoteID, Locked from Quotes where QuoteID = @QuoteID", CommandType.Text))
			{
				command.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = quoteID;
				
				using (var reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						if (!reader.IsDBNull(1))
						{
							// Check Locked by
							if ((Guid)reader[1] == System.Guid.Empty)
							{
								retVal = LockReason.ServerProcessing;
							}
							else if ((Guid)reader[1] == userID)
							{
								retVal = LockReason.ForMe;
							}
							else if ((Guid)reader[1] == GeneralConstants.OrderProcessUserID)
							{
								retVal = LockReason.ForOrderProcess;
							}
							else
							{
								retVal = LockReason.Locked;
							}
						}
						else
						{
							retVal = LockReason.Available;
						}
					}
				}
			}
			return retVal;
		}

		public override Boolean LockQuoteOrContinueLock(Guid quoteID, Guid userID, out Boolean newLock)
		{
			using (var sqlConn = GetSqlConnection())
			{
				newLock = LockQuoteExclusive(quoteID, userID, sqlConn);
				if (newLock)
					return true;
				// This returns true either when a new lock was taken or when the caller already
				// holds the lock.
				return QuoteIsLocked(quoteID, userID, sqlConn);
			}
		}

		public override Boolean LockQuoteExclusive(Guid quoteID, Guid userID)
		{
			using (var sqlConn = GetSqlConnection())
			{
				return LockQuoteExclusive(quoteID, userID, sqlConn);
			}
		}

		private Boolean LockQuoteExclusive(Guid quoteID, Guid userID, SqlConnection conn)
		{
			using (var com = this.CreateCommand(conn, "LockQuoteExclusive", CommandType.StoredProcedure))
			{
				com.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = quoteID;
				com.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = userID;
				
				// Success depends on the procedure reporting affected rows. A row count of zero,
				// or -1 when counting is turned off, reads as "not locked".
				var numRows = com.ExecuteNonQuery();

				return numRows > 0;
			}
		}

		private Boolean QuoteIsLocked(Guid quoteID, Guid lockID, SqlConnection conn)
		{
			string command = "SELECT 1 FROM Quotes WHERE QuoteID = @QuoteID AND Locked = @UserID";
			
			using (var com = this.CreateCommand(conn, command, CommandType.Text))
			{
				com.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = quoteID;
				com.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = lockID;
				
				// ExecuteScalar returns null when no row matches, meaning the quote is not locked
				// by this ID.
				var result = com.ExecuteScalar(); 
				return result != null && result != DBNull.Value;
			}
		}

		/// <summary>
		/// Based on the Quote GUID, this retrieves the user who has the quote locked
		/// </summary>
		/// <param name="QuoteID"></param>
		/// <returns></returns>
		public override string GetLockUserName(Guid QuoteID)
		{
			Guid userID = Guid.Empty;
			string lockUser = null;

			using (var connection = new SqlConnection())
			{
				connection.ConnectionString = this.sDataBaseLocation;
				connection.Open();
				// Get the corresponding User ID
				using (var query = new SqlCommand("Select Locked from Quotes where QuoteID = @QuoteID", connection))
				{
					query.CommandType = CommandType.Text;
					query.CommandTimeout = CommandTimeOut;
					query.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
					using (var reader = query.ExecuteReader())
					{
						while (reader.Read())
						{
							var id = reader["Locked"];
							// A NULL Locked value shows the not-found text. If no row is returned
							// at all, userID stays empty and the result is "[server process]".
							if (id == null || id == DBNull.Value)
							{ 
								lockUser = CommonLibraryResources.Strings.NotFoundUser;
							}
							else
							{
								userID = (Guid)id;
							}
						}
						// The reader is closed before GetUserName reuses the same connection,
						// since a connection can only have one open reader at a time.
						reader.Close();

						if (string.IsNullOrEmpty(lockUser)){
							if (userID == Guid.Empty)
								lockUser = "[server process]";
							else
								lockUser = GetUserName(userID, connection);
						}
					}
				}
				connection.Close();
			}
			return lockUser;
		}

		/// <summary>
		/// Based on the Quote GUID, this retrieves the time the quote was locked
		/// </summary>
		/// <param name="QuoteID"></param>
		/// <returns></returns>
		public override DateTime GetLockTime(Guid QuoteID)
		{
			// DateTime.MinValue is returned when the quote does not exist or is not locked.
			DateTime timeLocked = DateTime.MinValue;
			using (var connection = new SqlConnection())
			{
				connection.ConnectionString = this.sDataBaseLocation;
				connection.Open();
				using (var query = new SqlCommand("Select LockedTime from Quotes where QuoteID = @QuoteID", connection))
				{
					query.CommandType = CommandType.Text;
					query.CommandTimeout = CommandTimeOut;
					query.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
					using (var reader = query.ExecuteReader())
					{
						if (reader.Read() && !reader.IsDBNull(0))
						{
							timeLocked = reader.GetDateTime(0);
						}
						reader.Close();
						connection.Close();
					}
				}
			}
			return timeLocked;
		}

		/// <summary>
		/// Unlock a specific quote if that user has it locked
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="userID"></param>
		public override void UnlockQuote(Guid quoteID, Guid userID)
		{
			using (var sqlConn = GetSqlConnection())
			{
				using (var com = this.CreateCommand(sqlConn, "UnlockQuote", CommandType.StoredProcedure))
				{
					com.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = quoteID;
					com.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = userID;
					com.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// Unlock a specific quote, currently locked by any user
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="evenRemoveServerLocks"></param>
		public override void ForceUnlockQuote(Guid quoteID, bool evenRemoveServerLocks)
		{
			using (var sqlConn = GetSqlConnection())
			{
				using (var com = this.CreateCommand(sqlConn, "ForceUnlockQuote", CommandType.StoredProcedure))
				{
					com.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = quoteID;
					// The procedure takes the inverse flag: passing true here clears server locks
					// too.
					com.Parameters.Add("@KeepServerLocks", SqlDbType.Bit).Value = !evenRemoveServerLocks;
					com.ExecuteNonQuery();
				}

				// locked: true selects the "Quote unlocked" note in the history entry.
				CreateLockQuoteHistory(locked: true, quoteID, sqlConn, DateTime.MinValue);
			}
		}

		private void CreateLockQuoteHistory(bool locked, Guid quoteID, SqlConnection conn, DateTime LastServerUpdate, string source = "Source not set")
		{
			var HistEntry = new CommonLibrary.Quotation.HistoryEntry();
			HistEntry.QuoteID = quoteID;
			HistEntry.ID = Guid.NewGuid();
			HistEntry.HistoryAction = CommonLibrary.Quotation.HistoryAction.HistCommentAction;
			// The locked flag chooses between the unlock note and the LastServerUpdate reset
			// warning. The source is recorded only with the warning.
			if (locked)
			{
				HistEntry.Note = $"Quote unlocked";
			}
			else
			{
				HistEntry.Note = $"Warning - LastServerUpdate reset: {LastServerUpdate}";
				if (!string.IsNullOrEmpty(source))
				{
					HistEntry.AdditionalDetail = source;
				}
			}
			HistEntry.QuoteID = quoteID;
			HistEntry.Sequence = 0;
			SaveQuoteHistory(HistEntry, conn, DateTime.MinValue);
		}

		/// <summary>
		/// Gets the lock information for a quote based on its ID. This includes Whether the quote
		/// exists, who has it locked, and when it was locked.
		/// NOTE: If serverProcessingLockID != null && locked == null, the client should not
		/// try to open the quote!
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="locked">null if nobody has the quote locked, or the quote doesn't even exist or the user doesn't have permission for it</param>
		/// <param name="lockTime">null if the quote is not locked</param>
		/// <param name="serverProcessingLockID">null if there is no ongoing server process</param>
		/// <returns></returns>
		public bool GetLockInfoForQuote(Guid quoteID, out Nullable<Guid> locked, out Nullable<DateTime> lockTime, out Nullable<int> serverProcessingLockID)
		{
			bool retVal = false;
			locked = null;
			lockTime = null;
			serverProcessingLockID = null;
			using (var conn = GetSqlConnection())
			{
				using (var com = new SqlCommand("SELECT Locked, LockedTime, ServerProcessingLockID FROM Quotes WHERE QuoteID = @QuoteID", conn))
				{
					com.CommandType = CommandType.Text;
					// A fixed 600-second timeout is used here instead of CommandTimeOut.
					com.CommandTimeout = 600;
					com.Parameters.AddWithValue("@QuoteID", quoteID);

					using (var reader = com.ExecuteReader())
					{
						if (reader.Read())
						{
							if (reader["Locked"] != System.DBNull.Value)
							{
								locked = new System.Nullable<Guid>(new Guid(reader["Locked"].ToString()));
							}
							if (reader["LockedTime"] != System.DBNull.Value)
							{
								lockTime = new System.Nullable<DateTime>(Convert.ToDateTime(reader["LockedTime"]));
							}
							if (reader["ServerProcessingLockID"] != System.DBNull.Value)
							{
								serverProcessingLockID = new System.Nullable<int>(Convert.ToInt32(reader["ServerProcessingLockID"]));
							}
							// True means the quote row exists, whether or not it is locked.
							retVal = true;
						}
					}
				}
			}
			return retVal;
		}
		#endregion

		#region Disclaimer
		/// <summary>
		/// Retrieves the disclaimer
		/// </summary>
		/// <returns></returns>
		public override string GetDisclaimer()
		{
			return "";
		}

		/// <summary>
		/// Retrieves the disclaimer of a quote
		/// </summary>
		/// <returns></returns>
		public override string GetQuoteDisclaimer(Guid QuoteID)
		{
			return "";
		}

		/// <summary>
		/// Updates the current disclaimer with the new text
		/// </summary>
		/// <param name="Disclaimer">Disclaimer text to be updated</param>
		public override void SaveDisclaimer(string Disclaimer)
		{
		}

		/// <summary>
		/// Updates the current disclaimer with the new text
		/// </summary>
		/// <param name="Disclaimer">Disclaimer text to be updated</param>
		public override void SaveDisclaimer(string Disclaimer, Guid QuoteID)
		{
		}

		#endregion

		#region Territory Info methods
		/// <summary>
		/// Retrieves territory column value for a user with a given username
		/// </summary>
		/// <param name="UserName">User territory to return</param>
		public override string GetUserTerritory(string UserName, string ColumnNameInUsersTable)
		{
			string retvalue = "";
			using (var conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();
				// QuoteIdentifier brackets the column name, so "Region" becomes [Region]. The name
				// cannot break out of the statement, but it must still name a real column.
				using (var query = new SqlCommand("SELECT U." + new SqlCommandBuilder().QuoteIdentifier(ColumnNameInUsersTable) + " FROM Users U WITH (NOLOCK) WHERE U.UserName = @UserName", conn))
				{
					query.CommandTimeout = CommandTimeOut;
					query.CommandType = CommandType.Text;
					// A null user name is sent as an empty string. The parameter is limited to 50
					// characters.
					query.Parameters.Add("@UserName", WeltaRia.DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50).Value = UserName ?? string.Empty;
					using (var reader = query.ExecuteReader())
					{
						if (reader.Read() && !reader.IsDBNull(0))
							retvalue = reader.GetString(0);

						reader.Close();
						conn.Close();

						// Format result for comparison
						retvalue = retvalue.Trim().ToUpper();
					}
				}
			}
			return retvalue;
		}

		/// <summary>
		/// Returns true if the right territory field for the quote and user match.
		/// </summary>
		public override bool DoesUserTerritoryMatchQuoteTerritory(Guid QuoteID, string UserName, string ColumnNameInClientsTable, string ColumnNameInUsersTable)
		{
			string quoteTerritory = "";
			string userTerritory = "";
			using (var conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();
				// Get Quote territory
				using (var query = new SqlCommand("SELECT C." + new SqlCommandBuilder().QuoteIdentifier(ColumnNameInClientsTable) + " FROM Quotes Q WITH (NOLOCK) INNER JOIN Clients C WITH (NOLOCK) ON Q.ClientID = C.ClientID WHERE Q.QuoteID = @QuoteID", conn))
				{
					query.CommandTimeout = CommandTimeOut;
					query.CommandType = CommandType.Text;
					query.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
					using (var reader = query.ExecuteReader())
					{
						if (reader.Read() && !reader.IsDBNull(0))
							quoteTerritory = reader.GetString(0);
						
						reader.Close();
					}
				}

				// Get User territory
				using (var query = new SqlCommand("SELECT U." + new SqlCommandBuilder().QuoteIdentifier(ColumnNameInUsersTable) + " FROM Users U WITH (NOLOCK) WHERE U.UserName = @UserName", conn))
				{
					query.CommandTimeout = CommandTimeOut;
					query.CommandType = CommandType.Text;
					query.Parameters.Add("@UserName", WeltaRia.DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50).Value = UserName ?? string.Empty;
					using (var reader = query.ExecuteReader())
					{
						if (reader.Read() && !reader.IsDBNull(0))
							userTerritory = reader.GetString(0);

						reader.Close();
					}
				}
				conn.Close();

				// Format results for comparison
				userTerritory = userTerritory.Trim().ToUpper();
				quoteTerritory = quoteTerritory.Trim().ToUpper();
			}
			// A missing or NULL territory becomes "". A quote and user that both lack one
			// therefore match, and " north " matches "NORTH".
			return userTerritory == quoteTerritory;
		}
		#endregion
	}
}
