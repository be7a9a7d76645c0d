/*
 * Reads a preset discount's effective dates and rewrites the dates of a discount or a preset
 * discount. Each save opens its own connection and transaction. It deletes every row held for the
 * ID, inserts one row per list item through ExecuteEffectiveDateCommand, and then commits. An
 * exception before the commit disposes the transaction uncommitted, so the old rows stay.
 * LastUpdated is never taken from the items: the shared helper stamps it with the local clock as
 * it writes.
 */
using System;
using System.Data.SqlClient;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// A discount's and a preset discount's effective dates over the DiscountEffectiveDate and
    /// PresetDiscountEffectiveDates columns the server data access reads; a save replaces the rows as
    /// its client discount dates save does (an open end date is stored as NULL).
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// Gives an empty list when the preset discount has no rows, and opens a connection of its
        /// own for each call.
        /// </summary>
        public PresetDiscountEffectiveDateList GetPresetDiscountEffectiveDates(Guid presetDiscountID)
        {
            var dates = new PresetDiscountEffectiveDateList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // WITH(NOLOCK) reads without shared locks, so this can see the rows of a save that
                // has not committed yet.
                using (SqlCommand cmd = new SqlCommand("SELECT Value, StartDate, EndDate, LastUpdated FROM PresetDiscountEffectiveDates WITH(NOLOCK) WHERE PresetDiscountID = @PresetDiscountID", conn))
                {
                    cmd.Parameters.AddWithValue("@PresetDiscountID", presetDiscountID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // A NULL StartDate or EndDate reads as DateTime.MaxValue. Because a
                            // save stores both MinValue and MaxValue end dates as NULL, an end
                            // date saved as MinValue reads back as MaxValue.
                            dates.Add(new PresetDiscountEffectiveDate
                            {
                                PresetDiscountID = presetDiscountID,
                                Percent = Convert.ToSingle(reader["Value"]),
                                StartDate = reader["StartDate"] == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(reader["StartDate"]),
                                EndDate = reader["EndDate"] == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(reader["EndDate"]),
                                LastUpdated = reader["LastUpdated"] == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(reader["LastUpdated"])
                            });
                        }
                    }
                }
            }
            return dates;
        }

        /// <summary>
        /// An empty list deletes all the discount's dates and inserts none, and duplicate items
        /// become separate rows.
        /// </summary>
        public void SaveDiscountEffectiveDates(Guid discountID, DiscountEffectiveDateList oDiscountEffectiveDates)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction tran = conn.BeginTransaction())
                {
                    // Deleting first makes the list replace the stored rows rather than add to
                    // them; the delete's value and date arguments are placeholders its text never
                    // reads.
                    ExecuteEffectiveDateCommand("DELETE FROM DiscountEffectiveDate WHERE DiscountID = @ID", conn, tran, discountID, null, 0, DateTime.MinValue, DateTime.MinValue);
                    foreach (DiscountEffectiveDate date in oDiscountEffectiveDates)
                    {
                        ExecuteEffectiveDateCommand("INSERT INTO DiscountEffectiveDate (DiscountID, Value, StartDate, EndDate, PresetDiscountID, LastUpdated) VALUES (@ID, @Value, @StartDate, @EndDate, @PresetDiscountID, @LastUpdated)",
                            conn, tran, discountID, date.PresetDiscountID, date.Percent, date.StartDate, date.EndDate);
                    }
                    // The commit comes only after every insert, so the delete and the inserts take
                    // effect together.
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Follows the same delete, insert and commit order for the preset table, which has no
        /// PresetDiscountID column.
        /// </summary>
        public void SavePresetDiscountEffectiveDates(Guid presetDiscountID, PresetDiscountEffectiveDateList oPresetDiscountEffectiveDates)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction tran = conn.BeginTransaction())
                {
                    ExecuteEffectiveDateCommand("DELETE FROM PresetDiscountEffectiveDates WHERE PresetDiscountID = @ID", conn, tran, presetDiscountID, null, 0, DateTime.MinValue, DateTime.MinValue);
                    foreach (PresetDiscountEffectiveDate date in oPresetDiscountEffectiveDates)
                    {
                        ExecuteEffectiveDateCommand("INSERT INTO PresetDiscountEffectiveDates (PresetDiscountID, Value, StartDate, EndDate, LastUpdated) VALUES (@ID, @Value, @StartDate, @EndDate, @LastUpdated)",
                            conn, tran, presetDiscountID, null, date.Percent, date.StartDate, date.EndDate);
                    }
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Binds all six parameters for every statement, including those the statement's text does
        /// not use.
        /// </summary>
        private static void ExecuteEffectiveDateCommand(string sql, SqlConnection conn, SqlTransaction tran, Guid id, Guid? presetDiscountID, float percent, DateTime startDate, DateTime endDate)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn, tran))
            {
                cmd.Parameters.AddWithValue("@ID", id);
                cmd.Parameters.AddWithValue("@Value", percent);
                cmd.Parameters.AddWithValue("@StartDate", startDate);
                // An end date of MinValue or MaxValue is written as NULL, which is how an open end
                // is stored.
                cmd.Parameters.AddWithValue("@EndDate", endDate == DateTime.MinValue || endDate == DateTime.MaxValue ? (object)DBNull.Value : endDate);
                // Both null and Guid.Empty are stored as NULL.
                cmd.Parameters.AddWithValue("@PresetDiscountID", presetDiscountID.HasValue && presetDiscountID.Value != Guid.Empty ? (object)presetDiscountID.Value : DBNull.Value);
                // DateTime.Now is taken per statement, so the rows of one save can carry slightly
                // different times.
                cmd.Parameters.AddWithValue("@LastUpdated", DateTime.Now);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
