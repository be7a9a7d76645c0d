/*
 * Reads mull values in two ways, either those linked to one mull option through MullsToMullValues
 * or all those of one orientation, and adds or removes links between one option and a list of
 * value IDs. Both reads go through ReadMullValues, which binds the single @ID parameter and builds
 * each row with ReadMullValuesData. Both writes go through WriteMullValueLinks, which runs its
 * statement once per value ID inside one transaction.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The mull values assigned to a mull option (MullsToMullValues: the option's MullID, the
    /// value's MullValueID, as the mull saves and deletes keep them), read with ReadMullValuesData.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public List<MullValues> GetMullValuesByMullOption(int mullOptionID)
        {
            // The option's ID is bound to @ID, and the query returns the MullValues rows whose
            // MullID appears as a MullValueID linked to that option.
            return ReadMullValues("SELECT * FROM MullValues WHERE MullID IN (SELECT MullValueID FROM MullsToMullValues WHERE MullID = @ID) ORDER BY MullOrientation, DisplayName", mullOptionID);
        }

        public List<MullValues> GetMullValuesByOrientation(MullOrientations mullOrientation)
        {
            // The orientation enum is passed as its int value into the same @ID parameter.
            return ReadMullValues("SELECT * FROM MullValues WHERE MullOrientation = @ID ORDER BY DisplayName", (int)mullOrientation);
        }

        public void SaveMullValuesForMullOption(int mullOptionID, List<Guid> mullValueIDs)
        {
            // The IF NOT EXISTS guard turns an already-present link into a no-op, so repeated
            // saves or duplicate IDs in the list never add a second link.
            WriteMullValueLinks("IF NOT EXISTS (SELECT 1 FROM MullsToMullValues WHERE MullID = @MullID AND MullValueID = @MullValueID) " +
                "INSERT INTO MullsToMullValues (MullID, MullValueID) VALUES (@MullID, @MullValueID)", mullOptionID, mullValueIDs);
        }

        public void DeleteMullValuesForMullOption(int mullOptionID, List<Guid> mullValueIDs)
        {
            // An ID that is not linked to the option deletes nothing and raises no error.
            WriteMullValueLinks("DELETE FROM MullsToMullValues WHERE MullID = @MullID AND MullValueID = @MullValueID", mullOptionID, mullValueIDs);
        }

        private List<MullValues> ReadMullValues(string query, int id)
        {
            var values = new List<MullValues>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(query, conn))
                {
                    cmd.Parameters.AddWithValue("@ID", id);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            values.Add(ReadMullValuesData(reader));
                        }
                    }
                }
            }
            return values;
        }

        /// <summary>
        /// Every ID is handled in one transaction. If any statement throws, Commit is never reached
        /// and disposing the transaction rolls all of them back. An empty list opens and commits a
        /// transaction that does nothing.
        /// </summary>
        private void WriteMullValueLinks(string sql, int mullOptionID, List<Guid> mullValueIDs)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction tran = conn.BeginTransaction())
                {
                    foreach (Guid mullValueID in mullValueIDs)
                    {
                        using (SqlCommand cmd = new SqlCommand(sql, conn, tran))
                        {
                            cmd.Parameters.AddWithValue("@MullID", mullOptionID);
                            cmd.Parameters.AddWithValue("@MullValueID", mullValueID);
                            cmd.ExecuteNonQuery();
                        }
                    }
                    tran.Commit();
                }
            }
        }
    }
}
