/*
 * Editor-side deletes, lock calls and small reads against the database behind
 * m_sPPlusConnectionString. Each method other than GetAvailableStepSets opens its own connection
 * and disposes of it before returning, so no connection is shared between calls. Locks go through
 * the AddLock and DeleteLock stored procedures, and the rest is parameterized SQL.
 * DeleteWindowStandards and DeleteWindowSet each run several statements in turn on one connection,
 * with no transaction around them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The record locks the editor takes before it edits (Lock.TryAcquireLock, ReleaseLock), over
    /// the AddLock and DeleteLock procedures the server data access calls for its own locks; a deleted
    /// template's window and window set rows; a window's standards; the grille question group's
    /// order; the step sets.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public LockResult AddLock(Lock lockToAcquire)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("AddLock", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@Succeeded", false) { Direction = ParameterDirection.InputOutput });
                    cmd.Parameters.Add(new SqlParameter("@ID", -1) { Direction = ParameterDirection.InputOutput });
                    cmd.Parameters.Add(new SqlParameter("@RecordType", (int)lockToAcquire.Type) { Direction = ParameterDirection.InputOutput });
                    cmd.Parameters.Add(new SqlParameter("@RecordIDs", lockToAcquire.LockToRecords.DelimitatedString()) { Direction = ParameterDirection.InputOutput });
                    cmd.Parameters.Add(new SqlParameter("@UserID", lockToAcquire.UserID) { Direction = ParameterDirection.InputOutput });
                    // Size 50 caps the length of the name the procedure can write back.
                    cmd.Parameters.Add(new SqlParameter("@UserName", lockToAcquire.UserName) { Direction = ParameterDirection.InputOutput, Size = 50 });
                    cmd.Parameters.Add(new SqlParameter("@AcquiredDate", lockToAcquire.AcquiredDate) { Direction = ParameterDirection.InputOutput });
                    // With a RuleListID of 0 or below, the parameter is left out of the call
                    // entirely.
                    if (lockToAcquire.RuleListID > 0)
                    {
                        cmd.Parameters.AddWithValue("@RuleListID", lockToAcquire.RuleListID);
                    }
                    cmd.ExecuteNonQuery();

                    // The (Guid) cast unboxes @UserID directly, so the value written back must be
                    // a uniqueidentifier.
                    return new LockResult(Convert.ToBoolean(cmd.Parameters["@Succeeded"].Value), Convert.ToInt32(cmd.Parameters["@ID"].Value),
                        (LockTypes)Convert.ToInt32(cmd.Parameters["@RecordType"].Value), (Guid)cmd.Parameters["@UserID"].Value,
                        Convert.ToString(cmd.Parameters["@UserName"].Value), Convert.ToDateTime(cmd.Parameters["@AcquiredDate"].Value))
                    {
                        UserSpecific = lockToAcquire.UserSpecific
                    };
                }
            }
        }

        /// <summary>
        /// Returns true only when ExecuteNonQuery reports at least one affected row. Zero, or -1
        /// from a procedure that suppresses row counts, gives false.
        /// </summary>
        public bool RemoveLock(Lock lockToRelease)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DeleteLock", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", lockToRelease.ID);
                    return cmd.ExecuteNonQuery() > 0;
                }
            }
        }

        /// <summary>
        /// A missing ID deletes nothing and raises no error.
        /// </summary>
        public void DeleteWindow(int windowID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DELETE FROM Windows WHERE WindowID = @ID", conn))
                {
                    cmd.Parameters.AddWithValue("@ID", windowID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// The window's standards (WindowStandards by WID) and the window set standards whose xml names
        /// one of them, the rows the window standards screen deletes with a standard.
        /// </summary>
        public void DeleteWindowStandards(int windowID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // IDs are kept as Guid.ToString() text, lowercase with hyphens, because they are
                // matched as substrings of each set's xml.
                var standardIDs = new List<string>();
                using (SqlCommand cmd = new SqlCommand("SELECT StandardID FROM WindowStandards WHERE WID = @WID", conn))
                {
                    cmd.Parameters.AddWithValue("@WID", windowID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                            standardIDs.Add(dr.GetGuid(0).ToString());
                    }
                }
                var windowSetStandardIDs = new List<Guid>();
                using (SqlCommand cmd = new SqlCommand("SELECT StandardID, xml FROM WindowSetStandards", conn))
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        string xml = Convert.ToString(dr[1]);
                        // This is an ordinal, case-sensitive substring test run in memory over
                        // every WindowSetStandards row. A row is picked when its xml contains any
                        // of the window's standard IDs in lowercase hyphenated form. With no
                        // window standards, nothing is picked.
                        if (standardIDs.Exists(id => xml.Contains(id)))
                            windowSetStandardIDs.Add(dr.GetGuid(0));
                    }
                }
                // All IDs are collected before any delete runs, so the reader above is already
                // closed. One command is reused, and only its parameter value changes for each ID.
                using (SqlCommand cmd = new SqlCommand("DELETE FROM WindowSetStandards WHERE StandardID = @StandardID", conn))
                {
                    cmd.Parameters.Add("@StandardID", SqlDbType.UniqueIdentifier);
                    foreach (Guid id in windowSetStandardIDs)
                    {
                        cmd.Parameters[0].Value = id;
                        cmd.ExecuteNonQuery();
                    }
                }
                // The window's own standards are deleted last, after the set rows that named them.
                using (SqlCommand cmd = new SqlCommand("DELETE FROM WindowStandards WHERE WID = @WID", conn))
                {
                    cmd.Parameters.AddWithValue("@WID", windowID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>The window set's row and its mull assignments (DeleteMullValueToWindowSet).</summary>
        public void DeleteWindowSet(int windowSetID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Mull assignments are deleted first on the same connection, then the set row.
                // With no transaction, a failure in the second delete still leaves the assignments
                // removed.
                DeleteMullValueToWindowSet(windowSetID, conn);
                using (SqlCommand cmd = new SqlCommand("DELETE FROM WindowSets WHERE WindowSetID = @ID", conn))
                {
                    cmd.Parameters.AddWithValue("@ID", windowSetID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>The order of the grille question group (the first by GQGOrder, as the grille queries join it); 0 without one.</summary>
        public int GetGrilleQuestionGroupOrder()
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT TOP 1 GQGOrder FROM GrilleQuestionGroup ORDER BY GQGOrder", conn))
                {
                    object order = cmd.ExecuteScalar();
                    // ExecuteScalar gives null when the table has no rows and DBNull when the
                    // first GQGOrder is NULL (SQL Server sorts NULLs first in ascending order).
                    // Both become 0.
                    return order == null || order == DBNull.Value ? 0 : Convert.ToInt32(order);
                }
            }
        }
        /// <summary>The step sets by display name (the StepSets rows GetStepSetNames reads), without their steps.</summary>
        public List<AvailableStepSetInformation> GetAvailableStepSets()
        {
            var stepSets = new List<AvailableStepSetInformation>();
            foreach (KeyValuePair<string, int> stepSet in GetStepSetNames())
            {
                // The key is the display name and the value is the ID, so the constructor gets
                // (ID, name).
                stepSets.Add(new AvailableStepSetInformation(stepSet.Value, stepSet.Key));
            }
            return stepSets;
        }
    }
}
