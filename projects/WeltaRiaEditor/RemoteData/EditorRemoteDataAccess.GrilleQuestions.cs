/*
 * Reads and writes the grille question group's single row and the grille question rows, and each
 * method opens its own connection from m_sPPlusConnectionString. The group methods key on the ID
 * that a newly constructed GrilleQuestionGroup carries, so add, get and edit all address the same
 * row. The question methods read every GrilleQuestions row in GQOrder, rewrite the whole table as
 * two fixed rows, or update one row by GQID. Every write goes through
 * ExecuteGrilleQuestionCommand, where the caller adds its parameters before a single non-query
 * runs. An UPDATE against a missing row changes nothing, so EditGrilleQuestionGroup has no effect
 * until AddGrilleQuestionGroup has created the row.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The grille question group and its two questions (FormMain's Grilles General item, the editor's
    /// frmGrilleGeneral) over the columns the configurator's data access (WeltaRia.Data) reads them by:
    /// GrilleQuestionGroup's row 1 (GQGID, BackendName, DisplayName, DefaultExpandedState,
    /// GQGOrder) and GrilleQuestions (GQID 1 the grille type, 2 the grille pattern). No query
    /// names where a group's Visible or a question's answered StopType are kept: they are neither
    /// read nor written here.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>The group's row, with the new group's names, state and order, where there is none.</summary>
        public void AddGrilleQuestionGroup()
        {
            // The new object supplies every inserted value, so the row holds whatever ID, names,
            // state and order a new GrilleQuestionGroup starts with.
            GrilleQuestionGroup group = new GrilleQuestionGroup();
            // The IF NOT EXISTS guard makes the call repeatable: a later call finds the row by
            // GQGID and inserts nothing, so names saved since then stay as they are.
            ExecuteGrilleQuestionCommand("IF NOT EXISTS (SELECT 1 FROM GrilleQuestionGroup WHERE GQGID = @GQGID) " +
                "INSERT INTO GrilleQuestionGroup (GQGID, BackendName, DisplayName, DefaultExpandedState, GQGOrder) VALUES (@GQGID, @BackendName, @DisplayName, @DefaultExpandedState, @GQGOrder)",
                cmd =>
                {
                    cmd.Parameters.AddWithValue("@GQGID", group.ID);
                    cmd.Parameters.AddWithValue("@BackendName", group.BackendName);
                    cmd.Parameters.AddWithValue("@DisplayName", group.Name);
                    // The column is stored as a bit that is true only for Expanded, so every other
                    // ExpandedState value is stored as collapsed.
                    cmd.Parameters.AddWithValue("@DefaultExpandedState", group.CurrentState == ExpandedState.Expanded);
                    cmd.Parameters.AddWithValue("@GQGOrder", group.GroupOrder);
                });
        }

        /// <summary>
        /// Fills a new group from the row whose GQGID equals the new group's ID. When no such row
        /// exists, the group comes back with its constructed values, and the method never returns
        /// null.
        /// </summary>
        public GrilleQuestionGroup GetGrilleQuestionGroup()
        {
            GrilleQuestionGroup group = new GrilleQuestionGroup();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT BackendName, DisplayName, DefaultExpandedState, GQGOrder FROM GrilleQuestionGroup WHERE GQGID = @GQGID", conn))
                {
                    cmd.Parameters.AddWithValue("@GQGID", group.ID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // At most one row is read, so any further rows with the same GQGID are
                        // ignored.
                        if (reader.Read())
                        {
                            group.BackendName = reader["BackendName"].ToString();
                            group.Name = reader["DisplayName"].ToString();
                            // A true bit reads as Expanded and a false bit as Collapsed, which
                            // mirrors the write mapping. Neither this column nor GQGOrder is
                            // checked for DBNull, so a NULL in either one makes Convert throw.
                            group.CurrentState = Convert.ToBoolean(reader["DefaultExpandedState"]) ? ExpandedState.Expanded : ExpandedState.Collapsed;
                            group.GroupOrder = Convert.ToInt32(reader["GQGOrder"]);
                        }
                    }
                }
            }
            return group;
        }

        /// <summary>
        /// Only DisplayName and the expanded state are written, so BackendName and GQGOrder keep
        /// their stored values. A null Name is stored as an empty string.
        /// </summary>
        public void EditGrilleQuestionGroup(GrilleQuestionGroup grilleQuestionGroup)
        {
            ExecuteGrilleQuestionCommand("UPDATE GrilleQuestionGroup SET DisplayName = @DisplayName, DefaultExpandedState = @DefaultExpandedState WHERE GQGID = @GQGID", cmd =>
            {
                cmd.Parameters.AddWithValue("@GQGID", grilleQuestionGroup.ID);
                cmd.Parameters.AddWithValue("@DisplayName", grilleQuestionGroup.Name ?? "");
                cmd.Parameters.AddWithValue("@DefaultExpandedState", grilleQuestionGroup.CurrentState == ExpandedState.Expanded);
            });
        }

        /// <summary>
        /// Returns every GrilleQuestions row in GQOrder, or an empty list when the table has no
        /// rows.
        /// </summary>
        public List<GrilleQuestionClass> GetGrilleQuestion()
        {
            List<GrilleQuestionClass> questions = new List<GrilleQuestionClass>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT GQID, DisplayName, BackendName, NoneSelectedName, DefaultVisible, UnansweredStopType, MarketingText, GrilleQuestionType " +
                    "FROM GrilleQuestions ORDER BY GQOrder", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // UnansweredStopType and MarketingText tolerate NULL and become the enum's
                        // default and an empty string. GQID, DefaultVisible and GrilleQuestionType
                        // are converted directly, so a NULL in them throws. The integer casts
                        // accept any stored number, including one outside the enums' named values.
                        questions.Add(new GrilleQuestionClass
                        {
                            ID = Convert.ToInt32(reader["GQID"]),
                            DisplayName = reader["DisplayName"].ToString(),
                            BackendName = reader["BackendName"].ToString(),
                            NoneSelectedName = reader["NoneSelectedName"].ToString(),
                            DefaultVisible = Convert.ToBoolean(reader["DefaultVisible"]),
                            UnansweredStopType = reader["UnansweredStopType"] == DBNull.Value ? default(StopTypeEnum) : (StopTypeEnum)Convert.ToInt32(reader["UnansweredStopType"]),
                            MarketingText = reader["MarketingText"] as string ?? string.Empty,
                            GrilleQuestionType = (GrilleQuestionType)Convert.ToInt32(reader["GrilleQuestionType"])
                        });
                    }
                }
            }
            return questions;
        }

        /// <summary>
        /// The two grille questions written again: 1 the grille type (the grille apps' question),
        /// 2 the grille pattern, each named as the screen names it, visible, with no none-selected
        /// name; the user names them on the same screen.
        /// </summary>
        public void DeleteAndAddGrilleQuestion()
        {
            // The batch clears the table and then inserts GQID 1 and 2 with GQOrder 1 and 2, so
            // any display name, none-selected name, stop type or marketing text saved earlier is
            // gone. UnansweredStopType and MarketingText are not in the column list. Because
            // DisplayName and BackendName take the same parameter, each row starts with the two
            // equal.
            ExecuteGrilleQuestionCommand("DELETE FROM GrilleQuestions; " +
                "INSERT INTO GrilleQuestions (GQID, DisplayName, BackendName, NoneSelectedName, DefaultVisible, GrilleQuestionType, GQOrder) " +
                "VALUES (1, @TypeName, @TypeName, '', 1, @AppType, 1), (2, @PatternName, @PatternName, '', 1, @PatternType, 2)", cmd =>
                {
                    cmd.Parameters.AddWithValue("@TypeName", "Grille Type");
                    cmd.Parameters.AddWithValue("@PatternName", "Grille Pattern");
                    // The enum values are sent as ints, which is the form GetGrilleQuestion casts
                    // back from.
                    cmd.Parameters.AddWithValue("@AppType", (int)GrilleQuestionType.GrilleApp);
                    cmd.Parameters.AddWithValue("@PatternType", (int)GrilleQuestionType.GrillePattern);
                });
        }

        /// <summary>
        /// Updates the row with the question's GQID and leaves BackendName, GrilleQuestionType and
        /// GQOrder unwritten, so the two fixed rows keep their kind and order. Nothing changes when
        /// no row has that GQID.
        /// </summary>
        public void EditGrilleQuestion(GrilleQuestionClass grilleQuestion)
        {
            ExecuteGrilleQuestionCommand("UPDATE GrilleQuestions SET DisplayName = @DisplayName, NoneSelectedName = @NoneSelectedName, DefaultVisible = @DefaultVisible, " +
                "UnansweredStopType = @UnansweredStopType, MarketingText = @MarketingText WHERE GQID = @GQID", cmd =>
                {
                    cmd.Parameters.AddWithValue("@GQID", grilleQuestion.ID);
                    cmd.Parameters.AddWithValue("@DisplayName", grilleQuestion.DisplayName ?? "");
                    cmd.Parameters.AddWithValue("@NoneSelectedName", grilleQuestion.NoneSelectedName ?? "");
                    cmd.Parameters.AddWithValue("@DefaultVisible", grilleQuestion.DefaultVisible);
                    cmd.Parameters.AddWithValue("@UnansweredStopType", (int)grilleQuestion.UnansweredStopType);
                    // Unlike the name fields, a null MarketingText is stored as NULL, and
                    // GetGrilleQuestion reads that back as an empty string.
                    cmd.Parameters.AddWithValue("@MarketingText", (object)grilleQuestion.MarketingText ?? DBNull.Value);
                });
        }

        /// <summary>
        /// Runs one non-query on a fresh connection with no transaction. The affected row count is
        /// discarded, so an update that matched no row goes unreported.
        /// </summary>
        private void ExecuteGrilleQuestionCommand(string sql, Action<SqlCommand> addParameters)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    addParameters(cmd);
                    cmd.ExecuteNonQuery();
                }
            }
        }
    }
}
