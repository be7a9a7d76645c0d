/*
 * Serves the Looks Setup screen. It provides two table counts, the looks joined to their layout
 * answers, one look's ratio and base look links, and the next answer order, and it inserts or
 * updates a whole look. SaveLooks and UpdateLooks run inside InTransaction, which commits when the
 * delegate returns and rolls back and rethrows otherwise. Both share SaveLookLinks,
 * AddLookParameters and AddAnswerTextParameters, so insert and update write the same columns the
 * same way. UpdateLooks deletes a look's old links before SaveLookLinks inserts the new ones. The
 * grille saves and deletes use the same InTransaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// What the Looks Setup screen (frmLooksSetup and its pages) reads and writes beside the editor's ratio
    /// and base look members: the counts that enable its pages, and the looks. A look is a Looks row
    /// (LookID, LookConfiguration and its size range, the columns the configurator's data access reads it
    /// by) with its ratios (LooksToRatios), its numbered base looks (LooksToBaseLooks) and its layout answer
    /// (LayoutAnswers, tied to it by WSLayoutAnswersToLooks), whose texts the look carries.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public int GetRatioCount()
        {
            return Count("SELECT COUNT(*) FROM Ratios");
        }

        public int GetBaseLooksCount()
        {
            return Count("SELECT COUNT(*) FROM BaseLooks");
        }

        /// <summary>
        /// Runs the scalar query on its own connection. COUNT(*) always returns one row, so the
        /// result is never DBNull, and an empty table gives 0.
        /// </summary>
        private int Count(string sql)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                    return Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        /// <summary>
        /// The looks with their layout answers' texts, in the answers' order.
        /// </summary>
        public List<Looks> GetAllLooks()
        {
            List<Looks> looks = new List<Looks>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The inner joins drop looks that have no layout answer link, and a look linked to
                // two answers appears twice, once per answer. Rows are sorted by the answer's
                // AnswerOrder, not by LookID.
                using (SqlCommand cmd = new SqlCommand(@"SELECT L.LookID, L.LookConfiguration, L.MinWidth, L.MaxWidth, L.MinHeight, L.MaxHeight,
                                A.DisplayName, A.BackendName, A.HelpImage, A.HelpDescription, A.InfoLinkIconURL, A.InfoLinkToolTipMessage, A.InfoLinkURL
                                FROM Looks L INNER JOIN WSLayoutAnswersToLooks W ON L.LookID = W.LookID
                                INNER JOIN LayoutAnswers A ON W.LayoutAnswerID = A.AnswerID ORDER BY A.AnswerOrder", conn))
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        // Text columns go through ToString, which gives an empty string for NULL.
                        // LookID and LookConfiguration are converted directly and throw on NULL.
                        looks.Add(new Looks
                        {
                            LookID = Convert.ToInt32(dr["LookID"]),
                            LookConfiguration = Convert.ToInt32(dr["LookConfiguration"]),
                            // A size limit that is NULL reads as 0.
                            MinWidth = dr["MinWidth"] == DBNull.Value ? 0 : Convert.ToSingle(dr["MinWidth"]),
                            MaxWidth = dr["MaxWidth"] == DBNull.Value ? 0 : Convert.ToSingle(dr["MaxWidth"]),
                            MinHeight = dr["MinHeight"] == DBNull.Value ? 0 : Convert.ToSingle(dr["MinHeight"]),
                            MaxHeight = dr["MaxHeight"] == DBNull.Value ? 0 : Convert.ToSingle(dr["MaxHeight"]),
                            DisplayName = dr["DisplayName"].ToString(),
                            BackendName = dr["BackendName"].ToString(),
                            HelpImage = dr["HelpImage"].ToString(),
                            HelpDescription = dr["HelpDescription"].ToString(),
                            InfoLinkIconURL = dr["InfoLinkIconURL"].ToString(),
                            InfoLinkToolTipMessage = dr["InfoLinkToolTipMessage"].ToString(),
                            InfoLinkURL = dr["InfoLinkURL"].ToString()
                        });
                    }
                }
            }
            return looks;
        }

        /// <summary>
        /// The ratios of a look, each with the ratio's name.
        /// </summary>
        public List<LooksToRatios> GetLooksToRatiosByLookID(int lookID)
        {
            List<LooksToRatios> links = new List<LooksToRatios>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The inner join leaves out links whose RatioID has no Ratios row. There is no
                // ORDER BY, so the list follows whatever order the server returns.
                using (SqlCommand cmd = new SqlCommand("SELECT LTR.LookID, LTR.RatioID, R.Name FROM LooksToRatios LTR INNER JOIN Ratios R ON LTR.RatioID = R.RatioID WHERE LTR.LookID = @LookID", conn))
                {
                    cmd.Parameters.AddWithValue("@LookID", lookID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                        while (dr.Read())
                            links.Add(new LooksToRatios { LookID = Convert.ToInt32(dr["LookID"]), RatioID = Convert.ToInt32(dr["RatioID"]), Name = dr["Name"].ToString() });
                }
            }
            return links;
        }

        /// <summary>
        /// The base looks of a look, each with the base look's name, in their BaseLookNumber order.
        /// </summary>
        public List<LooksToBaseLooks> GetLooksToBaseLooksByLookID(int lookID)
        {
            List<LooksToBaseLooks> links = new List<LooksToBaseLooks>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Links to a missing base look are dropped by the inner join. BaseLookNumber is
                // the value SaveLookLinks stored from the caller's list.
                using (SqlCommand cmd = new SqlCommand("SELECT LTBL.LookID, LTBL.BaseLookID, LTBL.BaseLookNumber, BL.Name FROM LooksToBaseLooks LTBL INNER JOIN BaseLooks BL ON LTBL.BaseLookID = BL.BaseLookID WHERE LTBL.LookID = @LookID ORDER BY LTBL.BaseLookNumber", conn))
                {
                    cmd.Parameters.AddWithValue("@LookID", lookID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                        while (dr.Read())
                            links.Add(new LooksToBaseLooks { LookID = Convert.ToInt32(dr["LookID"]), BaseLookID = Convert.ToInt32(dr["BaseLookID"]), BaseLookNumber = Convert.ToInt32(dr["BaseLookNumber"]), Name = dr["Name"].ToString() });
                }
            }
            return links;
        }

        /// <summary>
        /// The next free AnswerOrder among the layout answers of looks, 1 when there are none.
        /// </summary>
        public int GetMaxLayoutAnswersOrderUseOrder()
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // MAX over no rows gives a single NULL that ExecuteScalar returns as DBNull, which
                // becomes 1. With linked answer orders 3 and 7 the result is 8. LayoutAnswers rows
                // not linked to a look are not considered.
                using (SqlCommand cmd = new SqlCommand("SELECT MAX(A.AnswerOrder) FROM LayoutAnswers A INNER JOIN WSLayoutAnswersToLooks W ON A.AnswerID = W.LayoutAnswerID", conn))
                {
                    object o = cmd.ExecuteScalar();
                    return o == DBNull.Value ? 1 : Convert.ToInt32(o) + 1;
                }
            }
        }

        /// <summary>
        /// Inserts a look (its new LookID written back to it), its ratio and base look links, and its layout
        /// answer, all in one transaction.
        /// </summary>
        public bool SaveLooks(Looks looks, List<Ratios> ratioList, List<LooksToBaseLooks> baseLookList, LayoutAnswers layoutAnswers)
        {
            // InTransaction returns true after the commit and rethrows on failure, so this method
            // never returns false.
            return InTransaction((conn, trans) =>
            {
                // The batch inserts the look and then selects @@identity, which ExecuteScalar
                // returns as the new LookID. The ID is written onto looks before the links and the
                // answer link use it.
                using (SqlCommand cmd = new SqlCommand("INSERT INTO Looks (LookConfiguration, MinWidth, MaxWidth, MinHeight, MaxHeight) VALUES (@LookConfiguration, @MinWidth, @MaxWidth, @MinHeight, @MaxHeight) SELECT @@identity", conn, trans))
                {
                    AddLookParameters(cmd, looks);
                    looks.LookID = Convert.ToInt32(cmd.ExecuteScalar());
                }
                SaveLookLinks(conn, trans, looks.LookID, ratioList, baseLookList);
                using (SqlCommand cmd = new SqlCommand(@"INSERT INTO LayoutAnswers (AnswerID, Visible, DisplayName, StringValue, FloatValue, AnswerOrder, BackendName, HelpImage,
                                HelpDescription, IncludeInGC, IncludeInPref, InfoLinkIconURL, InfoLinkURL, InfoLinkToolTipMessage)
                                VALUES (@AnswerID, @Visible, @DisplayName, @StringValue, @FloatValue, @AnswerOrder, @BackendName, @HelpImage,
                                @HelpDescription, @IncludeInGC, @IncludeInPref, @InfoLinkIconURL, @InfoLinkURL, @InfoLinkToolTipMessage)", conn, trans))
                {
                    // AnswerID comes from the caller, not from the database, and the same value is
                    // used for the link row below.
                    cmd.Parameters.AddWithValue("@AnswerID", layoutAnswers.AnswerID);
                    cmd.Parameters.AddWithValue("@Visible", layoutAnswers.Visible);
                    // An empty StringValue or BackendName is stored as NULL.
                    cmd.Parameters.AddWithValue("@StringValue", TextOrNull(layoutAnswers.StringValue));
                    // FloatValue is sent with an explicit SQL float type as a double rather than
                    // with AddWithValue's inferred type.
                    cmd.Parameters.Add("@FloatValue", SqlDbType.Float).Value = (double)layoutAnswers.FloatValue;
                    cmd.Parameters.AddWithValue("@AnswerOrder", layoutAnswers.AnswerOrder);
                    cmd.Parameters.AddWithValue("@BackendName", TextOrNull(layoutAnswers.BackendName));
                    cmd.Parameters.AddWithValue("@IncludeInGC", layoutAnswers.IncludeInGC);
                    cmd.Parameters.AddWithValue("@IncludeInPref", layoutAnswers.IncludeInPref);
                    AddAnswerTextParameters(cmd, layoutAnswers);
                    cmd.ExecuteNonQuery();
                }
                // This row ties the answer to the look. GetAllLooks inner-joins through this table
                // and would not list the look without it.
                using (SqlCommand cmd = new SqlCommand("INSERT INTO WSLayoutAnswersToLooks (LayoutAnswerID, LookID) VALUES (@LayoutAnswerID, @LookID)", conn, trans))
                {
                    cmd.Parameters.AddWithValue("@LayoutAnswerID", layoutAnswers.AnswerID);
                    cmd.Parameters.AddWithValue("@LookID", looks.LookID);
                    cmd.ExecuteNonQuery();
                }
            });
        }

        /// <summary>
        /// Updates the look's configuration and size range, replaces its ratio and base look links, and
        /// updates the texts of its layout answer (found through WSLayoutAnswersToLooks, as UpdateRatios finds
        /// a ratio's answer); the answer's order, value and backend name keep their stored values.
        /// </summary>
        public bool UpdateLooks(Looks looks, List<Ratios> ratioList, List<LooksToBaseLooks> baseLookList, LayoutAnswers layoutAnswers)
        {
            return InTransaction((conn, trans) =>
            {
                // Keyed on LookID: if no look has that ID, nothing is updated and the remaining
                // steps still run.
                using (SqlCommand cmd = new SqlCommand("UPDATE Looks SET LookConfiguration = @LookConfiguration, MinWidth = @MinWidth, MaxWidth = @MaxWidth, MinHeight = @MinHeight, MaxHeight = @MaxHeight WHERE LookID = @LookID", conn, trans))
                {
                    AddLookParameters(cmd, looks);
                    cmd.Parameters.AddWithValue("@LookID", looks.LookID);
                    cmd.ExecuteNonQuery();
                }
                // The two DELETEs in one batch clear both link tables, so SaveLookLinks reinserts
                // from the lists without doubling old links. Empty lists leave the look with no
                // links.
                using (SqlCommand cmd = new SqlCommand("DELETE FROM LooksToRatios WHERE LookID = @LookID DELETE FROM LooksToBaseLooks WHERE LookID = @LookID", conn, trans))
                {
                    cmd.Parameters.AddWithValue("@LookID", looks.LookID);
                    cmd.ExecuteNonQuery();
                }
                SaveLookLinks(conn, trans, looks.LookID, ratioList, baseLookList);
                // Every answer linked to the look receives the same texts. The AnswerID in
                // layoutAnswers is not used, and Visible, IncludeInGC and IncludeInPref are not
                // written either.
                using (SqlCommand cmd = new SqlCommand(@"UPDATE LayoutAnswers SET DisplayName = @DisplayName, HelpImage = @HelpImage, HelpDescription = @HelpDescription,
                                InfoLinkIconURL = @InfoLinkIconURL, InfoLinkURL = @InfoLinkURL, InfoLinkToolTipMessage = @InfoLinkToolTipMessage
                                WHERE AnswerID IN (SELECT LayoutAnswerID FROM WSLayoutAnswersToLooks WHERE LookID = @LookID)", conn, trans))
                {
                    cmd.Parameters.AddWithValue("@LookID", looks.LookID);
                    AddAnswerTextParameters(cmd, layoutAnswers);
                    cmd.ExecuteNonQuery();
                }
            });
        }

        /// <summary>
        /// Opens its own connection and transaction, commits after work returns, and on any
        /// exception rolls back and rethrows the original exception. Commands inside work must be
        /// given trans, because SqlClient refuses to run a command without the pending transaction
        /// on that connection.
        /// </summary>
        private bool InTransaction(Action<SqlConnection, SqlTransaction> work)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction trans = conn.BeginTransaction())
                {
                    try
                    {
                        work(conn, trans);
                        trans.Commit();
                        return true;
                    }
                    catch
                    {
                        trans.Rollback();
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Runs one INSERT per list item with no duplicate check, so a RatioID or BaseLookID listed
        /// twice is inserted twice. A null list throws at its foreach, which rolls back the whole
        /// save.
        /// </summary>
        private static void SaveLookLinks(SqlConnection conn, SqlTransaction trans, int lookID, List<Ratios> ratioList, List<LooksToBaseLooks> baseLookList)
        {
            foreach (Ratios r in ratioList)
            {
                using (SqlCommand cmd = new SqlCommand("INSERT INTO LooksToRatios (LookID, RatioID) VALUES (@LookID, @RatioID)", conn, trans))
                {
                    cmd.Parameters.AddWithValue("@LookID", lookID);
                    cmd.Parameters.AddWithValue("@RatioID", r.RatioID);
                    cmd.ExecuteNonQuery();
                }
            }
            foreach (LooksToBaseLooks bl in baseLookList)
            {
                using (SqlCommand cmd = new SqlCommand("INSERT INTO LooksToBaseLooks (LookID, BaseLookID, BaseLookNumber) VALUES (@LookID, @BaseLookID, @BaseLookNumber)", conn, trans))
                {
                    cmd.Parameters.AddWithValue("@LookID", lookID);
                    cmd.Parameters.AddWithValue("@BaseLookID", bl.BaseLookID);
                    // BaseLookNumber comes from the caller, and GetLooksToBaseLooksByLookID orders
                    // the links by it.
                    cmd.Parameters.AddWithValue("@BaseLookNumber", bl.BaseLookNumber);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        private static void AddLookParameters(SqlCommand cmd, Looks looks)
        {
            cmd.Parameters.AddWithValue("@LookConfiguration", looks.LookConfiguration);
            // Sizes are sent as given, so a 0 that GetAllLooks produced from NULL is written back
            // as 0 rather than NULL.
            cmd.Parameters.AddWithValue("@MinWidth", looks.MinWidth);
            cmd.Parameters.AddWithValue("@MaxWidth", looks.MaxWidth);
            cmd.Parameters.AddWithValue("@MinHeight", looks.MinHeight);
            cmd.Parameters.AddWithValue("@MaxHeight", looks.MaxHeight);
        }

        // As for a ratio's dimension answer, a null or empty text is stored as NULL.
        private static void AddAnswerTextParameters(SqlCommand cmd, LayoutAnswers answer)
        {
            // Only DisplayName bypasses TextOrNull, so an empty name is stored as an empty string
            // rather than NULL.
            cmd.Parameters.AddWithValue("@DisplayName", answer.DisplayName);
            // The types and sizes are fixed here: 200 for the help image, -1 (nvarchar(max)) for
            // the description, and 255 for each info link text.
            cmd.Parameters.Add("@HelpImage", SqlDbType.NVarChar, 200).Value = TextOrNull(answer.HelpImage);
            cmd.Parameters.Add("@HelpDescription", SqlDbType.NVarChar, -1).Value = TextOrNull(answer.HelpDescription);
            cmd.Parameters.Add("@InfoLinkIconURL", SqlDbType.NVarChar, 255).Value = TextOrNull(answer.InfoLinkIconURL);
            cmd.Parameters.Add("@InfoLinkURL", SqlDbType.NVarChar, 255).Value = TextOrNull(answer.InfoLinkURL);
            cmd.Parameters.Add("@InfoLinkToolTipMessage", SqlDbType.NVarChar, 255).Value = TextOrNull(answer.InfoLinkToolTipMessage);
        }

        private static object TextOrNull(string text)
        {
            // Treats null and empty alike as DBNull, while whitespace-only text is kept as text.
            return string.IsNullOrEmpty(text) ? (object)DBNull.Value : text;
        }
    }
}
