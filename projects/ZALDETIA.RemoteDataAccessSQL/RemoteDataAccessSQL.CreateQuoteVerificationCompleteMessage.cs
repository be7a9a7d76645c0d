/*
 * Builds XML notification messages for quote events and queues them for the other users linked to
 * a quote. It also loads line item masters by schema version, reads and replaces per-user
 * preferences, and saves and loads favorites. Each public Post method opens its own connection
 * from sDataBaseLocation and builds the XML with one of the Create methods. It then hands the XML
 * to the private PostMessageForQuote, which reads UserToQuotes and calls AddMessage once per
 * recipient. The connection string, gUserID, gMachineID and CommandTimeOut are shared class state,
 * and every command is given CommandTimeOut.
 */
using System;
using System.Xml;
using System.IO;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Text;
using System.Transactions;
using FENMERO.UnitConfigurationDataAccess;
using System.Collections.Generic;
using ZALDETIA.StockUnitDataAccess;
using TormeVex;
using TormeVex.Preferences;
using System.Globalization;
using ZALDETIA.IDataAccess;
using TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region Message Creation/Processing functions

		/// <summary>
		/// Returns a "verificationcomplete" message. Under messagedata it holds a usermessage text
		/// and an updatedatabase/quote block that sets status to OrderVerificationComplete and the
		/// verification status to VerifiedComplete, both written as their integer enum values. The
		/// block also carries the two user GUIDs and LastServerUpdate. The backgroundprocessing and
		/// displaymessagetouser flags are siblings of messagedata inside the root element, and both
		/// are "true".
		/// </summary>
		private string CreateQuoteVerificationCompleteMessage(Guid QuoteID, string QuoteNumber, Guid QuoteVerificationCompletedUserID, Guid QuoteVerificationStatusModifiedUserID, DateTime LastServerUpdate)
		{
			StringBuilder sb = new StringBuilder();
			// The writer buffers its output, so the Flush near the end must run before
			// sb.ToString(), or the returned string could be cut short.
			XmlWriter xml = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			xml.WriteStartElement("ZALDETIAMessage");
			xml.WriteAttributeString("type", "verificationcomplete");
			// now add sections to the XML document
			// messageData Section
			// 1. User Message Section

			IFormatProvider provider;
			// Invariant culture keeps the LastServerUpdate text in the same form on every machine,
			// whatever the user's regional settings.
			provider = CultureInfo.InvariantCulture;

			xml.WriteStartElement("messagedata");
			xml.WriteStartElement("usermessage");
			xml.WriteString("Quote " + QuoteNumber + " has been verified.");
			xml.WriteEndElement();
			// 2. Update database section
			xml.WriteStartElement("updatedatabase");
			// quote node
			xml.WriteStartElement("quote");
			xml.WriteStartElement("quoteid");
			xml.WriteString(QuoteID.ToString());
			xml.WriteEndElement();
			xml.WriteStartElement("status");
			xml.WriteString(Convert.ToInt32(TormeVex.Quotation.QuoteStatus.OrderVerificationComplete).ToString());
			xml.WriteEndElement();
			xml.WriteStartElement("quoteverificationstatus");
			xml.WriteString(Convert.ToInt32(TormeVex.Quotation.QuoteVerificationStatuses.VerifiedComplete).ToString());
			xml.WriteEndElement();
			xml.WriteStartElement("quoteverificationcompleteduserid");
			xml.WriteString(QuoteVerificationCompletedUserID.ToString());
			xml.WriteEndElement();
			xml.WriteStartElement("quoteverificationstatusmodifieduserid");
			xml.WriteString(QuoteVerificationStatusModifiedUserID.ToString());
			xml.WriteEndElement();
			// do not avoid overwrite as we're trying to fix up the quote as well:
			xml.WriteStartElement("LastServerUpdate");
			// The "HH" pattern gives a 24-hour clock and drops fractional seconds, so a time of
			// 14:05:09.750 is written as "14:05:09".
			xml.WriteString(LastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", provider));
			xml.WriteEndElement();
			// This call closes quote, the next one closes updatedatabase, and the one at 69 closes
			// messagedata, so the flags that follow sit directly under the root.
			xml.WriteEndElement();
			// end quote node
			xml.WriteEndElement();
			// end update databse
			xml.WriteEndElement();

			// finish off mesage node
			xml.WriteStartElement("backgroundprocessing");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteStartElement("displaymessagetouser");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.Flush();
			xml.Close();
			return sb.ToString();
		}

		/// <summary>
		/// Tells every other user linked to the quote that it was deleted. The user-facing text is
		/// built from the current user's name, which is looked up on the same open connection. That
		/// name is fetched a second time for the queue row's MessageName. The message is flagged
		/// for background processing and for display.
		/// </summary>
		public override void PostDeleteQuoteMessage(Guid QuoteID, string QuoteNumber)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				string sMessage = "Quote " + QuoteNumber + " has been deleted by " + this.GetUserName(this.gUserID, pplusConn);
				string sUmd;

				// The delete message carries only the user text and the quote id, with no
				// updatedatabase block.
				sUmd = this.CreateDeleteQuoteMessage(QuoteID, sMessage);
				this.PostMessageForQuote(QuoteID, sUmd, "Quote " + QuoteNumber + " has been deleted by " + this.GetUserName(this.gUserID, pplusConn), true, true, this.gUserID, pplusConn);
			}
		}

		/// <summary>
		/// Same flow as PostDeleteQuoteMessage, but the XML also carries an updatedatabase block.
		/// That block sets the quote's status to CanceledAfterBeingPlacedInAPO and passes
		/// LastServerUpdate through.
		/// </summary>
		public override void PostCancelQuoteMessage(Guid QuoteID, string QuoteNumber, System.DateTime LastServerUpdate)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				string sMessage = "Order " + QuoteNumber + " has been Canceled by " + this.GetUserName(this.gUserID, pplusConn);
				string sUmd;
				sUmd = this.CreateCancelQuoteMessage(QuoteID, sMessage, LastServerUpdate);
				this.PostMessageForQuote(QuoteID, sUmd, "Order " + QuoteNumber + " has been canceled by " + this.GetUserName(this.gUserID, pplusConn), true, true, this.gUserID, pplusConn);
			}
		}


		/// <summary>
		/// Forwards to the Guid overload with the quote's QuotationID, so the stored procedure does
		/// all the work.
		/// </summary>
		public override void PostDownloadQuoteMessage(clsQuotation oQuote)
		{
			this.PostDownloadQuoteMessage(oQuote.QuotationID);
		}

		/// <summary>
		/// Runs three steps in order on one connection. It first writes a QuoteHistory row with a
		/// fresh ID, the current machine, the server's getdate() and the current user's name. It
		/// then updates the quote header's last-change marker and finally queues the notification.
		/// A failure in an earlier step throws before the later steps run.
		/// </summary>
		public override void PostEngineeringFinishedMessage(clsQuotation oQuote)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				// The user name is looked up inside the same SQL batch through the @uname
				// variable, so only one round trip is made for the lookup and the insert.
				string sSql = "declare @uname varchar(50)";
				sSql = sSql + "set @uname = (select username from users where userid = @UserID)";

				sSql = sSql + "INSERT INTO QuoteHistory (ID, QuoteID, MachineID, EntryDate, HistoryAction, UserName, Sequence)";
				sSql = sSql + "Values (@ID, @QuoteID, @MachineID, ";
				sSql = sSql + "getdate(), 99, @uname, 1)";

				using (SqlCommand command = new SqlCommand(sSql, pplusConn))
				{
					command.CommandType = System.Data.CommandType.Text;
					command.CommandTimeout = CommandTimeOut;
					command.Parameters.AddWithValue("@UserID", this.gUserID);
					command.Parameters.AddWithValue("@ID", System.Guid.NewGuid());
					command.Parameters.AddWithValue("@QuoteID", oQuote.QuotationID);
					command.Parameters.AddWithValue("@MachineID", this.gMachineID);
					command.ExecuteNonQuery();
				}

				this.UpdateLastQuoteHeaderChange(oQuote.QuotationID, pplusConn);

				String sUmd = this.CreateEngineeringFinishedMessage(oQuote.QuotationID, oQuote.UserQuoteNumber);
				// BackGroundProcessing is false here, matching the "false" flag written into the
				// XML by CreateEngineeringFinishedMessage.
				this.PostMessageForQuote(oQuote.QuotationID, sUmd, "Quote " + oQuote.UserQuoteNumber + " has completed the engineering process", false, true, this.gUserID, pplusConn);
			}
		}

		/// <summary>
		/// Delegates the whole operation to the PostDownloadQuoteMessage stored procedure, passing
		/// the quote, the current user and the current machine.
		/// </summary>
		public override void PostDownloadQuoteMessage(Guid QuoteID)
		{
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();
				using (SqlCommand str = new SqlCommand("PostDownloadQuoteMessage", conn))
				{
					str.Parameters.AddWithValue("@QuoteID", QuoteID);
					str.Parameters.AddWithValue("@UserID", this.gUserID);
					str.Parameters.AddWithValue("@MachineID", this.gMachineID);
					str.CommandType = CommandType.StoredProcedure;
					str.ExecuteNonQuery();
				}
			}
		}

		public override void PostDownloadQuoteMessage(Guid QuoteID, string UserQuoteNumber)
		{
			this.PostDownloadQuoteMessage(QuoteID);
		}

		/// <summary>
		/// Wraps the connection from GetSqlConnection in a using block, so it is disposed once the
		/// private overload has queued the messages.
		/// </summary>
		public override void PostMessageForQuote(Guid QuoteID, string Message, string MessageName, bool BackGroundProcessing, bool DisplayMessageToUser, System.Guid UserID)
		{
			using (var connection = this.GetSqlConnection())
			{
				this.PostMessageForQuote(QuoteID, Message, MessageName, BackGroundProcessing, DisplayMessageToUser, UserID, connection);
			}
		}

		/// <summary>
		/// Returns an "updatequote" message whose updatedatabase/quote block carries the quote id,
		/// the cancel status as an integer and LastServerUpdate. The caller supplies the user text.
		/// </summary>
		private string CreateCancelQuoteMessage(Guid QuoteID, string sMessage, System.DateTime LastServerUpdate)
		{
			IFormatProvider provider;
			provider = CultureInfo.InvariantCulture;

			StringBuilder sb = new StringBuilder();
			XmlWriter xml = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			xml.WriteStartElement("ZALDETIAMessage");
			xml.WriteAttributeString("type", "updatequote");

			xml.WriteStartElement("messagedata");
			// user message
			xml.WriteStartElement("usermessage");
			xml.WriteString(sMessage);
			xml.WriteEndElement();
			// handle updating message
			xml.WriteStartElement("updatedatabase");
			xml.WriteStartElement("quote");
			xml.WriteStartElement("quoteid");
			xml.WriteString(QuoteID.ToString());
			xml.WriteEndElement();
			xml.WriteStartElement("status");
			// Convert.ToInt32 writes the enum's numeric value rather than its name, so the reader
			// of the message must parse an integer.
			xml.WriteString(Convert.ToInt32(TormeVex.Quotation.QuoteStatus.CanceledAfterBeingPlacedInAPO).ToString()); // Quote Canceled
			xml.WriteEndElement();
			xml.WriteStartElement("LastServerUpdate");
			xml.WriteString(LastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", provider));
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.WriteStartElement("backgroundprocessing");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteStartElement("displaymessagetouser");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.Flush();
			xml.Close();
			return (sb.ToString());
		}

		/// <summary>
		/// Returns a "deletequote" message. Unlike the cancel and verification messages, quoteid
		/// sits directly under messagedata rather than inside an updatedatabase/quote block.
		/// </summary>
		private string CreateDeleteQuoteMessage(Guid QuoteID, string sMessage)
		{
			StringBuilder sb = new StringBuilder();
			XmlWriter xml = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			xml.WriteStartElement("ZALDETIAMessage");
			xml.WriteAttributeString("type", "deletequote");

			xml.WriteStartElement("messagedata");
			// user message
			xml.WriteStartElement("usermessage");
			xml.WriteString(sMessage);
			xml.WriteEndElement();
			// handle deleting message
			xml.WriteStartElement("quoteid");
			xml.WriteString(QuoteID.ToString());
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.WriteStartElement("backgroundprocessing");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteStartElement("displaymessagetouser");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.Flush();
			xml.Close();
			return (sb.ToString());
		}

		/// <summary>
		/// Returns a "usermessage" type message with the review text and the quote id under
		/// messagedata. Its backgroundprocessing flag is "false", while displaymessagetouser is
		/// "true".
		/// </summary>
		private string CreateEngineeringFinishedMessage(Guid QuoteID, string UserQuoteNumber)
		{
			StringBuilder sb = new StringBuilder();
			XmlWriter xml = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			xml.WriteStartElement("ZALDETIAMessage");
			xml.WriteAttributeString("type", "usermessage");

			xml.WriteStartElement("messagedata");
			// user message
			xml.WriteStartElement("usermessage");
			xml.WriteString("Quote " + UserQuoteNumber + " has finished the engineering process and is ready for review");
			xml.WriteEndElement();
			xml.WriteStartElement("quoteid");
			xml.WriteString(QuoteID.ToString());
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.WriteStartElement("backgroundprocessing");
			xml.WriteString("false");
			xml.WriteEndElement();
			xml.WriteStartElement("displaymessagetouser");
			xml.WriteString("true");
			xml.WriteEndElement();
			xml.WriteEndElement();
			xml.Flush();
			xml.Close();
			return (sb.ToString());
		}

		/// <summary>
		/// Reads every (UserID, MachineID) pair linked to the quote in UserToQuotes and queues one
		/// MessageQueue row per pair. The result is true whenever no exception is thrown, including
		/// when no rows are found. A user linked on two machines gets two rows.
		/// </summary>
		private bool PostMessageForQuote(Guid QuoteID, string Message, string MessageName, bool BackGroundProcessing, bool DisplayMessageToUser, System.Guid UserID, System.Data.SqlClient.SqlConnection pplusConn)
		{
			string sSql;

			sSql = "SELECT UserID, MachineID from UserToQuotes where QuoteID = @QuoteID";
			SqlCommand oCommand = new SqlCommand(sSql, pplusConn);
			oCommand.CommandType = CommandType.Text;
			oCommand.CommandTimeout = CommandTimeOut;
			oCommand.Parameters.AddWithValue("@QuoteID", QuoteID);

			SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand);
			DataSet ds = new DataSet();
			oAdapter.Fill(ds, "UserToQuotes");
			if (ds.Tables[0].Rows.Count > 0)
			{
				foreach (DataRow dr in ds.Tables[0].Rows)
				{
					// Rows for the sending user are skipped on every machine, because only UserID
					// is compared. With linked rows (A, m1), (B, m2) and (A, m3), and A as sender,
					// only B on m2 gets a message.
					if (UserID != (Guid)dr["UserID"]) // don't send self a message
					{
						this.AddMessage((Guid)dr["UserID"], (Guid)dr["MachineID"], Message, MessageName, BackGroundProcessing, DisplayMessageToUser, pplusConn);
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Inserts one MessageQueue row through a DataAdapter instead of a hand-written INSERT.
		/// MessageDate comes from GetServerTime and MessageID is a new GUID. The boolean flags are
		/// stored as 0 or 1. ProcessingFinished, MessageRead and ErrorOccurred all start at 0.
		/// </summary>
		private void AddMessage(System.Guid UserID, System.Guid MachineID, string Message, string sMessageName, bool BackGroundProcessing, bool DisplayMessageToUser, System.Data.SqlClient.SqlConnection pplusConn)
		{
			SqlCommand oCommand;
			SqlDataAdapter oAdapter;
			SqlCommandBuilder oBuilder;
			DataSet ds = new DataSet();
			string sSql;
			// "where 1=0" returns no rows but still supplies the table's column schema. That
			// schema lets NewRow build a row with every column and lets SqlCommandBuilder generate
			// the INSERT statement.
			sSql = "Select * from MessageQueue where 1=0";
			oCommand = new SqlCommand(sSql, pplusConn);
			oCommand.CommandTimeout = CommandTimeOut;
			oCommand.CommandType = CommandType.Text;
			oAdapter = new SqlDataAdapter(oCommand);
			oBuilder = new SqlCommandBuilder(oAdapter);
			// AddWithKey also loads the primary key information along with the columns, and the
			// adapter uses it when it generates the update commands.
			oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			oAdapter.Fill(ds, "MessageQueue");
			DataRow dr = ds.Tables[0].NewRow();
			dr["MachineID"] = MachineID;
			dr["userid"] = UserID;
			dr["MessageText"] = Message;
			dr["MessageDate"] = this.GetServerTime();
			dr["MessageName"] = sMessageName;
			dr["MessageID"] = System.Guid.NewGuid();
			dr["BackGroundProcessing"] = Convert.ToInt32(BackGroundProcessing);
			dr["DisplayMessageToUser"] = Convert.ToInt32(DisplayMessageToUser);
			dr["ProcessingFinished"] = 0;
			dr["MessageRead"] = 0;
			dr["ErrorOccurred"] = 0;
			ds.Tables[0].Rows.Add(dr);
			// Update sends only rows in the Added state, so exactly one INSERT runs for the row
			// built above.
			oAdapter.Update(ds, "MessageQueue");
		}

		#endregion

		#region Quote Loading Functions
		/// <summary>
		/// Loads the master through the id-only overload. The result is true whenever that load
		/// returns without throwing, and the QuoteID argument does not take part in the load.
		/// </summary>
		public override bool LoadLineItemMaster(ref TormeVex.Quotation.clsLineItemMaster oIM, System.Guid QuoteID)
		{
			bool bLimLoaded = false;

			this.LoadLineItemMaster(ref oIM);
			bLimLoaded = true;

			return bLimLoaded;
		}

		/// <summary>
		/// Only this overload rejects an empty LineItemMasterID. A null schema version then makes
		/// the private loader look the version up from the database.
		/// </summary>
		public override void LoadLineItemMaster(ref clsLineItemMaster oIM)
		{
			if (oIM.LineItemMasterID == Guid.Empty)
			{
				throw new Exception("LineItemMasterID cannot be empty.");
			}

			LoadLineItemMaster(ref oIM, default(LineLoadingOptions), null);
		}

		/// <summary>
		/// Passing an explicit schema version skips the database lookup of the version in the
		/// private loader.
		/// </summary>
		public void LoadLineItemMaster(ref clsLineItemMaster lim, QuoteRowSchemaVersions quoteRowSchemaVersion)
		{
			LoadLineItemMaster(ref lim, default(LineLoadingOptions), quoteRowSchemaVersion);
		}

		public override void LoadLineItemMaster(ref clsLineItemMaster lim, LineLoadingOptions loadingOptions)
		{
			LoadLineItemMaster(ref lim, loadingOptions, null);
		}

		/// <summary>
		/// Loads the schema-specific fields first, then the parts that are the same for both
		/// schemas, then, when configured, copies two-step pricing from the extra fields. All of
		/// these reads share one connection.
		/// </summary>
		private void LoadLineItemMaster(ref clsLineItemMaster lim, LineLoadingOptions loadingOptions, QuoteRowSchemaVersions? quoteRowSchemaVersion)
		{
			// A null options object is replaced by defaults in which unit drawings are skipped
			// only when the context is YouPlanItSales.
			LineLoadingOptions loadingOptionsFinal = loadingOptions ?? new LineLoadingOptions()
			{
				SkipLoadingUnitDrawings = this.Context == RemoteDataAccessSQLContext.YouPlanItSales
			};

			using (var connection = this.GetSqlConnection())
			{
				// If neither the caller nor the lookup gives a version, the switch is skipped and
				// only the schema-independent parts below are loaded into the object.
				quoteRowSchemaVersion = quoteRowSchemaVersion ?? this.GetQuoteSchemaVersionByLineItemMaster(lim.LineItemMasterID, connection);
				if (quoteRowSchemaVersion.HasValue)
				{
					switch (quoteRowSchemaVersion.Value)
					{
						case QuoteRowSchemaVersions.LegacyQuoteLineItemMaster:
							this.LoadLineItemMasterSchemaVersionOne(ref lim, loadingOptionsFinal, connection);
							break;
						case QuoteRowSchemaVersions.CurrentQuoteLineItemMaster:
							this.LoadLineItemMasterSchemaVersionTwo(ref lim, loadingOptionsFinal, connection);
							break;
						default:
							// A version value outside the two handled cases throws before anything
							// else is loaded.
							throw new Exception("Unhandled quote schema version: " + quoteRowSchemaVersion.ToString());
					}
				}

				this.LoadLineItemMasterSchemaIndependentFunctions(lim, connection);

				// The two-step copy needs both the app setting and a per-line check against the
				// database. A null AppConfig disables the copy.
				if (this.AppConfig != null && this.AppConfig.TwoStepStoresCustomerPricingInExtraFields)
				{
					// see if this line is on a quote with the 2 step handling
					if (this.IsLIMOnATwoStepQuote(lim.LineItemMasterID, connection))
					{
						// The single line is wrapped in a one-item list because the copy routine
						// works on lists.
						TwoStepCopyExtraFieldsToCustomerPrices(new LineItemMasterList() { lim });
					}
				}
			}
		}

		/// <summary>
		/// Runs the schema-independent loaders in order on the caller's connection. The client SKU
		/// description is fetched only when ClientSKUID is non-zero, so a zero id leaves ClientSKU
		/// untouched.
		/// </summary>
		private void LoadLineItemMasterSchemaIndependentFunctions(clsLineItemMaster oLIM, SqlConnection conn)
		{
			LoadLineItemMasterAdditionalDrawings(oLIM, conn);
			LoadLineItemMasterTouchQuoteTabletInformation(oLIM, conn);
			LoadLineItemMasterTouchQuoteTakeoffData(oLIM, conn);
			LoadLineItemMasteri360LineInformation(oLIM, conn);
			LoadLineItemMasterMyBuildLineInformation(oLIM, conn);
			LoadLineItemMasterWebViewInformation(oLIM, conn);
			if (oLIM.ClientSKUID != 0)
			{
				oLIM.ClientSKU = this.m_oSKUDataAccess.GetStockUnitDescription(oLIM.BrandID, oLIM.ClientSKUID, conn);
			}
			oLIM.ReorderDetails = LineItemMasterReorderDetailsLoad(oLIM.LineItemMasterID, conn);
			oLIM.AssociatedProductGroups = this.GetLIMAssociatedProductGroups(oLIM.LineItemMasterID, conn);
		}

		/// <summary>
		/// Returns the ids of the quote's top-level lines only. Child lines with a
		/// ParentLineItemMasterID are excluded, and a quote with no lines gives an empty list.
		/// </summary>
		public override List<Guid> GetLineItemMasterIDs(Guid QuoteID)
		{
			List<Guid> lids = new List<Guid>();
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = sDataBaseLocation;
				conn.Open();
				using (SqlCommand cmd = new SqlCommand("select lineitemmasterid from lineitemmaster where quoteid = @QuoteID and ParentLineItemMasterID is null", conn))
				{
					var prmQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
					prmQuoteID.Value = QuoteID;
					cmd.Parameters.Add(prmQuoteID);
					cmd.CommandType = CommandType.Text;
					cmd.CommandTimeout = CommandTimeOut;
					using (var reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							lids.Add(reader.GetGuid(0));
						}
					}
				}
			}
			return lids;
		}
		#endregion

		#region Preference Functions
		public override clsPreferencesList GetQuotePreferences(Guid QuoteID, bool AllPrefs)
		{
			clsPreferencesList alPrefs = new clsPreferencesList();

			return alPrefs;
		}

		/// <summary>
		/// Retrieves the user preference list for a given user
		/// </summary>
		///<returns>clsPreferencesList</returns>
		public override clsPreferencesList GetUserPreferencesAll()
		{
			clsPreferencesList alPrefs = new clsPreferencesList();
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();
				alPrefs = this.GetUserPreferencesAll(pplusConn);
			}

			return alPrefs;
		}

		/// <summary>
		/// Gets the user Preferences All.
		/// </summary>
		/// <param name="braberenConnection">The braberen connection.</param>
		/// <returns></returns>
		private clsPreferencesList GetUserPreferencesAll(SqlConnection braberenConnection)
		{
			clsPreferences preference;
			clsPreferencesList alPrefs = new clsPreferencesList();
			var sql = @"select * from preferences where UserID = @UserID";

			using (var command = new SqlCommand(sql, braberenConnection))
			{
				var param = new SqlParameter("@UserID", System.Data.SqlDbType.UniqueIdentifier);
				param.Value = this.UserID;
				command.Parameters.Add(param);

				command.CommandTimeout = CommandTimeOut;
				command.CommandType = System.Data.CommandType.Text;
				using (SqlDataReader dr = command.ExecuteReader())
				{
					while (dr.Read())
					{
						preference = new clsPreferences();
						preference.Name = (string)dr["Name"];
						preference.AnswerName = (string)dr["QuestionAnswerName"];
						preference.AnswerValue = (string)dr["QuestionAnswerValue"];
						preference.GroupName = (string)dr["GroupName"];
						preference.BrandID = Convert.ToInt32(dr["BrandID"]);
						preference.BackendGroupName = (string)dr["BackendGroupName"];
						preference.HeaderName = (string)dr["HeaderName"];

						alPrefs.Add(preference);
					}
				}
			}

			return alPrefs;
		}

		/// <summary>
		/// Saves the preferences specified in the clsPreferences obj (associated with current user).
		/// Deletes all previous records, then insert new.
		/// </summary>
		/// <param name="alPrefs">Preferences list</param>
		public override void SavePreferences(clsPreferencesList alPrefs)
		{
			lock (this.m_oLockObject)
			{
				if (TormeVex.Preferences.QuotingPreferences.CheckForTranslation)
				{
					// When translation is switched on, the translated list replaces the caller's
					// list, and only the translated list is saved.
					alPrefs = QuotingPreferences.TranslatePreferenceList(alPrefs, false);

				}

				SqlConnection pplusConn = new SqlConnection();
				try
				{
					pplusConn.ConnectionString = this.sDataBaseLocation;
					pplusConn.Open();

					SqlCommand deleteCommandText = new SqlCommand("DELETE FROM Preferences WHERE UserID = @UserID", pplusConn);
					var param = new SqlParameter("@UserID", System.Data.SqlDbType.UniqueIdentifier);
					param.Value = this.UserID;
					deleteCommandText.Parameters.Add(param);
					deleteCommandText.CommandType = CommandType.Text;
					deleteCommandText.CommandTimeout = CommandTimeOut;
					deleteCommandText.ExecuteNonQuery();

					// After the DELETE this SELECT returns no rows. It is run to give the adapter
					// the table schema and key information it needs to generate INSERTs.
					SqlCommand selectCommandText = new SqlCommand("SELECT * FROM Preferences WHERE UserID = @UserID", pplusConn);
					param = new SqlParameter("@UserID", System.Data.SqlDbType.UniqueIdentifier);
					param.Value = this.UserID;
					selectCommandText.Parameters.Add(param);
					selectCommandText.CommandType = CommandType.Text;
					selectCommandText.CommandTimeout = CommandTimeOut;

					SqlDataAdapter oAdapter = new SqlDataAdapter(selectCommandText);
					SqlCommandBuilder oBuilder = new SqlCommandBuilder(oAdapter);
					DataSet ds = new DataSet();
					oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					oAdapter.Fill(ds, "Preferences");

					// now remove all rows
					ds.Tables[0].Rows.Clear();

					// now go trough each item in the alPrefs and save them

					foreach (clsPreferences oPref in alPrefs)
					{
						// Each preference gets a new ID and is stamped with the current UserID.
						// Any user id carried on the preference object is not used.
						DataRow dr = ds.Tables[0].NewRow();
						dr["ID"] = System.Guid.NewGuid();
						dr["UserID"] = this.UserID;
						dr["Name"] = oPref.Name;
						dr["QuestionAnswerName"] = oPref.AnswerName;
						dr["QuestionAnswerValue"] = oPref.AnswerValue;
						dr["GroupName"] = oPref.GroupName;
						dr["BrandID"] = oPref.BrandID;
						dr["BackendGroupName"] = oPref.BackendGroupName;
						dr["HeaderName"] = oPref.HeaderName;
						ds.Tables[0].Rows.Add(dr);
					}
					// Every row added in the loop is in the Added state, so Update issues one
					// INSERT per preference. An empty list leaves the user with no stored
					// preferences.
					oAdapter.Update(ds, "Preferences");
				}
				finally
				{
					if (pplusConn != null)
					{
						pplusConn.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Calls the UpdateUserLastUpdated stored procedure on a fresh connection that is separate
		/// from any connection the caller holds.
		/// </summary>
		private void UpdateUserLastUpdated(Guid userID)
		{
			using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
			{
				pplusConn.Open();

				using (SqlCommand str = new SqlCommand("UpdateUserLastUpdated", pplusConn))
				{
					str.CommandTimeout = CommandTimeOut;
					str.CommandType = CommandType.StoredProcedure;
					str.Parameters.AddWithValue("@UserID", userID);
					str.ExecuteNonQuery();
				}
			}
		}

		#endregion

		/// <summary>
		/// A FavoriteID of 0 means a new favorite. The INSERT returns SCOPE_IDENTITY(), and that
		/// value is written back into favorite.FavoriteID. Any other id updates the existing row
		/// and echoes the same id. The unit configuration and drawing hash entries are saved next,
		/// and the user's last-updated stamp is refreshed last.
		/// </summary>
		public override bool SaveFavorite(TormeVex.Favorite favorite)
		{
			using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
			{
				conn.Open();

				string sql;

				if (favorite.FavoriteID == 0)
				{
					sql = @"INSERT INTO Favorites
	                                (UserID, ClientID, BrandID, Name, [Description], LastUpdated, UnitConfigHashCode, UnitConfigHashCheckDigit, UnitDrawingHashCode, UnitDrawingHashCheckDigit) 
	                            VALUES 
	                                (@UserID, @ClientID, @BrandID, @Name, @Description, @LastUpdated, @UnitConfigHashCode, @UnitConfigHashCheckDigit, @UnitDrawingHashCode, @UnitDrawingHashCheckDigit)
	                            SELECT SCOPE_IDENTITY() AS ID";
				}
				else
				{
					sql = @"UPDATE Favorites SET UserID = @UserID, ClientID = @ClientID, BrandID = @BrandID, Name = @Name, [Description] = @Description, LastUpdated = @LastUpdated, UnitConfigHashCode = @UnitConfigHashCode, UnitConfigHashCheckDigit = @UnitConfigHashCheckDigit, UnitDrawingHashCode = @UnitDrawingHashCode, UnitDrawingHashCheckDigit = @UnitDrawingHashCheckDigit WHERE FavoriteID = @FavoriteID 
                                SELECT @FavoriteID AS ID";
				}

				using (SqlCommand cmd = new SqlCommand(sql, conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.Text;

					// @FavoriteID is always added. The INSERT text does not reference it, so it
					// has no effect on a new favorite.
					cmd.Parameters.AddWithValue("@FavoriteID", favorite.FavoriteID);
					cmd.Parameters.AddWithValue("@UserID", favorite.UserID);
					cmd.Parameters.AddWithValue("@ClientID", favorite.ClientID);
					cmd.Parameters.AddWithValue("@BrandID", favorite.BrandID);
					cmd.Parameters.AddWithValue("@Description", favorite.Description);
					// Formatting and re-parsing with "yyyy-MM-dd HH:mm:ss" drops fractional
					// seconds, so 10:15:30.999 is stored as 10:15:30.
					cmd.Parameters.AddWithValue("@LastUpdated", DateTime.ParseExact(favorite.LastUpdatedDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
					cmd.Parameters.AddWithValue("@Name", favorite.Name);
					cmd.Parameters.AddWithValue("@UnitConfigHashCode", favorite.UnitConfigHashCode);
					cmd.Parameters.AddWithValue("@UnitConfigHashCheckDigit", favorite.UnitConfigHashCheckDigit);
					cmd.Parameters.AddWithValue("@UnitDrawingHashCode", favorite.UnitDrawingHashCode);
					cmd.Parameters.AddWithValue("@UnitDrawingHashCheckDigit", favorite.UnitDrawingHashCheckDigit);

					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							// A NULL ID leaves FavoriteID unchanged. Reading the result this way
							// gives the new identity for an insert and the unchanged id for an
							// update.
							if (dr["ID"] != DBNull.Value)
							{
								favorite.FavoriteID = System.Convert.ToInt32(dr["ID"]);
							}
						}
					}
				}

				// save the refresh nyx unit configuration if needed
				this.m_oUnitConfigurationDataAccess.SaveUnitConfigHash(favorite.LineItemMaster.IsUnitConfigurationLoaded,
				                                                       favorite.LineItemMaster.UnitConfigurationHashCode,
				                                                       favorite.LineItemMaster.UnitConfigurationHashCheckDigit,
				                                                       conn,
				                                                       string.Empty, // checkoutDatabaseName
				                                                       0, // clientVersionID
				                                                       favorite.LineItemMaster.UnitConfigurationNative,
				                                                       () => this.GenerateAttributeData(favorite.LineItemMaster),
				                                                       this.m_oUnitConfigHashLock);

				// also save the unit drawing data if needed
				RemoteDataAccessSQLStatic.EnsureUnitDrawingHashEntryExists(favorite.LineItemMaster.UnitDrawingHashCode, favorite.LineItemMaster.UnitDrawingHashCheckDigit, favorite.LineItemMaster.SerializedDrawingPrimesNative, conn, CommandTimeOut, string.Empty, 0);
			}

			// we exclude this from the transaction because it may cause deadlocks
			this.UpdateUserLastUpdated(favorite.UserID);

			return true;
		}

		/// <summary>
		/// Starts from an empty Favorite, so a missing id returns that empty object rather than
		/// null. If the procedure returns several rows, the last one read wins.
		/// </summary>
		public override Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration)
		{
			Favorite response = new Favorite();
			using (SqlConnection conn = new SqlConnection(this.sDataBaseLocation))
			{
				conn.Open();

				using (SqlCommand cmd = new SqlCommand("GetUserFavorite", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;

					cmd.Parameters.AddWithValue("@FavoriteID", favoriteID);

					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							response = GetFavorite(dr, loadUnitConfiguration);
						}
					}
				}

				// also fetch the drawing entry
				if (loadUnitConfiguration && !string.IsNullOrEmpty(response.UnitDrawingHashCode) && response.UnitDrawingHashCheckDigit > -1)
				{
					response.LineItemMaster.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(response.UnitDrawingHashCode, response.UnitDrawingHashCheckDigit, conn, CommandTimeOut);
				}
			}
			return response;
		}
	}
}
