using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Xml;
using TormeVex;
using System.Net.Mail;
using ZALDETIA.IDataAccess;
using ResourceSchedulingClassLibrary;
using MindFusion.Scheduling;
using ResourceSchedulingDataAccess;
using System.Collections;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region ----------------- Public Overriden Functions -------------

        #region Custom Training

        /// <summary>
        /// Saves or deletes a custom training area. A null area is ignored and returns 0. An area
        /// with no data is deleted. So is an area still marked Added that has no AreaID, because it
        /// was never stored. Otherwise the area is written through the stored procedure, and its
        /// scalar result is returned.
        /// </summary>
        public override int UpdateCustomTrainingArea(TrainingArea Area)
        {
            int iArea = 0;
            if (Area != null)
            {
                if (Area.HasData())
                {
                    // An Added area with AreaID 0 has nothing on the server to update, so it falls
                    // to the delete branch with its CustomAreaID.
                    if(Area.AreaID != 0 || Area.Status != TrainingStatus.Added)
                    {
                        using(SqlConnection conn = GetSqlConnection())
                        {
                            using (SqlCommand oUserCommand = new SqlCommand("UpdateCustomTrainingArea", conn))
                            {
                                oUserCommand.CommandTimeout = CommandTimeOut;
                                oUserCommand.CommandType = CommandType.StoredProcedure;
                                // Parameters are added only when they carry a value: ids above 0,
                                // non-empty strings, a Status other than Unknown, and a SortOrder
                                // that is set. Any parameter left out falls back to the stored
                                // procedure's own default.
                                if(Area.CustomAreaID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@CustomAreaID", Area.CustomAreaID);
                                }
                                if(Area.AreaID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@AreaID", Area.AreaID);
                                }
                                if(!string.IsNullOrEmpty(Area.Name))
                                {
                                    oUserCommand.Parameters.AddWithValue("@Name", Area.Name);
                                }
                                if (!string.IsNullOrEmpty(Area.Code))
                                {
                                    oUserCommand.Parameters.AddWithValue("@Code", Area.Code);
                                }
                                if(Area.Status != TrainingStatus.Unknown)
                                {
                                    oUserCommand.Parameters.AddWithValue("@Status", Area.Status);
                                }
                                if (Area.SortOrder != null)
                                {
                                    oUserCommand.Parameters.AddWithValue("@SortOrder", Area.SortOrder.Value);
                                }
                                // Convert.ToInt32 turns a null reference into 0, so a procedure
                                // that selects no value yields 0 here. A DBNull result would throw
                                // instead.
                                iArea = Convert.ToInt32(oUserCommand.ExecuteScalar());
                                // The last-server-update stamp is refreshed on the same
                                // connection, after the write has succeeded.
                                UpdateUsersLastServerUpdate(conn);
                            }
                        }
                    }
                    else
                    {
                        // Returns 0 after deleting, so callers cannot tell a delete from a save
                        // that produced no id.
                        DeleteCustomTrainingArea(Area.CustomAreaID);
                    }
                }
                else
                {
                    DeleteCustomTrainingArea(Area.CustomAreaID);
                }
            }
            return iArea;
        }

        /// <summary>
        /// Saves or deletes a custom training group under the same rules as
        /// UpdateCustomTrainingArea. The parent is taken from AreaID when it is above 0, otherwise
        /// from CustomAreaID.
        /// </summary>
        public override int UpdateCustomTrainingGroup(int AreaID, int CustomAreaID, TrainingGroup Group)
        {
            int iGroup = 0;
            if (Group != null)
            {
                if (Group.HasData())
                {
                    if (Group.GroupID != 0 || Group.Status != TrainingStatus.Added)
                    {
                        using(SqlConnection conn = GetSqlConnection())
                        {
                            using (SqlCommand oUserCommand = new SqlCommand("UpdateCustomTrainingGroup", conn))
                            {
                                oUserCommand.CommandTimeout = CommandTimeOut;
                                oUserCommand.CommandType = CommandType.StoredProcedure;
                                if(Group.CustomGroupID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@CustomGroupID", Group.CustomGroupID);
                                }
                                if(Group.GroupID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@GroupID", Group.GroupID);
                                }
                                // Only one parent id is sent. A positive AreaID wins even when
                                // CustomAreaID is also set, and if neither is above 0 no parent
                                // parameter goes out at all.
                                if(AreaID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@AreaID", AreaID);
                                }
                                else if(CustomAreaID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@CustomAreaID", CustomAreaID);
                                }
                                if(!string.IsNullOrEmpty(Group.Name))
                                {
                                    oUserCommand.Parameters.AddWithValue("@Name", Group.Name);
                                }
                                if(Group.Status != TrainingStatus.Unknown)
                                {
                                    oUserCommand.Parameters.AddWithValue("@Status", Group.Status);
                                }
                                if (Group.SortOrder != null)
                                {
                                    oUserCommand.Parameters.AddWithValue("@SortOrder", Group.SortOrder.Value);
                                }
                                // Yields 0 when the procedure returns a null reference, and the
                                // same 0 is returned after a delete.
                                iGroup = Convert.ToInt32(oUserCommand.ExecuteScalar());
                                UpdateUsersLastServerUpdate(conn);
                            }
                        }
                    }
                    else
                    {
                        DeleteCustomTrainingGroup(Group.CustomGroupID);
                    }
                }
                else
                {
                    DeleteCustomTrainingGroup(Group.CustomGroupID);
                }
            }
            return iGroup;
        }

        /// <summary>
        /// Saves or deletes a custom training link under the same rules as
        /// UpdateCustomTrainingArea. The parent is taken from GroupID when it is above 0, otherwise
        /// from CustomGroupID.
        /// </summary>
        public override int UpdateCustomTrainingLink(int GroupID, int CustomGroupID, TrainingLink Link)
        {
            int iLink = 0;
            if (Link != null)
            {
                if (Link.HasData())
                {
                    if(Link.LinkID != 0 || Link.Status != TrainingStatus.Added)
                    {
                        using(SqlConnection conn = GetSqlConnection())
                        {
                            using (SqlCommand oUserCommand = new SqlCommand("UpdateCustomTrainingLink", conn))
                            {
                                oUserCommand.CommandTimeout = CommandTimeOut;
                                oUserCommand.CommandType = CommandType.StoredProcedure;
                                if(Link.CustomLinkID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@CustomLinkID", Link.CustomLinkID);
                                }
                                if(Link.LinkID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@LinkID", Link.LinkID);
                                }
                                // GroupID takes precedence over CustomGroupID, and only one of the
                                // two is ever sent.
                                if(GroupID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@GroupID", GroupID);
                                }
                                else if(CustomGroupID > 0)
                                {
                                    oUserCommand.Parameters.AddWithValue("@CustomGroupID", CustomGroupID);
                                }
                                if(!string.IsNullOrEmpty(Link.Name))
                                {
                                    oUserCommand.Parameters.AddWithValue("@Name", Link.Name);
                                }
                                if (!string.IsNullOrEmpty(Link.Link))
                                {
                                    oUserCommand.Parameters.AddWithValue("@Link", Link.Link);
                                }
                                if(Link.Status != TrainingStatus.Unknown)
                                {
                                    oUserCommand.Parameters.AddWithValue("@Status", Link.Status);
                                }
                                if (Link.SortOrder != null)
                                {
                                    oUserCommand.Parameters.AddWithValue("@SortOrder", Link.SortOrder.Value);
                                }
                                // Yields 0 when the procedure returns a null reference.
                                iLink = Convert.ToInt32(oUserCommand.ExecuteScalar());
                                UpdateUsersLastServerUpdate(conn);
                            }
                        }
                    }
                    else
                    {
                        DeleteCustomTrainingLink(Link.CustomLinkID);
                    }
                }
                else
                {
                    DeleteCustomTrainingLink(Link.CustomLinkID);
                }
            }
            return iLink;
        }

        /// <summary>
        /// Deletes by custom id and then refreshes the user's last server update. The id is sent as
        /// given, including 0, so the stored procedure decides what a zero or unknown id does.
        /// </summary>
        private void DeleteCustomTrainingArea(int ID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand oUserCommand = new SqlCommand("DeleteCustomTrainingArea", conn))
                {
                    oUserCommand.CommandTimeout = CommandTimeOut;
                    oUserCommand.CommandType = CommandType.StoredProcedure;
                    oUserCommand.Parameters.AddWithValue("@ID", ID);
                    oUserCommand.ExecuteNonQuery();
                    UpdateUsersLastServerUpdate(conn);
                }
            }
        }

        /// <summary>
        /// Same pattern as DeleteCustomTrainingArea, but for groups.
        /// </summary>
        private void DeleteCustomTrainingGroup(int ID)
        {
            using(SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand oUserCommand = new SqlCommand("DeleteCustomTrainingGroup", conn))
                {
                    oUserCommand.CommandTimeout = CommandTimeOut;
                    oUserCommand.CommandType = CommandType.StoredProcedure;
                    oUserCommand.Parameters.AddWithValue("@ID", ID);
                    oUserCommand.ExecuteNonQuery();
                    UpdateUsersLastServerUpdate(conn);
                }
            }
        }

        /// <summary>
        /// Same pattern as DeleteCustomTrainingArea, but for links.
        /// </summary>
        private void DeleteCustomTrainingLink(int ID)
        {
            using(SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand oUserCommand = new SqlCommand("DeleteCustomTrainingLink", conn))
                {
                    oUserCommand.CommandTimeout = CommandTimeOut;
                    oUserCommand.CommandType = CommandType.StoredProcedure;
                    oUserCommand.Parameters.AddWithValue("@ID", ID);
                    oUserCommand.ExecuteNonQuery();
                    UpdateUsersLastServerUpdate(conn);
                }
            }
        }

        #endregion

        /// <summary>
        /// Deletes all Messages for the User and Machine ID.
        /// </summary>
        /// <returns>true if successful, otherwise false</returns>
        public override bool DeleteAllMessages()
        {
            // This data source does not support bulk deletion, so callers must catch the
            // NotSupportedException.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Deletes the specified Message.
        /// </summary>
        /// <param name="MessageID">The ID of the message to delete.</param>
        /// <returns>true if successful, otherwise false</returns>
        public override bool DeleteMessage(Guid MessageID)
        {
            // The stored procedure moves the message into history and removes it from the queue in
            // one call.
            using (SqlConnection cConn = new SqlConnection())
            {
                cConn.ConnectionString = sDataBaseLocation;
                cConn.Open();
                using (SqlCommand cCmd = new SqlCommand("InsertMessageIntoMessageHistoryAndDelete", cConn))
                {
                    cCmd.CommandType = CommandType.StoredProcedure;
                    cCmd.Parameters.AddWithValue("@MessageID", MessageID);
                    cCmd.ExecuteNonQuery();
                }
            }
            // Always returns true. A failure shows up as a SqlException, never as false.
            return true;
        }

		/// <summary>
		/// retrieves the number of unread messages in the queue
		/// </summary>
		/// <returns>The number of unread messages in the queue</returns>
		public override int GetUnreadMessageCount()
		{
			// Stays 0 when the procedure returns no row.
			int count = 0;

            using (SqlConnection cConn = new SqlConnection())
            {
                cConn.ConnectionString = sDataBaseLocation;
                cConn.Open();
                using (SqlCommand cCmd = new SqlCommand("GetUnreadMessageCountForUser", cConn))
                {
                    cCmd.CommandType = CommandType.StoredProcedure;
                    // The count is scoped to this instance's user and machine ids.
                    cCmd.Parameters.AddWithValue("@UserID", gUserID);
                    cCmd.Parameters.AddWithValue("@MachineID", gMachineID);
                    using (SqlDataReader cDr = cCmd.ExecuteReader())
                    {
                        if (cDr.Read())
                        {
                            // GetInt32 requires a non-null int column. A NULL or bigint first
                            // column throws.
                            count = cDr.GetInt32(0);
                        }
                    }
                }
            }
			return count;
		}

        /// <summary>
        /// Copies each child element of quoteNode into the matching column of the quote row, then
        /// saves the change through a command builder. Each element name must match a Quotes
        /// column, or the indexer throws. When no quote matches, nothing is written, yet the method
        /// still returns true.
        /// </summary>
        public override bool UpdateQuoteFields(XmlNode quoteNode, Guid QuoteID, IFormatProvider format)
        {
            bool bRetval = false;
            using (SqlConnection cConn = new SqlConnection())
            {
                cConn.ConnectionString = sDataBaseLocation;
                cConn.Open();
                // SqlCommandBuilder needs the select to return the primary key so it can generate
                // the UPDATE. For that reason the query reads the whole row with select *.
                using (SqlCommand cCmd = new SqlCommand("select * from Quotes where QuoteID = @QuoteID", cConn))
                {
                    cCmd.CommandType = CommandType.Text;
                    cCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    SqlDataAdapter da = new SqlDataAdapter(cCmd);
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    DataSet d = new DataSet();
                    da.Fill(d, "Quotes");
                    if(d.Tables[0].Rows.Count > 0)
                    {
                        DataRow drQuote = d.Tables[0].Rows[0];

                        // Loop through each node and set it in the XmlNode
                        foreach (XmlNode n in quoteNode)
                        {
                            string name = n.Name;
                            string val = n.InnerText;

                            // The match is case-insensitive, but the column is addressed by the
                            // element's own name. DataRow column lookup falls back to a
                            // case-insensitive match.
                            switch (name.ToLower())
                            {
                                case "quoteid":
                                    // Throws a FormatException when the text is not a valid Guid.
                                    drQuote[name] = new Guid(val);
                                    break;
                                case "expirationdate":
                                case "creationdate":
                                case "daterequested":
                                case "orderdate":
                                case "shipdate":
                                case "lastserverupdate":
                                    // Dates are parsed with the caller's format provider, so the
                                    // XML has to be written in that culture. DateTime.Parse throws
                                    // on empty or unparsable text.
                                    DateTime dateFormatted = DateTime.Parse(val, format);
                                    drQuote[name] = dateFormatted;
                                    break;
                                default:
                                    // All other values are assigned as strings, and the DataColumn
                                    // converts them to its own type. An empty string cannot be
                                    // converted to a numeric or date column and throws.
                                    drQuote[name] = val;
                                    break;
                            }
                        }
                        // Sends only the changed columns of the one row, through the generated
                        // UPDATE.
                        da.Update(d, "Quotes");
                    }
                }
                // Reached whether or not a row was found. A database or parse failure throws
                // instead of returning false.
                bRetval = true;
            }
            return bRetval;
        }


        /// <summary>
        /// Updates the specified message in the message queue
        /// </summary>
        /// <returns>true if the message was found and updated, otherwise false</returns>
        public override bool UpdateMessage(Message m)
		{
			bool returnMe = false;

            // Rewrites every queue field from m, then records the error text separately when there
            // is one. Returns false only when no row has the message id.
            using (SqlConnection cConn = new SqlConnection(sDataBaseLocation))
            {
                cConn.Open();
                using (SqlCommand cCmd = new SqlCommand("select * from MessageQueue where MessageID = @MessageID", cConn))
                {
                    cCmd.CommandType = CommandType.Text;
                    cCmd.Parameters.AddWithValue("@MessageID", m.MessageID);
                    SqlDataAdapter da = new SqlDataAdapter(cCmd);
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    DataSet d = new DataSet();
                    da.Fill(d, "MessageQueue");
                    if(d.Tables[0].Rows.Count > 0)
                    {
                        DataRow dr = d.Tables[0].Rows[0];
                        dr["UserID"] = m.UserID;
                        dr["MessageText"] = m.MessageText;
                        dr["MessageDate"] = m.MessageDate;
                        dr["MessageName"] = m.MessageName;
                        // MessageID is also the lookup key, so assigning it writes back the same
                        // value.
                        dr["MessageID"] = m.MessageID;
                        dr["BackGroundProcessing"] = Convert.ToBoolean(m.BackGroundProcessing);
                        dr["DisplayMessageToUser"] = Convert.ToBoolean(m.DisplayMessageToUser);
                        dr["ProcessingFinished"] = Convert.ToBoolean(m.ProcessingFinished);
                        dr["MessageRead"] = Convert.ToBoolean(m.MessageRead);
                        dr["ErrorOccurred"] = m.ErrorOccurred;
                        // The queue row is saved before the error text, so a failure in the error
                        // procedure leaves the flags updated but no error stored.
                        da.Update(d, "MessageQueue");

                        // save the message for an occurred error
                        if(m.ErrorOccurred && !string.IsNullOrEmpty(m.ErrorMessage))
                        {
                            // Runs on the same open connection. The adapter has already finished,
                            // so no reader is pending.
                            using (SqlCommand cCmd2 = new SqlCommand("AddEditMessageQueueProcessingError", cConn))
                            {
                                cCmd2.CommandType = CommandType.StoredProcedure;
                                CreateParams(cCmd2, "@MessageID", SqlDbType.UniqueIdentifier, m.MessageID);
                                CreateParams(cCmd2, "@ErrorMessage", SqlDbType.VarChar, m.ErrorMessage);
                                cCmd2.ExecuteNonQuery();
                            }
                        }
                        returnMe = true;
                    }
                }
            }
			return returnMe;
		}

        /// <summary>
        /// This data source keeps no per-quote messages, so the list is always empty.
        /// </summary>
        public override List<Message> GetMessagesForQuote(Guid QuoteID)
        {
            return new List<Message>();
        }

		/// <summary>
		/// Gets the next queued message for this user and machine, or null when the queue is empty.
		/// The lock serializes this method with GetDisplayMessages inside this process only.
		/// </summary>
		public override Message GetNextMessage()
		{
            lock (m_oLockObject)
            {
                Message message = null;
                using (SqlConnection cConn = new SqlConnection())
                {
                    cConn.ConnectionString = sDataBaseLocation;
                    cConn.Open();
                    using (SqlCommand cCmd = new SqlCommand("GetNextMessageForUser", cConn))
                    {
                        cCmd.CommandType = CommandType.StoredProcedure;
                        cCmd.Parameters.AddWithValue("@UserID", gUserID);
                        cCmd.Parameters.AddWithValue("@MachineID", gMachineID);
                        SqlDataAdapter da = new SqlDataAdapter(cCmd);
                        DataSet d = new DataSet();
                        da.Fill(d, "MessageQueue");
                        if (d.Tables[0].Rows.Count > 0)
                        {
                            message = new Message();
                            DataRow dr = d.Tables[0].Rows[0];
                            // UserID comes from the instance, not the row. BackGroundProcessing is
                            // forced to true and ProcessingFinished to false, whatever the stored
                            // values are.
                            message.UserID = gUserID;
                            // A direct cast throws InvalidCastException when the column is NULL.
                            message.MessageText = (string)dr["MessageText"];
                            message.MessageDate = (DateTime)dr["MessageDate"];
                            message.MessageName = (string)dr["MessageName"];
                            message.MessageID = (Guid)dr["MessageID"];
                            message.BackGroundProcessing = true;
                            message.DisplayMessageToUser = Convert.ToBoolean(dr["DisplayMessageToUser"]);
                            message.ProcessingFinished = false;
                            message.MessageRead = Convert.ToBoolean(dr["MessageRead"]);
                            // A NULL ErrorOccurred leaves the message at its default, and the
                            // error text is not fetched.
                            if (dr["ErrorOccurred"] != System.DBNull.Value)
                            {
                                message.ErrorOccurred = Convert.ToBoolean(dr["ErrorOccurred"]);
                                if (message.ErrorOccurred)
                                {
                                    // The adapter has already closed its reader, so the error
                                    // query can reuse cConn. This command is not disposed here.
                                    SqlCommand cCmd2 = new SqlCommand("AcquireProcessingErrorForMessage", cConn);
                                    cCmd2.CommandType = CommandType.StoredProcedure;
                                    CreateParams(cCmd2, "@MessageID", SqlDbType.UniqueIdentifier, message.MessageID);
                                    object oResult = cCmd2.ExecuteScalar();
                                    // A null reference, meaning no row, passes this check and is
                                    // then cast as a null string. Only DBNull is skipped.
                                    if (oResult != System.DBNull.Value)
                                    {
                                        message.ErrorMessage = (string)oResult;
                                    }
                                }
                            }
                        }
                    }
                }
                return message;
            }
		}

        public override bool UpdateLeadTime(Guid QuoteID, XmlNode LineItemMasters)
        {
            // Not supported by this data source.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Gets the display messages.
        /// </summary>
        public override MessageList GetDisplayMessages()
        {
            // Builds the list of messages to show this user on this machine, newest first.
            lock (m_oLockObject)
            {
                MessageList m_oDisplayMessages = new MessageList();
                using (SqlConnection cConn = new SqlConnection())
                {
                    cConn.ConnectionString = sDataBaseLocation;
                    cConn.Open();
                    // A message is shown when it is flagged for display and has either finished
                    // processing or was never background work.
                    using (SqlCommand cCmd = new SqlCommand("select * from MessageQueue where UserID = @UserID AND MachineID = @MachineID AND ((DisplayMessageToUser = 1 AND ProcessingFinished = 1) OR (DisplayMessageToUser = 1 AND BackGroundProcessing = 0)) order by messagedate desc", cConn))
                    {
                        cCmd.CommandType = CommandType.Text;
                        cCmd.Parameters.AddWithValue("@UserID", gUserID);
                        cCmd.Parameters.AddWithValue("@MachineID", gMachineID);

                        // A second connection runs the error lookups. They happen while the outer
                        // connection was used for the fill.
                        using (SqlConnection conForErrorsOpenedInside = new SqlConnection(sDataBaseLocation))
                        {
                            conForErrorsOpenedInside.Open();

                            SqlDataAdapter da = new SqlDataAdapter(cCmd);
                            DataSet d = new DataSet();
                            da.Fill(d, "MessageQueue");
                            if (d.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in d.Tables[0].Rows)
                                {
                                    Message message = new Message();
                                    // Unlike GetNextMessage, the stored values are used here for
                                    // UserID and the processing flags. NULL text or date columns
                                    // throw on cast.
                                    message.UserID = (Guid)dr["UserID"];
                                    message.MessageText = (string)dr["MessageText"];
                                    message.MessageDate = (DateTime)dr["MessageDate"];
                                    message.MessageName = (string)dr["MessageName"];
                                    message.MessageID = (Guid)dr["MessageID"];
                                    message.BackGroundProcessing = Convert.ToBoolean(dr["BackGroundProcessing"]);
                                    message.DisplayMessageToUser = Convert.ToBoolean(dr["DisplayMessageToUser"]);
                                    message.ProcessingFinished = Convert.ToBoolean(dr["ProcessingFinished"]);
                                    message.MessageRead = Convert.ToBoolean(dr["MessageRead"]);
                                    if (dr["ErrorOccurred"] != System.DBNull.Value)
                                    {
                                        message.ErrorOccurred = Convert.ToBoolean(dr["ErrorOccurred"]);
                                        if (message.ErrorOccurred)
                                        {
                                            using (SqlCommand cCmd2 = new SqlCommand("AcquireProcessingErrorForMessage", conForErrorsOpenedInside))
                                            {
                                                cCmd2.CommandType = CommandType.StoredProcedure;
                                                CreateParams(cCmd2, "@MessageID", SqlDbType.UniqueIdentifier, message.MessageID);
                                                object errorResult = cCmd2.ExecuteScalar();
                                                // Only DBNull is skipped. A null reference becomes a
                                                // null ErrorMessage.
                                                if (errorResult != System.DBNull.Value)
                                                {
                                                    message.ErrorMessage = (string)errorResult;
                                                }
                                            }
                                        }
                                    }
                                    m_oDisplayMessages.Add(message);
                                }
                            }
                        }
                    }
                }
                return m_oDisplayMessages;
            }
        }

        /// <summary>
        /// Retrieves the quote notes for a list of quotes.
        /// </summary>
        /// <param name="quoteIDs">List of quote IDs</param>
        /// <returns>Dictionary of quote IDs, and their respective notes</returns>
        public override Dictionary<Guid, string> GetQuoteNotesForQuotes(List<System.Guid> quoteIDs)
        {
            // Every method from here on passes straight through to the scheduling data layer,
            // which owns all of the behaviour.
            return m_oResourceSchedulingDataAccess.GetQuoteNotesForQuotes(quoteIDs);
        }

        /// <summary>
        /// Saves an email to be sent out at the next processing of the Email Queue service
        /// </summary>
        /// <param name="lineItemID">The line item ID</param>
        /// <param name="fromAddress">The email address of the person sending the message.</param>
        /// <param name="toAddresses">The email addresses of the people we are sending messages to.</param>
        /// <param name="body">The body of the email.</param>
        /// <param name="subject">The subject of the email.</param>
        public override void AddToEmailQueue(Guid lineItemID, string fromAddress, string toAddresses, string body,
                                             string subject, string calendarText)
        {
            m_oResourceSchedulingDataAccess.AddToEmailQueue(lineItemID, fromAddress, toAddresses, body, subject,
                                                            calendarText);
        }

        /// <summary>
        /// Checks to see if the user has access to the Resource Schedules.
        /// </summary>
        /// <param name="UserID">The ID of the user we need to check access for.</param>
        /// <returns>True if the user has access, false otherwise</returns>
        public override bool CheckUserAccessToResourceSchedules(Guid UserID)
        {
            return m_oResourceSchedulingDataAccess.CheckUserAccessToResourceSchedules(UserID);
        }

        /// <summary>
        /// Checks Availability creates a list of unavailable dates/times based on existing user availability and scheduled appointments.
        /// </summary>
        public override List<DateTime> CheckUserAvailability(Guid userID, List<DateTime> dateTimes)
        {
            return m_oResourceSchedulingDataAccess.CheckUserAvailability(userID, dateTimes);
        }

        /// <summary>
        /// Deletes the specified appointment from the backend
        /// </summary>
        /// <param name="AppointmentID">The ID of the appointment to delete</param>
        public override void DeleteAppointment(string AppointmentID)
        {
            m_oResourceSchedulingDataAccess.DeleteAppointment(AppointmentID);
        }

        /// <summary>
        /// Deletes the specified Resource Group from the Backend. This method will return an exception if there are any appointments
        /// using the specified resource group.
        /// </summary>
        /// <param name="oGroup">The Group we want to delete.</param>
        public override void DeleteResourceGroup(ResourceGroup oGroup)
        {
            m_oResourceSchedulingDataAccess.DeleteResourceGroup(oGroup);
        }

        /// <summary>
        /// Fills the supplied data table with all historical information services
        /// </summary>
        /// <param name="HistoricalInfo">A DataTable structured according the the GetServiceTable() call</param>
        /// <param name="QuoteID">The Quote for which to get that information.</param>
        public override void FillHistoricalServiceTable(Guid QuoteID, ref DataTable HistoricalInfo)
        {
            m_oResourceSchedulingDataAccess.FillHistoricalServiceTable(QuoteID, ref HistoricalInfo);
        }

        /// <summary>
        /// Gets all the users for the associated resource group
        /// </summary>
        public override DataTable GetAllUsers(int resourceGroupID, bool allowExternalUsers, int licenseID)
        {
            return m_oResourceSchedulingDataAccess.GetAllUsers(resourceGroupID, allowExternalUsers, licenseID);
        }

        /// <summary>
        /// Gets the list of appointment cancellation reasons
        /// </summary>
        /// <returns>DataTable with columns AppearsOnTypeID, ReasonText, SortOrder</returns>
        public override DataTable GetAppointmentCancellationReasons(int licenseID)
        {
            return m_oResourceSchedulingDataAccess.GetAppointmentCancellationReasons(licenseID);
        }

        /// <summary>
        /// Calculates the available schedule percentages and returns a list of DateStyles which can then be set on an appointment calendar.
        /// </summary>
        /// <param name="dtStart">Start date for calculation.</param>
        /// <param name="dtEnd">End date for calculation.</param>
        /// <param name="iResourceGroupID">Associated resource group</param>
        public override List<MindFusion.Scheduling.WinForms.DateStyle> GetAvailableSchedulePercentages(DateTime dtStart, DateTime dtEnd, int iResourceGroupID)
        {
            return m_oResourceSchedulingDataAccess.GetAvailableSchedulePercentages(dtStart, dtEnd, iResourceGroupID);
        }

        /// <summary>
        /// Gets client information for all the clients this user may be able to see. For example, a dealer will see client-information
        /// for its own client, and its mfr agents clients. 
        /// </summary>
        /// <param name="UserID">The User whose dealerships and agents we're looking for.</param>
        public override DataTable GetClientInformation(Guid UserID, bool manufacturer, int userContext)
        {
            return m_oResourceSchedulingDataAccess.GetClientInformation(UserID, manufacturer, userContext);
        }

        /// <summary>
        /// Gets all the contacts associated with the Resource Group specified.
        /// </summary>
        /// <param name="iResourceGroupID">The Resource Group from which to retrieve the contact list.</param>
        public override List<ContactObject> GetContactsForResourceGroup(int iResourceGroupID)
        {
            return m_oResourceSchedulingDataAccess.GetContactsForResourceGroup(iResourceGroupID);
        }

        /// <summary>
        /// Gets a history of previously scheduled services for the given QuoteID
        /// </summary>
        /// <param name="QuoteID">Primary Key for the Quote to retrieve</param>
        public override DataTable GetHistoricalServiceTable(Guid QuoteID)
        {
            return m_oResourceSchedulingDataAccess.GetHistoricalServiceTable(QuoteID);
        }

        /// <summary>
        /// Returns a list of line items for the given quote which require service.
        /// </summary>
        /// <param name="QuoteID">The quote to retrieve line items for.</param>
        /// <param name="UserContext">The context of the currently logged in user.</param>
        public override List<LineItemInformation> GetLineItemsForQuote(Guid QuoteID, int UserContext)
        {
            return m_oResourceSchedulingDataAccess.GetLineItemsForQuote(QuoteID, UserContext);
        }

        /// <summary>
        /// Retrieves All Service Appointments for the specified group ID for a given date, and calculates available time by user.
        /// </summary>
        /// <param name="dtDate">Date for which to get info.</param>
        /// <param name="iResourceGroupID">Resource group for which to search.</param>
        /// <returns>A DataTable containing the available time on that date by user.</returns>
        public override DataTable GetScheduleInfoForGroupByDate(DateTime dtDate, int iResourceGroupID)
        {
            return m_oResourceSchedulingDataAccess.GetScheduleInfoForGroupByDate(dtDate, iResourceGroupID);
        }

        /// <summary>
        /// Gets all the schedulable users (Supervisors and Schedulers) for the data source associated with the current session.
        /// </summary>
        /// <returns>A list of all schedulable users.</returns>
        public override List<ContactObject> GetSchedulableUsers(int licenseID)
        {
            return m_oResourceSchedulingDataAccess.GetSchedulableUsers(licenseID);
        }

        /// <summary>
        /// Retrieves all the information for the given appointment (service tables, line items, quote information etc.)
        /// </summary>
        /// <param name="Appointment">The Appointment for which to retrieve information.</param>
        /// <param name="userContext">The context of the currently logged in user.</param>
        /// <returns>A complete Service Information object</returns>
        public override ServiceInformation GetServiceInfoForAppointment(AppointmentObject Appointment, int userContext)
        {
            return m_oResourceSchedulingDataAccess.GetServiceInfoForAppointment(Appointment, userContext);
        }

        /// <summary>
        /// Retrieves all the information for the given quote (service tables, line items, quote information etc.)
        /// </summary>
        /// <param name="QuoteID">The Quote for which to retrieve information.</param>
        /// <param name="userContext">The context of the currently logged in user.</param>
        /// <returns>A complete Service Information object</returns>
        public override ServiceInformation GetServiceInfoForQuote(Guid QuoteID, int userContext)
        {
            return m_oResourceSchedulingDataAccess.GetServiceInfoForQuote(QuoteID, userContext);
        }

        /// <summary>
        /// Performs a search on service quotes, returns the results in a datatable.
        /// </summary>
        /// <param name="SearchParameters">An object that houses the paramaters we need to search with.</param>
        /// <returns>A datatable which contains the results of the search</returns>
        public override DataTable GetServiceQuoteSearchResults(AppointmentSearchFilter SearchParameters)
        {
            return m_oResourceSchedulingDataAccess.GetServiceQuoteSearchResults(SearchParameters);
        }

        /// <summary>
        /// Gets a complete data set of touch time information for the specified datasource.
        /// </summary>
        /// <returns>A data set containing the touch time information</returns>
        public override DataSet GetTouchTimeData(int licenseID)
        {
            return m_oResourceSchedulingDataAccess.GetTouchTimeData(licenseID);
        }

        /// <summary>
        /// Gets touch time information specific to that quote and user.
        /// </summary>
        /// <returns>A data table containing the touch time information</returns>
        public override DataTable GetTouchTimeInfoForQuote(QuoteInformation Quote)
        {
            return m_oResourceSchedulingDataAccess.GetTouchTimeInfoForQuote(Quote);
        }

        /// <summary>
        /// Gets a list of unavailable dates for the given resource grouop
        /// </summary>
        /// <param name="resourceGroupID">The ID of the resource group for which we want to retrieve unavailable dates</param>
        public override List<DateTime> GetUnavailableDatesForResourceGroup(int resourceGroupID, bool recentOnly)
        {
            return m_oResourceSchedulingDataAccess.GetUnavailableDatesForResourceGroup(resourceGroupID, recentOnly);
        }

        /// <summary>
        /// Gets a list of unavailable dates for the given user
        /// </summary>
        /// <param name="userID">The ID of the user for which we want to retrieve unavailable dates</param>
        public override List<DateTime> GetUnavailableDatesForUser(Guid userID, bool recentOnly)
        {
            return m_oResourceSchedulingDataAccess.GetUnavailableDatesForUser(userID, recentOnly);
        }

        /// <summary>
        /// Retrieves all the Appointment Information for the selected users from the data source.
        /// </summary>
        /// <param name="alUsers">This list contains a list of users for which to look for scheduled appointments.</param>
        /// <returns>A List of appointments for all the users specified.</returns>
        public override List<AppointmentObject> LoadAppointmentsForContacts(List<Contact> alUsers, DateTime dtStartDate, DateTime dtEndDate, int userContext)
        {
            return m_oResourceSchedulingDataAccess.LoadAppointmentsForContacts(alUsers, dtStartDate, dtEndDate, userContext);
        }

        /// <summary>
        /// Gets the Resource Groups/Users for the User.
        /// </summary>
        /// <param name="UserID">The current used user.</param>
        /// <returns>A list of Resource Groups.</returns>
        public override List<ResourceGroup> LoadResourceGroups(Guid UserID, int licenseID)
        {
            return m_oResourceSchedulingDataAccess.LoadResourceGroups(UserID, licenseID);
        }

        /// <summary>
        /// Saves an appointment to the backend.
        /// </summary>
        /// <param name="oAppointment">The Appointment we want to save.</param>
       public override string SaveAppointment(AppointmentObject oAppointment, int UserContext)
        {
            return m_oResourceSchedulingDataAccess.SaveAppointment(oAppointment, UserContext);
        }

        /// <summary>
        /// Saves the list of appointment cancellation reasons
        /// </summary>
        /// <param name="reasons">DataTable with ReasonCode, ReasonText, SortOrder columns</param>
        public override void SaveAppointmentCancellationReasons(DataTable reasons)
        {
            m_oResourceSchedulingDataAccess.SaveAppointmentCancellationReasons(reasons);
        }

        /// <summary>
        /// Saves the specified group to the backend.
        /// </summary>
        /// <param name="oGroup">The Resource Group we want to save.</param>
        public override void SaveResourceGroup(ResourceGroup oGroup, int licenseID)
        {
            m_oResourceSchedulingDataAccess.SaveResourceGroup(oGroup, licenseID);          
        }

        /// <summary>
        /// Saves the touch-time information to the backend
        /// </summary>
        /// <param name="LineItemTouchTimes">List of touch times for the line items</param>
        public override void SaveTouchTimeInfoForQuote(DataTable LineItemTouchTimes)
        {
            m_oResourceSchedulingDataAccess.SaveTouchTimeInfoForQuote(LineItemTouchTimes);
        }

        /// <summary>
        /// Update the list of users attached to a resource group.
        /// </summary>
        /// <param name="dtUsers">The list of users/resource rows.</param>
        public override void SaveUsers(DataTable dtUsers)
        {
            m_oResourceSchedulingDataAccess.SaveUsers(dtUsers);
        }

        /// <summary>
        /// Saves the unavailable dates/times for the given user
        /// </summary>
        /// <param name="userID">ID for the user whose unavailable dates are being saved</param>
        /// <param name="modifiedDateTimes">List of modified dates/times</param>
        public override void SaveUnavailableDatesForUser(Guid userID, List<DateTime> modifiedDateTimes)
        {
            m_oResourceSchedulingDataAccess.SaveUnavailableDatesForUser(userID, modifiedDateTimes);
        }

        /// <summary>
        /// saves the unavailable dates/times for the resource group
        /// </summary>
        /// <param name="resourceGroupID">ID for the resource group whose unavailable dates are being saved</param>
        /// <param name="modifiedDateTimes">List of modified dates/times</param>
        public override void SaveUnavailableDatesForResourceGroup(int resourceGroupID, List<DateTime> modifiedDateTimes)
        {
            m_oResourceSchedulingDataAccess.SaveUnavailableDatesForResourceGroup(resourceGroupID, modifiedDateTimes);
        }

        /// <summary>
        /// saves the contact type for the given user
        /// </summary>
        /// <param name="userID">ID for the user whose type is being changed</param>
        public override void SaveUserContactType(Guid userID, ContactType type)
        {
            m_oResourceSchedulingDataAccess.SaveUserContactType(userID, type);
        }

        /// <summary>
        /// Update any line item descriptions.
        /// </summary>
        /// <param name="LineItems">List of LineItems to update</param>
        public override void UpdateLineItemDescriptions(List<LineItemInformation> LineItems)
        {
            m_oResourceSchedulingDataAccess.UpdateLineItemDescriptions(LineItems);
        }

        /// <summary>
        /// Updates the Planned ShipDate fields on the Quotes.
        /// </summary>
        /// <param name="QuoteID">The QuoteID to update.</param>
        public override void UpdatePlannedShipDates(Guid QuoteID)
        {
            m_oResourceSchedulingDataAccess.UpdatePlannedShipDates(QuoteID);
        }

        /// <summary>
        /// Updates the Planned ShipDate fields on the Quotes based on the specified date.
        /// </summary>
        /// <param name="QuoteID">The QuoteID to update.</param>
        public override void UpdatePlannedShipDates(Guid QuoteID, DateTime Date)
        {
            m_oResourceSchedulingDataAccess.UpdatePlannedShipDates(QuoteID, Date);
        }

        /// <summary>
        /// Updates the quote status to Scheduled
        /// </summary>
        public override void UpdateQuoteToScheduledStatus(QuoteInformation oQuote)
        {
            m_oResourceSchedulingDataAccess.UpdateQuoteToScheduledStatus(oQuote);
        }

        /// <summary>
        /// Returns a table containing installation charge information for the specified quote.
        /// </summary>
        /// <param name="QuoteID">QuoteID for which to get Charge information.</param>
        /// <returns>A table containing information about the charges on the Quote LineItems.</returns>
        public override DataTable GetLineItemInstallationChargesForQuote(Guid QuoteID, UserContexts userContext)
        {
            return m_oResourceSchedulingDataAccess.GetLineItemInstallationChargesForQuote(QuoteID, userContext);
        }

        /// <summary>
        /// Updates the ConfirmedBy property of various QuoteIDs to the UserID provided.
        /// </summary>
        /// <param name="quoteIDs">Comma separated list of QuoteIDs to update.</param>
        /// <param name="userID">The ID of the user we want to set as the confirmedby user.</param>
        public override void UpdateConfirmedByForQuotes(string quoteIDs, Guid userID)
        {
            m_oResourceSchedulingDataAccess.UpdateConfirmedByForQuotes(quoteIDs, userID);
        }
        /// <summary>
        /// Gets the reason codes related for Service
        /// </summary>
        public override ReasonCodeList GetServiceReasonCodes()
        {
            // The six flags pick which kinds of reason codes are returned, and only the last two
            // are set here.
            return GetReasonCodes(false, false, false, false, true, true);
        }

        public override DataTable GetLineItemAdditionalCharges(Guid gQuoteID)
        {
            return m_oResourceSchedulingDataAccess.GetLineItemAdditionalCharges(gQuoteID);
        }

        /// <summary>
        /// Saves the additional charges to the appointment
        /// </summary>
        /// <param name="dtCharges">Datatable with schedulable line items</param>
        public override void SaveLineItemAdditionalCharges(DataTable dtCharges)
        {
            m_oResourceSchedulingDataAccess.SaveLineItemAdditionalCharges(dtCharges);
        }

        public override void SaveLineItemInstallLineModification(LineItemInstallLineModification oLineItemInstallLineModification)
        {
            m_oResourceSchedulingDataAccess.SaveLineItemInstallLineModification(oLineItemInstallLineModification);
        }

        public override List<AppointmentObject> GetAppointmentsForQuote(Guid gQuoteID)
        {
            return m_oResourceSchedulingDataAccess.GetAppointmentsForQuote(gQuoteID);
        }

        public override List<LineItemInstallLineModification> GetLineItemInstallLineModification(Guid gLineItemID)
        {
            return m_oResourceSchedulingDataAccess.GetLineItemInstallLineModification(gLineItemID);
        }

        public override DataTable GetSchedulableHeldItemsForQuote(Guid gQuoteID)
        {
            return m_oResourceSchedulingDataAccess.GetSchedulableHeldItemsForQuote(gQuoteID);
        }

        public override void UpdateSchedulableHeldItemsForQuote(DataTable oData)
        {
            m_oResourceSchedulingDataAccess.UpdateSchedulableHeldItemsForQuote(oData);
        }

        public override void CompleteAppointment(AppointmentObject oAppointment, int UserContext)
        {
            m_oResourceSchedulingDataAccess.CompleteAppointment(oAppointment, UserContext);
        }

        public override void CancelAppointment(AppointmentObject oAppointment, int UserContext)
        {
            m_oResourceSchedulingDataAccess.CancelAppointment(oAppointment, UserContext);
        }

        #endregion
    }
}
