/*
 * Saves, deletes, backs up and reads client discount records and their effective-date rows through
 * parameterized SQL on SqlClient connections, writing audit rows along the way. The
 * ClientCompanyDiscount save works on CNR tables keyed by ClientCompanyDiscountID: it deletes all
 * old effective dates, re-inserts the new ones and saves the collected audit entries in one batch.
 * The ClientDiscountDetail save works on Discounts2Clients keyed by DiscountID and ClientID. It
 * compares old and new dates through FindMatchItem and passes each result to UpdateEffectiveDate,
 * AddEffectiveDate or DeleteEffectiveDate, which all share the caller's open connection. Both
 * saves write effective dates only after the discount statement affects a row.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using TormeVex;
using PrineDex;

namespace GarbeLia
{
    public partial class CustomRemoteDataAccess
    {
        #region Discount Editor Methods

        /// <summary>
        /// Saves a company-scoped client discount with an UPDATE or INSERT on
        /// CNR.Discounts2Clients. If a row was affected, it replaces the effective-date rows and
        /// logs one Delete entry per removed date and one Add entry per inserted date. The return
        /// value reflects only the discount statement. Both the update key and the insert key come
        /// from newDiscountData.ClientCompanyDiscountID, so that id must be set on the new data
        /// even for a brand-new record.
        /// </summary>
        public static bool SaveClientDiscount(ClientCompanyDiscount newDiscountData, ClientCompanyDiscount orignalDiscountData, Guid userID, string brabeRenConnectionString)
        {
            bool result = true;
            bool success = false;

            // The update rewrites the discount, preset and company columns and stamps LastUpdated
            // with server time; ClientID is left as it was.
            string cmdExistingQuery = @"UPDATE CNR.Discounts2Clients
                                                SET DiscountID = @NewDiscountId, DiscountPercent = @DiscountPercent, PresetDiscountID = @PresetId, CompanyID = @CompanyID, LastUpdated = GETDATE(), CompanyName = @CompanyName, IntegrationID2 = @IntegrationID2
                                                WHERE ClientCompanyDiscountID = @ClientCompanyDiscountID";

            // ClientCompanyDiscountID is supplied by the caller rather than generated by the
            // database.
            string cmdNewQuery = @"INSERT INTO CNR.Discounts2Clients
                                                (ClientCompanyDiscountID, DiscountID, ClientID, DiscountPercent, PresetDiscountID, CompanyID, LastUpdated, CompanyName, IntegrationID2)
                                                VALUES (@ClientCompanyDiscountID, @NewDiscountId, @ClientId, @DiscountPercent, @PresetId, @CompanyID, GETDATE(), @CompanyName, @IntegrationID2)";

            // Removes every effective-date row of the record; the insert below then writes one row
            // per new date.
            string deleteCmd = @"DELETE FROM CNR.DiscountEffectiveDate 
                                            WHERE ClientCompanyDiscountID = @ClientCompanyDiscountID";

            string insertCmd = @"INSERT INTO CNR.DiscountEffectiveDate
                                            (ClientCompanyDiscountID, StartDate, EndDate, Value, PresetDiscountID, LastUpdated)
                                            VALUES (@ClientCompanyDiscountID, @StartDate, @EndDate, @Value, @PresetId, GETDATE())";

            // The save is an update only when the original already had a discount and the company
            // does not go from none to some. Example: the original has a SelectedDiscount and a
            // null Company while the new data has a Company, so this is false and an INSERT runs;
            // with a Company on both sides it is true and an UPDATE runs.
            bool existingDiscount = orignalDiscountData.SelectedDiscount != null && (orignalDiscountData.Company != null || newDiscountData.Company == null);

            using (SqlConnection conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                // Both statements share the parameters below; only the insert also needs ClientID.
                using (SqlCommand cmd = new SqlCommand(existingDiscount ? cmdExistingQuery : cmdNewQuery, conn))
                {
                    // newDiscountData.SelectedDiscount must be non-null, because it supplies the
                    // discount id for either statement.
                    cmd.Parameters.Add(new SqlParameter("NewDiscountId", newDiscountData.SelectedDiscount.DiscountID));
                    cmd.Parameters.Add(new SqlParameter("DiscountPercent", newDiscountData.DiscountPercent));
                    // No preset selection becomes a typed SQL NULL GUID, so an update clears the
                    // preset column.
                    cmd.Parameters.Add(new SqlParameter("PresetId", newDiscountData.SelectedPresetDiscount == null ? SqlGuid.Null : (SqlGuid)newDiscountData.SelectedPresetDiscount.PresetDiscountID));
                    cmd.Parameters.Add(new SqlParameter("ClientCompanyDiscountID", newDiscountData.ClientCompanyDiscountID));
                    // With no company, all three company columns get DBNull; the object cast lets
                    // the conditional mix DBNull with the company values.
                    cmd.Parameters.Add(new SqlParameter("CompanyID", newDiscountData.Company == null ? (object)DBNull.Value : newDiscountData.Company.CompanyID));
                    cmd.Parameters.Add(new SqlParameter("CompanyName", newDiscountData.Company == null ? (object)DBNull.Value : newDiscountData.Company.CompanyName));
                    cmd.Parameters.Add(new SqlParameter("IntegrationID2", newDiscountData.Company == null ? (object)DBNull.Value : newDiscountData.Company.IntegrationID2));

                    if (!existingDiscount)
                    {
                        cmd.Parameters.Add(new SqlParameter("ClientID", newDiscountData.ClientID));
                    }
                    // ExecuteNonQuery returns the affected row count. If the UPDATE matches no
                    // ClientCompanyDiscountID it returns 0, and then no date or audit work runs.
                    success = cmd.ExecuteNonQuery() > 0;
                }

                if (success)
                {
                    // Audit entries are collected in memory and saved together after all date
                    // statements have run.
                    List<DiscountEditorAuditLog> logs = new List<DiscountEditorAuditLog>();

                    // Old dates are removed only on an update that had dates, since an insert has
                    // no prior rows under this id.
                    if (existingDiscount && orignalDiscountData.EffectiveDates.Count > 0)
                    {
                        using (SqlCommand cmd = new SqlCommand(deleteCmd, conn))
                        {
                            // The delete is keyed by the original's id, while the inserts below
                            // use the new data's id.
                            cmd.Parameters.Add(new SqlParameter("ClientCompanyDiscountID", orignalDiscountData.ClientCompanyDiscountID));
                            cmd.ExecuteNonQuery();
                        }

                        // Writes one Delete entry per original date. The percent is rounded to
                        // four places with midpoints away from zero (12.34567 becomes 12.3457),
                        // and the start date is formatted M/dd/yyyy. A DateTime.MaxValue end date
                        // leaves the text after the dash empty.
                        foreach (ClientDiscountEffectiveDate date in orignalDiscountData.EffectiveDates)
                        {
                            DiscountEditorAuditLog log = new DiscountEditorAuditLog();
                            log.Action = AuditLogStatus.Delete;
                            log.UserID = userID;
                            log.ClientID = newDiscountData.ClientID;
                            log.DiscountID = orignalDiscountData.SelectedDiscount.DiscountID;
                            log.Description = string.Format("Record Deleted, {0}: {1} - {2}", Math.Round(date.Percent, 4, MidpointRounding.AwayFromZero).ToString(), date.StartDate.ToString("M/dd/yyyy"), date.EndDate == DateTime.MaxValue ? "" : date.EndDate.ToString("M/dd/yyyy"));
                            // The entry carries the original record's company id.
                            log.CompanyID = orignalDiscountData.Company.CompanyID;
                            logs.Add(log);
                        }
                    }

                    // New dates are inserted for both new and updated records.
                    if (newDiscountData.EffectiveDates.Count > 0)
                    {
                        using (SqlCommand cmd = new SqlCommand(insertCmd, conn))
                        {
                            // One parameter object holds the record id for every row, because it
                            // does not change between dates.
                            SqlParameter param = new SqlParameter("ClientCompanyDiscountID", newDiscountData.ClientCompanyDiscountID);
                            foreach (ClientDiscountEffectiveDate date in newDiscountData.EffectiveDates)
                            {
                                // Clearing first lets the shared id parameter be added again on
                                // each pass; adding it a second time to the same collection
                                // without clearing would throw.
                                cmd.Parameters.Clear();
                                cmd.Parameters.Add(param);
                                cmd.Parameters.Add(new SqlParameter("StartDate", date.StartDate));
                                // A DateTime.MaxValue end date is stored as SQL NULL to mean
                                // open-ended. Any other value is converted to SqlDateTime, which
                                // throws for dates outside that type's range.
                                cmd.Parameters.Add(new SqlParameter("EndDate", date.EndDate == DateTime.MaxValue ? System.Data.SqlTypes.SqlDateTime.Null : (System.Data.SqlTypes.SqlDateTime)date.EndDate));
                                cmd.Parameters.Add(new SqlParameter("Value", date.Percent));
                                // The date's own preset id is stored unless it is Guid.Empty,
                                // which is stored as SQL NULL; this is separate from the
                                // record-level PresetId above.
                                cmd.Parameters.Add(new SqlParameter("PresetId", (result == true & date.PresetDiscountID != Guid.Empty) ? (SqlGuid)date.PresetDiscountID : System.Data.SqlTypes.SqlGuid.Null));
                                cmd.ExecuteNonQuery();

                                DiscountEditorAuditLog log = new DiscountEditorAuditLog();
                                log.Action = AuditLogStatus.Add;
                                log.UserID = userID;
                                log.ClientID = newDiscountData.ClientID;
                                log.DiscountID = newDiscountData.SelectedDiscount.DiscountID;
                                // Uses the same description format as the Delete entries. For
                                // example, an open-ended date with percent 5 gives "Record Added,
                                // 5: " followed by the start date and a trailing " - ".
                                log.Description = string.Format("Record Added, {0}: {1} - {2}", Math.Round(date.Percent, 4, MidpointRounding.AwayFromZero).ToString(), date.StartDate.ToString("M/dd/yyyy"), date.EndDate == DateTime.MaxValue ? "" : date.EndDate.ToString("M/dd/yyyy"));
                                log.CompanyID = newDiscountData.Company.CompanyID;
                                logs.Add(log);
                            }
                        }
                    }

                    // Nothing is logged when there were no old dates to remove and no new dates to
                    // insert.
                    if (logs.Count > 0)
                    {
                        // Receives the connection string, not the open connection.
                        SaveDiscountEditorAuditLogs(logs, brabeRenConnectionString);
                    }
                }
            }

            // True only when the discount statement affected at least one row.
            return success;
        }


        /// <summary>
        /// Saves a client discount in Discounts2Clients, keyed by DiscountID and ClientID with no
        /// company. It then reconciles effective dates one at a time: matched dates are updated,
        /// new ones added and vanished ones deleted, and each helper writes its own audit rows to
        /// CNR.DiscountEditorAuditLog. ClientID for both statements comes from orignalDiscountData,
        /// so the original must carry the client even when it has no discount.
        /// </summary>
        public static bool SaveClientDiscount(ClientDiscountDetail newDiscountData, ClientDiscountDetail orignalDiscountData, Guid userID, string brabeRenConnectionString)
        {
            bool success = false;
            // The WHERE uses the original discount id, so an update can move the client to a
            // different DiscountID. FENMEROLastUpdate gets server time.
            string cmdExistingQuery = @"UPDATE Discounts2Clients
                                                SET DiscountID = @NewDiscountId, DiscountPercent = @DiscountPercent, PresetDiscountID = @PresetId, FENMEROLastUpdate = GETDATE()
                                                WHERE DiscountID = @OrigDiscountId AND ClientID = @ClientId";

            string cmdNewQuery = @"INSERT INTO Discounts2Clients
                                                (DiscountID, ClientID, DiscountPercent, PresetDiscountID, FENMEROLastUpdate)
                                                VALUES (@NewDiscountId, @ClientId, @DiscountPercent, @PresetId, GETDATE())";

            //used to determine wether or not this is an insert or update of the discount record
            bool existingDiscount = orignalDiscountData.SelectedDiscount != null;

            using (SqlConnection conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                // The statement is chosen only by whether the original had a selected discount.
                using (SqlCommand cmd = new SqlCommand(existingDiscount ? cmdExistingQuery : cmdNewQuery, conn))
                {

                    cmd.Parameters.Add(new SqlParameter("NewDiscountId", newDiscountData.SelectedDiscount.DiscountID));
                    cmd.Parameters.Add(new SqlParameter("DiscountPercent", newDiscountData.DiscountPercent));
                    cmd.Parameters.Add(new SqlParameter("PresetId", newDiscountData.SelectedPresetDiscount == null ? SqlGuid.Null : (SqlGuid)newDiscountData.SelectedPresetDiscount.PresetDiscountID));
                    // Both statements use ClientId; only the update needs OrigDiscountId for its
                    // WHERE.
                    cmd.Parameters.Add(new SqlParameter("ClientId", orignalDiscountData.ClientID));
                    if (existingDiscount)
                    {
                        cmd.Parameters.Add(new SqlParameter("OrigDiscountId", orignalDiscountData.SelectedDiscount.DiscountID));
                    }
                    // A count of 0 means the update found no row for the original discount and
                    // client, and no date work follows.
                    success = cmd.ExecuteNonQuery() > 0;

                    // When there are no effective dates, one "Record Added" audit row is written
                    // for the discount itself. This happens on insert and update alike, before
                    // success is checked. When dates exist, the date helpers write the audit rows
                    // instead.
                    if (newDiscountData.EffectiveDates.Count == 0)
                    {
                        using (
                            SqlCommand cmdLog = new SqlCommand(
                                @"INSERT INTO CNR.DiscountEditorAuditLog (Action,Timestamp,UserID,DiscountID,ClientID,Description) 
                                                                          VALUES (@Action,GETDATE(),@UserID,@DiscountID,@ClientID,'Record Added')",
                                conn))
                        {
                            cmdLog.Parameters.Clear();
                            cmdLog.CommandType = CommandType.Text;
                            // The AuditLogStatus value is stored as its integer.
                            int action = (int)AuditLogStatus.Add;
                            cmdLog.Parameters.Add(new SqlParameter("@Action", action));
                            cmdLog.Parameters.Add(new SqlParameter("@UserID", userID));
                            cmdLog.Parameters.Add(new SqlParameter("@DiscountID", newDiscountData.SelectedDiscount.DiscountID));
                            cmdLog.Parameters.Add(new SqlParameter("@ClientID", orignalDiscountData.ClientID));
                            cmdLog.ExecuteNonQuery();
                        }
                    }
                }

                if (success)
                {
                    // On an update, dates are compared by FindMatchItem's key of ClientID,
                    // DiscountID and StartDate. Example: the original has dates starting at A and
                    // B and the new data has B with a changed value plus C. B is updated, C is
                    // added and A is deleted. Moving a start date therefore counts as one add and
                    // one delete.
                    if (existingDiscount)
                    {
                        // The add and update pass runs first, so the helpers see the new values;
                        // the delete pass afterwards compares against the new list.
                        foreach (ClientDiscountEffectiveDate newDate in newDiscountData.EffectiveDates)
                        {
                            ClientDiscountEffectiveDate matchItem = null;
                            if (FindMatchItem(newDate, out matchItem, orignalDiscountData.EffectiveDates))
                            {
                                UpdateEffectiveDate(newDate, matchItem, userID, conn);
                            }
                            else //new
                            {
                                AddEffectiveDate(newDate, userID, conn);
                            }
                        }

                        // Any original date with no counterpart in the new list is removed and
                        // logged as deleted.
                        foreach (ClientDiscountEffectiveDate oldDate in orignalDiscountData.EffectiveDates)
                        {
                            ClientDiscountEffectiveDate matchItem = null;
                            if (!FindMatchItem(oldDate, out matchItem, newDiscountData.EffectiveDates))
                            {
                                DeleteEffectiveDate(oldDate, userID, conn);
                            }
                        }
                    }
                    else if (newDiscountData.EffectiveDates.Count > 0)
                    {
                        // A newly inserted discount has no earlier dates to compare with, so every
                        // date is added.
                        foreach (ClientDiscountEffectiveDate newDate in newDiscountData.EffectiveDates)
                        {
                            AddEffectiveDate(newDate, userID, conn);
                        }
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Inserts one ClientDiscountEffectiveDates row using the date's own DiscountID and
        /// ClientID, then writes an Add audit row with the same description format as the CNR path.
        /// Both statements use the caller's open connection. A failing insert throws before the
        /// audit row is written.
        /// </summary>
        private static void AddEffectiveDate(ClientDiscountEffectiveDate date, Guid userID, SqlConnection conn)
        {
            bool result = true;
            string Description;
            using (SqlCommand cmd =
                new SqlCommand(
                    @"INSERT INTO ClientDiscountEffectiveDates
                                            (DiscountID, ClientID, StartDate, EndDate, Value, PresetDiscountID, LastUpdated)
                                            VALUES (@DiscountID, @ClientId, @StartDate, @EndDate, @Value, @PresetId, GETDATE())", conn))
            {
                cmd.Parameters.Add(new SqlParameter("@DiscountID", date.DiscountID));
                cmd.Parameters.Add(new SqlParameter("@ClientId", date.ClientID));
                cmd.Parameters.Add(new SqlParameter("@StartDate", date.StartDate));
                // DateTime.MaxValue means open-ended and is stored as NULL.
                cmd.Parameters.Add(new SqlParameter("@EndDate", date.EndDate == DateTime.MaxValue ? SqlDateTime.Null : (SqlDateTime)date.EndDate));
                cmd.Parameters.Add(new SqlParameter("@Value", date.Percent));
                // A Guid.Empty preset id is stored as NULL.
                cmd.Parameters.Add(new SqlParameter("@PresetId", (result == true & date.PresetDiscountID != Guid.Empty ? (SqlGuid)date.PresetDiscountID : System.Data.SqlTypes.SqlGuid.Null)));
                cmd.ExecuteNonQuery();
            }
            // Example: a percent of 7.125 with an open-ended end date yields "Record Added, 7.125:
            // " followed by the start date, then " - " with nothing after it.
            Description = string.Format("Record Added, {0}: {1} - {2}", Math.Round(date.Percent, 4, MidpointRounding.AwayFromZero).ToString(), date.StartDate.ToString("M/dd/yyyy"), date.EndDate == DateTime.MaxValue ? "" : date.EndDate.ToString("M/dd/yyyy"));
            using (
                SqlCommand cmdLog = new SqlCommand(
                    @"INSERT INTO CNR.DiscountEditorAuditLog (Action,Timestamp,UserID,DiscountID,ClientID,Description) 
                                                                          VALUES (@Action,GETDATE(),@UserID,@DiscountID,@ClientID,@Description)",
                    conn))
            {
                cmdLog.Parameters.Clear();
                cmdLog.CommandType = CommandType.Text;
                int action = (int)AuditLogStatus.Add;
                cmdLog.Parameters.Add(new SqlParameter("@Action", action));
                cmdLog.Parameters.Add(new SqlParameter("@UserID", userID));
                cmdLog.Parameters.Add(new SqlParameter("@DiscountID", date.DiscountID));
                cmdLog.Parameters.Add(new SqlParameter("@ClientID", date.ClientID));
                cmdLog.Parameters.Add(new SqlParameter("@Description", Description));
                cmdLog.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes the row matching DiscountID, ClientID and StartDate, the same key FindMatchItem
        /// uses. It then logs a Delete with the removed date's percent and range; the audit row is
        /// written even if no row matched.
        /// </summary>
        private static void DeleteEffectiveDate(ClientDiscountEffectiveDate date, Guid userID, SqlConnection conn)
        {
            string Description;
            using (SqlCommand cmd =
                new SqlCommand(
                    @"DELETE FROM ClientDiscountEffectiveDates
                                            WHERE DiscountID = @DiscountID AND ClientID = @ClientId AND StartDate=@StartDate ", conn))
            {
                cmd.Parameters.Add(new SqlParameter("@DiscountID", date.DiscountID));
                cmd.Parameters.Add(new SqlParameter("@ClientId", date.ClientID));
                cmd.Parameters.Add(new SqlParameter("@StartDate", date.StartDate));
                cmd.ExecuteNonQuery();
            }
            Description = string.Format("Record Deleted, {0}: {1} - {2}", Math.Round(date.Percent, 4, MidpointRounding.AwayFromZero).ToString(), date.StartDate.ToString("M/dd/yyyy"), date.EndDate == DateTime.MaxValue ? "" : date.EndDate.ToString("M/dd/yyyy"));
            using (
                SqlCommand cmdLog = new SqlCommand(
                    @"INSERT INTO CNR.DiscountEditorAuditLog (Action,Timestamp,UserID,DiscountID,ClientID,Description) 
                                                                          VALUES (@Action,GETDATE(),@UserID,@DiscountID,@ClientID,@Description)",
                    conn))
            {
                cmdLog.CommandType = CommandType.Text;
                int action = (int)AuditLogStatus.Delete;
                cmdLog.Parameters.Add(new SqlParameter("@Action", action));
                cmdLog.Parameters.Add(new SqlParameter("@UserID", userID));
                cmdLog.Parameters.Add(new SqlParameter("@DiscountID", date.DiscountID));
                cmdLog.Parameters.Add(new SqlParameter("@ClientID", date.ClientID));
                cmdLog.Parameters.Add(new SqlParameter("@Description", Description));
                cmdLog.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Overwrites EndDate, Value and PresetDiscountID on the row keyed by the new date's
        /// DiscountID, ClientID and StartDate; StartDate itself cannot change here because it is
        /// part of the key. It then writes up to two Update audit rows: one if the end date changed
        /// and one if the percent changed. A change only to the preset is saved without an audit
        /// row.
        /// </summary>
        private static void UpdateEffectiveDate(ClientDiscountEffectiveDate newDate, ClientDiscountEffectiveDate oldDate, Guid userID, SqlConnection conn)
        {
            bool result = true;
            using (SqlCommand cmd =
                new SqlCommand(
                    @"UPDATE ClientDiscountEffectiveDates
                                                SET  EndDate=@EndDate, Value= @Value, PresetDiscountID=@PresetId, LastUpdated=GETDATE()
                                                WHERE DiscountID=@DiscountID AND ClientID=@ClientId AND StartDate=@StartDate", conn))
            {
                cmd.Parameters.Add(new SqlParameter("@DiscountID", newDate.DiscountID));
                cmd.Parameters.Add(new SqlParameter("@ClientID", newDate.ClientID));
                cmd.Parameters.Add(new SqlParameter("@StartDate", newDate.StartDate));
                cmd.Parameters.Add(new SqlParameter("@EndDate", newDate.EndDate == DateTime.MaxValue ? SqlDateTime.Null : (SqlDateTime)newDate.EndDate));
                cmd.Parameters.Add(new SqlParameter("@Value", newDate.Percent));
                cmd.Parameters.Add(new SqlParameter("@PresetId", (result == true & newDate.PresetDiscountID != Guid.Empty ? (SqlGuid)newDate.PresetDiscountID : System.Data.SqlTypes.SqlGuid.Null)));
                cmd.ExecuteNonQuery();
            }

            // Compares the raw DateTime values; two open-ended dates (both MaxValue) count as
            // unchanged.
            if (newDate.EndDate != oldDate.EndDate)
            {
                using (
                    SqlCommand cmdLog = new SqlCommand(
                        @"INSERT INTO CNR.DiscountEditorAuditLog (Action,Timestamp,UserID,DiscountID,ClientID,Description,BeforeValue,AfterValue) 
                                                                          VALUES (@Action,GETDATE(),@UserID,@DiscountID,@ClientID,'End Date Changed',@BeforeValue,@AfterValue)",
                        conn))
                {
                    cmdLog.CommandType = CommandType.Text;
                    int action = (int)AuditLogStatus.Update;
                    cmdLog.Parameters.Add(new SqlParameter("@Action", action));
                    cmdLog.Parameters.Add(new SqlParameter("@UserID", userID));
                    cmdLog.Parameters.Add(new SqlParameter("@DiscountID", newDate.DiscountID));
                    cmdLog.Parameters.Add(new SqlParameter("@ClientID", newDate.ClientID));
                    // An open-ended end date is stored as NULL in BeforeValue or AfterValue, not
                    // as the empty text used in descriptions.
                    cmdLog.Parameters.Add(new SqlParameter("@BeforeValue", oldDate.EndDate == DateTime.MaxValue ? (object)DBNull.Value : oldDate.EndDate.ToString("M/dd/yyyy")));
                    cmdLog.Parameters.Add(new SqlParameter("@AfterValue", newDate.EndDate == DateTime.MaxValue ? (object)DBNull.Value : newDate.EndDate.ToString("M/dd/yyyy")));
                    cmdLog.ExecuteNonQuery();
                }
            }

            // Compares unrounded values, so a change beyond the fourth decimal is still logged
            // even though the rounded Before and After texts are equal. For example, 5.00001 and
            // 5.00002 both show as 5.
            if (newDate.Percent != oldDate.Percent)
            {
                using (
                    SqlCommand cmdLog = new SqlCommand(
                        @"INSERT INTO CNR.DiscountEditorAuditLog (Action,Timestamp,UserID,DiscountID,ClientID,Description,BeforeValue,AfterValue) 
                                                                          VALUES (@Action,GETDATE(),@UserID,@DiscountID,@ClientID,'Value Changed',@BeforeValue,@AfterValue)",
                        conn))
                {
                    cmdLog.CommandType = CommandType.Text;
                    int action = (int)AuditLogStatus.Update;
                    cmdLog.Parameters.Add(new SqlParameter("@Action", action));
                    cmdLog.Parameters.Add(new SqlParameter("@UserID", userID));
                    cmdLog.Parameters.Add(new SqlParameter("@DiscountID", newDate.DiscountID));
                    cmdLog.Parameters.Add(new SqlParameter("@ClientID", newDate.ClientID));
                    // Before and after percents are stored as text rounded to four decimals,
                    // midpoints away from zero.
                    cmdLog.Parameters.Add(new SqlParameter("@BeforeValue", Math.Round(oldDate.Percent, 4, MidpointRounding.AwayFromZero).ToString()));
                    cmdLog.Parameters.Add(new SqlParameter("@AfterValue", Math.Round(newDate.Percent, 4, MidpointRounding.AwayFromZero).ToString()));
                    cmdLog.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// checks the given list for a match and returns the match if found
        /// </summary>
        /// <param name="date"></param>
        /// <param name="matchItem"></param>
        /// <param name="list"></param>
        /// <returns></returns>
        private static bool FindMatchItem(ClientDiscountEffectiveDate date, out ClientDiscountEffectiveDate matchItem, IList<ClientDiscountEffectiveDate> list)
        {
            bool retVal = false;

            matchItem = null;
            // Scans the list in order, so the first date with the same ClientID, DiscountID and
            // StartDate wins; EndDate and percent may differ and still match. With no match it
            // returns false and matchItem stays null. Each call walks the whole list, so
            // reconciling n dates against m takes n times m comparisons.
            foreach (ClientDiscountEffectiveDate localDate in list)
            {
                if (localDate.ClientID == date.ClientID && localDate.DiscountID == date.DiscountID && localDate.StartDate == date.StartDate)
                {
                    matchItem = localDate;
                    retVal = true;
                    break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Deletes the CNR.Discounts2Clients row, then passes the same open connection to
        /// DeleteClientDiscountEffectiveDates for that id. The two steps are separate statements
        /// run in this order.
        /// </summary>
        public static void DeleteClientDiscount(Guid ClientCompanyDiscountID, String brabeRenConnectionString)
        {
            using (SqlConnection conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("DELETE FROM CNR.Discounts2Clients WHERE ClientCompanyDiscountID = @ClientCompanyDiscountID", conn))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.AddWithValue("@ClientCompanyDiscountID", ClientCompanyDiscountID);
                    command.ExecuteNonQuery();
                }
                DeleteClientDiscountEffectiveDates(ClientCompanyDiscountID, conn);
            }
        }

        /// <summary>
        /// Copies a discount into CNR.DeletedClients2Discounts after first backing up each of its
        /// effective dates through BackupClientDiscountEffectiveDate, which receives the connection
        /// string rather than an open connection. A null EffectiveDates list skips the date
        /// backups. SelectedDiscount must be non-null.
        /// </summary>
        public static void BackupDeletedDiscount(ClientCompanyDiscount discountToDelete, string brabeRenConnectionString)
        {
            if (discountToDelete.EffectiveDates != null)
            {
                for (int i = 0; i < discountToDelete.EffectiveDates.Count; i++)
                    BackupClientDiscountEffectiveDate(discountToDelete.EffectiveDates[i], discountToDelete, brabeRenConnectionString);
            }
            using (SqlConnection conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (
                    SqlCommand command =
                        new SqlCommand(
                            @"INSERT INTO CNR.DeletedClients2Discounts(CompanyID, ClientID, DiscountID, DiscountPercent, PresetDiscountID, PresetDiscountName, PresetDiscountPercent, CompanyName, IntegrationID2)
                    VALUES(@CompanyID, @ClientID, @DiscountID, @DiscountPercent, @PresetDiscountID, @PresetDiscountName, @PresetDiscountPercent, @CompanyName, @IntegrationID2) ",
                            conn))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.AddWithValue("@ClientID", discountToDelete.ClientID);
                    command.Parameters.AddWithValue("@DiscountID", discountToDelete.SelectedDiscount.DiscountID);
                    command.Parameters.AddWithValue("@DiscountPercent", discountToDelete.DiscountPercent);
                    // With no company, the three company columns are stored as NULL.
                    if (discountToDelete.Company != null)
                    {
                        command.Parameters.AddWithValue("@CompanyID", discountToDelete.Company.CompanyID);
                        command.Parameters.AddWithValue("@CompanyName", discountToDelete.Company.CompanyName);
                        command.Parameters.AddWithValue("@IntegrationID2", discountToDelete.Company.IntegrationID2);
                    }
                    else
                    {
                        command.Parameters.AddWithValue("@CompanyID", DBNull.Value);
                        command.Parameters.AddWithValue("@CompanyName", DBNull.Value);
                        command.Parameters.AddWithValue("@IntegrationID2", DBNull.Value);
                    }
                    // The preset's name and percent are copied alongside its id, so the backup row
                    // keeps them; with no preset, all three are NULL.
                    if (discountToDelete.SelectedPresetDiscount != null)
                    {
                        command.Parameters.AddWithValue("@PresetDiscountID", discountToDelete.SelectedPresetDiscount.PresetDiscountID);
                        command.Parameters.AddWithValue("@PresetDiscountName", discountToDelete.SelectedPresetDiscount.PresetDiscountName);
                        command.Parameters.AddWithValue("@PresetDiscountPercent", discountToDelete.SelectedPresetDiscount.DiscountPercent);
                    }
                    else
                    {
                        command.Parameters.AddWithValue("@PresetDiscountID", DBNull.Value);
                        command.Parameters.AddWithValue("@PresetDiscountName", DBNull.Value);
                        command.Parameters.AddWithValue("@PresetDiscountPercent", DBNull.Value);
                    }
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Method pulls client related discount for a client passed in
        /// </summary>
        /// <param name="clientID">client id</param>
        /// <param name="discountID">discount unique identifier</param>
        /// <param name="brabeRenConnectionString">center point connection string</param>
        /// <returns></returns>
        public static ClientDiscountDetail GetClientDiscount(Guid clientID, Guid discountID, String brabeRenConnectionString)
        {
            // Joins Discounts to get the discount name and filters on both the client and the
            // discount id.
            string cmdQuery = @"SELECT d2c.ClientID, d2c.DiscountID, d2c.DiscountPercent, d2c.PresetDiscountID, d.DiscountName as DiscountName 
                                FROM Discounts2Clients d2c
                                INNER JOIN Discounts d 
                                ON d.DiscountID = d2c.DiscountID 
                                WHERE d2c.ClientID = @ClientId AND d2c.DiscountID = @DiscountID
                                ORDER BY DiscountName";

            using (SqlConnection conn = new SqlConnection(brabeRenConnectionString))
            {
                using (SqlCommand command = new SqlCommand(cmdQuery, conn))
                {
                    using (SqlDataAdapter adpt = new SqlDataAdapter(command))
                    {
                        // The connection is opened before Fill, which leaves an already open
                        // connection open; the enclosing using block closes it.
                        conn.Open();

                        command.CommandType = CommandType.Text;
                        command.Parameters.Add(new SqlParameter("ClientId", clientID));
                        command.Parameters.Add(new SqlParameter("DiscountID", discountID));

                        DataSet ds = new DataSet();
                        adpt.Fill(ds, "Discounts2Clients");

                        ClientDiscountDetail discountDetail = null;

                        // Each row replaces discountDetail, so with several rows the last one is
                        // returned; with no rows the result is null.
                        if (ds.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dataRow in ds.Tables[0].Rows)
                            {
                                discountDetail = new ClientDiscountDetail();

                                discountDetail.ClientID = (Guid)dataRow["ClientID"];
                                // The percent is read through its string form and float.Parse,
                                // which uses the current culture's number format.
                                discountDetail.DiscountPercent = (float.Parse(dataRow["DiscountPercent"].ToString()));

                                Discount discount = new Discount();
                                discount.DiscountID = (Guid)dataRow["DiscountID"];
                                discount.DiscountName = dataRow["DiscountName"].ToString();

                                PresetDiscount presetDiscount = new PresetDiscount();
                                // A NULL preset becomes Guid.Empty, so SelectedPresetDiscount in
                                // the returned detail is never null. EffectiveDates are not filled
                                // by this method.
                                presetDiscount.PresetDiscountID = (dataRow["PresetDiscountID"].Equals(DBNull.Value) ? Guid.Empty : (Guid)dataRow["PresetDiscountID"]);

                                discountDetail.SelectedDiscount = discount;
                                discountDetail.SelectedPresetDiscount = presetDiscount;
                            }
                        }
                        return discountDetail;
                    }
                }
            }
        }

        #endregion
    }
}
