/*
 * Reads and writes resource-scheduling data in SQL Server: schedulable users, resource groups and
 * their unavailable dates, appointments and held items, service and quote details with line items,
 * touch times, reason codes, installers, confirmations and quote notes. Nearly every method opens
 * its own SqlConnection from m_oConfig.BrabeRenConnectionString and releases it before returning.
 * SaveQuoteNotes and GetResourceSchedulingSearchResultInfoForQuote can instead use a connection
 * the caller passes in. Loading chains through GetServiceInfoForAppointment, FillServiceInfo,
 * FillLineItemInfo and GetLineItemInstallLineModification. CompleteAppointment and
 * CancelAppointment call SaveAppointment, which can call UpdatePlannedShipDates. Between calls the
 * instance keeps only the configuration and m_IsCalnovioEnvironment, which is passed by reference
 * to ApplicationDatabaseSchema.IsCalnovioEnvironment.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Xml;
using System.Linq;
using System.Data.SqlClient;
using System.Globalization;
using System.ComponentModel;
using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;
using ResourceSchedulingClassLibrary;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using MindFusion.Scheduling;
using MindFusion.Scheduling.WinForms;
using ResourceSchedulingLineNoteFields = ZALDETIA.ApplicationConfiguration.ResourceSchedulingAppointmentNoteFields;

namespace ResourceSchedulingDataAccess
{
    /// <summary>
    /// Class: ResourceSchedulingDataAccess
    /// </summary>
    public class ResourceSchedulingDataAccess : IResourceSchedulingDataAccess
    {

        /// <summary>
        /// Private member for storing the configuration object
        /// </summary>
        private ResourceSchedulingConfiguration m_oConfig;

        /// <summary>
        /// Flag to determine autodetected state of environment
        /// </summary>
        private bool? m_IsCalnovioEnvironment;

        /// <summary>
        /// The instance keeps this one configuration object. Every method reads the connection
        /// string, the command timeout and the feature flags from it when it runs, not when the
        /// instance is built.
        /// </summary>
        public ResourceSchedulingDataAccess(ResourceSchedulingConfiguration oConfig)
        {
            m_oConfig = oConfig;
        }

        /// <summary>
        /// Returns all the schedulable users
        /// </summary>
        /// <param name="licenseID">LicenseID</param>
        /// <returns>List of contacts</returns>
        public List<ContactObject> GetSchedulableUsers(int licenseID)
        {
            // Each row of the GetSchedulableUsers result becomes one ContactObject. A result with
            // no rows returns this empty list, never null.
            List<ContactObject> oContacts = new List<ContactObject>();

            SqlDataReader oReader = null;
            SqlConnection oConn = null;

            try
            {
                // The connection is created inside the try block so that the finally block can
                // close it whether opening, executing or reading fails.
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("GetSchedulableUsers", oConn);
                oCmd.Parameters.AddWithValue("@LicenseID", licenseID);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                // Calling the stored procedure to return back all the schedulable users
                oReader = oCmd.ExecuteReader();

                // A NULL column leaves the matching ContactObject property at its default. This
                // lets a row with only an ID still produce a contact.
                while (oReader.Read())
                {
                    ContactObject oConObject = new ContactObject();

                    // Populating the contact information from the data reader
                    if (oReader["userFirstName"] != System.DBNull.Value)
                    {
                        oConObject.FirstName = oReader["userFirstName"].ToString();
                    }

                    if (oReader["userLastName"] != System.DBNull.Value)
                    {
                        oConObject.LastName = oReader["userLastName"].ToString();
                    }

                    if (oReader["Name"] != System.DBNull.Value)
                    {
                        oConObject.Name = oReader["Name"].ToString();
                    }

                    if (oReader["userid"] != System.DBNull.Value)
                    {
                        // The user ID is kept as text. LoadAppointmentsForContacts later compares
                        // such IDs as exact strings against the UserID text from its result sets.
                        oConObject.Id = oReader["userid"].ToString();
                    }

                    oContacts.Add(oConObject);
                }

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    // The reader is closed before the connection. This order holds in every
                    // cleanup block here that has both, because a connection cannot be reused
                    // while a reader on it is open.
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
            return oContacts;
        }

        /// <summary>
        /// Returns the raw GetAllUsersForScheduling result as a DataTable. SaveUsers writes an
        /// edited copy back through an adapter built on the same procedure name.
        /// </summary>
        public DataTable GetAllUsers(int resourceGroupID, bool allowExternalUsers, int licenseID)
        {
            SqlConnection oConn = null;
            SqlCommand oCmd = null;
            DataTable dtUsers = new DataTable();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                oCmd = new SqlCommand("GetAllUsersForScheduling", oConn);
                oCmd.Parameters.AddWithValue("@LicenseID", licenseID);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                //Add the Resource Group ID Parameter if it has been provided
                if (resourceGroupID > 0)
                {
                    oCmd.Parameters.AddWithValue("@ResourceGroupID", resourceGroupID);
                }

                // Unlike @ResourceGroupID, this flag is sent on every call. A resource group ID of
                // 0 or less leaves the group parameter out, so the procedure's own default
                // applies.
                oCmd.Parameters.AddWithValue("@IncludeExternalUsers", allowExternalUsers);

                //Run the Query and get a DataTable result Back
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                // The connection is already open, so Fill leaves it open after loading. The
                // finally block below is what closes it.
                da.Fill(dtUsers);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
            return dtUsers;
        }

        /// <summary>
        /// Writes the pending changes in dtUsers to the database. SqlCommandBuilder generates the
        /// INSERT, UPDATE and DELETE commands from the schema that the select command below
        /// reports.
        /// </summary>
        public void SaveUsers(DataTable dtUsers)
        {
            SqlConnection oConn = null;
            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("GetAllUsersForScheduling", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@ReturnData", SqlDbType.Bit);
                // The select command is run with @ReturnData set to false. It serves only as the
                // adapter's SelectCommand, from which the builder reads column and key
                // information.
                oCmd.Parameters["@ReturnData"].Value = false;

                //Write the changes back to the database
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                SqlCommandBuilder builder = new SqlCommandBuilder(da);
                // Update goes through the table row by row and runs the generated command for each
                // Added, Modified or Deleted row. Unchanged rows are skipped, and rows saved
                // successfully are accepted, so their RowState becomes Unchanged.
                da.Update(dtUsers);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Loads the appointments for the users in the List.
        /// </summary>
        /// <param name="alUsers">List of users to return appointments for</param>
        /// <param name="dtStartDate">Start date to return appointments for</param>
        /// <param name="dtEndDate">End date to return appointments for</param>
        /// <param name="userContext">User context</param>
        public List<AppointmentObject> LoadAppointmentsForContacts(List<Contact> alUsers, DateTime dtStartDate, DateTime dtEndDate, int userContext)
        {
            // Builds one AppointmentObject per row of result table 0 and attaches its attendees
            // and service details. GetServiceInfoForAppointment is called once per appointment on
            // its own connection, so loading N appointments makes N further round trips.
            List<AppointmentObject> oLRGAppointments = new List<AppointmentObject>();
            SqlConnection oConn = null;
            // Fill puts each result set of the procedure into its own table, named Table, Table1
            // and so on in order.
            DataSet oAppointments = new DataSet();

            // loop through the user ids
            string Ids = "";
            // The user IDs are joined into a comma-separated list with no trailing comma, for
            // example "a,b,c". An empty list sends an empty string.
            foreach (Contact user in alUsers)
            {
                if (Ids.Length > 0)
                {
                    Ids += ",";
                }
                Ids += user.Id;
            }
            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // get the appointments for the user ids
                SqlCommand oCmd = new SqlCommand("LoadAppointmentsForContacts", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@UserIDs", SqlDbType.VarChar);
                oCmd.Parameters["@UserIDs"].Value = Ids;
                // SmallDateTime values are rounded to the nearest minute. Dates outside the
                // smalldatetime range cannot be sent, so dtStartDate and dtEndDate must stay
                // within it.
                oCmd.Parameters.Add("@StartDate", SqlDbType.SmallDateTime);
                oCmd.Parameters["@StartDate"].Value = dtStartDate;
                oCmd.Parameters.Add("@EndDate", SqlDbType.SmallDateTime);
                oCmd.Parameters["@EndDate"].Value = dtEndDate;

                SqlDataAdapter oData = new SqlDataAdapter(oCmd);
                // The connection is already open, so Fill reads every result set into the DataSet
                // and leaves the connection open for the finally block.
                oData.Fill(oAppointments);

                if (oAppointments != null && oAppointments.Tables != null && oAppointments.Tables.Count > 0)
                {
                    // loop through the datarows and create Appointment Objects from them
                    foreach (DataRow oRow in oAppointments.Tables[0].Rows)
                    {
                        // Table 0 of the result holds one row per appointment, and table 1 holds
                        // the appointment-to-user rows that are matched on AppointmentID.
                        AppointmentObject oAppointment = new AppointmentObject();
                        // The ID is stored as the text of the database value. It is used below
                        // both in the table 1 filter and by GetServiceInfoForAppointment, which
                        // parses it back to an int.
                        if (oRow["AppointmentID"] != System.DBNull.Value)
                        {
                            oAppointment.Id = oRow["AppointmentID"].ToString();
                        }

                        if (oRow["StartTime"] != System.DBNull.Value)
                        {
                            // StartTime and EndTime go through their string form, so
                            // Convert.ToDateTime parses them with the current culture's date
                            // format.
                            oAppointment.StartTime = Convert.ToDateTime(oRow["StartTime"].ToString());
                        }

                        if (oRow["EndTime"] != System.DBNull.Value)
                        {
                            oAppointment.EndTime = Convert.ToDateTime(oRow["EndTime"].ToString());
                        }

                        if (oRow["Subject"] != System.DBNull.Value)
                        {
                            oAppointment.Subject = oRow["Subject"].ToString();
                        }

                        if (oRow["Details"] != System.DBNull.Value)
                        {
                            oAppointment.Details = oRow["Details"].ToString();
                        }

                        if (oRow["Status"] != System.DBNull.Value)
                        {
                            // Status and AppointmentType are cast straight from their integers to
                            // the enums. A number with no matching member still becomes that
                            // numeric enum value and is not rejected.
                            oAppointment.Status = (AppointmentStatus)Convert.ToInt32(oRow["Status"]);
                        }

                        if (oRow["AppointmentType"] != System.DBNull.Value)
                        {
                            oAppointment.Type = (AppointmentType)Convert.ToInt32(oRow["AppointmentType"]);
                        }

                        // Parse the confirmation information 
                        if (oRow["ConfirmedBy"] != System.DBNull.Value)
                        {
                            // The Guid columns are unboxed with a direct cast, so ConfirmedBy,
                            // CompletedBy and CreatedBy must come back as uniqueidentifier values.
                            oAppointment.ConfirmedByUserID = (Guid)oRow["ConfirmedBy"];
                        }

                        if (oRow["ConfirmationDate"] != System.DBNull.Value)
                        {
                            // ConfirmationDate, CompletionDate and CreationDate stay at
                            // DateTime.MinValue when NULL. SaveAppointment treats that value as
                            // unset and does not send it back.
                            oAppointment.ConfirmationDate = Convert.ToDateTime(oRow["ConfirmationDate"]);
                        }

                        // Parse the completion information
                        if (oRow["CompletedBy"] != System.DBNull.Value)
                        {
                            oAppointment.CompletedByUserID = (Guid)oRow["CompletedBy"];
                        }

                        if (oRow["CompletionDate"] != System.DBNull.Value)
                        {
                            oAppointment.CompletionDate = Convert.ToDateTime(oRow["CompletionDate"]);
                        }

                        // Parse the creation information
                        if (oRow["CreatedBy"] != System.DBNull.Value)
                        {
                            oAppointment.CreatedByUserID = (Guid)oRow["CreatedBy"];
                        }

                        if (oRow["CreationDate"] != System.DBNull.Value)
                        {
                            oAppointment.CreationDate = Convert.ToDateTime(oRow["CreationDate"]);
                        }

                        // Parse the cancellation information
                        if (oAppointments.Tables[0].Columns.Contains("AppointmentCancellationReasonID") && oRow["AppointmentCancellationReasonID"] != System.DBNull.Value)
                        {
                            // This block runs only when the result has an
                            // AppointmentCancellationReasonID column holding a value. The other
                            // cancellation columns are then read without a column check, so they
                            // must be present whenever that column is.
                            CancellationInformation oCancellationInfo = new CancellationInformation();
                            oCancellationInfo.ReasonID = Convert.ToInt32(oRow["AppointmentCancellationReasonID"]);
                            if (oRow["CancellingUser"] != System.DBNull.Value)
                            {
                                oCancellationInfo.UserName = oRow["CancellingUser"].ToString();
                            }
                            if (oRow["CancellationReason"] != System.DBNull.Value)
                            {
                                oCancellationInfo.Reason = oRow["CancellationReason"].ToString();
                            }
                            if (oRow["CancellationNotes"] != System.DBNull.Value)
                            {
                                oCancellationInfo.Notes = oRow["CancellationNotes"].ToString();
                            }
                            if (oRow["CancellationDate"] != System.DBNull.Value)
                            {
                                oCancellationInfo.Date = Convert.ToDateTime(oRow["CancellationDate"]);
                            }
                            if (oRow["UserID"] != DBNull.Value)
                            {
                                // UserID here is the cancelling user's ID, parsed from its text
                                // form into a Guid.
                                oCancellationInfo.UserID = new Guid(oRow["UserID"].ToString());
                            }

                            oAppointment.CancellationInformation = oCancellationInfo;
                        }
                    

                        // Get the Attendee objects
                        DataRow[] rowsUsers = oAppointments.Tables[1].Select("AppointmentID = " + oAppointment.Id);
                        // rowsUsers holds the table 1 rows for this appointment. For an ID of 42
                        // the filter text is AppointmentID = 42, with the ID placed unquoted and
                        // compared as a number.
                        foreach (DataRow rw in rowsUsers)
                        {
                            string userID = rw["UserID"].ToString();

                            // Only attendees that are in the caller's list are attached, and the
                            // match compares ID strings exactly. Users returned by the database
                            // but not passed in are left out.
                            foreach (Contact user in alUsers)
                            {
                                if (user.Id == userID)
                                {
                                    // The Contact instance from alUsers is attached as is. The
                                    // break stops the inner search at the first contact with that
                                    // ID.
                                    oAppointment.Contacts.Add(user);
                                    break;
                                }
                            }
                        }

                        // Build the service object if the appointment is a service appointment
                        oAppointment.Service = this.GetServiceInfoForAppointment(oAppointment, userContext);

                        // Add the new Appointment
                        oLRGAppointments.Add(oAppointment);
                    }
                }

            }
            catch (Exception)
            {
                // The bare throw passes the exception on with its original stack trace. The
                // finally block still closes the connection first.
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
            return oLRGAppointments;
        }

        /// <summary>
        /// Saves the appointment (Data Access Call).
        /// </summary>
        /// <param name="oAppointment">Appointment to be saved.</param>
        /// <param name="UserContext">User context.</param>
        public string SaveAppointment(AppointmentObject oAppointment, int UserContext)
        {
            // The contact IDs are joined the same way as in LoadAppointmentsForContacts. For
            // example, three contacts give "a,b,c", and an appointment with no contacts sends an
            // empty string.
            string UserIDs = "";
            
            // loop through the user ids
            foreach (Contact user in oAppointment.Contacts)
            {
                if (UserIDs.Length > 0)
                {
                    UserIDs += ",";
                }
                UserIDs += user.Id;
            }

            // oQuote stays null for an appointment without service information. It decides both
            // whether @QuoteID is sent and whether the quote updates after the save run at all.
            QuoteInformation oQuote = null;
            if (oAppointment.Service != null)
            {
                oQuote = oAppointment.Service.Quote;
            }

            // Both the save and the quote summary refresh below use this one connection.
            // UpdatePlannedShipDates opens its own.
            using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                oConn.Open();

                using (SqlCommand oCmd = new SqlCommand("SaveAppointment", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                    oCmd.Parameters.Add("@AppointmentID", SqlDbType.Int);
                    // Convert.ToInt32 throws on a null or non-numeric ID, so new appointments are
                    // expected to carry a numeric ID such as 0.
                    oCmd.Parameters["@AppointmentID"].Value = Convert.ToInt32(oAppointment.Id);
                    oCmd.Parameters.Add("@UserIDs", SqlDbType.VarChar);
                    oCmd.Parameters["@UserIDs"].Value = UserIDs;
                    oCmd.Parameters.Add("@StartTime", SqlDbType.SmallDateTime);
                    // SmallDateTime rounds StartTime and EndTime to the nearest minute, so seconds
                    // are not stored.
                    oCmd.Parameters["@StartTime"].Value = oAppointment.StartTime;
                    oCmd.Parameters.Add("@EndTime", SqlDbType.SmallDateTime);
                    oCmd.Parameters["@EndTime"].Value = oAppointment.EndTime;
                    oCmd.Parameters.Add("@Subject", SqlDbType.VarChar);
                    oCmd.Parameters["@Subject"].Value = oAppointment.Subject;
                    oCmd.Parameters.Add("@Details", SqlDbType.VarChar);
                    oCmd.Parameters["@Details"].Value = oAppointment.Details;
                    oCmd.Parameters.Add("@AppointmentType", SqlDbType.TinyInt);
                    // Type and Status are converted to bytes for their TinyInt parameters.
                    // Convert.ToByte throws an OverflowException for an enum value above 255,
                    // before anything is sent.
                    oCmd.Parameters["@AppointmentType"].Value = Convert.ToByte(oAppointment.Type);
                    oCmd.Parameters.Add("@Status", SqlDbType.TinyInt);
                    oCmd.Parameters["@Status"].Value = Convert.ToByte(oAppointment.Status);
                    oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                    // UserContext goes into a TinyInt parameter, so it must stay within 0 to 255.
                    oCmd.Parameters["@UserContext"].Value = UserContext;

                    // The optional parameters below are added only when a value exists. Any
                    // parameter left out takes the procedure's own default.
                    if (oQuote != null)
                    {
                        oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        // The quote link is sent only for an appointment that has service
                        // information with a quote.
                        oCmd.Parameters["@QuoteID"].Value = oQuote.QuoteID;
                    }

                    // setup the cancellation information
                    if (oAppointment.CancellationInformation != null)
                    {
                        oCmd.Parameters.Add("@CancellationReasonID", SqlDbType.Int);
                        // The four cancellation values are sent as a set whenever
                        // CancellationInformation exists, so a cancellation cannot be saved with
                        // only some of them.
                        oCmd.Parameters["@CancellationReasonID"].Value = oAppointment.CancellationInformation.ReasonID;
                        oCmd.Parameters.Add("@CancellationNotes", SqlDbType.VarChar);
                        oCmd.Parameters["@CancellationNotes"].Value = oAppointment.CancellationInformation.Notes;
                        oCmd.Parameters.Add("@CancellationDate", SqlDbType.SmallDateTime);
                        oCmd.Parameters["@CancellationDate"].Value = oAppointment.CancellationInformation.Date;
                        oCmd.Parameters.Add("@CancellingUserID", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@CancellingUserID"].Value = oAppointment.CancellationInformation.UserID;
                    }

                    // Setup the completion information
                    if (oAppointment.Status == AppointmentStatus.Completed)
                    {
                        oCmd.Parameters.Add("@CompletedBy", SqlDbType.UniqueIdentifier);
                        // CompletedBy is sent for every completed appointment, even when
                        // CompletedByUserID is Guid.Empty. ConfirmedBy and CreatedBy below are
                        // left out when empty.
                        oCmd.Parameters["@CompletedBy"].Value = oAppointment.CompletedByUserID;

                        // Dates at or below the smallest smalldatetime are treated as unset and
                        // are not sent. A DateTime.MinValue default would be outside the
                        // smalldatetime range.
                        if (oAppointment.CompletionDate > SQLHelper.GetMinSmallDateTime())
                        {
                            oCmd.Parameters.AddWithValue("@CompletionDate", oAppointment.CompletionDate);
                        }
                    }

                    // Setup the confirmation information
                    if (oAppointment.ConfirmedByUserID != Guid.Empty)
                    {
                        oCmd.Parameters.Add("@ConfirmedBy", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@ConfirmedBy"].Value = oAppointment.ConfirmedByUserID;
                    }

                    // Add the TaskId
                    oCmd.Parameters.Add("@TaskID", SqlDbType.Int);
                    // @TaskID is sent on every save with whatever QuoteWFTaskID holds, unlike the
                    // optional parameters around it.
                    oCmd.Parameters["@TaskID"].Value = oAppointment.QuoteWFTaskID;
                    
                    // Setup the Auditing Information
                    if (oAppointment.ConfirmationDate > SQLHelper.GetMinSmallDateTime())
                    {
                        // The audit dates use the same smalldatetime floor as CompletionDate. For
                        // example, a ConfirmationDate left at DateTime.MinValue is not sent, and
                        // one set to any real time is.
                        oCmd.Parameters.AddWithValue("@ConfirmationDate", oAppointment.ConfirmationDate);
                    }

                    if (oAppointment.CreationDate > SQLHelper.GetMinSmallDateTime())
                    {
                        oCmd.Parameters.AddWithValue("@CreationDate", oAppointment.CreationDate);
                    }

                    if (oAppointment.CreatedByUserID != Guid.Empty)
                    {
                        oCmd.Parameters.AddWithValue("@CreatedBy", oAppointment.CreatedByUserID);
                    }

                    // The procedure's scalar result becomes the appointment ID. This is how a new
                    // appointment receives the ID the database generated.
                    oAppointment.Id = oCmd.ExecuteScalar().ToString();
                }

                // Update the quote information
                if (oQuote != null)
                {
                    // Ship dates are recalculated here unless the confirmation process is on and
                    // is set to update ship dates when an appointment is confirmed. In that case
                    // the confirmation step does the update instead.
                    if (!this.m_oConfig.ConfirmationProcess || (this.m_oConfig.ConfirmationProcess && !this.m_oConfig.UpdateShipDatesOnAppointmentConfirm))
                    {
                        // This updates the line items of the whole quote, whether or not they belong to the appointment
                        if (oAppointment.Type == AppointmentType.Install)
                        {
                            // This uses its own connection, which is separate from the open oConn.
                            this.UpdatePlannedShipDates(oQuote.QuoteID);
                        }
                    }

                    // The summary data for the quote is refreshed after every save that has a
                    // quote, whatever the appointment type. This command sets no CommandTimeout,
                    // so the provider default applies.
                    using (SqlCommand oCmd = new SqlCommand("UpdateResourceSchedulingDataForQuote", oConn))
                    {
                        // No transaction wraps the appointment save and this refresh. If the
                        // refresh fails, the appointment row written above stays saved and the
                        // exception reaches the caller.
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.Parameters.AddWithValue("@QuoteID", oQuote.QuoteID);
                        // The four Include flags are read from configuration at save time, so
                        // changing those settings changes what later saves write into the quote's
                        // summary data.
                        oCmd.Parameters.AddWithValue("@IncludeInstallationCharges", this.m_oConfig.ShowInstallationCharges);
                        oCmd.Parameters.AddWithValue("@IncludeReturns", this.m_oConfig.ReturnsAvailable);
                        oCmd.Parameters.AddWithValue("@IncludeHeldItems", this.m_oConfig.RetentionEnabled);
                        oCmd.Parameters.AddWithValue("@IncludePurchasedParts", this.m_oConfig.ShowPurchasedPartsColumn);
                        oCmd.ExecuteNonQuery();
                    }

                } // END if (oQuote != null)

            } // END using

            // For a new appointment the returned ID is the one the procedure produced, not the one
            // passed in. The same value is also left on oAppointment.Id.
            return oAppointment.Id;

        }

        /// <summary>
        /// Loads resource groups from the database: queries the ResourceGroup table.
        /// </summary>
        /// <returns>List of ResourceGroup Objects</returns>
        public List<ResourceGroup> LoadResourceGroups(Guid UserID, int licenseID)
        {
            // Loads each resource group with its settings and its recent unavailable dates. For
            // every group row, GetUnavailableDatesForResourceGroup opens a second connection while
            // this reader is still open.
            SqlDataReader oReader = null;
            SqlConnection oConn = null;
            SqlCommand oCmd = null;

            List<ResourceGroup> oGroups = new List<ResourceGroup>();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the list of resource groups from the
                //  database by issuing the necessary stored procedure
                oCmd = new SqlCommand("LoadResourceGroups", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                // Guid.Empty leaves @UserID out, so the procedure receives its default for that
                // parameter instead of an empty GUID.
                if (UserID != Guid.Empty)
                {
                    oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                    oCmd.Parameters["@UserID"].Value = UserID;
                }

                oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                // Calling the stored procedure to return back all the resource groups
                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    ResourceGroup oGroup = new ResourceGroup();

                    if (oReader["ResourceGroupID"] != System.DBNull.Value)
                    {
                        // Convert.ToInt32 accepts any numeric column type here, so the integer
                        // settings do not need to be stored as int exactly.
                        oGroup.ResourceGroupID = Convert.ToInt32(oReader["ResourceGroupID"]);
                    }

                    if (oReader["GroupName"] != System.DBNull.Value)
                    {
                        oGroup.GroupName = oReader["GroupName"].ToString();
                    }

                    if (oReader["OperationHoursStart"] != System.DBNull.Value)
                    {
                        // The operation hours are read as full DateTime values. Only the parts
                        // that SaveResourceGroup writes back as SmallDateTime are kept.
                        oGroup.OperationHoursStart = Convert.ToDateTime(oReader["OperationHoursStart"]);
                    }

                    if (oReader["OperationHoursEnd"] != System.DBNull.Value)
                    {
                        oGroup.OperationHoursEnd = Convert.ToDateTime(oReader["OperationHoursEnd"]);
                    }

                    if (oReader["MinApptDuration"] != System.DBNull.Value)
                    {
                        oGroup.MinApptDuration = Convert.ToInt32(oReader["MinApptDuration"]);
                    }

                    if (oReader["MaxApptDuration"] != System.DBNull.Value)
                    {
                        oGroup.MaxApptDuration = Convert.ToInt32(oReader["MaxApptDuration"]);
                    }

                    if (oReader["TimeSlotSize"] != System.DBNull.Value)
                    {
                        // The fallback in the else branch copies MinApptDuration, which is read
                        // above, so the order of these blocks matters. For example, a NULL
                        // TimeSlotSize with MinApptDuration 30 gives a TimeSlotSize of 30.
                        oGroup.TimeSlotSize = Convert.ToInt32(oReader["TimeSlotSize"]);
                    }
                    else
                    {
                        //This is for backwards compatibility.  Turn off the possiblity for a Zero TimeSlotSize.
                        oGroup.TimeSlotSize = oGroup.MinApptDuration;
                    }
                
                    if (oReader["SkillLevel"] != System.DBNull.Value)
                    {
                        oGroup.SkillLevel = Convert.ToInt32(oReader["SkillLevel"]);
                    }

                    // This opens a second connection for every group while the reader on this
                    // connection is still open. Each group's unavailable dates are loaded with the
                    // recent-only filter.
                    oGroup.UnavailableDates = this.GetUnavailableDatesForResourceGroup(oGroup.ResourceGroupID, true);

                    // A group is added only after its unavailable dates are loaded. An exception
                    // in that call therefore stops the whole load and returns no partial list.
                    oGroups.Add(oGroup);
                }

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
            return oGroups;
        }

        /// <summary>
        /// Finds users in a specific resource group.
        /// </summary>
        /// <param name="iResourceGroupID">Resource Group ID to find users for.</param>
        public List<ContactObject> GetContactsForResourceGroup(int iResourceGroupID)
        {
            // Loads the contacts in one resource group, each with its recent unavailable dates.
            // Unlike GetSchedulableUsers, this also reads Email and ContactType, and it calls
            // GetUnavailableDatesForUser once per contact.
            SqlDataReader oReader = null;
            SqlConnection oConn = null;

            List<ContactObject> oContacts = new List<ContactObject>();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // The using block disposes the command when it ends. The reader created from it is
                // still closed in the finally block.
                using (SqlCommand oCmd = new SqlCommand("GetContactsForResourceGroup", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                    oCmd.Parameters.Add("@ResourceGroupID", SqlDbType.Int);
                    oCmd.Parameters["@ResourceGroupID"].Value = iResourceGroupID;

                    oReader = oCmd.ExecuteReader();

                    while (oReader.Read())
                    {
                        ContactObject oConObject = new ContactObject();

                        // Populating the contact information from the data reader
                        if (oReader["userFirstName"] != System.DBNull.Value)
                        {
                            oConObject.FirstName = oReader["userFirstName"].ToString();
                        }

                        if (oReader["userLastName"] != System.DBNull.Value)
                        {
                            oConObject.LastName = oReader["userLastName"].ToString();
                        }

                        if (oReader["Name"] != System.DBNull.Value)
                        {
                            oConObject.Name = oReader["Name"].ToString();
                        }

                        if (oReader["userid"] != System.DBNull.Value)
                        {
                            oConObject.Id = oReader["userid"].ToString();
                        }

                        if (oReader["Email"] != System.DBNull.Value)
                        {
                            oConObject.Email = oReader["Email"].ToString();
                        }

                        if (oReader["ContactType"] != System.DBNull.Value)
                        {
                            // ContactType is read as a byte, widened to int and cast to the enum.
                            // The column must hold a value from 0 to 255, or Convert.ToByte
                            // throws.
                            oConObject.ContactType = (ContactType)(int)(Convert.ToByte(oReader["ContactType"]));
                        }

                        // Each contact's unavailable dates are loaded while the outer reader is
                        // still open. This call needs userid to be a non-null GUID string, because
                        // new Guid throws on a null or badly formed value.
                        oConObject.UnavailableDates = this.GetUnavailableDatesForUser(new Guid(oConObject.Id), true);
                        oContacts.Add(oConObject);
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }

            }
            return oContacts;
        }

        /// <summary>
        /// Save a Resource Group.
        /// </summary>
        /// <param name="oGroup">ResourceGroup to save</param>
        /// <param name="licenseID">LicenseID</param>
        public void SaveResourceGroup(ResourceGroup oGroup, int licenseID)
        {
            // Saves a resource group, its member users and its security users in one procedure
            // call, then saves the group's unavailable dates with the ID the procedure returned.
            SqlConnection oConn = null;
            SqlCommand oCmd = null;

            StringBuilder sbUsers = new StringBuilder();
            StringBuilder sbSecurityUsers = new StringBuilder();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // The contact IDs and the security user GUIDs are each joined with commas and no
                // trailing comma. For example, two contacts give "u1,u2".
                foreach (Contact oContact in oGroup.Contacts)
                {
                    if (sbUsers.Length > 0)
                    {
                        sbUsers.Append(",");
                    }
                    sbUsers.Append(oContact.Id);
                }

                foreach (Guid oGuid in oGroup.SecurityUsers)
                {
                    if (sbSecurityUsers.Length > 0)
                    {
                        sbSecurityUsers.Append(",");
                    }
                    sbSecurityUsers.Append(oGuid.ToString());
                }

                // Passing in the parameters
                oCmd = new SqlCommand("SaveResourceGroup", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                // The ID sent here is replaced by the procedure's scalar result further down.
                // After the call, oGroup holds the ID the database reports whether the group was
                // new or existing, and the unavailable-dates save uses that ID.
                oCmd.Parameters.Add("@ResourceGroupID", SqlDbType.Int);
                oCmd.Parameters["@ResourceGroupID"].Value = Convert.ToInt32(oGroup.ResourceGroupID);

                oCmd.Parameters.Add("@GroupName", SqlDbType.VarChar);
                oCmd.Parameters["@GroupName"].Value = oGroup.GroupName;

                oCmd.Parameters.Add("@OperationHoursStart", SqlDbType.SmallDateTime);
                // The operation hours go out as SmallDateTime, so seconds are rounded to the
                // nearest minute.
                oCmd.Parameters["@OperationHoursStart"].Value = oGroup.OperationHoursStart;

                oCmd.Parameters.Add("@OperationHoursEnd", SqlDbType.SmallDateTime);
                oCmd.Parameters["@OperationHoursEnd"].Value = oGroup.OperationHoursEnd;

                oCmd.Parameters.Add("@MinApptDuration", SqlDbType.Int);
                oCmd.Parameters["@MinApptDuration"].Value = oGroup.MinApptDuration;

                oCmd.Parameters.Add("@MaxApptDuration", SqlDbType.Int);
                oCmd.Parameters["@MaxApptDuration"].Value = oGroup.MaxApptDuration;

                oCmd.Parameters.Add("@TimeSlotSize", SqlDbType.Int);
                oCmd.Parameters["@TimeSlotSize"].Value = oGroup.TimeSlotSize;

                oCmd.Parameters.Add("@SkillLevel", SqlDbType.Int);
                oCmd.Parameters["@SkillLevel"].Value = oGroup.SkillLevel;

                // add the users to the group
                if (sbUsers.Length > 0)
                {
                    // With no contacts, @UserIDs is left out rather than sent as an empty string,
                    // so the procedure's default applies.
                    oCmd.Parameters.Add("@UserIDs", SqlDbType.VarChar);
                    oCmd.Parameters["@UserIDs"].Value = sbUsers.ToString();
                }

                // add the security users to the group security setting
                if (sbSecurityUsers.Length > 0)
                {
                    // The same rule holds for the security users: an empty SecurityUsers
                    // collection leaves @SecurityUserIDs out.
                    oCmd.Parameters.Add("@SecurityUserIDs", SqlDbType.VarChar);
                    oCmd.Parameters["@SecurityUserIDs"].Value = sbSecurityUsers.ToString();
                }

                oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                // Run the stored procedure and get the auto generated id
                oGroup.ResourceGroupID = Convert.ToInt32(oCmd.ExecuteScalar().ToString());

                //Save the unavailable dates for this resource group, regardless of new or updated group
                this.SaveUnavailableDatesForResourceGroup(oGroup.ResourceGroupID, oGroup.UnavailableDates);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Delete the Resource Group from the DB.
        /// </summary>
        /// <param name="oGroup">Resource Group to Delete</param>
        public void DeleteResourceGroup(ResourceGroup oGroup)
        {
            // Only ResourceGroupID is read from oGroup. The procedure does all the deleting.
            SqlConnection oConn = null;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Setting up the Sproc Parameters
                SqlCommand oCmd = new SqlCommand("DeleteResourceGroup", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@ResourceGroupID", SqlDbType.Int);
                oCmd.Parameters["@ResourceGroupID"].Value = Convert.ToInt32(oGroup.ResourceGroupID);

                // Deleting the Group with the stored procedure
                oCmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }

            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Delete the appointment (Data Access Call)
        /// </summary>
        /// <param name="AppointmentID">Appointment ID to be deleted.</param>
        public void DeleteAppointment(string AppointmentID)
        {

            // Deletes one appointment by its ID, which arrives as text and is parsed as an int.
            SqlConnection oConn = null;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Setting up the Sproc Parameters
                SqlCommand oCmd = new SqlCommand("DeleteAppointment", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@AppointmentID", SqlDbType.Int);
                // Convert.ToInt32 turns a null string into 0 and throws a FormatException for
                // non-numeric text. Because this happens after the connection is opened, the
                // finally block still closes it.
                oCmd.Parameters["@AppointmentID"].Value = Convert.ToInt32(AppointmentID);

                // Deleting the appointment with the stored procedure
                oCmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }

            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// This method gets the user setting to see if the user has access to resource scheduling or not.
        /// </summary>
        /// <param name="UserID">User ID to check the settings for</param>
        public bool CheckUserAccessToResourceSchedules(Guid UserID)
        {
            // Access defaults to false and changes only when the procedure returns a positive
            // number.
            SqlConnection oConn = null;
            bool bAccess = false;
            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("CheckUserAccessToResourceSchedules", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                // Setting up the principal parameter
                oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@UserID"].Value = UserID;

                // If the procedure returns no row, ExecuteScalar gives null, which Convert.ToInt32
                // turns into 0. For example, a result of 3 grants access, while 0 or no row does
                // not.
                bAccess = (Convert.ToInt32(oCmd.ExecuteScalar()) > 0);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return bAccess;
        }

        /// <summary>
        /// This method gets the percentages for the available schedule at the bottom of the search screen.
        /// </summary>
        /// <param name="dtStart">Beginning of the range of days to return availability for.</param>
        /// <param name="dtEnd">End of the range of days to return availability for.</param>
        /// <param name="iResourceGroupID">Resource Group ID.</param>
        public List<DateStyle> GetAvailableSchedulePercentages(DateTime dtStart, DateTime dtEnd, int iResourceGroupID)
        {
            // Turns each day's booked percentage for a resource group into a coloured date style
            // for the search screen. oStyle is reassigned on every row.
            DateStyle oStyle = null;
            SqlDataReader oReader = null;
            SqlConnection oConn = null;

            List<DateStyle> oDates = new List<DateStyle>();

            decimal dPercentage = 0;
            DateTime dtDate = DateTime.MinValue;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the schedule percentages from the
                //  database by issueing the necessary stored procedure
                SqlCommand oCmd = new SqlCommand("GetAvailableSchedulePercentages", oConn);

                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@StartDate", SqlDbType.SmallDateTime);
                oCmd.Parameters["@StartDate"].Value = dtStart;

                oCmd.Parameters.Add("@EndDate", SqlDbType.SmallDateTime);
                oCmd.Parameters["@EndDate"].Value = dtEnd;

                oCmd.Parameters.Add("@ResourceGroupID", SqlDbType.Int);
                oCmd.Parameters["@ResourceGroupID"].Value = iResourceGroupID;

                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    // Both values are unboxed directly, so Percentage must come back as a decimal
                    // and Date as a datetime, and neither may be NULL.
                    dPercentage = (decimal)oReader["Percentage"];
                    dtDate = (DateTime)oReader["Date"];

                    // Up to 50 is green, above 50 up to 75 is yellow, and above 75 is red. For
                    // example, 50 gives green, 60 and 75 give yellow, and 75.01 gives red.
                    if (dPercentage <= 50)
                    {
                        oStyle = AppointmentStyle.GreenDate();
                    }
                    else if (dPercentage > 50 && dPercentage <= 75)
                    {
                        oStyle = AppointmentStyle.YellowDate();
                    }
                    else
                    {
                        oStyle = AppointmentStyle.RedDate();
                    }

                    // Each style covers one day, so From and To are both the row's date.
                    oStyle.From = dtDate;
                    oStyle.To = dtDate;
                    oDates.Add(oStyle);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
            return oDates;
        }

        /// <summary>
        /// Returns the schedule information of a resource group for a particular date.
        /// </summary>
        /// <param name="dtDate">Date to return the schedule information for.</param>
        /// <param name="iResourceGroupID">Resource Group ID.</param>
        public DataTable GetScheduleInfoForGroupByDate(DateTime dtDate, int iResourceGroupID)
        {
            // Returns the procedure's schedule rows for one resource group on one date, unchanged,
            // as a DataTable.
            SqlConnection oConn = null;
            DataTable oTable = new DataTable();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the schedule information from the
                //  database by issueing the necessary stored procedure
                SqlCommand oCmd = new SqlCommand("GetScheduleInfoForGroupByDate", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@Date", SqlDbType.SmallDateTime);
                // dtDate is sent as given, including any time of day, rounded to the minute by
                // SmallDateTime.
                oCmd.Parameters["@Date"].Value = dtDate;

                oCmd.Parameters.Add("@ResourceGroupID", SqlDbType.Int);
                oCmd.Parameters["@ResourceGroupID"].Value = iResourceGroupID;

                //Run the Query and get a DataTable result Back
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                da.Fill(oTable);


            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return oTable;
        }

        /// <summary>
        ///     Loads cancellation reasons from the database: queries the cancellation reason table.
        /// </summary>
        public DataTable GetAppointmentCancellationReasons(int licenseID)
        {
            // The table is named Reasons before filling. Fill keeps that name and adds the columns
            // the procedure returns.
            SqlConnection oConn = null;
            SqlCommand oCmd = null;
            DataTable dtReasons = new DataTable("Reasons");

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the cancellation information from the database
                //  by issueing the necessary stored procedure
                oCmd = new SqlCommand("GetAppointmentCancellationReasons", oConn);
                // The license ID is bound with AddWithValue, so its SQL type is inferred from the
                // int argument.
                oCmd.Parameters.AddWithValue("@LicenseID", licenseID);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                //Run the Query and get a DataTable result Back
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                da.Fill(dtReasons);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return dtReasons;
        }

        public void SaveAppointmentCancellationReasons(DataTable reasons)
        {

            SqlConnection oConn = null;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("GetAppointmentCancellationReasons", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@ReturnData", SqlDbType.Bit);
                oCmd.Parameters["@ReturnData"].Value = false;

                //Write the changes back to the database
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                SqlCommandBuilder builder = new SqlCommandBuilder(da);
                // Only Added, Modified and Deleted rows in reasons produce database commands.
                da.Update(reasons);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

        }

        /// <summary>
        /// Returns the user's own unavailable dates from the procedure, merged with the dates of
        /// every resource group the user belongs to. The group dates come from a second query on
        /// its own connection, run after the first connection is closed.
        /// </summary>
        public List<DateTime> GetUnavailableDatesForUser(Guid userID, bool recentOnly)
        {
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            List<DateTime> modifiedDateTimes = new List<DateTime>();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                //Creating and defining the Command Object
                SqlCommand oCmd = new SqlCommand("GetUnavailableDatesForUser", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@UserID"].Value = userID;

                oCmd.Parameters.Add("@RecentOnly", SqlDbType.Bit);
                // recentOnly is passed to the procedure unchanged. The same flag also selects the
                // windowed query in GetUnavailableDatesForUserBasedOnResourceGroup, so both
                // sources use the same filter choice.
                oCmd.Parameters["@RecentOnly"].Value = recentOnly;

                //Run the Query and read the results
                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    if (oReader["DateOut"] != System.DBNull.Value)
                    {
                        // NULL DateOut values are skipped, so the list holds only real dates.
                        modifiedDateTimes.Add(Convert.ToDateTime(oReader["DateOut"]));
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            // Add unavailable dates based on resource groups
            // Unavailable dates may be input or based on the users in the resource group
            List<DateTime> resourceDateTimes = this.GetUnavailableDatesForUserBasedOnResourceGroup(userID, recentOnly);

            // Dates from the user's groups are merged in without duplicates. The list is re-sorted
            // only when group dates were added, so on its own the user list keeps the procedure's
            // order.
            if (resourceDateTimes.Count > 0)
            {
                // Contains compares full DateTime values. The same day at midnight and at noon
                // therefore count as two entries and are both kept.
                foreach (DateTime reaourceDT in resourceDateTimes)
                {
                    if (!modifiedDateTimes.Contains(reaourceDT))
                    {
                        modifiedDateTimes.Add(reaourceDT);
                    }
                }

                // Sort orders the merged list from earliest to latest.
                modifiedDateTimes.Sort();
            }


            return modifiedDateTimes;
        }

        private List<DateTime> GetUnavailableDatesForUserBasedOnResourceGroup(Guid userID, bool recentOnly)
        {
            List<DateTime> modifiedDateTimes = new List<DateTime>();
            using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                oConn.Open();

                string sql = string.Empty;
                // As an example of the window, a DateOut exactly at midnight 30 days before today
                // is left out, and one a minute later is kept. The same holds at the far end 30
                // days ahead.
                if (recentOnly)
                {
                    // The recent window is plus or minus 30 days around today. Both ends are cut
                    // back to midnight through the 101 date style, and both ends are exclusive.
                    sql = @"SELECT DISTINCT DateOut
                            FROM ResourceGroupUnavailableDates  WITH (NOLOCK)
                            WHERE ResourceGroupID IN (SELECT ResourceGroupID FROM ResourceGroupToUsers WHERE UserID=@UserID )
                            AND DateOut > CONVERT(DATETIME,CONVERT(VARCHAR,DATEADD(day,-30, GETDATE()),101)) AND DateOut < CONVERT(DATETIME,CONVERT(VARCHAR,DATEADD(day,30, GETDATE()),101)) 
                            ORDER BY DateOut";
                }
                else
                {
                    // Without the recent filter, every date of every group the user is in is
                    // returned. DISTINCT collapses a date that two of the user's groups share into
                    // one row.
                    sql = @"SELECT DISTINCT DateOut
                            FROM ResourceGroupUnavailableDates  WITH (NOLOCK)
                            WHERE ResourceGroupID IN (SELECT ResourceGroupID FROM ResourceGroupToUsers WHERE UserID=@UserID )
                            ORDER BY DateOut";
                }

                // The using block disposes the command and the connection, which also ends the
                // reader opened on them.
                using (SqlCommand oCmd = new SqlCommand(sql, oConn))
                {
                    oCmd.CommandType = CommandType.Text;
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                    oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                    oCmd.Parameters["@UserID"].Value = userID;

                    SqlDataReader oReader = oCmd.ExecuteReader();

                    while (oReader.Read())
                    {
                        if (oReader["DateOut"] != System.DBNull.Value)
                        {
                            modifiedDateTimes.Add(Convert.ToDateTime(oReader["DateOut"]));
                        }
                    }
                }
            }

            return modifiedDateTimes;
        }

        /// <summary>
        /// Replaces the user's stored unavailable dates with modifiedDateTimes. The dates go to the
        /// procedure through a session temp table built in the same batch.
        /// </summary>
        public void SaveUnavailableDatesForUser(Guid userID, List<DateTime>  modifiedDateTimes)
        {
            SqlConnection oConn = null;
            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // The dates are loaded into a session temp table that the called procedure reads.
                // The CREATE, the INSERTs, the EXEC and the DROP must all run in one batch on one
                // connection.
                string cmdText = "CREATE TABLE #DateTimes (ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Date SMALLDATETIME NOT NULL) \r\n ";

                // Each date adds one INSERT line. For example, two dates give a batch of CREATE,
                // two INSERTs, EXEC and DROP in that order, with each value written as MM/dd/yyyy
                // 00:00:00 in the invariant culture.
                foreach (var modifiedDateTime in modifiedDateTimes)
                {
                    // Only the date part is kept. Each date is written with the invariant culture
                    // so the text is in month/day/year form, which matches style 101.
                    cmdText += "INSERT INTO #DateTimes (Date) VALUES (CONVERT(DATETIME, '" + modifiedDateTime.Date.ToString(CultureInfo.InvariantCulture) + "', 101)) \r\n";
                }

                // An empty list still runs the procedure against an empty temp table.
                cmdText += "EXEC SaveUnavailableDatesForUser @UserID \r\n";
                cmdText += "DROP TABLE #DateTimes ";

                SqlCommand oCmd = new SqlCommand(cmdText, oConn);
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                // @UserID is the only bound parameter. The dates are carried inside the command
                // text.
                oCmd.Parameters.AddWithValue("@UserID", userID);
                // The whole batch runs in one round trip on this one connection, which keeps the
                // temp table visible to the procedure it calls.
                oCmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Builds the same temp-table batch as SaveUnavailableDatesForUser, keyed by resource group
        /// ID.
        /// </summary>
        public void SaveUnavailableDatesForResourceGroup(int resourceGroupID, List<DateTime> modifiedDateTimes)
        {
            SqlConnection oConn = null;
            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                // The connection is opened before the empty-list check, so an empty list still
                // opens and closes one connection.
                oConn.Open();

                // An empty list skips the call completely, so the group's stored dates are left as
                // they are.
                if (modifiedDateTimes.Count > 0)
                {
                    string cmdText = "CREATE TABLE #DateTimes (ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Date SMALLDATETIME NOT NULL) \r\n ";

                    foreach (var modifiedDateTime in modifiedDateTimes)
                    {
                        cmdText += "INSERT INTO #DateTimes (Date) VALUES (CONVERT(DATETIME, '" + modifiedDateTime.Date.ToString(CultureInfo.InvariantCulture) + "', 101)) \r\n";
                    }

                    cmdText += "EXEC SaveUnavailableDatesForResourceGroup @ResourceGroupID \r\n";
                    cmdText += "DROP TABLE #DateTimes ";

                    SqlCommand oCmd = new SqlCommand(cmdText, oConn);
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                    // The group ID is the only bound parameter. The dates are written into the
                    // batch text as in the user version.
                    oCmd.Parameters.AddWithValue("@ResourceGroupID", resourceGroupID);
                    oCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Sends a set of dates for one user and returns those the procedure reports as
        /// conflicting, using the same temp-table batch as the save methods.
        /// </summary>
        public List<DateTime> CheckUserAvailability(Guid userID, List<DateTime> dateTimes)
        {
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            List<DateTime> conflictedDateTimes = new List<DateTime>();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                string cmdText = "CREATE TABLE #DateTimes (ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Date SMALLDATETIME NOT NULL) \r\n ";

                // Only the date part of each time is inserted, so two times on the same day become
                // two identical rows in #DateTimes.
                foreach (var modifiedDateTime in dateTimes)
                {
                    cmdText += "INSERT INTO #DateTimes (Date) VALUES (CONVERT(DATETIME, '" + modifiedDateTime.Date.ToString(CultureInfo.InvariantCulture) + "', 101)) \r\n";
                }

                // The procedure returns the dates that conflict in a ConflictedDate column, and
                // null values are skipped.
                cmdText += "EXEC CheckUserAvailability @UserID \r\n";
                cmdText += "DROP TABLE #DateTimes ";
 
                SqlCommand oCmd = new SqlCommand(cmdText, oConn);
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.AddWithValue("@UserID", userID);
                // The CREATE and INSERT statements produce no result sets, so the first result the
                // reader returns is the one from CheckUserAvailability.
                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    if (oReader["ConflictedDate"] != System.DBNull.Value)
                    {
                        // Each conflict is added in the order the procedure returns it. A
                        // requested date with no conflict does not appear.
                        conflictedDateTimes.Add(Convert.ToDateTime(oReader["ConflictedDate"]));
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return conflictedDateTimes;
        }

        /// <summary>
        /// Places one e-mail on the AddToEmailQueue procedure, linked to a line item. The
        /// addresses, subject and body go through unchanged, and the calendar text is optional.
        /// </summary>
        public void AddToEmailQueue(Guid lineItemID, string fromAddress, string toAddresses, string body, string subject, string calendarText)
        {
            SqlConnection oConn = null;
            SqlCommand oCmd = null;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                oCmd = new SqlCommand("AddToEmailQueue", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@LineItemID"].Value = lineItemID;

                oCmd.Parameters.Add("@MessageFrom", SqlDbType.VarChar);
                oCmd.Parameters["@MessageFrom"].Value = fromAddress;

                oCmd.Parameters.Add("@Message", SqlDbType.Text);
                // The body uses the Text type, so its length is not capped by a VarChar size.
                oCmd.Parameters["@Message"].Value = body;

                oCmd.Parameters.Add("@MessageSubject", SqlDbType.VarChar);
                oCmd.Parameters["@MessageSubject"].Value = subject;

                oCmd.Parameters.Add("@MessageTo", SqlDbType.VarChar);
                // toAddresses is sent as one string exactly as the caller formats it. This method
                // does not split or check the addresses.
                oCmd.Parameters["@MessageTo"].Value = toAddresses;

                // The calendar attachment is sent only when there is text. Otherwise the
                // procedure's default applies.
                if (!String.IsNullOrEmpty(calendarText))
                {
                    oCmd.Parameters.Add("@ICalendar", SqlDbType.Text);
                    oCmd.Parameters["@ICalendar"].Value = calendarText;
                }

                oCmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Saves the contact type for the specified user
        /// </summary>
        /// <param name="userID">ID of user to save type for</param>
        /// <param name="type">Type of user to save</param>
        public void SaveUserContactType(Guid userID, ContactType type)
        {
            // Stores the scheduling contact type for one user.
            SqlConnection oConn = null;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("SaveUserResourceSchedulingContactType", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@UserID"].Value = userID;

                oCmd.Parameters.Add("@ContactType", SqlDbType.TinyInt);
                // The enum is cast to byte for the TinyInt parameter. GetContactsForResourceGroup
                // reads the stored value back through Convert.ToByte and the same enum.
                oCmd.Parameters["@ContactType"].Value = (byte)type;

                oCmd.ExecuteNonQuery();
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Returns one resource group's unavailable dates from the procedure. Unlike the user
        /// version, nothing else is merged in. LoadResourceGroups calls this with recentOnly set to
        /// true.
        /// </summary>
        public List<DateTime> GetUnavailableDatesForResourceGroup(int resourceGroupID, bool recentOnly)
        {
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            List<DateTime> modifiedDateTimes = new List<DateTime>();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                //Creating and defining the Command Object
                SqlCommand oCmd = new SqlCommand("GetUnavailableDatesForResourceGroup", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@ResourceGroupID", SqlDbType.Int);
                oCmd.Parameters["@ResourceGroupID"].Value = resourceGroupID;

                oCmd.Parameters.Add("@RecentOnly", SqlDbType.Bit);
                oCmd.Parameters["@RecentOnly"].Value = recentOnly;

                //Run the Query and read the results
                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    if (oReader["DateOut"] != System.DBNull.Value)
                    {
                        // NULL DateOut values are skipped. The dates keep the order the procedure
                        // returns them in.
                        modifiedDateTimes.Add(Convert.ToDateTime(oReader["DateOut"]));
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return modifiedDateTimes;
        }

        #region Helper Methods
        /// <summary>
        /// Get basic service information for an appointment
        /// </summary>
        /// <param name="Appointment"></param>
        /// <param name="userContext"></param>
        /// <returns></returns>
        public ServiceInformation GetServiceInfoForAppointment(AppointmentObject Appointment, int userContext)
        {
            // Loads the quote and line items behind one appointment. It returns an empty
            // ServiceInformation when there is nothing to load.
            int AppointmentID;

            ServiceInformation oService = new ServiceInformation();

            // we don't have service information
            // unless it's a service appointment
            if (Appointment.Type == AppointmentType.Generic ||
                !int.TryParse(Appointment.Id, out AppointmentID))
            {
                // For example, a Generic appointment, or an Id such as "new" that does not parse
                // as an integer, returns at once without touching the database.
                return oService;
            }

            DataSet oServiceInformation = new DataSet();

            try
            {
                // The connection is never opened in this method. Fill opens it for the call,
                // closes it afterwards, and the using block then disposes it.
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand("GetCompleteServiceInfoForQuote", oConn))
                    {
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.Add("@AppointmentID", SqlDbType.Int);
                        oCmd.Parameters["@AppointmentID"].Value = AppointmentID;
                        oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                        // userContext goes into a TinyInt parameter, so it must be between 0 and
                        // 255.
                        oCmd.Parameters["@UserContext"].Value = userContext;
                        oCmd.Parameters.Add("@IncludeReturns", SqlDbType.Bit);
                        oCmd.Parameters["@IncludeReturns"].Value = this.m_oConfig.ReturnsAvailable;
                        // Quote notes are requested when any appointment note field is configured
                        // or when any note config is visible at the quote level.
                        oCmd.Parameters.AddWithValue("@IncludeQuoteNotes", (this.m_oConfig.QuoteNoteFieldsForAppointments != ResourceSchedulingAppointmentNoteFields.None || (this.m_oConfig.QuoteNoteConfigs != null && this.m_oConfig.QuoteNoteConfigs.Any(NoteConfig => NoteConfig.VisibleAtQuoteLevel))));

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            // Each result set becomes its own table: the quote header in Tables[0]
                            // and the line items in Tables[1].
                            oData.Fill(oServiceInformation);
                        }
                    }
                }

                // The procedure is expected to return a header row in table 0 and line items in
                // table 1. If either is missing, the empty service object is returned.
                if (oServiceInformation.Tables.Count > 1 && oServiceInformation.Tables[0].Rows.Count > 0)
                {
                    // FillServiceInfo reads only the first header row. Any further header rows are
                    // ignored.
                    oService = ResourceSchedulingDataAccess.FillServiceInfo(oServiceInformation.Tables[0].Rows[0]);
                    List<Guid> lineItemIDs = new List<Guid>();

                    foreach (DataRow oLineItem in oServiceInformation.Tables[1].Rows)
                    {
                        Guid lID;
                        // Line items are de-duplicated on the GUID in their first column. A row
                        // whose first column does not parse as a GUID is skipped.
                        if (Guid.TryParse(oLineItem.ItemArray[0].ToString(), out lID) && lineItemIDs.IndexOf(lID) == -1)
                        {
                            // For example, line item rows for A, A and B give two line items, A
                            // then B, because the second A is already in lineItemIDs.
                            lineItemIDs.Add(lID);
                            // FillLineItemInfo may make a further database call for each
                            // ModifiedInstall line, so a quote with many such lines makes as many
                            // extra round trips.
                            oService.Quote.LineItems.Add(this.FillLineItemInfo(oLineItem));
                        }
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }

            return oService;
        }

        /// <summary>
        /// Get basic service information for a quote (outside of appointment setting)
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="userContext"></param>
        /// <returns></returns>
        public ServiceInformation GetServiceInfoForQuote(Guid QuoteID, int userContext)
        {
            // Loads a quote's service information outside an appointment through
            // SearchServiceForQuote. Unlike the appointment version, it also sends
            // installation-charge and line-note flags.
            ServiceInformation oService = new ServiceInformation();

            DataSet oServiceInformation = new DataSet();

            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand("SearchServiceForQuote", oConn))
                    {
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@QuoteID"].Value = QuoteID;
                        oCmd.Parameters.Add("@IncludeLineItems", SqlDbType.Bit);
                        // Line items are always requested, because the loop below fills them from
                        // the second result set.
                        oCmd.Parameters["@IncludeLineItems"].Value = true;
                        oCmd.Parameters.Add("@IncludeInstallationCharges", SqlDbType.Bit);
                        oCmd.Parameters["@IncludeInstallationCharges"].Value = this.m_oConfig.ShowInstallationCharges;
                        oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                        oCmd.Parameters["@UserContext"].Value = userContext;
                        SqlParameter IncludeReturns = new SqlParameter("@IncludeReturns", System.Data.SqlDbType.Bit);
                        IncludeReturns.Value = this.m_oConfig.ReturnsAvailable;
                        oCmd.Parameters.Add(IncludeReturns);
                        // Quote notes are requested when any appointment note field is configured
                        // or when any note config is visible at the quote level.
                        oCmd.Parameters.AddWithValue("@IncludeQuoteNotes", (this.m_oConfig.QuoteNoteFieldsForAppointments != ResourceSchedulingAppointmentNoteFields.None || (this.m_oConfig.QuoteNoteConfigs != null && this.m_oConfig.QuoteNoteConfigs.Any(NoteConfig => NoteConfig.VisibleAtQuoteLevel))));
                        // ResourceSchedulingLineNoteFields is the alias declared at the top for
                        // ResourceSchedulingAppointmentNoteFields, so this check tests the
                        // line-note setting against None of that same enum.
                        oCmd.Parameters.AddWithValue("@IncludeLineNotes", (this.m_oConfig.LineNoteFieldsForAppointments != ResourceSchedulingLineNoteFields.None));

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(oServiceInformation);
                        }
                    }
                }

                if (oServiceInformation.Tables.Count > 1 && oServiceInformation.Tables[0].Rows.Count > 0)
                {
                    oService = ResourceSchedulingDataAccess.FillServiceInfo(oServiceInformation.Tables[0].Rows[0]);

                    foreach (DataRow oLineItem in oServiceInformation.Tables[1].Rows)
                    {
                        // No de-duplication is done here. Unlike GetServiceInfoForAppointment, a
                        // line item that appears twice in the result is added twice.
                        oService.Quote.LineItems.Add(this.FillLineItemInfo(oLineItem));
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }

            return oService;
        }

        /// <summary>
        /// Searches for appointments (quotes) to schedule/reschedule.
        /// </summary>
        /// <param name="searchParameters">Various optional search parameters</param>
        /// <returns>DataTable containing the results of your search</returns>
        public DataTable GetServiceQuoteSearchResults(AppointmentSearchFilter searchParameters)
        {
            // Builds the search query text from four parts: the select list in sb, the FROM clause
            // in sbFrom, the WHERE clause in sbWhere, and optional note columns. Each filter value
            // is bound as a parameter, and the parts are joined only after every filter is known.
            DataTable resultTable = null;
            try
            {
                using (SqlConnection connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    connection.Open();

                    StringBuilder sb = new StringBuilder();
                    // The line-level ship date takes precedence, and the quote-level date is used
                    // only when the line date is null.
                    sb.AppendLine("SELECT ISNULL(LD.ShipDate, RD.ShipDate) AS ShipDate, RD.QuoteID, RD.QuoteStatus, ");
                    sb.AppendLine("RD.QuoteNumber, RD.RushTiny, RD.ShippingName, RD.ShippingPhone, RD.ShippingFax, RD.ShippingCustom3 ");
                    sb.AppendLine(",RD.ShippingAddress1, RD.ShippingAddress2, RD.ShippingAddress3, RD.ShippingCity, RD.ShippingState, RD.DateRequested, ");
                    sb.AppendLine("RD.ShippingZip, RD.ClientName, RD.ClientIntegrationID, RD.ShippingBranch, RD.ShippingZone, ");
                    // HasPurchasedParts is in the select list only when ShowPurchasedPartsColumn
                    // is on, so code reading the results must check the same flag before using
                    // that column.
                    if (this.m_oConfig.ShowPurchasedPartsColumn)
                    {
                        sb.AppendLine("RD.HasPurchasedParts, ");
                    }
                    sb.AppendLine("LD.ServiceType, LD.AppointmentDate, LD.UserName, LD.Quantity, LD.MaxCrew, LD.MaxSkill, ");
                    sb.AppendLine("LD.TouchTime, LD.ScheduledTime, LD.CompletedTime, LD.CompletedTouchTime, LD.TimeRemaining, ");
                    // A zero weight is returned as NULL, so a display shows it as blank rather
                    // than 0.
                    sb.AppendLine("LD.HasCancelled, LD.UnscheduledHeldItems, LD.NeedsConfirmation, LD.HasActiveAppointment, CASE WHEN LD.Weight = 0 THEN NULL ELSE LD.Weight END AS Weight, ");
                    // ManufacturingStatus is the lowest status among the quote's line items that
                    // are not cancelled or deleted, at either the master level or the item level.
                    sb.AppendLine("(SELECT MIN(LineItems.ManufacturingStatus) FROM Quotes INNER JOIN LineItemMaster ON Quotes.QuoteID = LineItemMaster.QuoteID INNER JOIN LineItems ON LineItemMaster.LineItemMasterID = LineItems.LineItemMasterID");
                    sb.AppendLine("WHERE Quotes.QuoteID = RD.QuoteID AND ISNULL(LineItemMaster.CanceledTiny, 0) = 0 AND ISNULL(LineItems.CanceledTiny, 0) = 0 AND ISNULL(LineItemMaster.Deleted, 0) = 0 AND ISNULL(LineItems.Deleted, 0) = 0");
                    sb.AppendLine(") AS ManufacturingStatus");

                    StringBuilder sbFrom = new StringBuilder();
                    sbFrom.AppendLine("FROM dbo.ResourceSchedulingData RD WITH (NOLOCK) ");
                    // The inner join keeps only quotes that have at least one line-data row. A
                    // quote with none never appears in the results.
                    sbFrom.AppendLine("INNER JOIN dbo.ResourceSchedulingLineData LD WITH (NOLOCK) ON LD.ResourceSchedulingDataID = RD.ResourceSchedulingDataID ");

                    // Build the Where clause
                    StringBuilder sbWhere = new StringBuilder();
                    // The WHERE clause starts with 1=1 so that every later filter can begin with
                    // AND.
                    sbWhere.AppendLine("WHERE 1=1 ");

                    // The command starts empty. Its text is set only after every filter has added
                    // its clause and its parameter.
                    using (SqlCommand oCmd = new SqlCommand())
                    {
                        oCmd.Connection = connection;

                        // ClientName and ClientIntegrationID must match exactly. Only QuoteNumber
                        // below uses a LIKE pattern.
                        if (searchParameters.ClientName != null && searchParameters.ClientName != string.Empty)
                        {
                            sbWhere.AppendLine("AND RD.ClientName = @ClientName ");
                            oCmd.Parameters.AddWithValue("@ClientName", searchParameters.ClientName);
                        }

                        if (searchParameters.ClientIntegration != null && searchParameters.ClientIntegration != string.Empty)
                        {
                            sbWhere.AppendLine("AND RD.ClientIntegrationID = @ClientIntegrationID ");
                            oCmd.Parameters.AddWithValue("@ClientIntegrationID", searchParameters.ClientIntegration);
                        }

                        if (searchParameters.AppointmentType != null)
                        {
                            sbWhere.AppendLine("AND LD.FilterServiceType = @ServiceType ");
                            oCmd.Parameters.AddWithValue("@ServiceType", searchParameters.AppointmentType.Value);
                        }
                        else
                        {
                            // When no type is chosen, the query matches the rows whose
                            // FilterServiceType is -1, which the data uses to mean all types.
                            sbWhere.AppendLine("AND LD.FilterServiceType = -1 "); // Include all
                        }

                        if (searchParameters.QuoteApptStatus != null)
                        {
                            // Only one status branch applies. For example, Completed keeps rows
                            // with CompletedTime above 0, Unscheduled keeps rows where
                            // ScheduledTime and CompletedTime are both 0, and a status not listed
                            // adds no condition.
                            if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.Completed)
                            {
                                sbWhere.AppendLine("AND LD.CompletedTime > 0 ");
                            }
                            else if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.IncompleteAppt)
                            {
                                sbWhere.AppendLine("AND (LD.CompletedTime = 0 OR LD.ScheduledTime > 0) ");
                            }
                            else if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.IncompleteTime)
                            {
                                sbWhere.AppendLine("AND LD.CompletedTime = 0 ");
                            }
                            else if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.PartialSchedule)
                            {
                                sbWhere.AppendLine("AND LD.CompletedTime > 0 AND LD.ScheduledTime = 0 ");
                            }
                            else if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.PartialTime)
                            {
                                // PartialTime keeps a row whose scheduled and completed time add
                                // up to 0 or less, or any row with unscheduled held items, even
                                // when its time is scheduled.
                                sbWhere.AppendLine("AND ((LD.ScheduledTime + LD.CompletedTime <= 0) OR UnscheduledHeldItems > 0) ");
                            }
                            else if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.Unscheduled)
                            {
                                sbWhere.AppendLine("AND ScheduledTime = 0 AND CompletedTime = 0 ");
                            }
                            else if (searchParameters.QuoteApptStatus == AppointmentSearchFilter.QuoteAppointmentStatus.UnconfirmedAppt)
                            {
                                sbWhere.AppendLine("AND LD.NeedsConfirmation = 1 ");
                            }
                        }


                        if (searchParameters.ShipFrom != null)
                        {
                            // The lower bound is moved back one day. For example, a ShipFrom of
                            // the 10th matches ship dates from the 9th onward.
                            sbWhere.AppendLine("AND LD.ShipDate >= DATEADD(DAY,-1,@ShipFrom)");
                            oCmd.Parameters.AddWithValue("@ShipFrom", searchParameters.ShipFrom.Value);
                        }

                        if (searchParameters.ShipTo != null)
                        {
                            // The ship-date filters test LD.ShipDate only. A row whose line ship
                            // date is NULL fails both filters, even though its displayed ShipDate
                            // falls back to RD.ShipDate.
                            sbWhere.AppendLine("AND LD.ShipDate <= @ShipTo");
                            oCmd.Parameters.AddWithValue("@ShipTo", searchParameters.ShipTo.Value);
                        }

                        if (searchParameters.UserID != null)
                        {
                            // This adds only a LEFT join and no WHERE condition, so it does not
                            // remove any rows by itself.
                            sbFrom.AppendLine("LEFT OUTER JOIN dbo.UsersToClients UC WITH (NOLOCK) ON UC.ClientID = RD.ClientID AND UC.UserID = @UserID ");
                            oCmd.Parameters.AddWithValue("@UserID", searchParameters.UserID.Value);
                        }

                        if (searchParameters.UserContext != null)
                        {
                            sbWhere.AppendLine("AND LD.UserContext = @UserContext");
                            oCmd.Parameters.AddWithValue("@UserContext", searchParameters.UserContext.Value);
                        }
                        else
                        {
                            // When no context is given, only rows with a positive UserContext are
                            // included.
                            sbWhere.AppendLine("AND LD.UserContext > 0");
                        }

                        if (searchParameters.AppointmentFrom != null)
                        {
                            sbWhere.AppendLine("AND LD.AppointmentDate >= @AppointmentFrom");
                            // AppointmentFrom is inclusive and is compared as given. A time of day
                            // on it moves the lower bound to that time.
                            oCmd.Parameters.AddWithValue("@AppointmentFrom", searchParameters.AppointmentFrom.Value);
                        }

                        if (searchParameters.AppointmentTo != null)
                        {
                            // The upper bound is exclusive of the next day, so the whole
                            // AppointmentTo day is included even when the values carry times.
                            sbWhere.AppendLine("AND LD.AppointmentDate < DATEADD(DAY,1,@AppointmentTo)");
                            oCmd.Parameters.AddWithValue("@AppointmentTo", searchParameters.AppointmentTo.Value);
                        }

                        // Guid.Empty for the branch or zone means that filter is off.
                        if (searchParameters.ShippingBranchID != Guid.Empty)
                        {
                            sbWhere.AppendLine("AND RD.ShippingBranchID = @ShippingBranchID ");
                            oCmd.Parameters.AddWithValue("@ShippingBranchID", searchParameters.ShippingBranchID);
                        }

                        if (searchParameters.ShippingZoneID != Guid.Empty)
                        {
                            sbWhere.AppendLine("AND RD.ShippingZoneID = @ShippingZoneID ");
                            oCmd.Parameters.AddWithValue("@ShippingZoneID", searchParameters.ShippingZoneID);
                        }

                        if (!string.IsNullOrEmpty(searchParameters.QuoteNumber))
                        {
                            sbWhere.AppendLine("AND RD.QuoteNumber LIKE @QuoteNumber ");
                            // The LIKE pattern comes from
                            // SQLHelper.MakeSQLStatementForWildCardSearch and is bound as a
                            // parameter, so only the LIKE matching rules apply to its content.
                            oCmd.Parameters.AddWithValue("@QuoteNumber", SQLHelper.MakeSQLStatementForWildCardSearch(searchParameters.QuoteNumber));
                        }

                        // The touch-time filters are combined into one EXISTS check. All chosen
                        // filters must match on the same touch-time row of some line item on the
                        // quote.
                        if ((searchParameters.TouchTimeComponentID != null) ||
                            (searchParameters.TouchTimeProblemID != null) ||
                            (searchParameters.TouchTimeRateTypeID != null) ||
                            (searchParameters.TouchTimeServiceID != null))
                        {
                            StringBuilder sbTTEXISTS = new StringBuilder();
                            sbTTEXISTS.AppendLine("AND EXISTS(SELECT 1 FROM dbo.LineItemTouchTimes LITT WITH (NOLOCK) INNER JOIN dbo.LineItems LI WITH (NOLOCK) ON LI.LineItemID = LITT.LineItemID ");
                            sbTTEXISTS.AppendLine("INNER JOIN dbo.LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID ");
                            sbTTEXISTS.AppendLine("WHERE LIM.QuoteID = RD.QuoteID ");
                            if (searchParameters.TouchTimeComponentID != null)
                            {
                                sbTTEXISTS.AppendLine("AND LITT.TouchTimeComponentID = @TouchTimeComponentID ");
                                oCmd.Parameters.AddWithValue("@TouchTimeComponentID", searchParameters.TouchTimeComponentID);
                            }
                            if (searchParameters.TouchTimeProblemID != null)
                            {
                                sbTTEXISTS.AppendLine("AND LITT.TouchTimeProblemID = @TouchTimeProblemID ");
                                oCmd.Parameters.AddWithValue("@TouchTimeProblemID", searchParameters.TouchTimeProblemID);
                            }
                            if (searchParameters.TouchTimeServiceID != null)
                            {
                                sbTTEXISTS.AppendLine("AND LITT.TouchTimeServiceID = @TouchTimeServiceID ");
                                oCmd.Parameters.AddWithValue("@TouchTimeServiceID", searchParameters.TouchTimeServiceID);
                            }
                            if (searchParameters.TouchTimeRateTypeID != null)
                            {
                                // The rate-type filter is checked against the Type column of
                                // LineItemTouchTimes.
                                sbTTEXISTS.AppendLine("AND LITT.Type = @TouchTimeRateTypeID ");
                                oCmd.Parameters.AddWithValue("@TouchTimeRateTypeID", searchParameters.TouchTimeRateTypeID);
                            }
                            // This bracket closes the EXISTS subquery.
                            sbTTEXISTS.Append(")");
                            sbWhere.Append(sbTTEXISTS);
                        }

                        // Custom fields
                        if (this.m_oConfig != null && this.m_oConfig.ViewSetupSettings != null)
                        {
                            // The note columns are added to the select list after the filters are
                            // built. This is why the select list, FROM and WHERE are kept in
                            // separate builders and joined only at the end.
                            foreach (ResourceSchedulingViewSetup viewSetup in this.m_oConfig.ViewSetupSettings)
                            {
                                // The note columns are placeholders in the results. The actual
                                // note text is loaded by other methods.
                                switch ((ResourceSchedulingSearchColumn)viewSetup.SearchColumn.Value)
                                {
                                    case ResourceSchedulingSearchColumn.QuoteNote1:
                                        sb.AppendLine(",'...' AS QuoteNote1 ");
                                        break;
                                    case ResourceSchedulingSearchColumn.QuoteNote2:
                                        sb.AppendLine(",'...' AS QuoteNote2 ");
                                        break;
                                    case ResourceSchedulingSearchColumn.QuoteNote3:
                                        sb.AppendLine(",'...' AS QuoteNote3 ");
                                        break;
                                    case ResourceSchedulingSearchColumn.QuoteNote4:
                                        sb.AppendLine(",'...' AS QuoteNote4 ");
                                        break;
                                    case ResourceSchedulingSearchColumn.QuoteNote5:
                                        sb.AppendLine(",'...' AS QuoteNote5 ");
                                        break;
                                    case ResourceSchedulingSearchColumn.QuoteNote6:
                                        sb.AppendLine(",'...' AS QuoteNote6 ");
                                        break;
                                    default:
                                        break;
                                }
                            }
                        }

                        oCmd.CommandType = CommandType.Text;

                        // FROM can still gain a join from the UserID filter above, so it is
                        // appended only after all the filters have been applied.
                        sb.Append(sbFrom.ToString());
                        sb.Append(sbWhere.ToString());


                        // With only ClientName set and ShippingBranchID and ShippingZoneID empty,
                        // the WHERE part reads: WHERE 1=1 AND RD.ClientName = @ClientName AND
                        // LD.FilterServiceType = -1 AND LD.UserContext > 0.
                        oCmd.CommandText = sb.ToString();
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        //Run the Query and get a DataTable result Back
                        resultTable = new DataTable();

                        using (SqlDataAdapter adapter = new SqlDataAdapter(oCmd))
                        {
                            // Fill opens and closes the connection that the outer using block
                            // already opened, leaving it open until that block ends.
                            adapter.Fill(resultTable);
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return resultTable;
        }

        /// <summary>
        /// Maps one header row into a new ServiceInformation with a new QuoteInformation. It is
        /// shared by the three service loaders and GetScheduledTaskQuoteDetails, so every row shape
        /// they pass must carry the columns read without a Contains check.
        /// </summary>
        public static ServiceInformation FillServiceInfo(DataRow oQuoteSearchRow)
        {
            ServiceInformation oService = new ServiceInformation();
            // Quote is always created, so callers can add line items to oService.Quote without a
            // null check.
            oService.Quote = new QuoteInformation();

            if (oQuoteSearchRow["QuoteID"] != System.DBNull.Value)
            {
                // QuoteID is unboxed as a Guid and QuoteNumber cast to string, so those columns
                // must come back as uniqueidentifier and character types.
                oService.Quote.QuoteID = (Guid)oQuoteSearchRow["QuoteID"];
            }

            if (oQuoteSearchRow["QuoteNumber"] != System.DBNull.Value)
            {
                oService.Quote.QuoteNumber = (string)oQuoteSearchRow["QuoteNumber"];
            }

            // TaskID, Status, ManufacturingStatus, QuoteNotesComp and CompletedTouchTime are
            // optional, because this method fills rows from several different result shapes. The
            // other columns it reads must be present.
            if (oQuoteSearchRow.Table.Columns.Contains("TaskID") && oQuoteSearchRow["TaskID"] != System.DBNull.Value)
            {
                oService.QuoteWFTaskID = Convert.ToInt32(oQuoteSearchRow["TaskID"]);
            }

            if (oQuoteSearchRow["ShippingName"] != System.DBNull.Value)
            {
                oService.Quote.ShipName = (string)oQuoteSearchRow["ShippingName"];
            }

            if (oQuoteSearchRow["ShippingAddress1"] != System.DBNull.Value)
            {
                oService.Quote.ShipAddress1 = (string)oQuoteSearchRow["ShippingAddress1"];
            }

            if (oQuoteSearchRow["ShippingAddress2"] != System.DBNull.Value)
            {
                oService.Quote.ShipAddress2 = (string)oQuoteSearchRow["ShippingAddress2"];
            }

            if (oQuoteSearchRow["ShippingAddress3"] != System.DBNull.Value)
            {
                oService.Quote.ShipAddress3 = (string)oQuoteSearchRow["ShippingAddress3"];
            }

            if (oQuoteSearchRow["ShippingCity"] != System.DBNull.Value)
            {
                oService.Quote.ShipCity = (string)oQuoteSearchRow["ShippingCity"];
            }

            if (oQuoteSearchRow["ShippingState"] != System.DBNull.Value)
            {
                oService.Quote.ShipState = (string)oQuoteSearchRow["ShippingState"];
            }

            if (oQuoteSearchRow["ShippingPhone"] != System.DBNull.Value)
            {
                oService.Quote.ShipPhone = (string)oQuoteSearchRow["ShippingPhone"];
            }

            if (oQuoteSearchRow["ShippingZip"] != System.DBNull.Value)
            {
                oService.Quote.ShipZip = (string)oQuoteSearchRow["ShippingZip"];
            }

            if (oQuoteSearchRow["ServiceType"] != System.DBNull.Value)
            {
                // ServiceType is cast from its integer to AppointmentType without checking that
                // the value is defined.
                oService.ServiceType = (AppointmentType)Convert.ToInt32(oQuoteSearchRow["ServiceType"]);
            }

            if (oQuoteSearchRow["ClientName"] != System.DBNull.Value)
            {
                oService.ClientName = Convert.ToString(oQuoteSearchRow["ClientName"]);
            }

            if (oQuoteSearchRow["ClientIntegrationID"] != System.DBNull.Value)
            {
                oService.ClientID = Convert.ToString(oQuoteSearchRow["ClientIntegrationID"]);
            }

            if (oQuoteSearchRow["TouchTime"] != System.DBNull.Value)
            {
                // The time columns go through Convert.ToInt32, so any numeric column type is
                // accepted.
                oService.TouchTime = Convert.ToInt32(oQuoteSearchRow["TouchTime"]);
            }

            if (oQuoteSearchRow["MaxCrew"] != System.DBNull.Value)
            {
                oService.MaxCrew = Convert.ToInt32(oQuoteSearchRow["MaxCrew"]);
            }

            if (oQuoteSearchRow["MaxSkill"] != System.DBNull.Value)
            {
                oService.MaxSkill = Convert.ToInt32(oQuoteSearchRow["MaxSkill"]);
            }

            if (oQuoteSearchRow["ScheduledTime"] != System.DBNull.Value)
            {
                oService.ScheduledTime = Convert.ToInt32(oQuoteSearchRow["ScheduledTime"]);
            }

            if (oQuoteSearchRow["CompletedTime"] != System.DBNull.Value)
            {
                oService.CompletedTime = Convert.ToInt32(oQuoteSearchRow["CompletedTime"]);
            }

            if (oQuoteSearchRow["ShipDate"] != System.DBNull.Value)
            {
                // ShipDate keeps its full value, including any time of day.
                oService.ShipDate = Convert.ToDateTime(oQuoteSearchRow["ShipDate"]);
            }

            // The client name is copied onto the quote so that both objects carry the same value.
            oService.Quote.ClientName = oService.ClientName;

            if (oQuoteSearchRow.Table.Columns.Contains("Status") && oQuoteSearchRow["Status"] != System.DBNull.Value)
            {
                // Status is an optional column. When it is absent, QuoteStatus keeps the default
                // of QuoteInformation.
                oService.Quote.QuoteStatus = (QuoteStatus)(Convert.ToInt32(oQuoteSearchRow["Status"]));
            }

            if (oQuoteSearchRow.Table.Columns.Contains("ManufacturingStatus") && oQuoteSearchRow["ManufacturingStatus"] != DBNull.Value)
            {
                oService.Quote.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(oQuoteSearchRow["ManufacturingStatus"]);
            }

            if (oQuoteSearchRow.Table.Columns.Contains("QuoteNotesComp") && oQuoteSearchRow["QuoteNotesComp"] != System.DBNull.Value)
            {
                // The compressed notes are expanded with Zip.UnZipData. A QuoteNotesComp of NULL
                // leaves QuoteNotes unset.
                oService.Quote.QuoteNotes = Zip.UnZipData((byte[])oQuoteSearchRow["QuoteNotesComp"]);
            }

            if (oQuoteSearchRow.Table.Columns.Contains("CompletedTouchTime") && oQuoteSearchRow["CompletedTouchTime"] != DBNull.Value)
            {
                oService.CompletedTouchTime = Convert.ToInt32(oQuoteSearchRow["CompletedTouchTime"]);
            }

            return oService;
        }

        /// <summary>
        /// Gets a subset of the fields used by GetServiceQuoteSearchResults in a DataTable
        /// for a specific quote
        /// </summary>
        /// <param name="quoteID"></param>
        /// <param name="connection"></param>
        /// <returns></returns>
        public DataTable GetResourceSchedulingSearchResultInfoForQuote(Guid quoteID, SqlConnection connection)
        {
            // Loads one quote's row in the shape of the search results. The note and
            // purchased-parts columns are requested only when the configuration shows them.
            bool isLocalConnection = false;
            DataTable returnTable = new DataTable("QuoteInfo");

            try
            {
                // When the caller passes a connection, the caller owns it and it is not closed
                // here. Only a connection opened in this method is disposed.
                if (connection == null)
                {
                    connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                    // isLocalConnection records that this method opened the connection, so the
                    // finally block disposes only a connection it owns.
                    connection.Open();

                    isLocalConnection = true;
                }

                SqlCommand cmd = new SqlCommand("dbo.GetResourceSchedulingSearchResultInfoForQuote", connection);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);

                // IncludeNotes and IncludeHasPurchasedParts are sent only when true, so otherwise
                // the procedure's defaults apply.
                if (this.m_oConfig.ViewSetupSettings != null)
                {
                    // For example, a view setup that shows QuoteNote3 alone is enough to send
                    // @IncludeNotes. With no note column configured, the parameter is not sent.
                    if (this.m_oConfig.ViewSetupSettings.Any(ViewSetupSetting =>
                                                            ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.QuoteNote1
                                                            || ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.QuoteNote2
                                                            || ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.QuoteNote3
                                                            || ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.QuoteNote4
                                                            || ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.QuoteNote5
                                                            || ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.QuoteNote6))
                    {
                        cmd.Parameters.AddWithValue("@IncludeNotes", true);
                    }
                }

                // Purchased parts are requested when the global column flag is on, or when any
                // view setup shows the PurchasedParts column.
                if (this.m_oConfig.ShowPurchasedPartsColumn || (this.m_oConfig.ViewSetupSettings != null && this.m_oConfig.ViewSetupSettings.Any(ViewSetupSetting => ViewSetupSetting.SearchColumn.Value == (byte)ResourceSchedulingSearchColumn.PurchasedParts)))
                {
                    cmd.Parameters.AddWithValue("@IncludeHasPurchasedParts", true);
                }

                SqlDataAdapter dAdapter = new SqlDataAdapter(cmd);
                // A caller's connection must already be open. Fill leaves an open connection open,
                // so the caller's connection stays usable after the call.
                dAdapter.Fill(returnTable);
            }
            finally
            {
                if (isLocalConnection && connection != null)
                {
                    // Dispose closes the connection this method opened. There is no catch block,
                    // so exceptions reach the caller after this cleanup.
                    connection.Dispose();
                }
            }
            return returnTable;
        }

        #region LineItem-relevant methods

        /// <summary>
        /// Get a list of line items for a certain quote (used by service module)
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="UserContext"></param>
        /// <returns></returns>
        public List<LineItemInformation> GetLineItemsForQuote(Guid QuoteID, int UserContext)
        {
            // Reads line items from the ServiceModuleGetLineItemsForQuote table-valued function
            // and maps each row with FillLineItemInfo. Duplicates are not removed.
            DataTable LineItems = new DataTable();
            List<LineItemInformation> ReturnList = new List<LineItemInformation>();

            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    // The command type is left at Text. The connection is not opened here, because
                    // Fill opens and closes it.
                    using (SqlCommand oCmd = new SqlCommand("SELECT * FROM ServiceModuleGetLineItemsForQuote(@QuoteID, @UserContext, @IncludeReturns)", oConn))
                    {
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@QuoteID"].Value = QuoteID;
                        oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                        // UserContext is sent as TinyInt, so it must be between 0 and 255.
                        oCmd.Parameters["@UserContext"].Value = UserContext;
                        SqlParameter IncludeReturns = new SqlParameter("@IncludeReturns", System.Data.SqlDbType.Bit);
                        IncludeReturns.Value = this.m_oConfig.ReturnsAvailable;
                        oCmd.Parameters.Add(IncludeReturns);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(LineItems);
                        }
                    }
                }

                foreach (DataRow LineItemRow in LineItems.Rows)
                {
                    // Every returned row becomes a line item, in the order the function returns
                    // them.
                    ReturnList.Add(this.FillLineItemInfo(LineItemRow));
                }
            }
            catch (Exception)
            {
                throw;
            }

            return ReturnList;
        }

        /// <summary>
        /// Fill a line item from a row (used by service module)
        /// </summary>
        /// <param name="LineItemRow"></param>
        /// <returns></returns>
        public LineItemInformation FillLineItemInfo(DataRow LineItemRow)
        {
            // Maps one line item row. ServiceType is unboxed as an int, and a value of 0 or below
            // becomes null. For example, 0 gives null, and 3 gives (AppointmentType)3. All other
            // columns except the three required ones are optional and are checked with Contains
            // first.
            LineItemInformation ReturnLineItem = new LineItemInformation();
            // LineItemID, ServiceType and Number are required. A null in any of them throws an
            // exception on the cast.
            ReturnLineItem.LineItemID = (Guid)LineItemRow["LineItemID"];

            // Do not display a generic appt type
            ReturnLineItem.ServiceType = ((int)LineItemRow["ServiceType"] > 0) ? (AppointmentType?)(int)LineItemRow["ServiceType"] : null;

            ReturnLineItem.LineItemNumber = (string)LineItemRow["Number"];

            // The compressed description takes precedence over the plain one.
            if (LineItemRow.Table.Columns.Contains("DescriptionComp") && LineItemRow["DescriptionComp"] != System.DBNull.Value)
            {
                ReturnLineItem.Description = Zip.UnZipData((byte[])LineItemRow["DescriptionComp"]);
            }
            else if (LineItemRow.Table.Columns.Contains("Description") && LineItemRow["Description"] != System.DBNull.Value)
            {
                ReturnLineItem.Description = (string)LineItemRow["Description"];
            }

            if (LineItemRow.Table.Columns.Contains("UserContext") && LineItemRow["UserContext"] != System.DBNull.Value)
            {
                // UserContext, Quantity and ManufacturingStatus go through Convert, so any numeric
                // column type is accepted for them.
                ReturnLineItem.UserContext = Convert.ToInt32(LineItemRow["UserContext"]);
            }

            if (LineItemRow.Table.Columns.Contains("Quantity") && LineItemRow["Quantity"] != DBNull.Value)
            {
                ReturnLineItem.Quantity = Convert.ToDecimal(LineItemRow["Quantity"]);
            }

            if (LineItemRow.Table.Columns.Contains("ProductCode") && LineItemRow["ProductCode"] != DBNull.Value)
            {
                ReturnLineItem.ProductCode = (string)LineItemRow["ProductCode"];
            }

            if (LineItemRow.Table.Columns.Contains("ProductCodeLocked") && LineItemRow["ProductCodeLocked"] != DBNull.Value)
            {
                ReturnLineItem.ProductCodeLocked = Convert.ToBoolean(LineItemRow["ProductCodeLocked"]);
            }

            if (LineItemRow.Table.Columns.Contains("Installable") && LineItemRow["Installable"] != DBNull.Value)
            {
                ReturnLineItem.Installable = (Installable)Convert.ToInt32(LineItemRow["Installable"]);
            }

            if (LineItemRow.Table.Columns.Contains("DealerPrice") && LineItemRow["DealerPrice"] != DBNull.Value)
            {
                // DealerPrice is unboxed directly, so the column must come back as a decimal or
                // money value.
                ReturnLineItem.DealerPrice = (decimal)LineItemRow["DealerPrice"];
            }

            if (LineItemRow.Table.Columns.Contains("PlannedInstallerID") && LineItemRow["PlannedInstallerID"] != System.DBNull.Value)
            {
                // PlannedInstallerID is parsed from its text form, so both uniqueidentifier and
                // GUID-formatted string columns are accepted.
                ReturnLineItem.PlannedInstallerID = new Guid(LineItemRow["PlannedInstallerID"].ToString());
            }

            if (LineItemRow.Table.Columns.Contains("PlannedInstallerName") && LineItemRow["PlannedInstallerName"] != System.DBNull.Value)
            {
                ReturnLineItem.PlannedInstallerName = LineItemRow["PlannedInstallerName"].ToString();
            }

            if (LineItemRow.Table.Columns.Contains("ManufacturingStatus") && (LineItemRow["ManufacturingStatus"] != DBNull.Value))
            {
                // ManufacturingStatus is converted through its string form, so the column's text
                // must parse as an integer.
                ReturnLineItem.ManufacturingStatus = (ScheduledStatus)(Convert.ToInt32(LineItemRow["ManufacturingStatus"].ToString()));
            }

            if (LineItemRow.Table.Columns.Contains("Weight") && LineItemRow["Weight"] != DBNull.Value)
            {
                // Weight is read as a double, whatever numeric type the column uses.
                ReturnLineItem.Weight = Convert.ToDouble(LineItemRow["Weight"]);
            }



            // Parse the LineItemInstallLineModification information
            if (ReturnLineItem.Installable == Installable.ModifiedInstall)
            {
                // Only Possible for a ModifiedInstall
                List<LineItemInstallLineModification> LineItemInstallLineModificationList = this.GetLineItemInstallLineModification(ReturnLineItem.LineItemID);
                // Installable is set above, so this check depends on that earlier block. Each
                // ModifiedInstall line costs one call to GetLineItemInstallLineModification on its
                // own connection.
                ReturnLineItem.LineItemInstallLineModificationList = LineItemInstallLineModificationList;

            }
            else
            {
                // Lines that are not ModifiedInstall get null rather than an empty list, so code
                // reading the list has to check for null.
                ReturnLineItem.LineItemInstallLineModificationList = null;
            }


            if (LineItemRow.Table.Columns.Contains("LineNotesComp") && LineItemRow["LineNotesComp"] != System.DBNull.Value)
            {
                // LineNotes is filled only from the compressed column. There is no plain-text
                // fallback as there is for Description.
                ReturnLineItem.LineNotes = Zip.UnZipData((byte[])LineItemRow["LineNotesComp"]);
            }

            return ReturnLineItem;
        }
        #endregion

        /// <summary>
        /// Usage History tab (outside of appointment settings)
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <returns></returns>
        public DataTable GetHistoricalServiceTable(Guid QuoteID)
        {
            // Returns a new table filled by FillHistoricalServiceTable.
            DataTable HistoricalInfo = new DataTable();
            FillHistoricalServiceTable(QuoteID, ref HistoricalInfo);
            return HistoricalInfo;
        }

        /// <summary>
        /// Usage History report (outside of appointment settings) fill
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="HistoricalInfo"></param>
        public void FillHistoricalServiceTable(Guid QuoteID, ref DataTable HistoricalInfo)
        {
            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    // GetHistoricalServiceInfo is queried as a table-valued function, so the
                    // columns come straight from that function.
                    using (SqlCommand oCmd = new SqlCommand("SELECT * FROM GetHistoricalServiceInfo(@QuoteID)", oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@QuoteID"].Value = QuoteID;

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            // The caller's table is cleared and refilled in place, so any bindings
                            // to that table stay attached.
                            HistoricalInfo.BeginLoadData();
                            HistoricalInfo.Clear();
                            oData.Fill(HistoricalInfo);
                            // BeginLoadData turns off notifications, index upkeep and constraints
                            // during the load. EndLoadData turns them back on and throws if the
                            // loaded rows break a constraint on the table.
                            HistoricalInfo.EndLoadData();
                        }
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns a DataSet with five touch-time tables for one license. TouchTimes and
        /// TouchTimeRelationships are linked by a relation on TouchTimeID.
        /// </summary>
        public DataSet GetTouchTimeData(int licenseID)
        {
            DataSet TouchTimes = new DataSet();
            // These two tables are created first because the relation added at the end refers to
            // both by name.
            TouchTimes.Tables.Add("TouchTimeRelationships");
            TouchTimes.Tables.Add("TouchTimes");

            string licenseString;

            // A license ID of 0 selects the rows with a NULL LicenseID. The @LicenseID parameter
            // is still added, but it is not used in that case.
            if (licenseID == 0)
            {
                licenseString = "IS NULL ";
            }
            else
            {
                licenseString = "= @LicenseID";
            }

            try
            {
                // All five queries share oConn without opening it. Each Fill opens and closes it
                // in turn.
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    // For example, license 7 gives WHERE TouchTimes.LicenseID = @LicenseID with 7
                    // bound, while license 0 gives WHERE TouchTimes.LicenseID IS NULL.
                    string cmdText = @"SELECT TouchTimeRelationships.* FROM TouchTimeRelationships " +
                        "JOIN TouchTimes ON TouchTimeRelationships.TouchTimeID = TouchTimes.TouchTimeID " +
                        "WHERE TouchTimes.LicenseID " + licenseString;
                    using (SqlCommand oCmd = new SqlCommand(cmdText, oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        // The parameter is added in both cases. When the text uses IS NULL,
                        // nothing refers to it.
                        oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(TouchTimes.Tables["TouchTimeRelationships"]);
                        }
                    }

                    using (SqlCommand oCmd = new SqlCommand("SELECT * FROM TouchTimes WHERE LicenseID " + licenseString, oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(TouchTimes.Tables["TouchTimes"]);
                        }
                    }

                    using (SqlCommand oCmd = new SqlCommand("SELECT * FROM TouchTimeProblems WHERE LicenseID " + licenseString, oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            // The table has to be added before Fill, because
                            // Tables["TouchTimeProblems"] would otherwise return null.
                            TouchTimes.Tables.Add("TouchTimeProblems");
                            oData.Fill(TouchTimes.Tables["TouchTimeProblems"]);
                        }
                    }

                    using (SqlCommand oCmd = new SqlCommand("SELECT * FROM TouchTimeServices WHERE LicenseID " + licenseString, oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            // The services and components tables follow the same pattern, so each
                            // is added only when its own query runs.
                            TouchTimes.Tables.Add("TouchTimeServices");
                            oData.Fill(TouchTimes.Tables["TouchTimeServices"]);
                        }
                    }

                    using (SqlCommand oCmd = new SqlCommand("SELECT * FROM TouchTimeComponents WHERE LicenseID " + licenseString, oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.AddWithValue("@LicenseID", licenseID);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            TouchTimes.Tables.Add("TouchTimeComponents");
                            oData.Fill(TouchTimes.Tables["TouchTimeComponents"]);
                        }
                    }
                }

                // The relation needs TouchTimeID to exist in both tables. Every relationship row
                // must have a matching touch time, or adding the constraint will throw.
                TouchTimes.Relations.Add(
                    new DataRelation(
                        "fk_TouchTimeID",
                        TouchTimes.Tables["TouchTimes"].Columns["TouchTimeID"],
                        TouchTimes.Tables["TouchTimeRelationships"].Columns["TouchTimeID"]
                    )
                );
            }
            catch (Exception)
            {
                throw;
            }

            return TouchTimes;
        }

        /// <summary>
        /// Gets the touch time info for a quote
        /// </summary>
        /// <param name="Quote"></param>
        /// <returns></returns>
        public DataTable GetTouchTimeInfoForQuote(QuoteInformation Quote)
        {
            // Returns every touch-time row for the quote's line items, using an IN list built from
            // the line item IDs.
            DataTable TouchTimeInfo = new DataTable();

            try
            {
                StringBuilder sbCommand = new StringBuilder();
                // AppendLine puts a line break after each fixed part, which keeps the SQL words
                // apart.
                sbCommand.AppendLine("SELECT * FROM LineItemTouchTimes");
                sbCommand.AppendLine("WHERE LineItemID IN (");

                // Each line item ID is quoted and followed by a comma, and the trailing ",)" is
                // then replaced with ")". For example, two IDs produce "('a','b')". With no line
                // items the list holds NULL, which matches no rows.
                Quote.LineItems.ForEach(delegate(LineItemInformation li)
                {
                    sbCommand.Append("'" + li.LineItemID.ToString() + "',");
                }
                );

                if (Quote.LineItems.Count == 0)
                {
                    sbCommand.Append("NULL");
                }

                sbCommand.Append(")");
                sbCommand.Replace(",)", ")");

                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    // The connection is opened by Fill and closed again when it finishes.
                    using (SqlCommand oCmd = new SqlCommand(sbCommand.ToString(), oConn))
                    {
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(TouchTimeInfo);
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return TouchTimeInfo;
        }

        /// <summary>
        /// Saves the touch time info for the quote based on the line items
        /// </summary>
        /// <param name="LineItemTouchTimes"></param>
        public void SaveTouchTimeInfoForQuote(DataTable LineItemTouchTimes)
        {
            // Writes the Added, Modified and Deleted rows of LineItemTouchTimes to the table of
            // the same name, using commands generated by SqlCommandBuilder.
            try
            {
                // The WHERE 1=0 select returns no rows. It only supplies the schema that
                // SqlCommandBuilder uses to generate the insert, update and delete commands for
                // the table passed in.
                string cmdText = @"SELECT * FROM LineItemTouchTimes WITH(NOLOCK) WHERE 1=0";
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand(cmdText, oConn))
                    {
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            // The builder registers itself with the adapter. Keeping it in the
                            // using block for the whole Update makes sure the generated commands
                            // are available when Update asks for them.
                            using (SqlCommandBuilder oBuilder = new SqlCommandBuilder(oData))
                            {
                                oData.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                                // Update opens the connection, runs one generated command per
                                // changed row, and closes it again. Rows that save successfully
                                // are accepted.
                                oData.Update(LineItemTouchTimes);
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Updates a line item description
        /// </summary>
        /// <param name="LineItems"></param>
        public void UpdateLineItemDescriptions(List<LineItemInformation> LineItems)
        {
            // Writes the description, compressed description and product code of every line item
            // in the list, one UPDATE each, on a single open connection.
            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    // One command with four parameters is built once. Only the parameter values
                    // change from item to item.
                    SqlCommand oCmd = new SqlCommand("UPDATE LineItems SET Description = @Description, DescriptionComp = @DescriptionComp, ProductCode = @ProductCode WHERE LineItemID = @LineItemID", oConn);
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                    oCmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
                    oCmd.Parameters.Add("@Description", SqlDbType.VarChar);
                    // The compressed description is bound as Image because Zip.ZipData produces
                    // bytes.
                    oCmd.Parameters.Add("@DescriptionComp", SqlDbType.Image);
                    oCmd.Parameters.Add("@ProductCode", SqlDbType.VarChar);

                    oConn.Open();

                    LineItems.ForEach(delegate(LineItemInformation li)
                    {
                        oCmd.Parameters["@LineItemID"].Value = li.LineItemID;

                        if (li.Description != null)
                        {
                            oCmd.Parameters["@Description"].Value = li.Description;
                            // The plain and compressed descriptions are written together so they
                            // stay in step. A null description clears both.
                            oCmd.Parameters["@DescriptionComp"].Value = Zip.ZipData(li.Description);
                        }
                        else
                        {
                            oCmd.Parameters["@Description"].Value = DBNull.Value;
                            oCmd.Parameters["@DescriptionComp"].Value = DBNull.Value;
                        }

                        if (li.ProductCode != null)
                        {
                            oCmd.Parameters["@ProductCode"].Value = li.ProductCode;
                        }
                        else
                        {
                            // A null ProductCode is written as NULL, so the stored product code is
                            // cleared.
                            oCmd.Parameters["@ProductCode"].Value = DBNull.Value;
                        }

                        // Each item is its own round trip with no transaction. If a later update
                        // throws, the earlier ones stay written.
                        oCmd.ExecuteNonQuery();
                    }
                    );

                    oConn.Close();
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Sets the planned ship date of a quote's line items to the date part of Date. When
        /// IsCalnovioEnvironment reports true, it also updates the matching work orders.
        /// </summary>
        public void UpdatePlannedShipDates(Guid QuoteID, DateTime Date)
        {
            SqlConnection oConn = null;
            SqlCommand oCmd = null;
            SqlDataReader oReader = null;

            StringBuilder wos = new StringBuilder();
            DateTime dt_Date = Date;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Setup the command
                oCmd = new SqlCommand("UpdateLIPlannedShipDate", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@QuoteID"].Value = QuoteID;

                oCmd.Parameters.Add("@PlannedShipDate", SqlDbType.SmallDateTime);
                // Only the date part is stored, so time is dropped from the planned ship date.
                oCmd.Parameters["@PlannedShipDate"].Value = dt_Date.Date;

                // Get all the LineItemIds so the matching work orders can be updated as well
                if (!ApplicationDatabaseSchema.IsCalnovioEnvironment(oConn, ref this.m_IsCalnovioEnvironment))
                {
                    // Outside that environment, ExecuteNonQuery runs the procedure and discards
                    // any rows it returns. No work-order step follows.
                    oCmd.ExecuteNonQuery();
                }
                else
                {
                    // In that environment, the same procedure is read as rows of LineItemID values
                    // that feed the work-order update.
                    using (oReader = oCmd.ExecuteReader())
                    {
                        // The IDs collected here become a comma-separated list for the work-order
                        // update.
                        bool FirstTime = true;
                        while (oReader.Read())
                        {
                            // Blank IDs are skipped. For example, rows a, blank and b give "a,b".
                            if ((oReader["LineItemID"].ToString() != ""))
                            {
                                if (FirstTime)
                                {
                                    wos.Append(oReader["LineItemID"]);
                                    FirstTime = false;
                                }
                                else
                                {
                                    wos.Append(",");
                                    wos.Append(oReader["LineItemID"]);
                                }
                            }
                        }
                    }

                    // Now we need to close the connection and reopen it so we can do the WO updates
                    if ((oConn != null) && (oConn.State == ConnectionState.Open))
                    {
                        // The first connection is closed and set to null, so the finally block
                        // sees only the second one.
                        oConn.Close();
                        oConn.Dispose();
                        oConn = null;
                    }

                    // The work-order update runs on a new connection opened after the first one
                    // has been closed.
                    oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);

                    // Setup the command
                    oCmd = new SqlCommand("UpdateWOPlannedShipDate", oConn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                    oCmd.Parameters.Add("@LineItems", SqlDbType.VarChar);
                    // If no line item IDs came back, wos is an empty string and the work-order
                    // procedure still runs with it.
                    oCmd.Parameters["@LineItems"].Value = wos.ToString();

                    oCmd.Parameters.Add("@PlannedShipDate", SqlDbType.SmallDateTime);
                    oCmd.Parameters["@PlannedShipDate"].Value = dt_Date.Date;

                    oConn.Open();
                    oCmd.ExecuteNonQuery();
                    // The second connection is closed here on success. The finally block closes it
                    // if an exception came first.
                    oConn.Close();
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        } // END member function: UpdatePlannedShipDates()

        /// <summary>
        /// Updates the planned ship dates for a quotes items based on the earliest appointment date.
        /// </summary>
        /// <param name="QuoteID"></param>
        public void UpdatePlannedShipDates(Guid QuoteID)
        {
            // AppointmentDate stays null unless the lookup returns a date. Only then are the ship
            // dates updated.
            DateTime? AppointmentDate;
            AppointmentDate = null;

            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    // This returns the quote's earliest appointment. With no appointments the
                    // value is DBNull and the ship dates are not changed.
                    using (SqlCommand oCmd = new SqlCommand("Select FirstAppointment From dbo.FindEarliestAppointmentDateForQuote('" + QuoteID.ToString() + "')", oConn))
                    {
                        // The connection is opened only after the command is built, and the using
                        // blocks close both.
                        oConn.Open();
                        oCmd.CommandType = CommandType.Text;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        object dateVal = oCmd.ExecuteScalar();
                        if (dateVal != DBNull.Value)
                        {
                            // The full date and time of the earliest appointment is passed on. The
                            // overload called below keeps only its date part.
                            AppointmentDate = Convert.ToDateTime(dateVal);
                        }
                    }
                }

                // If there are any appointments, update our shipping dates
                if (AppointmentDate.HasValue)
                {
                    this.UpdatePlannedShipDates(QuoteID, AppointmentDate.Value);
                }

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns DataTable containing list of clients the current user has access to.
        /// </summary>
        /// <param name="UserID">The UserID to filter the Client results by.</param>
        /// <returns>DataTable containing client list</returns>
        public DataTable GetClientInformation(Guid UserID, bool manufacturer, int userContext)
        {
            // Returns the active clients, sorted by name, that a user may see. For a manufacturer,
            // every client whose Status is 0 is returned, whatever the user.
            try
            {
                DataTable _clients = new DataTable();

                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    StringBuilder sbCmdText = new StringBuilder();
                    sbCmdText.AppendLine("SELECT Clients.ClientName, Clients.IntegrationID As ClientIntegrationID ");
                    sbCmdText.AppendLine("FROM dbo.Clients WITH (NOLOCK) ");

                    // For example, with manufacturer set to true the query is just SELECT ... FROM
                    // dbo.Clients WITH (NOLOCK) WHERE Clients.Status = 0, and UserID is not used.
                    if (!manufacturer)
                    {
                        sbCmdText.AppendLine("INNER JOIN dbo.UsersToClients WITH (NOLOCK) ON UsersToClients.ClientID = Clients.ClientID ");
                    }

                    sbCmdText.AppendLine("WHERE Clients.Status = 0");

                    if (!manufacturer)
                    {
                        sbCmdText.AppendLine("    AND UsersToClients.UserID = @UserID");
                    }

                    using (SqlCommand oCmd = new SqlCommand(sbCmdText.ToString(), oConn))
                    {
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        if (!manufacturer)
                        {
                            // @UserID is bound only when the join and condition that use it are in
                            // the text.
                            oCmd.Parameters.AddWithValue("@UserID", UserID);
                        }

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(_clients);
                        }
                    }

                    DataView oView = _clients.DefaultView;
                    // Sorting goes through the table's default view. ToTable copies the rows in
                    // that order into a new table.
                    oView.Sort = "ClientName ASC";
                    // The rows are sorted by client name on the client side, and a new sorted
                    // table is returned.
                    _clients = oView.ToTable();
                }

                return _clients;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Updates/Saves the quote when an appoitment is displayed as calendar event.
        /// </summary>
        /// <param name="oQuote">The quote which should be updated.</param>
        public void UpdateQuoteToScheduledStatus(QuoteInformation oQuote)
        {
            // The quote is updated only in a Calnovio environment. Everywhere else this method
            // does nothing.
            if (ApplicationDatabaseSchema.IsCalnovioEnvironment(this.m_oConfig.BrabeRenConnectionString, ref this.m_IsCalnovioEnvironment))
            {

                try
                {
                    // The environment check above is given the connection string, while
                    // UpdatePlannedShipDates passes an open connection. Both share the same ref
                    // field.
                    using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                    {
                        // Setting up the Sprocs parameters
                        SqlCommand oCmd = new SqlCommand("UpdateQuoteToScheduledStatus", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@QuoteID"].Value = oQuote.QuoteID;

                        oConn.Open();
                        oCmd.ExecuteNonQuery();
                        // Close is called on success. The using block closes and disposes the
                        // connection in any case.
                        oConn.Close();
                    }

                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        #endregion

        #region Installation Related Method

        /// <summary>
        /// Gets the line item installation charge info for the specified quote
        /// </summary>
        /// <param name="QuoteID">ID of quote</param>
        /// <param name="userContext">User context</param>
        /// <returns>DataTable containing charge info</returns>
        public DataTable GetLineItemInstallationChargesForQuote(Guid QuoteID, UserContexts userContext)
        {
            // Returns the installation charge rows of one quote for the given user context.
            SqlConnection oConn = null;
            DataTable oTable = new DataTable("InstallCharges");

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the installation charges from the
                //  database by issueing the necessary stored procedure
                SqlCommand oCmd = new SqlCommand("GetLineItemInstallationChargesForQuote", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@QuoteID"].Value = QuoteID;
                oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                // The UserContexts enum goes through int into a TinyInt parameter, so its values
                // must be between 0 and 255.
                oCmd.Parameters["@UserContext"].Value = (int)userContext;

                //Run the Query and get a DataTable result Back
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                da.Fill(oTable);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
            return oTable;
        }

        #endregion

        #region Confirmation Related Methods

        /// <summary>
        /// Marks the listed appointments as confirmed by the user. The procedure also receives the
        /// settings for updating ship dates on confirmation and for using the work calendar.
        /// </summary>
        public void UpdateConfirmedByForAppointments(string appointmentIDs, Guid userID)
        {
            // A null or empty connection string skips the update without raising an error.
            if ((this.m_oConfig.BrabeRenConnectionString != null) & (this.m_oConfig.BrabeRenConnectionString != String.Empty))
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    SqlCommand oCmd = new SqlCommand("UpdateConfirmedByForAppointments", oConn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.Add("@AppointmentIDs", SqlDbType.VarChar);
                    // appointmentIDs is passed on as one VarChar value exactly as the caller
                    // formats it. This method neither splits nor checks it.
                    oCmd.Parameters["@AppointmentIDs"].Value = appointmentIDs;
                    oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                    oCmd.Parameters["@UserID"].Value = userID;
                    oCmd.Parameters.Add("@UpdateShipDatesOnAppointmentConfirm", SqlDbType.Bit);
                    // These two flags come from configuration, so the confirmation result depends
                    // on the settings at the time of the call.
                    oCmd.Parameters["@UpdateShipDatesOnAppointmentConfirm"].Value = this.m_oConfig.UpdateShipDatesOnAppointmentConfirm;
                    oCmd.Parameters.Add("@UseWorkCalendar", SqlDbType.Bit);
                    oCmd.Parameters["@UseWorkCalendar"].Value = this.m_oConfig.UseWorkCalendar;
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                    oConn.Open();
                    oCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Marks quotes as confirmed by the user. Unlike the appointment version, no work-calendar
        /// flag is sent.
        /// </summary>
        public void UpdateConfirmedByForQuotes(string quoteIDs, Guid userID)
        {
            // The single & evaluates both comparisons even when the first is false. The result
            // matches &&, because comparing a null string with String.Empty does not throw.
            if ((this.m_oConfig.BrabeRenConnectionString != null) & (this.m_oConfig.BrabeRenConnectionString != String.Empty))
            {
                try
                {
                    using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                    {
                        SqlCommand oCmd = new SqlCommand("UpdateConfirmedByForQuotes", oConn);
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.Parameters.Add("@QuoteIDs", SqlDbType.VarChar);
                        // quoteIDs is sent as one VarChar value exactly as given.
                        oCmd.Parameters["@QuoteIDs"].Value = quoteIDs;
                        oCmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier);
                        oCmd.Parameters["@UserID"].Value = userID;
                        oCmd.Parameters.Add("@UpdateShipDatesOnAppointmentConfirm", SqlDbType.Bit);
                        oCmd.Parameters["@UpdateShipDatesOnAppointmentConfirm"].Value = this.m_oConfig.UpdateShipDatesOnAppointmentConfirm;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        oConn.Open();
                        oCmd.ExecuteNonQuery();
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        #endregion

        #region Reason Code Methods

        /// <summary>
        /// Get Reason Codes
        /// </summary>
        public ReasonCodeList GetServiceReasonCodes()
        {
            // Returns the reason codes that are allowed on service, ordered by Code, as a
            // ReasonCodeList.
            SqlConnection oConn = null;
            SqlDataReader oReader = null;
            string cmdText = "";

            // Initialize
            ReasonCodeList reasonCodeList = new ReasonCodeList();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the reason codes from the database
                cmdText += "SELECT ReasonCodes.* FROM ReasonCodes ";
                // Only rows with AllowOnService equal to 1 are returned, and the results are
                // ordered by Code ascending.
                cmdText += "WHERE  AllowOnService = 1 ";
                cmdText += "ORDER BY Code ASC";

                SqlCommand oCmd = new SqlCommand(cmdText, oConn);
                oCmd.CommandType = CommandType.Text;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    // Loading reason codes from the reader object

                    ReasonCode _reasonCode = new ReasonCode();

                    // ID is required. A NULL ID gives an empty string, which int.Parse cannot
                    // parse.
                    _reasonCode.ID = int.Parse(oReader["ID"].ToString());

                    if (oReader["Code"] != System.DBNull.Value)
                    {
                        _reasonCode.Code = oReader["Code"].ToString();
                    }

                    if (oReader["Description"] != System.DBNull.Value)
                    {
                        _reasonCode.Description = oReader["Description"].ToString();
                    }

                    if (oReader["StartDate"] != System.DBNull.Value)
                    {
                        // StartDate and EndDate are parsed from their text form with the current
                        // culture.
                        _reasonCode.StartDate = DateTime.Parse(oReader["StartDate"].ToString());
                    }

                    if (oReader["EndDate"] != DBNull.Value)
                    {
                        _reasonCode.EndDate = DateTime.Parse(oReader["EndDate"].ToString());
                    }

                    if (oReader["AllowOnCreditMemo"] != DBNull.Value)
                    {
                        // Convert.ToBoolean on a string accepts only True or False, which is how a
                        // bit column prints. CommentRequired is parsed as an int first for that
                        // reason.
                        _reasonCode.AllowOnCreditMemo = Convert.ToBoolean(oReader["AllowOnCreditMemo"].ToString());
                    }

                    if (oReader["AllowOnReturns"] != DBNull.Value)
                    {
                        _reasonCode.AllowOnReturns = Convert.ToBoolean(oReader["AllowOnReturns"].ToString());
                    }

                    if (oReader["AllowOnOrderEntry"] != DBNull.Value)
                    {
                        _reasonCode.AllowOnOrderEntry = Convert.ToBoolean(oReader["AllowOnOrderEntry"].ToString());
                    }

                    if (oReader["AllowOnService"] != DBNull.Value)
                    {
                        _reasonCode.AllowOnService = Convert.ToBoolean(oReader["AllowOnService"].ToString());
                    }

                    if (oReader["DiscountPct"] != DBNull.Value)
                    {
                        // DiscountPct is parsed from text with the current culture's number
                        // format.
                        _reasonCode.DiscountPct = Double.Parse(oReader["DiscountPct"].ToString());
                    }

                    if (oReader["DiscountType"] != DBNull.Value)
                    {
                        _reasonCode.DiscountType = oReader["DiscountType"].ToString();
                    }

                    if (oReader["MfgDateRequired"] != DBNull.Value)
                    {
                        _reasonCode.MfgDateRequired = Convert.ToBoolean(oReader["MfgDateRequired"].ToString());
                    }

                    if (oReader["ReferenceRequired"] != DBNull.Value)
                    {
                        _reasonCode.ReferenceRequired = Convert.ToBoolean(oReader["ReferenceRequired"].ToString());
                    }

                    if (oReader["GLCode"] != DBNull.Value)
                    {
                        _reasonCode.GLCode = oReader["GLCode"].ToString();
                    }

                    if (oReader["CommentRequired"] != DBNull.Value)
                    {
                        // CommentRequired is parsed as a number before being converted to a
                        // boolean, so a value such as "1" becomes true.
                        _reasonCode.CommentRequired = Convert.ToBoolean(int.Parse(oReader["CommentRequired"].ToString()));
                    }

                    if (oReader["IsActive"] != DBNull.Value)
                    {
                        _reasonCode.IsActive = Convert.ToBoolean(oReader["IsActive"].ToString());
                    }
                    if (oReader["Deleted"] != DBNull.Value)
                    {
                        _reasonCode.Deleted = Convert.ToBoolean(oReader["Deleted"].ToString());
                    }

                    // Adding the reason code to the list
                    reasonCodeList.Add(_reasonCode);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oReader != null) && (!oReader.IsClosed))
                {
                    oReader.Close();
                    oReader.Dispose();
                    oReader = null;
                }

                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return reasonCodeList;
        }
        #endregion

        #region Contractor Info

        /// <summary>
        /// Get All Installers
        /// </summary>
        public InstallerList GetAllInstallers()
        {
            // installers stays null until the reader is open. Any failure before that is rethrown,
            // so a caller never receives null.
            SqlConnection oConn = null;
            SqlDataReader oReader = null;

            // Initialize
            InstallerList installers = null;
            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // Get the list of installers from the
                //  database by issueing the necessary stored procedure
                SqlCommand oCmd = new SqlCommand("GetAllInstallers", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oReader = oCmd.ExecuteReader();
                // The list is created only after ExecuteReader succeeds.
                installers = new InstallerList();
                while (oReader.Read())
                {
                    // Loading installers from reader object

                    Installer _installer = new Installer((Guid)oReader["InstallerID"]);

                    if (oReader["InstallerName"] != System.DBNull.Value)
                    {
                        // InstallerID is unboxed as a Guid when each Installer is built, so that
                        // column must be a non-NULL uniqueidentifier.
                        _installer.Name = oReader["InstallerName"].ToString();
                    }
                    else
                    {
                        // A missing name becomes an empty string rather than null.
                        _installer.Name = "";
                    }

                    if (oReader["Address1"] != System.DBNull.Value)
                    {
                        _installer.Address1 = oReader["Address1"].ToString();
                    }

                    if (oReader["Address2"] != System.DBNull.Value)
                    {
                        _installer.Address2 = oReader["Address2"].ToString();
                    }

                    if (oReader["City"] != System.DBNull.Value)
                    {
                        _installer.City = oReader["City"].ToString();
                    }

                    if (oReader["State"] != System.DBNull.Value)
                    {
                        _installer.State = oReader["State"].ToString();
                    }

                    if (oReader["Zip"] != System.DBNull.Value)
                    {
                        _installer.Zip = oReader["Zip"].ToString();
                    }

                    if (oReader["Phone"] != System.DBNull.Value)
                    {
                        _installer.Phone = oReader["Phone"].ToString();
                    }

                    if (oReader["Fax"] != System.DBNull.Value)
                    {
                        _installer.Fax = oReader["Fax"].ToString();
                    }

                    if (oReader["Email"] != System.DBNull.Value)
                    {
                        _installer.Email = oReader["Email"].ToString();
                    }

                    // Each installer is added in the order the procedure returns it.
                    installers.Add(_installer);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return installers;
        }

        #endregion

        /// <summary>
        /// Gets the list of line item additional charges for the quote
        /// </summary>
        public DataTable GetLineItemAdditionalCharges(Guid gQuoteID)
        {
            // Returns the additional charge rows of one quote in a table named
            // LineItemAdditionalCharges.
            SqlConnection oConn = null;
            DataTable oTable = new DataTable("LineItemAdditionalCharges");

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("GetLineItemAdditionalCharges", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@QuoteID"].Value = gQuoteID;

                //Run the Query and get a DataTable result Back
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                da.Fill(oTable);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return oTable;
        }

        /// <summary>
        /// Save the line item additional charge
        /// </summary>
        public void SaveLineItemAdditionalCharges(DataTable dtCharges)
        {
            // Saves changed rows with commands generated from the schema of the
            // LineItemAdditionalCharges table.
            SqlConnection oConn = null;

            try
            {

                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                //Creating the command object housed in the SqlDataAdapter
                string cmdText = "SELECT * FROM LineItemAdditionalCharges WHERE 1=0";
                // The WHERE 1=0 select returns no rows. It supplies only the columns and key the
                // command builder needs.
                SqlCommand oCmd = new SqlCommand(cmdText, oConn);

                oCmd.CommandType = CommandType.Text;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                //Write the changes back to the database
                SqlDataAdapter da = new SqlDataAdapter(oCmd);
                SqlCommandBuilder builder = new SqlCommandBuilder(da);
                // Update runs an INSERT, UPDATE or DELETE for each changed row in dtCharges.
                // Unchanged rows are skipped.
                da.Update(dtCharges);

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        /// <summary>
        /// Retrieves LineItemInstallLineModification information
        /// </summary>
        public List<LineItemInstallLineModification> GetLineItemInstallLineModification(Guid gLineItemID)
        {
            // Returns the recorded install changes for one line item, each with its installer,
            // quantity, charge and appointment.
            SqlConnection oConn = null;
            SqlDataReader oReader = null;

            List<LineItemInstallLineModification> ReturnLineItemInstallLineModificationList = new List<LineItemInstallLineModification>();

            try
            {

                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("GetLineItemInstallLineModification", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@LineItemID"].Value = gLineItemID;

                //Run the Query and get a DataReader Back
                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    LineItemInstallLineModification LineItemInstallLineModification = new LineItemInstallLineModification();

                    // The installer is built only when ActualInstallerID has a value. Otherwise
                    // Installer keeps the default of LineItemInstallLineModification.
                    if (oReader["ActualInstallerID"] != System.DBNull.Value)
                    {
                        Installer oInstaller = new Installer();
                        // The installer ID is parsed from text, so it must be a GUID in standard
                        // form.
                        oInstaller.ID = new Guid(oReader["ActualInstallerID"].ToString());

                        if (oReader["ActualInstallerName"] != System.DBNull.Value)
                            oInstaller.Name = oReader["ActualInstallerName"].ToString();
                        if (oReader["InstallerAddress1"] != System.DBNull.Value)
                            oInstaller.Address1 = oReader["InstallerAddress1"].ToString();
                        if (oReader["InstallerAddress2"] != System.DBNull.Value)
                            oInstaller.Address2 = oReader["InstallerAddress2"].ToString();
                        if (oReader["InstallerCity"] != System.DBNull.Value)
                            oInstaller.City = oReader["InstallerCity"].ToString();
                        if (oReader["InstallerState"] != System.DBNull.Value)
                            oInstaller.State = oReader["InstallerState"].ToString();
                        if (oReader["InstallerZip"] != System.DBNull.Value)
                            oInstaller.Zip = oReader["InstallerZip"].ToString();
                        if (oReader["InstallerPhone"] != System.DBNull.Value)
                            oInstaller.Phone = oReader["InstallerPhone"].ToString();
                        if (oReader["InstallerFax"] != System.DBNull.Value)
                            oInstaller.Fax = oReader["InstallerFax"].ToString();
                        if (oReader["InstallerEmail"] != System.DBNull.Value)
                            oInstaller.Email = oReader["InstallerEmail"].ToString();

                        LineItemInstallLineModification.Installer = oInstaller;
                    }

                    if (oReader["InstallationComment"] != System.DBNull.Value)
                    {
                        LineItemInstallLineModification.Comment = oReader["InstallationComment"].ToString();
                    }

                    if (oReader["ActualInstallQuantity"] != System.DBNull.Value)
                    {
                        LineItemInstallLineModification.Quantity = Convert.ToDecimal(oReader["ActualInstallQuantity"]);
                    }

                    if (oReader["ActualInstallCharge"] != System.DBNull.Value)
                    {
                        LineItemInstallLineModification.Charge = Convert.ToDecimal(oReader["ActualInstallCharge"]);
                    }

                    if (oReader["AppointmentID"] != System.DBNull.Value)
                    {
                        // AppointmentID goes through its string form before being converted to an
                        // int.
                        LineItemInstallLineModification.AppointmentID = Convert.ToInt32(oReader["AppointmentID"].ToString());
                    }

                    if (oReader["LineItemID"] != System.DBNull.Value)
                    {
                        LineItemInstallLineModification.LineItemID = new Guid(oReader["LineItemID"].ToString());
                    }

                    if (oReader["AppointmentDisplayName"] != System.DBNull.Value)
                    {
                        LineItemInstallLineModification.AppointmentDisplayName = oReader["AppointmentDisplayName"].ToString();
                    }

                    // Rows are kept in the order the procedure returns them.
                    ReturnLineItemInstallLineModificationList.Add(LineItemInstallLineModification);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return ReturnLineItemInstallLineModificationList;
        }

        /// <summary>
        /// Maps the quote's appointments with the same fields as LoadAppointmentsForContacts, but
        /// from a reader and without attendees or service details.
        /// </summary>
        public List<AppointmentObject> GetAppointmentsForQuote(Guid gQuoteID)
        {
            SqlConnection oConn = null;
            SqlDataReader oReader = null;

            List<AppointmentObject> appts = new List<AppointmentObject>();

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                // The procedure name is schema-qualified with [dbo].
                SqlCommand oCmd = new SqlCommand("[dbo].GetAppointmentsForQuote", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                oCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@QuoteID"].Value = gQuoteID;

                oReader = oCmd.ExecuteReader();

                while (oReader.Read())
                {
                    AppointmentObject oAppointment = new AppointmentObject();

                    if (oReader["AppointmentID"] != System.DBNull.Value)
                    {
                        oAppointment.Id = oReader["AppointmentID"].ToString();
                    }

                    if (oReader["StartTime"] != System.DBNull.Value)
                    {
                        oAppointment.StartTime = Convert.ToDateTime(oReader["StartTime"].ToString());
                    }

                    if (oReader["EndTime"] != System.DBNull.Value)
                    {
                        oAppointment.EndTime = Convert.ToDateTime(oReader["EndTime"].ToString());
                    }

                    if (oReader["Subject"] != System.DBNull.Value)
                    {
                        oAppointment.Subject = oReader["Subject"].ToString();
                    }

                    if (oReader["Details"] != System.DBNull.Value)
                    {
                        oAppointment.Details = oReader["Details"].ToString();
                    }

                    if (oReader["Status"] != System.DBNull.Value)
                    {
                        oAppointment.Status = (AppointmentStatus)Convert.ToInt32(oReader["Status"]);
                    }

                    if (oReader["AppointmentType"] != System.DBNull.Value)
                    {
                        oAppointment.Type = (AppointmentType)Convert.ToInt32(oReader["AppointmentType"]);
                    }

                    // Parse the confirmation information 
                    if (oReader["ConfirmedBy"] != System.DBNull.Value)
                    {
                        oAppointment.ConfirmedByUserID = (Guid)oReader["ConfirmedBy"];
                    }

                    if (oReader["ConfirmationDate"] != System.DBNull.Value)
                    {
                        oAppointment.ConfirmationDate = Convert.ToDateTime(oReader["ConfirmationDate"]);
                    }

                    // Parse the completion information
                    if (oReader["CompletedBy"] != System.DBNull.Value)
                    {
                        oAppointment.CompletedByUserID = (Guid)oReader["CompletedBy"];
                    }

                    if (oReader["CompletionDate"] != System.DBNull.Value)
                    {
                        oAppointment.CompletionDate = Convert.ToDateTime(oReader["CompletionDate"]);
                    }

                    // Parse the creation information
                    if (oReader["CreatedBy"] != System.DBNull.Value)
                    {
                        oAppointment.CreatedByUserID = (Guid)oReader["CreatedBy"];
                    }

                    if (oReader["CreationDate"] != System.DBNull.Value)
                    {
                        oAppointment.CreationDate = Convert.ToDateTime(oReader["CreationDate"]);
                    }

                    // Parse the cancellation information
                    if (oReader["AppointmentCancellationReasonID"] != System.DBNull.Value)
                    {
                        // Unlike LoadAppointmentsForContacts, the cancellation columns are read
                        // with no Contains check, so the procedure must always return
                        // AppointmentCancellationReasonID and the columns that go with it.
                        CancellationInformation oCancellationInfo = new CancellationInformation();
                        oCancellationInfo.ReasonID = Convert.ToInt32(oReader["AppointmentCancellationReasonID"]);
                        if (oReader["CancellingUser"] != System.DBNull.Value)
                        {
                            oCancellationInfo.UserName = oReader["CancellingUser"].ToString();
                        }
                        if (oReader["CancellationReason"] != System.DBNull.Value)
                        {
                            oCancellationInfo.Reason = oReader["CancellationReason"].ToString();
                        }
                        if (oReader["CancellationNotes"] != System.DBNull.Value)
                        {
                            oCancellationInfo.Notes = oReader["CancellationNotes"].ToString();
                        }
                        if (oReader["CancellationDate"] != System.DBNull.Value)
                        {
                            oCancellationInfo.Date = Convert.ToDateTime(oReader["CancellationDate"]);
                        }
                        if (oReader["UserID"] != DBNull.Value)
                        {
                            oCancellationInfo.UserID = new Guid(oReader["UserID"].ToString());
                        }

                        oAppointment.CancellationInformation = oCancellationInfo;
                    }

                    // Appointments keep the procedure's row order.
                    appts.Add(oAppointment);
                }

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }

            return appts;
        }

        /// <summary>
        /// Stores LineItemInstallLineModification information
        /// </summary>
        public void SaveLineItemInstallLineModification(LineItemInstallLineModification oLineItemInstallLineModification)
        {
            // Stores one install change for a line item on an appointment through
            // SaveLineItemInstallLineModification.
            SqlConnection oConn = null;

            try
            {
                oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString);
                oConn.Open();

                SqlCommand oCmd = new SqlCommand("SaveLineItemInstallLineModification", oConn);
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCmd.Parameters.Add("@AppointmentID", SqlDbType.Int);
                oCmd.Parameters["@AppointmentID"].Value = oLineItemInstallLineModification.AppointmentID;

                oCmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
                oCmd.Parameters["@LineItemID"].Value = oLineItemInstallLineModification.LineItemID;

                oCmd.Parameters.Add("@ActualInstallQuantity", SqlDbType.Decimal);
                oCmd.Parameters["@ActualInstallQuantity"].Value = oLineItemInstallLineModification.Quantity;

                oCmd.Parameters.Add("@ActualInstallCharge", SqlDbType.Money);
                // The charge is sent as Money and the quantity as Decimal.
                oCmd.Parameters["@ActualInstallCharge"].Value = oLineItemInstallLineModification.Charge;

                oCmd.Parameters.Add("@ActualInstallerID", SqlDbType.UniqueIdentifier);
                // Installer must be set, because its ID is read here for @ActualInstallerID.
                oCmd.Parameters["@ActualInstallerID"].Value = oLineItemInstallLineModification.Installer.ID;

                oCmd.Parameters.Add("@InstallationComment", SqlDbType.VarChar);
                oCmd.Parameters["@InstallationComment"].Value = oLineItemInstallLineModification.Comment;

                oCmd.ExecuteNonQuery();

            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                //Clean Up Resources
                if ((oConn != null) && (oConn.State == ConnectionState.Open))
                {
                    oConn.Close();
                    oConn.Dispose();
                    oConn = null;
                }
            }
        }

        public System.Data.DataTable GetSchedulableHeldItemsForQuote(Guid gQuoteID)
        {
            // Returns the schedulable held items of one quote in a table named HeldItems, with
            // StatusName filled from the Status enum.
            DataTable DT = new DataTable("HeldItems");

            using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                using (SqlCommand oCmd = new SqlCommand("GetSchedulableHeldItemsForQuote", oConn))
                {
                    oCmd.CommandType = System.Data.CommandType.StoredProcedure;
                    oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                    oCmd.Parameters.Add("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
                    oCmd.Parameters["@QuoteID"].Value = gQuoteID;

                    using (SqlDataAdapter adapter = new SqlDataAdapter(oCmd))
                    {
                        // Fill opens and closes the connection. The StatusName loop below then
                        // works only on the rows in memory.
                        adapter.Fill(DT);

                        // Add Held Item display names
                        foreach (DataRow dr in DT.Rows)
                        {
                            // StatusName is filled from the Status enum for display. The procedure
                            // must return both columns.
                            dr["StatusName"] = ((HeldItemStatuses)Convert.ToInt32(dr["Status"])).ToString();
                        }
                    }
                }
            }

            // The returned table has StatusName filled for every row. Nothing is written back to
            // the database.
            return DT;
        }

        /// <summary>
        /// Sends every row of oData to UpdateAppointmentsToHeldItems, whatever its RowState, each
        /// as its own call on one connection.
        /// </summary>
        public void UpdateSchedulableHeldItemsForQuote(System.Data.DataTable oData)
        {
            using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                oConn.Open();
                SqlCommand oCommand = new SqlCommand("[dbo].[UpdateAppointmentsToHeldItems]", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.CommandTimeout = this.m_oConfig.CommandTimeout;

                // The three parameters are declared once, and their values are replaced for each
                // row.
                oCommand.Parameters.Add("@AppointmentID", SqlDbType.Int);
                oCommand.Parameters.Add("@Status", SqlDbType.TinyInt);
                oCommand.Parameters.Add("@LineItemHeldItemID", SqlDbType.Int);

                foreach (DataRow dr in oData.Rows)
                {
                    // An AppointmentID of zero or less, or a null one, is saved as NULL, which
                    // unlinks the held item. Status is treated the same way.
                    if (dr["AppointmentID"] != DBNull.Value && Convert.ToInt32(dr["AppointmentID"]) > 0)
                    {
                        // For example, an AppointmentID of 15 is sent as 15, while 0, a negative
                        // number or NULL is sent as NULL.
                        oCommand.Parameters["@AppointmentID"].Value = dr["AppointmentID"];
                    }
                    else
                    {
                        oCommand.Parameters["@AppointmentID"].Value = DBNull.Value;
                    }

                    if (dr["Status"] != DBNull.Value && Convert.ToInt32(dr["Status"]) > 0)
                    {
                        oCommand.Parameters["@Status"].Value = dr["Status"];
                    }
                    else
                    {
                        oCommand.Parameters["@Status"].Value = DBNull.Value;
                    }

                    // The same command and parameters are reused for every row, and each row runs
                    // as its own call.
                    oCommand.Parameters["@LineItemHeldItemID"].Value = dr["LineItemHeldItemID"];
                    // There is no transaction, so rows already sent stay updated if a later row
                    // throws.
                    oCommand.ExecuteNonQuery();
                }

                oConn.Close();
            }
        }

        /// <summary>
        /// Marks the appointment completed, saves it, and then updates the held items of that
        /// appointment.
        /// </summary>
        public void CompleteAppointment(AppointmentObject oAppointment, int UserContext)
        {
            // Saves the appointment info
            oAppointment.Status = AppointmentStatus.Completed;
            // Status is set before the save so that SaveAppointment sends the completion fields.
            // The save must come first because it supplies the Id used below.
            this.SaveAppointment(oAppointment, UserContext);

            using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                oConn.Open();
                SqlCommand oCommand = new SqlCommand("[dbo].[UpdateLineItemHeldItemsStatus]", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCommand.Parameters.Add("@AppointmentID", SqlDbType.Int);
                // Id is the text set by SaveAppointment. The Int parameter converts it when the
                // command runs.
                oCommand.Parameters["@AppointmentID"].Value = oAppointment.Id;

                oCommand.Parameters.Add("@Status", SqlDbType.TinyInt);
                // Held items for the completed appointment are set to status 2.
                oCommand.Parameters["@Status"].Value = 2; // Consumed

                oCommand.ExecuteNonQuery();
                oConn.Close();
            }

        }

        /// <summary>
        /// Marks the appointment cancelled, saves it, and then clears the status of its held items.
        /// </summary>
        public void CancelAppointment(AppointmentObject oAppointment, int UserContext)
        {
            // Saves the appointment info
            oAppointment.Status = AppointmentStatus.Cancelled;
            // SaveAppointment stores the reason, notes, date and user only when
            // CancellationInformation is set. It must therefore be filled before this call for
            // those values to be kept.
            this.SaveAppointment(oAppointment, UserContext);

            using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                oConn.Open();
                SqlCommand oCommand = new SqlCommand("[dbo].[UpdateLineItemHeldItemsStatus]", oConn);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.CommandTimeout = this.m_oConfig.CommandTimeout;

                oCommand.Parameters.Add("@AppointmentID", SqlDbType.Int);
                oCommand.Parameters["@AppointmentID"].Value = oAppointment.Id;

                oCommand.Parameters.Add("@Status", SqlDbType.TinyInt);
                // The status is sent as NULL here, where CompleteAppointment sends 2.
                oCommand.Parameters["@Status"].Value = DBNull.Value;

                oCommand.ExecuteNonQuery();
                oConn.Close();
            }
        }

        #region TouchTime-relevant methods

        /// <summary>
        /// Gets the list of touchtime service relationships
        /// based on problem and component
        /// </summary>
        public List<int> GetTouchTimeServiceRelationships(int problemID, int componentID)
        {
            // Returns the service IDs related to a problem and component. Only the first column of
            // each row is read, and NULL values are skipped.
            List<int> returnNumbers = new List<int>();

            using (SqlConnection connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                connection.Open();

                SqlCommand command = new SqlCommand("GetTouchTimeServiceRelationships", connection);
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandTimeout = this.m_oConfig.CommandTimeout;
                command.Parameters.AddWithValue("@ProblemID", problemID);
                command.Parameters.AddWithValue("@ComponentID", componentID);

                SqlDataReader reader = command.ExecuteReader();

                while (reader.Read())
                {
                    // IsDBNull checks the first column before Convert.ToInt32 reads it.
                    if (!reader.IsDBNull(0))
                    {
                        returnNumbers.Add(Convert.ToInt32(reader[0]));
                    }
                }

                // The reader is closed before the connection. The using block disposes the
                // connection in any case.
                reader.Close();
                connection.Close();
            }

            return returnNumbers;
        }

        /// <summary>
        /// Gets the list of touchtime problem relationships
        /// based on service and component
        /// </summary>
        public List<int> GetTouchTimeProblemRelationships(int serviceID, int componentID)
        {
            // Returns the problem IDs related to a service and component, read from the first
            // column in the same way as the service lookup.
            List<int> returnNumbers = new List<int>();

            using (SqlConnection connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                connection.Open();

                SqlCommand command = new SqlCommand("GetTouchTimeProblemRelationships", connection);
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandTimeout = this.m_oConfig.CommandTimeout;
                command.Parameters.AddWithValue("@ServiceID", serviceID);
                command.Parameters.AddWithValue("@ComponentID", componentID);

                SqlDataReader reader = command.ExecuteReader();

                while (reader.Read())
                {
                    if (!reader.IsDBNull(0))
                    {
                        returnNumbers.Add(Convert.ToInt32(reader[0]));
                    }
                }

                reader.Close();
                connection.Close();
            }

            return returnNumbers;
        }

        /// <summary>
        /// Gets the list of touchtime component relationships
        /// based on service and problem
        /// </summary>
        public List<int> GetTouchTimeComponentRelationships(int serviceID, int problemID)
        {
            // Returns the component IDs related to a service and problem. Only the problem and
            // service parameters are sent.
            List<int> returnNumbers = new List<int>();

            using (SqlConnection connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                connection.Open();

                SqlCommand command = new SqlCommand("GetTouchTimeComponentRelationships", connection);
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandTimeout = this.m_oConfig.CommandTimeout;
                // The parameters are bound by name, so the order they are added in does not
                // matter.
                command.Parameters.AddWithValue("@ProblemID", problemID);
                command.Parameters.AddWithValue("@ServiceID", serviceID);

                SqlDataReader reader = command.ExecuteReader();

                while (reader.Read())
                {
                    if (!reader.IsDBNull(0))
                    {
                        returnNumbers.Add(Convert.ToInt32(reader[0]));
                    }
                }

                reader.Close();
                connection.Close();
            }

            return returnNumbers;
        }
        #endregion

        #region QuoteWorkFlowTask relevant methods

        /// <summary>
        /// Searches for scheduled quote tasks.
        /// </summary>
        /// <param name="SearchParameters">Various optional search parameters</param>
        /// <returns>DataTable containing the results of your search</returns>
        public DataTable GetQuoteTaskSearchResults(AppointmentSearchFilter SearchParameters)
        {
            // Searches scheduled quote tasks through GetScheduledQuoteTasks. Each filter that is
            // set becomes a named parameter, and every filter left unset leaves its parameter to
            // the procedure's default.
            DataTable ResultTable = null;

            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand("dbo.GetScheduledQuoteTasks", oConn))
                    {
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        if (SearchParameters.ClientName != null && SearchParameters.ClientName != string.Empty)
                        {
                            oCmd.Parameters.Add("@ClientName", System.Data.SqlDbType.VarChar);
                            oCmd.Parameters["@ClientName"].Value = SearchParameters.ClientName;
                        }

                        if (SearchParameters.ClientIntegration != null && SearchParameters.ClientIntegration != string.Empty)
                        {
                            oCmd.Parameters.Add("@ClientID", System.Data.SqlDbType.VarChar);
                            oCmd.Parameters["@ClientID"].Value = SearchParameters.ClientIntegration;
                        }

                        if (SearchParameters.AppointmentType != null)
                        {
                            oCmd.Parameters.Add("@Type", System.Data.SqlDbType.SmallInt);
                            // The appointment type goes through int into a SmallInt parameter.
                            oCmd.Parameters["@Type"].Value = (int)SearchParameters.AppointmentType.Value;
                        }

                        if (SearchParameters.QuoteTaskStatus != null)
                        {
                            oCmd.Parameters.Add("@TaskStatus", System.Data.SqlDbType.Int);
                            oCmd.Parameters["@TaskStatus"].Value = (int)SearchParameters.QuoteTaskStatus.Value;
                        }

                        if (SearchParameters.UserID != null)
                        {
                            oCmd.Parameters.Add("@UserID", System.Data.SqlDbType.UniqueIdentifier);
                            oCmd.Parameters["@UserID"].Value = SearchParameters.UserID.Value;
                        }

                        if (SearchParameters.UserContext != null)
                        {
                            oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                            oCmd.Parameters["@UserContext"].Value = SearchParameters.UserContext.Value;
                        }

                        if (SearchParameters.AppointmentFrom != null)
                        {
                            oCmd.Parameters.Add("@AppointmentFrom", System.Data.SqlDbType.SmallDateTime);
                            // Only the date part of AppointmentFrom and AppointmentTo is sent.
                            oCmd.Parameters["@AppointmentFrom"].Value = SearchParameters.AppointmentFrom.Value.Date;
                        }

                        if (SearchParameters.AppointmentTo != null)
                        {
                            oCmd.Parameters.Add("@AppointmentTo", System.Data.SqlDbType.SmallDateTime);
                            oCmd.Parameters["@AppointmentTo"].Value = SearchParameters.AppointmentTo.Value.Date;
                        }

                        oCmd.Parameters.Add("@IncludeInstallLines", SqlDbType.Bit);
                        // The install-line flag and the returns flag are always sent, taken from
                        // configuration.
                        oCmd.Parameters["@IncludeInstallLines"].Value = this.m_oConfig.ShowInstallLines;
                        SqlParameter IncludeReturns = new SqlParameter("@IncludeReturns", System.Data.SqlDbType.Bit);
                        IncludeReturns.Value = this.m_oConfig.ReturnsAvailable;
                        oCmd.Parameters.Add(IncludeReturns);

                        //Run the Query and get a DataTable result Back
                        ResultTable = new DataTable();

                        using (SqlDataAdapter da = new SqlDataAdapter(oCmd))
                        {
                            da.Fill(ResultTable);

                            // This empty column is filled for each row from the quote header XML.
                            ResultTable.Columns.Add("Shipping City");

                            // ParseQuoteHeaderInformation also writes the Shipping Name and
                            // Shipping Address 1 columns. Only Shipping City is added here, so the
                            // procedure's result must already contain those two columns.
                            this.ParseQuoteHeaderInformation(ResultTable);
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }

            return ResultTable;
        }

        /// <summary>
        /// Gets a list of clients the current user has access to based on the scheduled quotes available
        /// </summary>
        public DataTable GetClientsForScheduledQuoteTasks()
        {
            // Returns the procedure's client list as a DataTable. No parameters are sent.
            DataTable _clients = new DataTable();

            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand("dbo.GetClientsForScheduledQuoteTasks", oConn))
                    {
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(_clients);
                        }
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }

            return _clients;
        }

        public ServiceInformation GetScheduledTaskQuoteDetails(int quoteWFTaskID, int userContext)
        {
            // Loads the header and line items of a scheduled task's quote in the same way as
            // GetServiceInfoForQuote, keyed by task ID. FillServiceInfo sets QuoteWFTaskID when
            // the header has a TaskID column.
            ServiceInformation oService = new ServiceInformation();

            DataSet oServiceInformation = new DataSet();

            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand("dbo.GetScheduledTaskQuoteDetails", oConn))
                    {
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.Add("@TaskID", SqlDbType.Int);
                        oCmd.Parameters["@TaskID"].Value = quoteWFTaskID;
                        oCmd.Parameters.Add("@UserContext", SqlDbType.TinyInt);
                        oCmd.Parameters["@UserContext"].Value = userContext;
                        SqlParameter IncludeReturns = new SqlParameter("@IncludeReturns", System.Data.SqlDbType.Bit);
                        IncludeReturns.Value = this.m_oConfig.ReturnsAvailable;
                        oCmd.Parameters.Add(IncludeReturns);

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            oData.Fill(oServiceInformation);
                        }
                    }
                }

                if (oServiceInformation.Tables.Count > 1 && oServiceInformation.Tables[0].Rows.Count > 0)
                {
                    // Only the first header row is used, and every line item row is added without
                    // de-duplication.
                    oService = ResourceSchedulingDataAccess.FillServiceInfo(oServiceInformation.Tables[0].Rows[0]);

                    foreach (DataRow oLineItem in oServiceInformation.Tables[1].Rows)
                    {
                        oService.Quote.LineItems.Add(this.FillLineItemInfo(oLineItem));
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }

            return oService;
        }

        /// <summary>
        /// Fills the history of a scheduled quote task
        /// </summary>
        /// <param name="quoteTaskID"></param>
        /// <param name="historicalInfo"></param>
        public void GetScheduledQuoteTaskHistory(int quoteTaskID, ref DataTable historicalInfo)
        {
            // Refills the caller's table in place with the task's history, using the same
            // clear-and-load steps as FillHistoricalServiceTable.
            try
            {
                using (SqlConnection oConn = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
                {
                    using (SqlCommand oCmd = new SqlCommand("dbo.GetScheduledQuoteTaskHistory", oConn))
                    {
                        oCmd.CommandType = CommandType.StoredProcedure;
                        oCmd.CommandTimeout = this.m_oConfig.CommandTimeout;
                        oCmd.Parameters.Add("@TaskID", SqlDbType.Int);
                        oCmd.Parameters["@TaskID"].Value = quoteTaskID;

                        using (SqlDataAdapter oData = new SqlDataAdapter(oCmd))
                        {
                            historicalInfo.BeginLoadData();
                            historicalInfo.Clear();
                            oData.Fill(historicalInfo);
                            historicalInfo.EndLoadData();
                        }
                    }
                }

            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion

        #region Quote Notes

        /// <summary>
        /// Saves the Quote Notes for a quote
        /// </summary>
        /// <param name="quoteID"></param>
        /// <param name="quoteNotes"></param>
        public void SaveQuoteNotes(Guid quoteID, string quoteNotes, SqlConnection connection, DateTime? quoteLastModified)
        {
            // A null or empty note is not saved. The versioned overload uses the caller's open
            // connection.
            if (!string.IsNullOrEmpty(quoteNotes))
            {
                // The connection must already be open, because this overload neither opens nor
                // closes it. No CommandTimeout is set, so the provider default applies.
                using (SqlCommand cmd = new SqlCommand("dbo.SaveQuoteNotes", connection))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    // The note is compressed with Zip.ZipData and sent as bytes.
                    cmd.Parameters.AddWithValue("@Note", Zip.ZipData(quoteNotes));

                    // @QuoteLastModified is sent only when the caller passes a value. Otherwise
                    // the procedure's default applies.
                    if (quoteLastModified.HasValue)
                    {
                        cmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified.Value);
                    }

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Saves the note on a connection of its own, passing no last-modified value.
        /// </summary>
        public void SaveQuoteNotes(Guid quoteID, string quoteNotes)
        {
            using (SqlConnection connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                connection.Open();
                this.SaveQuoteNotes(quoteID, quoteNotes, connection, null);
            }
        }

        public Dictionary<Guid, string> GetQuoteNotesForQuotes(List<Guid> quoteIDs)
        {
            // Maps each quote ID to its expanded note text. Quotes with no note row, or with a
            // NULL note, are left out of the dictionary.
            Dictionary<Guid, string> returnDict = new Dictionary<Guid, string>();

            using (SqlConnection connection = new SqlConnection(this.m_oConfig.BrabeRenConnectionString))
            {
                connection.Open();
                // The IDs are written into the IN list as quoted GUID text. An empty list produces
                // "IN (NULL)", which matches no rows.
                string cmdText = "SELECT QuoteID, note FROM dbo.QuoteNotes WITH (NOLOCK) WHERE QuoteID IN (";

                string ids = "";
                foreach (Guid quoteID in quoteIDs)
                {
                    if (!string.IsNullOrEmpty(ids))
                    {
                        ids += ",";
                    }
                    ids += "'" + quoteID.ToString() + "'";
                }

                // For example, two IDs give IN ('id1','id2').
                cmdText += (ids.Length > 0 ? ids : "NULL") + ")";

                using (SqlCommand cmd = new SqlCommand(cmdText, connection))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The reader finds Note even though the SELECT names it note, because
                            // column lookup falls back to a match that ignores case.
                            if (reader["Note"] != System.DBNull.Value)
                            {
                                Guid key = (Guid)reader["QuoteID"];
                                string value = Zip.UnZipData((byte[])reader["Note"]);
                                // Dictionary.Add throws if a quote has more than one note row.
                                returnDict.Add(key, value);
                            }
                        }
                    }
                }
            }

            return returnDict;
        }



        #endregion

        #region Static Methods

        /// <summary>
        /// Static Function to Parse Shipping Info From Quote Header XML Schema
        /// </summary>
        /// <param name="sXML">String: Quote Header</param>
        /// <param name="oQuote">Quote Object: To Be Updated With Shipping Info</param>
        public static void ParseShippingFromQuoteHeader(string sXML, QuoteInformation oQuote)
        {
            // Copies the shipping name, address lines, city, state, zip and phone from a quote
            // header XML into oQuote. Each value is read from the first attribute of a node under
            // root, Shipping, ShippingAddress. A missing node leaves its property unchanged.
            XmlDocument oDoc = new XmlDocument();
            // With the resolver set to null, LoadXml does not fetch any external entities.
            oDoc.XmlResolver = null;

            // Create The XML Document From The XML String
            oDoc.LoadXml(sXML);

            // Declare All Nodes
            XmlNode oNode, oShippingNode, oSShippingNode;

            // Get First Node - We Will Have To Iterate Attributes
            XmlNode oRootNode = oDoc.DocumentElement;

            // An XML document without a root element changes nothing. Text that is not well-formed
            // XML makes LoadXml throw an XmlException instead.
            if (oRootNode != null)
            {
                // Get Sub-Nodes
                oShippingNode = oRootNode.SelectSingleNode("Shipping");

                // Make Sure Shipping Node Is NOT Empty
                if (oShippingNode != null)
                {
                    // Get Shipping Information
                    oSShippingNode = oShippingNode.SelectSingleNode("ShippingAddress");

                    if (oSShippingNode != null)
                    {
                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("name");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            // Every field uses attribute position 0, so the value must be the
                            // node's first attribute.
                            oQuote.ShipName = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("address1");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipAddress1 = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("address2");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipAddress2 = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("address3");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipAddress3 = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("city");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipCity = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("state");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipState = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("zip");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipZip = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }

                        // Get Node
                        oNode = oSShippingNode.SelectSingleNode("phone");

                        // Make Sure Node Is NOT NULL
                        if (oNode != null)
                        {
                            oQuote.ShipPhone = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Static Function To Get Attribute Value From Node Collection
        /// </summary>
        /// <param name="node">XML node</param>
        /// <param name="Count">Integer: Position Of Attribute</param>
        /// <returns>String: Attribute Value</returns>
        private static string GetAttrValue(XmlNode node, int Count)
        {
            // Get Attribute Node List
            XmlNamedNodeMap ANodes = node.Attributes;

            // Each address node keeps its value in the attribute at the given position, so the
            // attribute name is ignored. A node with no attributes returns null.
            if (ANodes.Count > 0)
                return ANodes.Item(Count).Value;

            // For example, a city node with one attribute returns that attribute's value, while a
            // city node with no attributes returns null, which is then stored as is.
            return null;
        }

        /// <summary>
        /// Fills the shipping city, name and first address line of each search result row from that
        /// row's quote header XML, which is read from plain text or from its compressed form.
        /// </summary>
        private void ParseQuoteHeaderInformation(DataTable oSearchResults)
        {
            // loop through every row in the results
            foreach (DataRow oResult in oSearchResults.Rows)
            {
                // the quote header xml
                string oQuoteHeader = "";

                // check if we have the older quote header to parse
                if (oSearchResults.Columns.Contains("QuoteHeader") && oResult["QuoteHeader"] != System.DBNull.Value)
                {
                    // The plain-text header is used when present, and the compressed one is used
                    // only when the plain one is NULL or its column is missing.
                    oQuoteHeader = oResult["QuoteHeader"].ToString();
                }
                else if (oSearchResults.Columns.Contains("QuoteHeaderComp") && oResult["QuoteHeaderComp"] != System.DBNull.Value)
                {
                    // we have the compressed quote header to parse
                    oQuoteHeader = Zip.UnZipData((byte[])oResult["QuoteHeaderComp"]);
                }

                // A row with neither header form is left as it is, with its shipping columns
                // unchanged.
                if (oQuoteHeader != null && oQuoteHeader.Length > 0)
                {
                    // create a new xmldocument to read from
                    XmlDocument oDoc = new XmlDocument();
                    // With the resolver set to null, loading each row's header fetches no external
                    // resources.
                    oDoc.XmlResolver = null;

                    // Create The XML Document From The XML String
                    oDoc.LoadXml(oQuoteHeader);

                    // Declare node holders
                    XmlNode oNode, oShippingNode, oSShippingNode;

                    // Get First Node - We Will Have To Iterate Attributes
                    XmlNode oRootNode = oDoc.DocumentElement;

                    if (oRootNode != null)
                    {
                        // Get Shipping Node
                        oShippingNode = oRootNode.SelectSingleNode("Shipping");

                        // Make Sure Shipping Node Is NOT Empty
                        if (oShippingNode != null)
                        {
                            // Get Shipping Information
                            oSShippingNode = oShippingNode.SelectSingleNode("ShippingAddress");

                            if (oSShippingNode != null)
                            {
                                // Get City Node
                                oNode = oSShippingNode.SelectSingleNode("city");

                                // Make Sure Node Is NOT NULL
                                if (oNode != null)
                                {
                                    // add the city to the sql result
                                    oResult["Shipping City"] = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                                }

                                // Get Name Node
                                oNode = oSShippingNode.SelectSingleNode("name");

                                // Make Sure Node Is NOT NULL
                                if (oNode != null)
                                {
                                    // add the name to the sql result
                                    oResult["Shipping Name"] = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                                }

                                // Get Address Node
                                oNode = oSShippingNode.SelectSingleNode("address1");

                                // Make Sure Node Is NOT NULL
                                if (oNode != null)
                                {
                                    // add the address to the sql result
                                    oResult["Shipping Address 1"] = ResourceSchedulingDataAccess.GetAttrValue(oNode, 0);
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion  // Static Methods
    }
}
