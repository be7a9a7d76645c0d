/*
 * Stores ratio definitions, base looks and dimension-answer ordering in SQL Server through
 * ADO.NET, and each public method opens and closes its own connection built from
 * m_sPPlusConnectionString. Most write methods follow one pattern: they begin a transaction,
 * enlist every command in it, commit at the end, and on any exception roll back and rethrow, so
 * the caller sees either the whole change or an exception. SaveRatios inserts the parent Ratios
 * row first and reads its identity back into the caller's object, because the RatioValues rows and
 * link rows written after it need that ID. DeleteRatios and DeleteBaseLooks remove child rows
 * before parent rows in a single batch. UpdateAnswerOrder swaps AnswerOrder between the answers
 * found for two ratio IDs without a transaction.
 */
using ZALDETIA.Enterprise;
using ZALDETIA.Enterprise.Implementations;
using ZALDETIA.Enterprise.Interfaces;
using ZALDETIA.Example.CSLA.Business.ParadigmPlus;
using ZALDETIA.Example.CSLA.DataAccess.ParadigmPlus.DSTableAdapters;
using ZALDETIA.PaigmPlusSecurityProvider;
using ZALDETIA.Services.Support.Lists;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Linq;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Ratios

        /// <summary>
        /// Creates a ratio, its values, its dimension answer and the link rows that tie the answer
        /// to every dimension of the matching measurement type, all in one transaction. It returns
        /// true after a commit or rethrows the exception, so it never returns false. The caller's
        /// Ratios object gets its RatioID set from the new identity. An answer is only linked if
        /// its AnswerID is already set on dimensionAnswers, because that value is inserted as given
        /// and reused for every link row.
        /// </summary>
        public bool SaveRatios(Ratios ratios, List<RatioValues> ratioValuesList, DimensionAnswers dimensionAnswers)
        {
            bool bRet = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Declared outside the try so that the catch and finally blocks can reach the
                // transaction.
                SqlTransaction trans = null;

                try
                {
                    trans = conn.BeginTransaction();
                    int measurementTypeID;

                    // The trailing SELECT @@identity makes the batch return the identity value
                    // just generated, so ExecuteScalar yields the new RatioID without a second
                    // round trip.
                    using (SqlCommand cmd = new SqlCommand("INSERT INTO Ratios (Name, NumRatios, RatioTypeID, RatioConfiguration) VALUES (@Name, @NumRatios, @RatioTypeID, @RatioConfiguration)SELECT @@identity ", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@Name", ratios.Name);
                        cmd.Parameters.AddWithValue("@NumRatios", ratios.NumRatios);
                        cmd.Parameters.AddWithValue("@RatioTypeID", ratios.RatioType);
                        cmd.Parameters.AddWithValue("@RatioConfiguration", ratios.RatioConfiguration);
                        // @@identity comes back as a SQL numeric, which ADO.NET surfaces as
                        // decimal, so it is converted to int before it is stored.
                        int ratioID = Convert.ToInt32(cmd.ExecuteScalar());
                        // This must run before the loops below, because every RatioValues row and
                        // every WSDimensionAnswersToRatios row reads ratios.RatioID.
                        ratios.RatioID = ratioID;
                    }

                    //Save the ratio values.
                    foreach (RatioValues rv in ratioValuesList)
                    {
                        // One insert per list entry, each tagged with the new RatioID. An empty
                        // list inserts no values and the save still goes on. RatioOrder is stored
                        // exactly as supplied, with no renumbering.
                        using (SqlCommand cmd = new SqlCommand("INSERT INTO RatioValues (RatioValue, RatioOrder, RatioID) VALUES (@RatioValue, @RatioOrder, @RatioID)", conn))
                        {
                            cmd.Transaction = trans;
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@RatioValue", rv.Value);
                            cmd.Parameters.AddWithValue("@RatioOrder", rv.Order);
                            cmd.Parameters.AddWithValue("@RatioID", ratios.RatioID);
                            cmd.ExecuteNonQuery();
                        }
                    }

                    // Inserts the answer with the caller's AnswerID instead of a generated key.
                    // That same ID is later passed as a Guid to every DimensionstoDimensionAnswers
                    // and WSDimensionAnswersToRatios row.
                    using (SqlCommand cmd = new SqlCommand(@"INSERT INTO [dbo].[DimensionAnswers]
                                                                       ([AnswerID]
                                                                       ,[DisplayName]
                                                                       ,[FloatValue]
                                                                       ,[AnswerOrder]
                                                                       ,[Visible]
                                                                       ,[BackendName]
                                                                       ,[HelpImage]
                                                                       ,[HelpDescription]
                                                                       ,[InfoLinkIconURL]
                                                                       ,[InfoLinkURL]
                                                                       ,[InfoLinkToolTipMessage])
                                                            VALUES
                                                                      (@AnswerID
                                                                       ,@DisplayName
                                                                       ,@FloatValue
                                                                       ,@AnswerOrder
                                                                       ,@Visible
                                                                       ,@BackendName
                                                                       ,@HelpImage
                                                                       ,@HelpDescription
                                                                       ,@InfoLinkIconURL
                                                                       ,@InfoLinkURL
                                                                       ,@InfoLinkToolTipMessage)", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@AnswerID", dimensionAnswers.AnswerID);
                        cmd.Parameters.AddWithValue("@DisplayName", dimensionAnswers.DisplayName);
                        // FloatValue is bound with an explicit SqlDbType.Float after a cast to
                        // double, so the column gets a SQL float and not whatever type
                        // AddWithValue would infer from the property.
                        cmd.Parameters.Add("@FloatValue", System.Data.SqlDbType.Float).Value = (double)dimensionAnswers.FloatValue;
                        cmd.Parameters.AddWithValue("@AnswerOrder", dimensionAnswers.AnswerOrder);
                        cmd.Parameters.AddWithValue("@Visible", dimensionAnswers.Visible);
                        // Each optional text field follows the same rule: a non-empty value is
                        // bound as is, while null or an empty string is stored as SQL NULL. With
                        // DBNull there is no value to infer a type from, so the parameter gets an
                        // explicit NVarChar type and size. The sizes are 50, 200, max, then 255
                        // for the three link fields.
                        if (!string.IsNullOrEmpty(dimensionAnswers.BackendName))
                        {
                            cmd.Parameters.AddWithValue("@BackendName", dimensionAnswers.BackendName);
                        }
                        else
                        {
                            cmd.Parameters.Add("@BackendName", System.Data.SqlDbType.NVarChar, 50).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.HelpImage))
                        {
                            cmd.Parameters.AddWithValue("@HelpImage", dimensionAnswers.HelpImage);
                        }
                        else
                        {
                            cmd.Parameters.Add("@HelpImage", System.Data.SqlDbType.NVarChar, 200).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.HelpDescription))
                        {
                            cmd.Parameters.AddWithValue("@HelpDescription", dimensionAnswers.HelpDescription);
                        }
                        else
                        {
                            // A size of -1 is the ADO.NET marker for NVARCHAR(MAX).
                            cmd.Parameters.Add("@HelpDescription", System.Data.SqlDbType.NVarChar, -1).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.InfoLinkIconURL))
                        {
                            cmd.Parameters.AddWithValue("@InfoLinkIconURL", dimensionAnswers.InfoLinkIconURL);
                        }
                        else
                        {
                            cmd.Parameters.Add("@InfoLinkIconURL", System.Data.SqlDbType.NVarChar, 255).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.InfoLinkURL))
                        {
                            cmd.Parameters.AddWithValue("@InfoLinkURL", dimensionAnswers.InfoLinkURL);
                        }
                        else
                        {
                            cmd.Parameters.Add("@InfoLinkURL", System.Data.SqlDbType.NVarChar, 255).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.InfoLinkToolTipMessage))
                        {
                            cmd.Parameters.AddWithValue("@InfoLinkToolTipMessage", dimensionAnswers.InfoLinkToolTipMessage);
                        }
                        else
                        {
                            cmd.Parameters.Add("@InfoLinkToolTipMessage", System.Data.SqlDbType.NVarChar, 255).Value = DBNull.Value;
                        }
                        cmd.ExecuteNonQuery();
                    }

                    // Selects the measurement type from the ratio's configuration. A configuration
                    // equal to SingleUnitRatio maps to SingleUnitMeasurement, and any other value,
                    // including one outside the enum, maps to MultiUnitMeasurement.
                    measurementTypeID = ratios.RatioConfiguration == (int)RatioConfiguration.SingleUnitRatio ? Convert.ToInt32(MeasurementTypes.SingleUnitMeasurement) : Convert.ToInt32(MeasurementTypes.MultiUnitMeasurement);
                    // The returned DataSet drives both loops below. Its first table must hold one
                    // row per dimension with a DimensionID Guid column.
                    var dsDimensions = GetDimensionsByMeasurementType(measurementTypeID);
                    DataSet dimensions = null;
                    // The row count of the first table is checked here, but the loop body reads
                    // the table named "Dimensions", so both must refer to the same table for the
                    // indexes to line up.
                    if (dsDimensions.Tables[0].Rows.Count > 0)
                    {
                        for (int i = 0; i < dsDimensions.Tables[0].Rows.Count; i++)
                        {
                            Guid dimensionID = (Guid)dsDimensions.Tables["Dimensions"].Rows[i]["DimensionID"];
                            // For each dimension, its window-set rows are fetched and one
                            // DimensionstoDimensionAnswers row is inserted per window set. For
                            // example, two dimensions with three window-set rows each give six
                            // inserts, all with the same AnswerID. A null result skips that
                            // dimension.
                            dimensions = GetWindowSetsToDimensionsByDimensionID(dimensionID);
                            if (dimensions != null)
                            {
                                //PP-1123 add dimensionanswer to this dimension 
                                foreach (DataRow dr in dimensions.Tables[0].Rows)
                                {
                                    // DimensionID is taken from the window-set row itself, not
                                    // from the outer dimension row. WindowSetID is converted
                                    // because the column may not come back as int.
                                    var addedDimensionID = (Guid)dr["DimensionID"];
                                    int WindowSetID = Convert.ToInt32(dr["WindowSetID"]);
                                    var answerID = dimensionAnswers.AnswerID;
                                    SaveDimensionstoDimensionAnswers(conn, trans, addedDimensionID, answerID, WindowSetID);
                                }
                            }
                        }
                    }
                    else
                    {
                        // With no dimensions for the measurement type, this exception reaches the
                        // catch block, which rolls back the ratio, value and answer rows already
                        // inserted.
                        throw new Exception("There are no Dimensions set up for this measurement type.");
                    }

                    // This second pass over the same dimension rows writes exactly one
                    // WSDimensionAnswersToRatios row per dimension, whatever the number of window
                    // sets. Two dimensions give two rows, each pairing that DimensionID with the
                    // answer and the new RatioID.
                    foreach (DataRow dr in dsDimensions.Tables[0].Rows)
                    {
                        WSDimensionAnswersToRatios wsAnswerRatios = new WSDimensionAnswersToRatios();
                        wsAnswerRatios.DimensionID = (Guid)dr["DimensionID"];
                        wsAnswerRatios.AnswerID = dimensionAnswers.AnswerID;
                        wsAnswerRatios.RatioID = ratios.RatioID;
                        SaveWSDimensionAnswersToRatios(conn, trans, wsAnswerRatios);
                    }
                    // The commit happens only after every insert above has succeeded, so no
                    // partial ratio is ever stored.
                    trans.Commit();
                    bRet = true;
                }
                catch
                {
                    // Undoes every statement on this transaction. The bare throw rethrows the
                    // original exception with its stack trace intact.
                    trans.Rollback();
                    bRet = false;
                    throw;
                }
                finally
                {
                    // Runs on success and on failure. The using block around the connection also
                    // disposes it after this close.
                    trans.Dispose();
                    conn.Close();
                }
            }
            return bRet;
        }

        /// <summary>
        /// Inserts one row linking a dimension, an answer and a ratio. It takes the caller's
        /// connection and transaction through the SqlCommand constructor and never commits, so the
        /// row only persists if the caller commits. The caller owns and disposes both objects.
        /// </summary>
        void SaveWSDimensionAnswersToRatios(SqlConnection conn, SqlTransaction trans, WSDimensionAnswersToRatios wsDimensionAnswersToRatios)
        {
            using (SqlCommand cmd = new SqlCommand("INSERT INTO WSDimensionAnswersToRatios (DimensionID, AnswerID, RatioID) VALUES (@DimensionID, @AnswerID, @RatioID)", conn, trans))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@DimensionID", wsDimensionAnswersToRatios.DimensionID);
                cmd.Parameters.AddWithValue("@AnswerID", wsDimensionAnswersToRatios.AnswerID);
                cmd.Parameters.AddWithValue("@RatioID", wsDimensionAnswersToRatios.RatioID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Inserts one row linking a dimension, an answer and a window set, on the caller's open
        /// connection and transaction. Nothing is committed here, and a failure surfaces as an
        /// exception that the caller's catch rolls back.
        /// </summary>
        void SaveDimensionstoDimensionAnswers(SqlConnection conn, SqlTransaction trans, Guid dimensionID, Guid answerID, int windowSetID)
        {
            //PP-1123 add dimensionanswer to this dimension 
            using (SqlCommand cmd = new SqlCommand("INSERT INTO DimensionstoDimensionAnswers (DimensionID, AnswerID, WindowSetID) VALUES (@DimensionID, @AnswerID, @WindowSetID)", conn, trans))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@DimensionID", dimensionID);
                cmd.Parameters.AddWithValue("@AnswerID", answerID);
                cmd.Parameters.AddWithValue("@WindowSetID", windowSetID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes a ratio and everything SaveRatios attached to it, children before parents,
        /// inside one transaction. It returns true after the commit or rethrows, so it never
        /// returns false. Base-look links in BaseLookToRatios are not touched here.
        /// </summary>
        public bool DeleteRatios(int ratioID)
        {
            bool bRet = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlTransaction trans = null;
                try
                {
                    trans = conn.BeginTransaction();

                    // The answer link is read before the batch runs, because the batch deletes
                    // this very row. Its AnswerID is what locates the DimensionstoDimensionAnswers
                    // rows to remove.
                    WSDimensionAnswersToRatios wsDimensionAnswersToRatios = GetWSDimensionAnswersToRatiosByRatioID(ratioID);

                    StringBuilder stb = new StringBuilder();
                    // The statement order matters: RatioValues and WSDimensionAnswersToRatios
                    // refer to the ratio, and the dimension links refer to the answer, so they go
                    // before DimensionAnswers and Ratios.
                    stb.AppendLine("DELETE FROM RatioValues WHERE RatioID = " + ratioID.ToString());
                    stb.AppendLine("DELETE FROM WSDimensionAnswersToRatios WHERE RatioID = " + ratioID.ToString());
                    // Removes the answer's links for every dimension and window set, since they
                    // were all inserted under this single AnswerID.
                    stb.AppendLine("DELETE FROM DimensionstoDimensionAnswers WHERE AnswerID = '" + wsDimensionAnswersToRatios.AnswerID.ToString() + "'");

                    // The DimensionAnswers delete is added only when an answer is found for this
                    // ratio. Otherwise the batch still removes the values, links and the ratio.
                    DimensionAnswers dimensionAnswers = GetDimensionAnswersByRatioID(ratioID);
                    if (dimensionAnswers != null)
                    {
                        stb.AppendLine("DELETE FROM DimensionAnswers WHERE AnswerID = '" + dimensionAnswers.AnswerID.ToString() + "'");
                    }

                    stb.AppendLine("DELETE FROM Ratios WHERE RatioID = " + ratioID.ToString());

                    // All statements go to the server as one batch command under the transaction,
                    // so an error in any one of them rolls back the others.
                    using (SqlCommand cmd = new SqlCommand(stb.ToString(), conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.ExecuteNonQuery();
                    }

                    trans.Commit();
                    bRet = true;
                }
                catch
                {
                    trans.Rollback();
                    throw;
                }
                finally
                {
                    trans.Dispose();
                    conn.Close();
                }
            }
            return bRet;
        }

        /// <summary>
        /// Updates a ratio's name, count and type, replaces its values, and rewrites the display
        /// and help text of its dimension answer, all in one transaction. RatioConfiguration, the
        /// answer's float value, order, visibility and backend name, and every link row are left as
        /// they were. It returns true after the commit or rethrows.
        /// </summary>
        public bool UpdateRatios(Ratios ratios, List<RatioValues> ratioValuesList, DimensionAnswers dimensionAnswers)
        {
            bool bRet = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlTransaction trans = null;
                try
                {
                    trans = conn.BeginTransaction();

                    using (SqlCommand cmd = new SqlCommand("UPDATE Ratios SET [Name] = @Name, NumRatios = @NumRatios , RatioTypeID = @RatioTypeID WHERE RatioID = @RatioID", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@RatioID", ratios.RatioID);
                        cmd.Parameters.AddWithValue("@Name", ratios.Name);
                        cmd.Parameters.AddWithValue("@NumRatios", ratios.NumRatios);
                        cmd.Parameters.AddWithValue("@RatioTypeID", ratios.RatioType);
                        cmd.ExecuteNonQuery();
                    }

                    // Values are replaced wholesale: all existing rows for the ratio are deleted
                    // and the list is reinserted. An empty list leaves the ratio with no values.
                    using (SqlCommand cmd = new SqlCommand("DELETE FROM RatioValues WHERE RatioID = @RatioID", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@RatioID", ratios.RatioID);
                        cmd.ExecuteNonQuery();
                    }

                    //Save the ratio values.
                    foreach (RatioValues rv in ratioValuesList)
                    {
                        using (SqlCommand cmd = new SqlCommand("INSERT INTO RatioValues (RatioValue, RatioOrder, RatioID) VALUES (@RatioValue, @RatioOrder, @RatioID)", conn))
                        {
                            cmd.Transaction = trans;
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@RatioValue", rv.Value);
                            cmd.Parameters.AddWithValue("@RatioOrder", rv.Order);
                            cmd.Parameters.AddWithValue("@RatioID", ratios.RatioID);
                            cmd.ExecuteNonQuery();
                        }
                    }

                    // The answer to update is found through the link table by RatioID. So
                    // dimensionAnswers.AnswerID from the caller is never used, and only its text
                    // fields are.
                    WSDimensionAnswersToRatios wsDimensionAnswersToRatios = GetWSDimensionAnswersToRatiosByRatioID(ratios.RatioID);

                    using (SqlCommand cmd = new SqlCommand(@"UPDATE [dbo].[DimensionAnswers] SET DisplayName = @DisplayName                                                                                                                                                                                 
                                                                                            , HelpImage = @HelpImage 
                                                                                            , HelpDescription = @HelpDescription 
                                                                                            , InfoLinkIconURL = @InfoLinkIconURL 
                                                                                            , InfoLinkURL = @InfoLinkURL 
                                                                                            , InfoLinkToolTipMessage = @InfoLinkToolTipMessage 
                                                                                        WHERE AnswerID = @AnswerID", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@AnswerID", wsDimensionAnswersToRatios.AnswerID);
                        cmd.Parameters.AddWithValue("@DisplayName", dimensionAnswers.DisplayName);
                        // The same rule as in SaveRatios applies: null or empty text clears the
                        // column to NULL and does not keep the old value.
                        if (!string.IsNullOrEmpty(dimensionAnswers.HelpImage))
                        {
                            cmd.Parameters.AddWithValue("@HelpImage", dimensionAnswers.HelpImage);
                        }
                        else
                        {
                            cmd.Parameters.Add("@HelpImage", System.Data.SqlDbType.NVarChar, 200).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.HelpDescription))
                        {
                            cmd.Parameters.AddWithValue("@HelpDescription", dimensionAnswers.HelpDescription);
                        }
                        else
                        {
                            cmd.Parameters.Add("@HelpDescription", System.Data.SqlDbType.NVarChar, -1).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.InfoLinkIconURL))
                        {
                            cmd.Parameters.AddWithValue("@InfoLinkIconURL", dimensionAnswers.InfoLinkIconURL);
                        }
                        else
                        {
                            cmd.Parameters.Add("@InfoLinkIconURL", System.Data.SqlDbType.NVarChar, 255).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.InfoLinkURL))
                        {
                            cmd.Parameters.AddWithValue("@InfoLinkURL", dimensionAnswers.InfoLinkURL);
                        }
                        else
                        {
                            cmd.Parameters.Add("@InfoLinkURL", System.Data.SqlDbType.NVarChar, 255).Value = DBNull.Value;
                        }
                        if (!string.IsNullOrEmpty(dimensionAnswers.InfoLinkToolTipMessage))
                        {
                            cmd.Parameters.AddWithValue("@InfoLinkToolTipMessage", dimensionAnswers.InfoLinkToolTipMessage);
                        }
                        else
                        {
                            cmd.Parameters.Add("@InfoLinkToolTipMessage", System.Data.SqlDbType.NVarChar, 255).Value = DBNull.Value;
                        }
                        cmd.ExecuteNonQuery();
                    }

                    trans.Commit();
                    bRet = true;

                }
                catch
                {
                    trans.Rollback();
                    bRet = false;
                    throw;
                }
                finally
                {
                    trans.Dispose();
                    conn.Close();
                }
            }
            return bRet;
        }

        #endregion

        #region BaseLooks

        /// <summary>
        /// Returns every base look whose LookConfiguration equals the enum's integer value, or an
        /// empty list when none match. Name becomes an empty string for a NULL column, while a NULL
        /// in any numeric column makes Convert.ToInt32 throw.
        /// </summary>
        public List<BaseLooks> GetAllBaseLooks(RatioConfiguration lookConfiguration)
        {
            List<BaseLooks> by = new List<BaseLooks>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlCommand cmd = new SqlCommand("SELECT * FROM BaseLooks WHERE LookConfiguration = " + ((int)lookConfiguration).ToString(), conn);
                cmd.CommandType = CommandType.Text;
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        BaseLooks bl = new BaseLooks();
                        bl.BaseLookID = Convert.ToInt32(dr["BaseLookID"]);
                        bl.Name = dr["Name"].ToString();
                        bl.NumberWindows = Convert.ToInt32(dr["NumberWindows"]);
                        bl.NumberDivisions = Convert.ToInt32(dr["NumberDivisions"]);
                        bl.LookConfiguration = Convert.ToInt32(dr["LookConfiguration"]);
                        by.Add(bl);
                    }
                }
            }
            return by;
        }

        /// <summary>
        /// Inserts a base look, writes its new identity into baseLooks.BaseLookID, then links each
        /// listed ratio by its existing RatioID, so those ratios must already be saved. A ratio
        /// listed twice produces two link inserts. It returns true after the commit or rethrows.
        /// </summary>
        public bool SaveBaseLooks(BaseLooks baseLooks, List<Ratios> ratioList)
        {
            bool bRet = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlTransaction trans = null;
                try
                {
                    trans = conn.BeginTransaction();

                    // As in SaveRatios, SELECT @@identity returns the new key, which the link
                    // inserts below depend on.
                    using (SqlCommand cmd = new SqlCommand("INSERT INTO BaseLooks(Name, NumberWindows, NumberDivisions, LookConfiguration) VALUES (@Name, @NumberWindows, @NumberDivisions, @LookConfiguration) SELECT @@identity ", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@Name", baseLooks.Name);
                        cmd.Parameters.AddWithValue("@NumberWindows", baseLooks.NumberWindows);
                        cmd.Parameters.AddWithValue("@NumberDivisions", baseLooks.NumberDivisions);
                        cmd.Parameters.AddWithValue("@LookConfiguration", baseLooks.LookConfiguration);
                        int baseLookID = Convert.ToInt32(cmd.ExecuteScalar());
                        baseLooks.BaseLookID = baseLookID;
                    }

                    foreach (Ratios r in ratioList)
                    {
                        using (SqlCommand cmd = new SqlCommand("INSERT INTO BaseLookToRatios (RatioID, BaseLookID) VALUES (@RatioID, @BaseLookID)", conn))
                        {
                            cmd.Transaction = trans;
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@RatioID", r.RatioID);
                            cmd.Parameters.AddWithValue("@BaseLookID", baseLooks.BaseLookID);
                            cmd.ExecuteNonQuery();
                        }
                    }
                    trans.Commit();
                    bRet = true;
                }
                catch
                {
                    trans.Rollback();
                    bRet = false;
                    throw;
                }
                finally
                {
                    trans.Dispose();
                    conn.Close();
                }
            }
            return bRet;
        }

        /// <summary>
        /// Counts base looks whose Name equals the argument exactly, under the column's collation.
        /// It returns 0 when there are none.
        /// </summary>
        public int GetBaseLookCountByName(string name)
        {
            int iRet = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT COUNT(*) AS BaseLookCount FROM BaseLooks WHERE Name=@Name", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@Name", name);
                    iRet = Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
            return iRet;
        }

        /// <summary>
        /// Lists the base looks that contain the given ratio, with each base look's name taken from
        /// the join. Because of the inner join, link rows whose base look no longer exists are left
        /// out. It returns an empty list when nothing matches.
        /// </summary>
        public List<BaseLookToRatios> GetBaseLookToRatiosByRatioID(int ratioID)
        {
            List<BaseLookToRatios> byRet = new List<BaseLookToRatios>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The CommandType is set through an object initializer so that the reader can be
                // opened in the same expression.
                using (SqlDataReader dr = new SqlCommand(@"SELECT blr.RatioID,blr.BaseLookID,br.Name FROM BaseLookToRatios blr 
                               INNER JOIN BaseLooks br on blr.BaseLookID= br.BaseLookID WHERE blr.RatioID = " + ratioID.ToString(), conn)
                { CommandType = CommandType.Text }.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        BaseLookToRatios blr = new BaseLookToRatios();
                        blr.BaseLookID = Convert.ToInt32(dr["BaseLookID"]);
                        blr.RatioID = Convert.ToInt32(dr["RatioID"]);
                        blr.Name = dr["Name"].ToString();
                        byRet.Add(blr);
                    }
                }
            }
            return byRet;
        }

        /// <summary>
        /// Removes the base look's ratio links and then the base look in one batch under a
        /// transaction. The Ratios rows themselves stay. It returns true after the commit or
        /// rethrows.
        /// </summary>
        public bool DeleteBaseLooks(int baseLooksID)
        {
            bool bRet = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                StringBuilder stb = new StringBuilder();
                SqlTransaction trans = null;
                try
                {
                    trans = conn.BeginTransaction();

                    stb.AppendLine("DELETE FROM BaseLookToRatios WHERE BaseLookID = " + baseLooksID.ToString());
                    stb.AppendLine("DELETE FROM BaseLooks WHERE BaseLookID = " + baseLooksID.ToString());

                    using (SqlCommand cmd = new SqlCommand(stb.ToString(), conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.ExecuteNonQuery();
                    }

                    trans.Commit();
                    bRet = true;
                }
                catch
                {
                    trans.Rollback();
                    throw;
                }
                finally
                {
                    trans.Dispose();
                    conn.Close();
                }
            }

            return bRet;
        }

        /// <summary>
        /// Updates the name and the window and division counts of an existing base look.
        /// LookConfiguration is not changed. The set of linked ratios is then replaced wholesale
        /// with ratioList, and an empty list removes every link. It returns true after the commit
        /// or rethrows.
        /// </summary>
        public bool UpdateBaseLooks(BaseLooks baseLooks, List<Ratios> ratioList)
        {
            bool bRet = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlTransaction trans = null;
                try
                {
                    trans = conn.BeginTransaction();

                    using (SqlCommand cmd = new SqlCommand("UPDATE BaseLooks SET [Name] = @Name, NumberWindows = @NumberWindows , NumberDivisions = @NumberDivisions WHERE BaseLookID = @BaseLookID", conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@BaseLookID", baseLooks.BaseLookID);
                        cmd.Parameters.AddWithValue("@Name", baseLooks.Name);
                        cmd.Parameters.AddWithValue("@NumberWindows", baseLooks.NumberWindows);
                        cmd.Parameters.AddWithValue("@NumberDivisions", baseLooks.NumberDivisions);
                        cmd.ExecuteNonQuery();
                    }

                    // Every existing link is deleted before the loop reinserts the list, so ratios
                    // missing from ratioList lose their link.
                    using (SqlCommand cmd = new SqlCommand("DELETE FROM BaseLookToRatios WHERE BaseLookID = " + baseLooks.BaseLookID.ToString(), conn))
                    {
                        cmd.Transaction = trans;
                        cmd.CommandType = CommandType.Text;
                        cmd.ExecuteNonQuery();
                    }

                    foreach (Ratios r in ratioList)
                    {
                        using (SqlCommand cmd = new SqlCommand("INSERT INTO BaseLookToRatios (RatioID, BaseLookID) VALUES (@RatioID, @BaseLookID)", conn))
                        {
                            cmd.Transaction = trans;
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@RatioID", r.RatioID);
                            cmd.Parameters.AddWithValue("@BaseLookID", baseLooks.BaseLookID);
                            cmd.ExecuteNonQuery();
                        }
                    }
                    trans.Commit();
                    bRet = true;
                }
                catch
                {
                    trans.Rollback();
                    bRet = false;
                    throw;
                }
                finally
                {
                    trans.Dispose();
                    conn.Close();
                }
            }
            return bRet;
        }

        /// <summary>
        /// Lists the ratio links of one base look, each carrying that base look's name. It returns
        /// an empty list when the base look has no links or does not exist.
        /// </summary>
        public List<BaseLookToRatios> GetBaseLookToRatiosByBaseLookID(int baseLookID)
        {
            List<BaseLookToRatios> byRet = new List<BaseLookToRatios>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                SqlCommand cmd = new SqlCommand(@"SELECT blr.RatioID,blr.BaseLookID,br.Name FROM BaseLookToRatios blr
                               INNER JOIN BaseLooks br on blr.BaseLookID= br.BaseLookID WHERE blr.BaseLookID = @BaseLookID", conn);
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@BaseLookID", baseLookID);
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        BaseLookToRatios blr = new BaseLookToRatios();
                        blr.BaseLookID = Convert.ToInt32(dr["BaseLookID"]);
                        blr.RatioID = Convert.ToInt32(dr["RatioID"]);
                        blr.Name = dr["Name"].ToString();
                        byRet.Add(blr);
                    }
                }
            }
            return byRet;
        }

        #endregion

        #region DimensionAnswers

        /// <summary>
        /// Returns the next free AnswerOrder for answers linked to ratios of the given
        /// configuration, that is the highest existing order plus one. When no answer matches, MAX
        /// returns NULL, which comes back as DBNull, and the result stays 1. For example, a highest
        /// order of 4 yields 5. An answer linked through several dimensions shows up once per link,
        /// which does not change the MAX.
        /// </summary>
        public int GetMaxAnswerOrderUseOrder(RatioConfiguration ratioConfiguration)
        {
            int iRet = 1;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                SqlCommand cmd = new SqlCommand(@"SELECT MAX(AnswerOrder) AS Number FROM Ratios R
                            INNER JOIN WSDimensionAnswersToRatios W on R.RatioID = W.RatioID
                            INNER JOIN DimensionAnswers D ON W.AnswerID = D.AnswerID
                            WHERE RatioConfiguration = " + ((int)ratioConfiguration).ToString(), conn);
                cmd.CommandType = CommandType.Text;
                object o = cmd.ExecuteScalar();
                if (o != DBNull.Value) iRet = Convert.ToInt32(o) + 1;

            }
            return iRet;
        }

        /// <summary>
        /// Swaps the AnswerOrder of the answers found for two ratio IDs. For example, with orders 2
        /// and 5, the first answer gets 5 and the second gets 2. If either ratio has no answer, the
        /// method returns before changing anything.
        /// </summary>
        public void UpdateAnswerOrder(int selectRatios, int upOrDownRatioID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Both answers are read before either update, so each statement writes the other
                // answer's original order. Updating first and reading afterwards would copy one
                // value onto both rows.
                DimensionAnswers da = GetDimensionAnswersByRatioID(selectRatios);
                DimensionAnswers du = GetDimensionAnswersByRatioID(upOrDownRatioID);
                if (da == null || du == null) return;
                StringBuilder stb = new StringBuilder();
                stb.AppendLine("UPDATE DimensionAnswers SET AnswerOrder = @SlectAnswerOrder WHERE AnswerID = '" + du.AnswerID.ToString() + "'");
                stb.AppendLine("UPDATE DimensionAnswers SET AnswerOrder = @UpDownAnswerOrder WHERE AnswerID = '" + da.AnswerID.ToString() + "'");
                // The two updates run as one batch without a transaction.
                using (SqlCommand cmd = new SqlCommand(stb.ToString(), conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@SlectAnswerOrder", da.AnswerOrder);
                    cmd.Parameters.AddWithValue("@UpDownAnswerOrder", du.AnswerOrder);
                    cmd.ExecuteNonQuery();
                }
            }
        }
        #endregion
    }
}
