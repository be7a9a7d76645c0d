/*
 * Carries out SQL Server operations for quote verification holds, quote verification status,
 * client lookups, client shipping defaults and job sites. Most public methods take m_oLockObject
 * and then hand a delegate to m_oRetry, which supplies the SqlConnection and, for writes, a
 * SqlTransaction. Write operations run a stored procedure and then, in the same transaction, save
 * a history entry and/or call SetLastUpdateTime. Every GetAllClients overload funnels into
 * MasterGetAllClients, which builds one parameterized text query from its flags and fills a
 * DataSet table named "Clients".
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Text;

	using TormeVex;
	using TormeVex.NameValue;
	using ZALDETIA.IDataAccess;
	using ZALDETIA.LogUtility;
	using TormeVex.Quotation;
	using TormeVex.Integration;
	using FENMERO.ParadigmSqlRetry.SqlServer;
	using FenmeroCommonFunctions;
	using System.Runtime.CompilerServices;


	/// <summary>
	/// The Remote Data Access class for SQL Server
	/// </summary>
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		public override void RemoveQuoteVerificationHold(Guid QuoteID, Guid UserID)
		{
			lock (m_oLockObject)
			{
				// The hold removal, the history entry and the last-update stamp all receive the
				// same conn and trans, so they share one transaction rather than committing
				// separately.
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					/*
					 * Note: It is not necessary to set the Quote VerificationStatus here.  The Quote Verification status will be
					 * automatically handled by a trigger when the verification hold entry is deleted.
					 */
					// Delete quote verification hold
					using (SqlCommand cmd = new SqlCommand("RemoveQuoteVerificationHold", conn, trans))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
						// Parameters are set by index, so the order of the Add calls must match
						// the indices used: @QuoteID is 0 and @UserID is 1.
						cmd.Parameters[0].Value = QuoteID;
						cmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
						cmd.Parameters[1].Value = UserID;
						cmd.CommandTimeout = CommandTimeOut;
						cmd.ExecuteNonQuery();
					}

					// Add history
					HistoryEntry oHistoryEntry = new HistoryEntry();
					oHistoryEntry.ID = System.Guid.NewGuid();
					oHistoryEntry.QuoteID = QuoteID;
					oHistoryEntry.HistoryAction = HistoryAction.General;
					oHistoryEntry.Note = "Quote verification hold removed";
					// The history entry carries only ID, QuoteID, action and note. No user is set
					// on it here, even though UserID is passed to the stored procedure above.
					SaveQuoteHistory(oHistoryEntry, conn, DateTime.MinValue, trans);

					// The last argument names the calling operation, and the time comes from
					// GetServerTime rather than the local clock.
					SetLastUpdateTime(QuoteID, GetServerTime(), conn, trans, "RemoveQuoteVerificationHold");
				});
			}
		}

		public override void AddLineItemMasterBomUpdateHistory(Guid QuoteID, Guid LineItemID, Guid UserID, int MasterNumber, int MinorNumber, int pkVersion)
		{
			lock (m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					// Add history
					HistoryEntryLineItem oHistoryEntry = new HistoryEntryLineItem(LineItemHistoryTypes.LineItem);
					oHistoryEntry.ID = System.Guid.NewGuid();
					oHistoryEntry.QuoteID = QuoteID;
					oHistoryEntry.LineItemID = LineItemID;
					oHistoryEntry.MachineID = gMachineID;
					oHistoryEntry.Sequence = 1;
					// The user name comes from the gUserID member, not the UserID parameter. When
					// gUserID is Guid.Empty the lookup is skipped and an empty name is stored.
					if (gUserID != Guid.Empty)
					{
						oHistoryEntry.UserName = GetUserName(gUserID);
					}
					else
					{
						oHistoryEntry.UserName = String.Empty;
					}
					oHistoryEntry.NewMasterNumber = MasterNumber;
					oHistoryEntry.NewMinorNumber = MinorNumber;
					oHistoryEntry.OldMasterNumber = MasterNumber;
					oHistoryEntry.OldMinorNumber = MinorNumber;
					oHistoryEntry.HistoryAction = HistoryAction.BOM_Regenerated_After_PkChange;
					// For example, pkVersion 7 produces the note "BOM has been regenerated using
					// PK [7]".
					oHistoryEntry.Note = "BOM has been regenerated using PK [" + pkVersion.ToString() + "]";
					SaveLineItemHistory(oHistoryEntry, conn, DateTime.MinValue, trans);
				});
			}
		}

		public override void AddLineItemMasterVerificationHoldHistory(Guid QuoteID, Guid LineItemID, Guid UserID, int MasterNumber, int MinorNumber)
		{
			lock (m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					// Add history
					HistoryEntryLineItem oHistoryEntry = new HistoryEntryLineItem(LineItemHistoryTypes.LineItem);
					oHistoryEntry.ID = System.Guid.NewGuid();
					oHistoryEntry.QuoteID = QuoteID;
					oHistoryEntry.LineItemID = LineItemID;
					oHistoryEntry.MachineID = gMachineID;
					oHistoryEntry.Sequence = 1;
					// Unlike the BOM history method above, this calls GetUserName even when
					// gUserID is Guid.Empty.
					oHistoryEntry.UserName = GetUserName(gUserID);
					oHistoryEntry.NewMasterNumber = MasterNumber;
					oHistoryEntry.NewMinorNumber = MinorNumber;
					oHistoryEntry.OldMasterNumber = MasterNumber;
					oHistoryEntry.OldMinorNumber = MinorNumber;
					oHistoryEntry.HistoryAction = HistoryAction.CompleteVerificationHold;
					oHistoryEntry.Note = "verification hold completed";
					SaveLineItemHistory(oHistoryEntry, conn, DateTime.MinValue, trans);
				});
			}
		}

		public override void CompleteQuoteVerificationHold(Guid QuoteID, Guid UserID)
		{
			lock (m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					/*
					 * Note: It is not necessary to set the Quote VerificationStatus here.  The Quote Verification status will be
					 * automatically handled by a trigger when the verification hold entry is deleted.
					 */
					// Delete quote verification hold
					DeleteQuoteVerificationHold(QuoteID, conn, trans);

					// Add history
					HistoryEntry oHistoryEntry = new HistoryEntry();
					oHistoryEntry.ID = System.Guid.NewGuid();
					oHistoryEntry.QuoteID = QuoteID;
					oHistoryEntry.HistoryAction = HistoryAction.General;
					oHistoryEntry.Note = "Quote verification hold completed";
					SaveQuoteHistory(oHistoryEntry, conn, DateTime.MinValue, trans);
					
					// Update modified time
					SetLastUpdateTime(QuoteID, GetServerTime(), conn, trans, "CompleteQuoteVerificationHold");
				});
			}
		}

		public override void DeleteQuoteVerificationHold(Guid QuoteID)
		{
			lock (m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					// Delegates to the private overload with the retry helper's connection and
					// transaction. No history entry or last-update time is written on this path.
					DeleteQuoteVerificationHold(QuoteID, conn, trans);
				});
			}
		}

		/// <summary>
		/// Deletes/releases the Quote's Verification Hold - if one exists
		/// </summary>
		/// <param name="QuoteID"></param>
		/// <param name="oConn"></param>
		/// <param name="trans"></param>
		private void DeleteQuoteVerificationHold(Guid QuoteID, SqlConnection oConn, SqlTransaction trans)
		{
			// Monitor locks are re-entrant for the owning thread. Taking m_oLockObject again here
			// therefore does not block a caller on the same thread that already holds it.
			lock (m_oLockObject)
			{
				// Delete quote verification hold
				using (SqlCommand cmd = new SqlCommand("DeleteQuoteVerificationHold", oConn, trans))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
					cmd.Parameters[0].Value = QuoteID;
					cmd.CommandTimeout = CommandTimeOut;
					cmd.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// Combines the queue entry with the hold table to decide what is pending for a quote.
		/// </summary>
		public override QuoteVerificationPendingActions GetQuoteVerificationPendingActionForQuote(Guid QuoteID)
		{
			lock(m_oLockObject)
			{
				return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
				{
					QuoteVerificationPendingActions retval = QuoteVerificationPendingActions.None;
					/*
					 * The QuoteVerificationPendingActions only looks at the tables QuoteVerificationHold and 
					 * QuoteVerificationQueue.  It doesn't depend on anything else in the database, so fairly safe to 
					 * leave it in the technology independent dll.
					 */
					QuoteVerificationPendingActions EffectiveAction;

					// The queue lookup yields two values: retval, the starting result, and
					// EffectiveAction, which picks the branch below.
					RetVal retValue = QuoteVerificationQueue.GetQueueEntryForQuote(conn, CommandTimeOut, QuoteID);
					retval = (QuoteVerificationPendingActions)retValue.retval;
					EffectiveAction = (QuoteVerificationPendingActions)retValue.EffectiveAction;
					switch (EffectiveAction)
					{
						// For ramp verification the queue's own retval is returned unchanged.
						case QuoteVerificationPendingActions.RampVerification:
							break;
						case QuoteVerificationPendingActions.ManualVerification:
							// For manual verification, a hold row must also exist to report
							// ManualVerification. Example: EffectiveAction is ManualVerification
							// but HoldData.EntryExists is false, so the queue's retval is returned
							// as it was.
							QuoteVerificationHoldData HoldData = GetQuoteVerificationHoldData(QuoteID);
							if (HoldData.EntryExists == true)
							{
								retval = QuoteVerificationPendingActions.ManualVerification;
							}
							break;
						default:
							// Any other effective action, None included, forces None regardless of
							// the queue's retval.
							retval = QuoteVerificationPendingActions.None;
							break;
					}
					return retval;
				});
			}
		}
		/// <summary>
		/// Sets fields related to processing quote verification on line item masters.
		/// </summary>
		/// <param name="LineItemMasterID"></param>
		public override void SetLineItemMasterVerificationStatusFields(Guid LineItemMasterID, QuoteVerificationStatuses Status, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID)
		{
			lock(m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					using (SqlCommand cmd = new SqlCommand("SetLineItemMasterVerificationStatusFields", conn, trans))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.StoredProcedure;
						CreateParams(cmd, "@LineItemMasterID", SqlDbType.UniqueIdentifier, LineItemMasterID);
						// Convert.ToByte on the enum sends its numeric value as a TinyInt. It
						// throws OverflowException if that value falls outside 0 to 255.
						CreateParams(cmd, "@VerificationStatus", SqlDbType.TinyInt, Convert.ToByte(Status));
						CreateParams(cmd, "@VerificationStatusUserID", SqlDbType.UniqueIdentifier, VerificationStatusModifiedUserID);
						CreateParams(cmd, "@VerificationCompletedUserID", SqlDbType.UniqueIdentifier, VerificationCompletedUserID);
						cmd.ExecuteNonQuery();
					}
				});
			}
		}

		/// <summary>
		/// Sets fields related to processing quote verification on a quote
		/// </summary>
		/// <param name="QuoteID"></param>
		public override void SetQuoteVerificationStatusFields(Guid QuoteID, QuoteVerificationStatuses Status, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID)
		{
			lock (m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					using (SqlCommand cmd = new SqlCommand("SetQuoteVerificationStatusFields", conn, trans))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.StoredProcedure;
						CreateParams(cmd, "@QuoteID", SqlDbType.UniqueIdentifier, QuoteID);
						CreateParams(cmd, "@VerificationStatus", SqlDbType.TinyInt, Convert.ToByte(Status));
						CreateParams(cmd, "@VerificationStatusUserID", SqlDbType.UniqueIdentifier, VerificationStatusModifiedUserID);
						CreateParams(cmd, "@VerificationCompletedUserID", SqlDbType.UniqueIdentifier, VerificationCompletedUserID);
						cmd.ExecuteNonQuery();
					}
					// Unlike the line item master version above, the quote version also refreshes
					// the quote's last update time in the same transaction.
					SetLastUpdateTime(QuoteID, GetServerTime(), conn, trans, "SetQuoteVerificationStatusFields");
				});
			}
		}

		/// <summary>
		/// Updates the quote verification status for the quote.
		/// </summary>
		/// <param name="QuoteID"></param>
		public override void UpdateQuoteVerificationStatus(Guid QuoteID, QuoteVerificationStatuses Status, Guid UserID, bool AddHistoryEntry)
		{
			lock (m_oLockObject)
			{
				m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					using (SqlCommand cmd = new SqlCommand("UpdateQuoteVerificationStatus", conn, trans))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.StoredProcedure;
						CreateParams(cmd, "@QuoteID", SqlDbType.UniqueIdentifier, QuoteID);
						CreateParams(cmd, "@VerificationStatus", SqlDbType.TinyInt, Convert.ToByte(Status));
						CreateParams(cmd, "@VerificationStatusUserID", SqlDbType.UniqueIdentifier, UserID);
						cmd.ExecuteNonQuery();
					}

					// The history entry is optional, but the status write and the timestamp update
					// always run.
					if (AddHistoryEntry)
					{
						// Add history
						HistoryEntry oHistoryEntry = new HistoryEntry();
						oHistoryEntry.ID = System.Guid.NewGuid();
						oHistoryEntry.QuoteID = QuoteID;
						oHistoryEntry.HistoryAction = HistoryAction.General;
						// Status.ToString() writes the enum member name into the note, not its
						// number.
						oHistoryEntry.Note = string.Format("Quote verification status changed to: {0}", Status.ToString());
						SaveQuoteHistory(oHistoryEntry, conn, DateTime.MinValue, trans);
					}

					SetLastUpdateTime(QuoteID, GetServerTime(), conn, trans, "UpdateQuoteVerificationStatus");
				});
			}
		}

		public override TormeVex.Quotation.QuoteVerificationStatuses GetQuoteVerificationStatus(Guid QuoteID)
		{
			lock (m_oLockObject)
			{
				return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
				{
					// Stays None when the procedure returns no row or a NULL in the first column.
					TormeVex.Quotation.QuoteVerificationStatuses result = TormeVex.Quotation.QuoteVerificationStatuses.None;
					using (SqlCommand cmd = new SqlCommand("GetQuoteVerificationStatus", conn))
					{
						cmd.CommandTimeout = CommandTimeOut;
						cmd.CommandType = CommandType.StoredProcedure;
						cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
						using (SqlDataReader reader = cmd.ExecuteReader())
						{
							if (reader.Read())
							{
								if (!reader.IsDBNull(0))
								{
									// Convert.ToInt32 accepts any integer column type before the
									// cast to the enum. A value with no matching member is still
									// cast as-is.
									result = (TormeVex.Quotation.QuoteVerificationStatuses)Convert.ToInt32(reader.GetValue(0));
								}
							}
						}
					}
					return result;
				});
			}
		}

		public override QuoteStatus GetQuoteStatus(Guid QuoteID)
		{
			lock (m_oLockObject)
			{
				return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
				{
					return RemoteDataAccessSQLStatic.GetQuoteStatus(conn, CommandTimeOut, QuoteID);
				});
			}
		}

		public override string GetClientName(Guid ClientID)
		{
			lock (this.m_oLockObject)
			{
				// Uses m_oRetryNoEnlist rather than m_oRetry, then passes its connection and
				// transaction to the overload below.
				return m_oRetryNoEnlist.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
				{
					return GetClientName(ClientID, conn, trans);
				});
			}
		}

		public override string GetClientName(Guid ClientID, SqlConnection conn, SqlTransaction trans)
		{
			// Returns an empty string, not null, when ClientID is Guid.Empty (no query is run),
			// when no row is found, or when the name is NULL.
			string result = "";
			if (ClientID != System.Guid.Empty)
			{
				// Only the first row's first column is read. No CommandTimeout is set here, unlike
				// the verification methods.
				using (SqlCommand cmd = new SqlCommand("dbo.GetClientName", conn, trans))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@ClientID", ClientID);

					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read() && !reader.IsDBNull(0))
						{
							result = reader.GetString(0);
						}
					}
				}
			}
			return result;
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter filter, SqlSearchList searchFields)
		{
			// The overloads differ only in which MasterGetAllClients flags they fix. This one
			// gives no billing columns, no sub-accounts, no ship-address search and no parent
			// client.
			return MasterGetAllClients(IsManufacturer, filter, searchFields, false, false, false, System.Guid.Empty, false);
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter Filter, SqlSearchList searchFields, bool CheckForSubAccounts, bool SearchShipAddresses)
		{
			// Passing doBilling true selects the explicit billing column list. Because
			// SearchShipAddresses is also forwarded, MasterGetAllClients will force the
			// sub-account join on when it is true.
			return MasterGetAllClients(IsManufacturer, Filter, searchFields, true, CheckForSubAccounts, SearchShipAddresses, System.Guid.Empty, false);
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter Filter, SqlSearchList searchFields, bool CheckForSubAccounts)
		{
			return MasterGetAllClients(IsManufacturer, Filter, searchFields, true, CheckForSubAccounts, false, System.Guid.Empty, false);
		}

		public override ActiveReportList GetAllConformanceTestActiveReports()
		{
			return GetAllActiveReportsByStoredProcedure("GetAllConformanceTestActiveReports");
		}

		/// <summary>
		/// Doubles single quotes and turns '*' wildcards into SQL '%'. For example, "O'Br*" becomes
		/// "O''Br%". A null input is returned as null.
		/// </summary>
		private string SearchString(string input)
		{
			string retval = input;
			if (input != null)
			{
				retval = input.Replace("'", "''");
				retval = retval.Replace("*", "%");
			}
			return retval;
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter filter)
		{
			return MasterGetAllClients(IsManufacturer, filter, null, false, false, false, System.Guid.Empty, false);
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter Filter, bool CheckForSubAccounts)
		{
			return MasterGetAllClients(IsManufacturer, Filter, null, true, CheckForSubAccounts, false, System.Guid.Empty, false);
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter filter, Guid ParentClientID)
		{
			return MasterGetAllClients(IsManufacturer, filter, null, false, false, false, ParentClientID, false);
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter filter, SqlSearchList searchFields, Guid ParentClientID, bool ExcludeParent)
		{
			return MasterGetAllClients(IsManufacturer, filter, searchFields, false, false, false, ParentClientID, ExcludeParent);
		}

		public override DataSet GetAllClients(bool IsManufacturer, ClientFilter filter, Guid ParentClientID, bool ExcludeParent)
		{
			return MasterGetAllClients(IsManufacturer, filter, null, false, false, false, ParentClientID, ExcludeParent);
		}

		/// <summary>
		/// The query is built in a fixed order: SELECT, then FROM/joins, then a WHERE, then
		/// optional search and parent clauses, then ORDER BY. Each later piece assumes the earlier
		/// ones exist.
		/// </summary>
		public DataSet MasterGetAllClients(bool isManufacturer, ClientFilter filter, SqlSearchList searchFields, bool doBilling, bool checkForSubAccounts, bool searchShipAddresses, Guid parentClientID, bool excludeParent)
		{
			lock (m_oLockObject)
			{
				return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
				{

					string aQueryString = null;
					SqlCommand aCmd = new SqlCommand();

					//If we are doing searches for ship addresses then we also will be able to print similar clients, 
					//get the right other costs for each client, etc. so then we will have to join in ClientsToClients
					//even if we will not be including that in the return fields.
					if (doBilling & searchShipAddresses)
						checkForSubAccounts = true;

					if (doBilling)
					{
						aQueryString = "SELECT Clients.ClientID, Clients.IntegrationID, Clients.ClientName, Clients.BillAddress1, Clients.BillAddress2, Clients.BillAddress3, Clients.BillCity, Clients.BillState, Clients.BillZip, Clients.BillPhone, Clients.BillFax, Clients.BillName, Clients.Comment, Clients.BillCountry, Clients.Status, Clients.BillCounty, Clients.ExtraField1, Clients.ExtraField2, Clients.ExtraField3, Clients.ExtraField4, Clients.BillTo, Clients.CreditBalance, Clients.IntegrationID2, Clients.OrderIntegrationAssembly, Clients.OrderIntegrationClass, Clients.OrderIntegrationCaption ";
						if (checkForSubAccounts)
						{
							// This alias is added only when the LEFT OUTER JOIN on
							// ClientsToClients below is also added. Both depend on the same
							// checkForSubAccounts value.
							aQueryString += ", ClientsToClients.ClientID AS ParentClientID ";		//This gets the account that this could serve as a billing account for i.e. the parent account.
						}
					}
					else
					{
						aQueryString = "SELECT Clients.* ";
					}

					if (doBilling)
					{
						aQueryString += "FROM Clients WITH (NOLOCK) ";
						// Non-manufacturer callers are limited to clients linked to a user, so
						// UsersToClients is joined for the @UserID condition written further down.
						if (!isManufacturer)
						{
							aQueryString += "INNER JOIN UsersToClients WITH (NOLOCK) ON Clients.ClientID = UsersToClients.ClientID ";
						}
						if (checkForSubAccounts)
						{
							aQueryString += "LEFT OUTER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.ChildClientID ";
						}
						if (searchShipAddresses)
						{
							aQueryString += "LEFT OUTER JOIN ClientsShipAddresses WITH (NOLOCK) ON Clients.DefaultShipAddressID = ClientsShipAddresses.ID ";
						}
					}
					else
					{
						// When a parent client is given, UsersToClients is joined for both
						// manufacturer settings, because the parent clause below always filters on
						// UsersToClients.UserID.
						if (parentClientID != System.Guid.Empty)
						{
							if (isManufacturer)
							{
								aQueryString += "FROM Clients WITH (NOLOCK) LEFT OUTER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.ChildClientID INNER JOIN UsersToClients WITH (NOLOCK) ON UsersToClients.ClientID = Clients.ClientID ";
							}
							else
							{
								aQueryString += "FROM Clients WITH (NOLOCK) LEFT OUTER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.ChildClientID INNER JOIN UsersToClients WITH (NOLOCK) ON UsersToClients.ClientID = Clients.ClientID ";
							}
						}
						else
						{
							if (isManufacturer)
							{
								aQueryString += "FROM Clients WITH (NOLOCK) ";
							}
							else
							{
								// The non-manufacturer, no-parent path also joins Users through
								// UsersToClients.
								aQueryString += "FROM Users WITH (NOLOCK) INNER JOIN (Clients WITH (NOLOCK) INNER JOIN UsersToClients WITH (NOLOCK) ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID ";
							}
						}
					}

					// A WHERE clause is always written, falling back to "WHERE 1=1". This lets the
					// search and parent clauses below start with AND.
					if (isManufacturer)
					{
						switch (filter)
						{
							case ClientFilter.ActiveClients:
								aCmd.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.Active));
								// An active filter also accepts rows whose Status is NULL, whereas
								// the inactive filter matches the Inactive value only.
								aQueryString += "WHERE (Clients.Status IS NULL OR Clients.Status = @Status) ";
								break;

							case ClientFilter.InactiveClients:
								aCmd.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.Inactive));
								aQueryString += "WHERE Clients.Status = @Status ";
								break;

							case ClientFilter.ActiveAndInactiveClients:
								aCmd.Parameters.AddWithValue("@StatusActive", Convert.ToInt32(StatusTypes.Active));
								aCmd.Parameters.AddWithValue("@StatusInactive", Convert.ToInt32(StatusTypes.Inactive));
								aQueryString += "WHERE Clients.Status = @StatusActive or Clients.Status = @StatusInactive ";
								break;

							default:
								aQueryString += "WHERE 1=1 ";
								break;
						}
					}
					else
					{
						// Here @UserID is bound from the UserID member as a string. Example: a
						// non-manufacturer ActiveClients call yields "SELECT Clients.* FROM Users
						// ... WHERE UsersToClients.UserID = @UserID AND (Clients.Status IS NULL OR
						// Clients.Status = @Status) ORDER BY Clients.IntegrationID".
						aCmd.Parameters.AddWithValue("@UserID", UserID.ToString());
						switch (filter)
						{
							case ClientFilter.ActiveClients:
								aCmd.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.Active));
								aQueryString += "WHERE UsersToClients.UserID = @UserID AND (Clients.Status IS NULL OR Clients.Status = @Status) ";
								break;

							case ClientFilter.InactiveClients:
								aCmd.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.Inactive));
								aQueryString += "WHERE UsersToClients.UserID = @UserID AND Clients.Status = @Status ";
								break;

							// For non-manufacturers, ActiveAndInactiveClients and every other
							// value fall into this branch and apply only the user filter.
							default:
								aQueryString += "WHERE UsersToClients.UserID = @UserID ";
								break;
						}
					}

					if (searchFields != null)
					{
						bool blnContainsParamerters = true;
						// Clients.GetWhereCondition appends its conditions directly to
						// aQueryString by reference. It receives searchShipAddresses, which relies
						// on the ClientsShipAddresses join being present.
						Clients.GetWhereCondition(ref aQueryString, searchFields, ref blnContainsParamerters, searchShipAddresses, DataProviderType.SqlServer);
					}

					if (parentClientID != System.Guid.Empty)
					{
						//This chunk was added to allow a summary account to find a list of the students of that summary account.
						aCmd.Parameters.AddWithValue("@ParentClientID", parentClientID);
						// The condition matches children of the parent through non-deleted
						// ClientsToClients rows. Unless excludeParent is set, the parent itself is
						// also included through the OR added next; the closing parenthesis
						// follows.
						aQueryString += "AND (EXISTS (SELECT ChildClientID FROM ClientsToClients WITH (NOLOCK) WHERE (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0) AND ClientsToClients.ClientID = @ParentClientID AND Clients.ClientID = ClientsToClients.ChildClientID) ";
						if (!excludeParent)
						{
							aCmd.Parameters.AddWithValue("@ClientID", parentClientID);
							aQueryString += "OR Clients.ClientID = @ClientID ";
						}
						aQueryString += ") ";
						// User must still have permission to this client
						if (!aCmd.Parameters.Contains("@UserID"))
						{
							aCmd.Parameters.AddWithValue("@UserID", UserID);
						}
						aQueryString += "AND UsersToClients.UserID = @UserID ";
					}

					aQueryString += "ORDER BY Clients.IntegrationID";

					// The connection is attached after the text is built, and the adapter opens
					// and fills through it into the table name "Clients".
					aCmd.CommandText = aQueryString;
					aCmd.Connection = conn;
					aCmd.CommandType = CommandType.Text;

					SqlDataAdapter aDataAdapter = new SqlDataAdapter(aCmd);
					DataSet aDataSet = new DataSet();
					aDataAdapter.Fill(aDataSet, "Clients");

					return aDataSet;
				});

			}
		}

		public override void ResetClientShippingDefault(Guid ClientID)
		{
			// Unlike the quote and client-list methods above, this and SetClientShippingDefault do
			// not take m_oLockObject.
			m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
			{
				using (SqlCommand cmd = new SqlCommand("dbo.ClearClientShippingDefault", conn, trans))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@ClientID", ClientID);
					cmd.ExecuteNonQuery();
				}
			});
		}

		public override void SetClientShippingDefault(Guid ID, bool flag)
		{
			m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
			{
				using (SqlCommand cmd = new SqlCommand("dbo.SetClientShippingDefault", conn, trans))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@ID", ID);
					// The flag is sent as @Default together with the row @ID.
					cmd.Parameters.AddWithValue("@Default", flag);
					cmd.ExecuteNonQuery();
				}
			});
		}

		public override TormeVex.JobSiteList GetJobSitesForClient(Guid ClientID)
		{
			return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
			{
				// Returns an empty list, not null, when the client has no job sites.
				TormeVex.JobSiteList result = new JobSiteList();
				using (SqlCommand cmd = new SqlCommand("dbo.GetJobSitesForClient", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@ClientID", ClientID);
					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							TormeVex.JobSite data = FillJobSite(reader);
							result.Add(data);
						}
					}
				}
				return result;
			});
		}

		public override TormeVex.JobSite GetJobSite(Guid JobSiteID)
		{
			return m_oRetry.ExecuteWithRetry((SqlConnection conn) =>
			{
				// When no row matches, a freshly constructed JobSite is returned rather than null,
				// so callers cannot test for null to detect a missing site.
				TormeVex.JobSite result = new JobSite();
				using (SqlCommand cmd = new SqlCommand("dbo.GetJobSite", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@JobSiteID", JobSiteID);
					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read())
						{
							result = FillJobSite(reader);
						}
					}
				}
				return result;
			});
		}

		public override DataSet GetAllClients(bool IsManufacturer)
		{
			// Uses ClientFilter.AllClients. In both filter switches of MasterGetAllClients this
			// falls to the default branch, so no status condition is applied.
			return MasterGetAllClients(IsManufacturer, ClientFilter.AllClients, null, false, false, false, System.Guid.Empty, false);
		}
	}
}
