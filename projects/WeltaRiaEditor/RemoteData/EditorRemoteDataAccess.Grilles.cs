/*
 * Loads, saves and deletes grille app and grille pattern records, and each operation uses its own
 * connection. The readers return records in their order column, and GrilleFloat and GrilleInt turn
 * a NULL measurement into 0 and a NULL ID or order into -1. Saves go through SaveGrilleRecord
 * inside InTransaction. It runs either an insert that computes the next ID in SQL or an update
 * keyed on the ID, and the resulting ID is written back onto the record. The app save then
 * rewrites the app's hover text row on the same command and transaction. Deletes remove link rows
 * before the record itself in one transaction through DeleteGrilleRecord.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The grille apps and patterns (FormMain's Grille Apps and Grille Patterns items) over the
    /// columns the configurator's data access (WeltaRia.Data) reads them by: GrilleApp with its hover text in
    /// GrilleAppTypeAnswerHoverData, GrillePattern, and their GrilleAppToWindow and
    /// GrillePatternToWindow links. A new record (ID -1) takes the next ID, and the next order
    /// where it has none. No query names where IncludeInGC and IncludeInPref are kept: they are
    /// neither read nor written here.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// Returns every app in GrilleAppOrder. The LEFT JOIN keeps apps without hover text, whose
        /// HoverText becomes empty. An app with several hover rows would appear once per row, but
        /// AddEditGrilleApp leaves at most one.
        /// </summary>
        public List<GrilleAppRecord> GetAllGrilleAppsRecords()
        {
            List<GrilleAppRecord> records = new List<GrilleAppRecord>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT GA.GAI, GA.DisplayName, GA.BarThickness, GA.ExteriorOffset, GA.InteriorOffset, GA.InternalOffset, " +
                    "GA.LightSpeedOffsetHead, GA.LightSpeedOffsetSide, GA.MinDistance, GA.TDL, GA.GrilleAppOrder, GA.HelpImage, GA.HelpDescription, GAAH.Text AS HoverText " +
                    "FROM GrilleApp GA LEFT JOIN GrilleAppTypeAnswerHoverData GAAH ON GA.GAI = GAAH.AnswerID ORDER BY GA.GrilleAppOrder", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // DisplayName goes through "as string", so a NULL name reaches the
                        // constructor as null, while the help texts become empty strings. GAI is
                        // converted directly and throws on NULL.
                        records.Add(new GrilleAppRecord(Convert.ToInt32(reader["GAI"]), reader["DisplayName"] as string)
                        {
                            BarThickness = GrilleFloat(reader["BarThickness"]),
                            ExteriorOffset = GrilleFloat(reader["ExteriorOffset"]),
                            InteriorOffset = GrilleFloat(reader["InteriorOffset"]),
                            InternalOffset = GrilleFloat(reader["InternalOffset"]),
                            LightSpeedOffsetHead = GrilleFloat(reader["LightSpeedOffsetHead"]),
                            LightSpeedOffsetSide = GrilleFloat(reader["LightSpeedOffsetSide"]),
                            MinDistance = GrilleFloat(reader["MinDistance"]),
                            TDL = GrilleInt(reader["TDL"]),
                            Order = GrilleInt(reader["GrilleAppOrder"]),
                            HelpImage = reader["HelpImage"] as string ?? "",
                            HelpDesc = reader["HelpDescription"] as string ?? "",
                            HoverText = reader["HoverText"] as string ?? string.Empty
                        });
                    }
                }
            }
            return records;
        }

        /// <summary>
        /// Inserts when GAI is -1 and updates otherwise, then sets grilleApp.GAI to the stored ID,
        /// so a second save of the same object updates rather than inserting again.
        /// </summary>
        public void AddEditGrilleApp(GrilleAppRecord grilleApp)
        {
            string columns = "DisplayName = @DisplayName, BarThickness = @BarThickness, ExteriorOffset = @ExteriorOffset, InteriorOffset = @InteriorOffset, " +
                "InternalOffset = @InternalOffset, LightSpeedOffsetHead = @LightSpeedOffsetHead, LightSpeedOffsetSide = @LightSpeedOffsetSide, MinDistance = @MinDistance, " +
                "TDL = @TDL, HelpImage = @HelpImage, HelpDescription = @HelpDescription";
            // The new GAI is one above the current maximum, or 1 in an empty table: with apps 1, 2
            // and 5 the new one gets 6. A negative Order becomes one above the highest
            // GrilleAppOrder, and any other Order is kept as given. Because the SELECT over
            // GrilleApp uses aggregates without GROUP BY, it yields exactly one row to insert even
            // when the table is empty.
            string insert = "SELECT @GAI = ISNULL(MAX(GAI), 0) + 1 FROM GrilleApp; " +
                "INSERT INTO GrilleApp (GAI, DisplayName, BarThickness, ExteriorOffset, InteriorOffset, InternalOffset, LightSpeedOffsetHead, LightSpeedOffsetSide, MinDistance, TDL, HelpImage, HelpDescription, GrilleAppOrder) " +
                "SELECT @GAI, @DisplayName, @BarThickness, @ExteriorOffset, @InteriorOffset, @InternalOffset, @LightSpeedOffsetHead, @LightSpeedOffsetSide, @MinDistance, @TDL, @HelpImage, @HelpDescription, " +
                "CASE WHEN @Order < 0 THEN ISNULL(MAX(GrilleAppOrder), 0) + 1 ELSE @Order END FROM GrilleApp";
            // @GAI is not added by the fill delegate, because SaveGrilleRecord adds it as an
            // input-output parameter that the insert assigns and the update only reads. The update
            // writes @Order unchanged, so a negative order given when editing is stored as is.
            grilleApp.GAI = SaveGrilleRecord(grilleApp.GAI, grilleApp.GAI == -1 ? insert : "UPDATE GrilleApp SET " + columns + ", GrilleAppOrder = @Order WHERE GAI = @GAI", "@GAI", cmd =>
            {
                cmd.Parameters.AddWithValue("@DisplayName", grilleApp.DisplayName ?? "");
                cmd.Parameters.AddWithValue("@BarThickness", grilleApp.BarThickness);
                cmd.Parameters.AddWithValue("@ExteriorOffset", grilleApp.ExteriorOffset);
                cmd.Parameters.AddWithValue("@InteriorOffset", grilleApp.InteriorOffset);
                cmd.Parameters.AddWithValue("@InternalOffset", grilleApp.InternalOffset);
                cmd.Parameters.AddWithValue("@LightSpeedOffsetHead", grilleApp.LightSpeedOffsetHead);
                cmd.Parameters.AddWithValue("@LightSpeedOffsetSide", grilleApp.LightSpeedOffsetSide);
                cmd.Parameters.AddWithValue("@MinDistance", grilleApp.MinDistance);
                cmd.Parameters.AddWithValue("@TDL", grilleApp.TDL);
                cmd.Parameters.AddWithValue("@HelpImage", grilleApp.HelpImage ?? "");
                cmd.Parameters.AddWithValue("@HelpDescription", grilleApp.HelpDesc ?? "");
                cmd.Parameters.AddWithValue("@Order", grilleApp.Order);
            }, (cmd, id) =>
            {
                // The hover text row is the app's own, written again with the app.
                cmd.CommandText = "DELETE FROM GrilleAppTypeAnswerHoverData WHERE AnswerID = @ID";
                // The parameters were cleared after the save, so @ID is the only one until @Text
                // is added. Both statements run in the save's transaction, so a failed hover write
                // also rolls back the app row.
                cmd.Parameters.AddWithValue("@ID", id);
                cmd.ExecuteNonQuery();
                // A null or empty hover text leaves the app with no hover row, and the reader
                // reports that as an empty string, so clearing the text in the editor removes the
                // row.
                if (!string.IsNullOrEmpty(grilleApp.HoverText))
                {
                    cmd.CommandText = "INSERT INTO GrilleAppTypeAnswerHoverData (AnswerID, Text) VALUES (@ID, @Text)";
                    cmd.Parameters.AddWithValue("@Text", grilleApp.HoverText);
                    cmd.ExecuteNonQuery();
                }
            });
        }

        /// <summary>
        /// Window links go first, then the hover text, then the app, and all are committed or none
        /// are. An ID with no rows deletes nothing and raises no error.
        /// </summary>
        public void DeleteGrilleApp(int grilleAppID)
        {
            DeleteGrilleRecord(grilleAppID, "DELETE FROM GrilleAppToWindow WHERE GAI = @ID",
                "DELETE FROM GrilleAppTypeAnswerHoverData WHERE AnswerID = @ID", "DELETE FROM GrilleApp WHERE GAI = @ID");
        }

        /// <summary>
        /// Returns every pattern in GrillePatternOrder. A NULL ParentGrillePatternID or order
        /// becomes -1, and a NULL IsStandardPattern becomes false.
        /// </summary>
        public List<GrillePatternRecord> GetAllGrillePatternsRecords()
        {
            List<GrillePatternRecord> records = new List<GrillePatternRecord>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT GPI, DisplayName, GrillePatternOrder, HelpImage, HelpDescription, IsStandardPattern, ParentGrillePatternID, BackendName " +
                    "FROM GrillePattern ORDER BY GrillePatternOrder", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        records.Add(new GrillePatternRecord(Convert.ToInt32(reader["GPI"]), reader["DisplayName"] as string)
                        {
                            Order = GrilleInt(reader["GrillePatternOrder"]),
                            HelpImage = reader["HelpImage"] as string ?? "",
                            HelpDescription = reader["HelpDescription"] as string ?? "",
                            IsStandardPattern = reader["IsStandardPattern"] != DBNull.Value && Convert.ToBoolean(reader["IsStandardPattern"]),
                            ParentGrillePatternID = GrilleInt(reader["ParentGrillePatternID"]),
                            BackendName = reader["BackendName"] as string ?? ""
                        });
                    }
                }
            }
            return records;
        }

        public void AddEditGrillePatternRecord(GrillePatternRecord grillePatternRecord)
        {
            // Uses the same scheme as the app insert: the next GPI is one above the maximum, or 1
            // when the table is empty, and a negative Order is replaced by one above the highest
            // GrillePatternOrder.
            string insert = "SELECT @GPI = ISNULL(MAX(GPI), 0) + 1 FROM GrillePattern; " +
                "INSERT INTO GrillePattern (GPI, DisplayName, HelpImage, HelpDescription, IsStandardPattern, ParentGrillePatternID, BackendName, GrillePatternOrder) " +
                "SELECT @GPI, @DisplayName, @HelpImage, @HelpDescription, @IsStandardPattern, @ParentGrillePatternID, @BackendName, " +
                "CASE WHEN @Order < 0 THEN ISNULL(MAX(GrillePatternOrder), 0) + 1 ELSE @Order END FROM GrillePattern";
            string update = "UPDATE GrillePattern SET DisplayName = @DisplayName, HelpImage = @HelpImage, HelpDescription = @HelpDescription, IsStandardPattern = @IsStandardPattern, " +
                "ParentGrillePatternID = @ParentGrillePatternID, BackendName = @BackendName, GrillePatternOrder = @Order WHERE GPI = @GPI";
            // Patterns have no dependent rows to rewrite on save, so null is passed as the
            // after-step and SaveGrilleRecord's conditional call skips it.
            grillePatternRecord.GPI = SaveGrilleRecord(grillePatternRecord.GPI, grillePatternRecord.GPI == -1 ? insert : update, "@GPI", cmd =>
            {
                cmd.Parameters.AddWithValue("@DisplayName", grillePatternRecord.DisplayName ?? "");
                cmd.Parameters.AddWithValue("@HelpImage", grillePatternRecord.HelpImage ?? "");
                cmd.Parameters.AddWithValue("@HelpDescription", grillePatternRecord.HelpDescription ?? "");
                cmd.Parameters.AddWithValue("@IsStandardPattern", grillePatternRecord.IsStandardPattern);
                // -1, which the reader gives for NULL, is written back as NULL, so a pattern
                // without a parent keeps a NULL parent through a load and save.
                cmd.Parameters.AddWithValue("@ParentGrillePatternID", grillePatternRecord.ParentGrillePatternID == -1 ? (object)DBNull.Value : grillePatternRecord.ParentGrillePatternID);
                cmd.Parameters.AddWithValue("@BackendName", grillePatternRecord.BackendName ?? "");
                cmd.Parameters.AddWithValue("@Order", grillePatternRecord.Order);
            }, null);
        }

        /// <summary>
        /// Only the window links and the pattern row are deleted. ParentGrillePatternID values in
        /// other patterns are left as they are.
        /// </summary>
        public void DeleteGrillePatternAndRelations(int grillePatternID)
        {
            DeleteGrilleRecord(grillePatternID, "DELETE FROM GrillePatternToWindow WHERE GPI = @ID", "DELETE FROM GrillePattern WHERE GPI = @ID");
        }

        /// <summary>
        /// Runs the insert or update in one transaction, the ID parameter in and out, then the
        /// record's own rows (after); returns the record's ID (a new record's is the one taken).
        /// </summary>
        private int SaveGrilleRecord(int id, string sql, string idParameter, Action<SqlCommand> fill, Action<SqlCommand, int> after)
        {
            InTransaction((conn, tran) =>
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn, tran))
                {
                    // InputOutput lets the insert's "SELECT @GAI = …" return the new ID, while an
                    // update only sends the existing one. Reading Value after the execute
                    // therefore gives the record's ID in both cases.
                    cmd.Parameters.Add(new SqlParameter(idParameter, SqlDbType.Int) { Value = id, Direction = ParameterDirection.InputOutput });
                    fill(cmd);
                    cmd.ExecuteNonQuery();
                    id = Convert.ToInt32(cmd.Parameters[idParameter].Value);
                    // Clearing removes every parameter, the ID included, so the after-step starts
                    // from an empty collection on the same command and transaction and must add
                    // its own parameters.
                    cmd.Parameters.Clear();
                    after?.Invoke(cmd, id);
                }
            });
            // id is captured by the lambda, so the value assigned inside it is what gets returned.
            // On failure the exception leaves InTransaction after the rollback, and nothing is
            // returned.
            return id;
        }

        /// <summary>The statements, each over @ID, in one transaction.</summary>
        private void DeleteGrilleRecord(int id, params string[] statements)
        {
            InTransaction((conn, tran) =>
            {
                // One command is reused: @ID stays bound while CommandText changes, so every
                // statement has to use @ID. The statements run in the order the caller lists them.
                using (SqlCommand cmd = new SqlCommand("", conn, tran))
                {
                    cmd.Parameters.AddWithValue("@ID", id);
                    foreach (string statement in statements)
                    {
                        cmd.CommandText = statement;
                        cmd.ExecuteNonQuery();
                    }
                }
            });
        }

        private static float GrilleFloat(object value)
        {
            // A NULL measurement reads as 0.
            return value == DBNull.Value ? 0.0f : Convert.ToSingle(value);
        }

        /// <summary>A NULL ID or order is -1, the records' "not set".</summary>
        private static int GrilleInt(object value)
        {
            return value == DBNull.Value ? -1 : Convert.ToInt32(value);
        }
    }
}
