/*
 * Saves or deletes one answer row of a question level on a connection and transaction the caller
 * supplies, choosing the stored procedure and its optional parameters from the level's capability
 * flags. The same class also reads and writes question extra fields, their value lists and
 * per-question extra values, plus nomenclatures, their versions and their question-to-answer
 * rules, through stored procedures and one parameterized text command. Most public methods open
 * their own connection from the stored connection string, run one command and close it, so their
 * writes commit one at a time. Two public extra-value methods open a connection and hand it, with
 * no transaction, to private overloads that also accept a caller's transaction. Saving an extra
 * field first saves the field row to learn its ID, then deletes and re-adds every value under that
 * ID.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using WeltaRiaEditor.DataTypes;
using System.Data;
using WeltaRiaEditor.TMS;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Editor Data Access Object for reading and writing editor data.
    /// It provdes all the necessary methods Access the ZalnoTix data.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Either deletes the answer or runs the level's add/edit procedure, never both. It uses
        /// the caller's connection and transaction and neither opens, commits nor rolls back, so
        /// its work succeeds or fails with the caller's transaction. An answer flagged for deletion
        /// that does not yet exist in the database sends nothing at all.
        /// </summary>
        private void SaveQuestionAnswerRecord(QuestionLevel Level, FullAnswer Answer, SqlConnection PPlusConn, SqlTransaction Trans)
        {
            // If the record needs to be deleted, and it exists, is cached, ...
            if (Answer.DeleteRecord)
            {
                // If the record exists, and it is cached (already saved) based on the RecordExists flag.
                if (Answer.RecordExists)
                {
                    // Both ID forms are passed; which one matters for this level is decided inside
                    // DeleteQuestionAnswerRecord.
                    DeleteQuestionAnswerRecord(Level, Answer.AnswerID, Answer.AnswerIntID, PPlusConn, Trans);
                }
            }
            // Otherwise the answer record is new or it needs to be updated
            else
            {
                // The procedure name comes from the level, so each level can write to its own
                // answer table. The transaction must be passed because SqlClient refuses to run a
                // command on a connection with a pending local transaction unless the command is
                // enlisted in it.
                using (SqlCommand cmd = new SqlCommand(Level.SPAddEditAnswer, PPlusConn, Trans))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Exactly one @AnswerID is sent, typed by the level: an int for int-keyed
                    // levels, a uniqueidentifier otherwise.
                    if (Level.IsAnswerIDInt)
                    {
                        cmd.Parameters.Add("@AnswerID", SqlDbType.Int).Value = Answer.AnswerIntID;
                    }
                    else
                    {
                        cmd.Parameters.Add("@AnswerID", SqlDbType.UniqueIdentifier).Value = Answer.AnswerID;
                    }

                    // Optional parameters are added only when the level's flag says its procedure
                    // declares them; SQL Server rejects a procedure call that passes a parameter
                    // the procedure does not declare.
                    if (Level.HasVisible)
                    {
                        cmd.Parameters.Add("@Visible", SqlDbType.Bit).Value = Answer.Visible;
                    }

                    // Sent without null conversion; SqlClient treats a parameter whose Value is
                    // null as not supplied, so the procedure then falls back to its default or
                    // raises an error.
                    cmd.Parameters.Add("@DisplayName", SqlDbType.NVarChar).Value = Answer.DisplayName;

                    cmd.Parameters.Add("@BackendName", SqlDbType.NVarChar).Value = Answer.BackendNameToSave;

                    // Like DisplayName, the string value is sent as-is with no empty-to-NULL
                    // mapping.
                    if (Level.DoesTableAnswerHaveStringValueColumn)
                    {
                        cmd.Parameters.Add("@StringValue", SqlDbType.NVarChar).Value = Answer.StringValue;
                    }

                    // Null or empty info link strings become DBNull, so the column stores NULL
                    // rather than an empty string. The icon and tooltip parameters are sent only
                    // when both UsesInfoLinks and HasInfoLinkIconInfo are true.
                    if (Level.UsesInfoLinks)
                    {
                        cmd.Parameters.Add("@InfoLinkURL", SqlDbType.NVarChar).Value =
                            (!string.IsNullOrEmpty(Answer.InfoLinkURL) ? Answer.InfoLinkURL : (object)DBNull.Value);

                        if (Level.HasInfoLinkIconInfo)
                        {
                            cmd.Parameters.Add("@InfoLinkIconURL", SqlDbType.NVarChar).Value =
                                (!string.IsNullOrEmpty(Answer.InfoLinkIconURL) ? Answer.InfoLinkIconURL : (object)DBNull.Value);

                            cmd.Parameters.Add("@InfoLinkToolTipMessage", SqlDbType.NVarChar).Value =
                                (!string.IsNullOrEmpty(Answer.InfoLinkToolTipMessage) ? Answer.InfoLinkToolTipMessage : (object)DBNull.Value);
                        }
                    }

                    // -1 acts as the "no value" marker only for levels where a numeric value is
                    // optional. Traced: optional level with -1 sends NULL; optional level with 2.5
                    // sends 2.5; required level with -1 sends -1.0. The exact float compare works
                    // because -1 is exactly representable.
                    if (Level.HasAnswerValueNumeric)
                    {
                        // For answer levels that don't require a value to be set
                        // assign a NULL value to the database if no value set.
                        // Otherwise, handle the value normally.
                        object FloatValue;
                        if ((Level.AnswerValueNumericIsRequired == false) && (Answer.FloatValue == -1f))
                            FloatValue = DBNull.Value;
                        else
                            FloatValue = (double)Answer.FloatValue;
                        cmd.Parameters.Add("@FloatValue", SqlDbType.Float).Value = FloatValue;
                    }
                    // If the order of the answer needs to be saved for the level
                    cmd.Parameters.Add("@AnswerOrder", SqlDbType.Int).Value = (Answer.AnswerOrder);

                    // Uses IsNullOrWhiteSpace, so a whitespace-only path also becomes NULL; the
                    // info link and hover text fields use IsNullOrEmpty and keep whitespace.
                    if (Level.HasImageFile)
                    {
                        cmd.Parameters.Add("@HelpImage", SqlDbType.NVarChar).Value =
                            (!string.IsNullOrWhiteSpace(Answer.HelpImage) ? Answer.HelpImage : (object)DBNull.Value);
                    }

                    if (Level.HasHelpDesc)
                    {
                        // Size -1 declares the parameter as nvarchar(max), so the declared length
                        // does not depend on the length of the text being sent.
                        cmd.Parameters.Add("@HelpDescription", SqlDbType.NVarChar, -1).Value =
                            (!string.IsNullOrWhiteSpace(Answer.HelpDescription) ? Answer.HelpDescription : (object)DBNull.Value);
                    }

                    if (Level.HasCustomReportValue)
                    {
                        // Sent without null conversion, like DisplayName.
                        cmd.Parameters.Add("@CustomReportValue", SqlDbType.NVarChar).Value = Answer.CustomReportValue;
                    }

                    if (Level.DoesLevelSupportGlobalChangesAndPreferences)
                    {
                        // AddWithValue infers the SQL type from the runtime value instead of
                        // declaring it like the parameters above.
                        cmd.Parameters.AddWithValue("@IncludeInGC", Answer.IncludeInGC);
                        cmd.Parameters.AddWithValue("@IncludeInPref", Answer.IncludeInPref);
                    }

                    // Null or empty hover text is stored as NULL.
                    if (Level.HasHoverTextInAnswerTable)
                    {
                        cmd.Parameters.Add("@HoverText", SqlDbType.NVarChar).Value =
                            (!string.IsNullOrEmpty(Answer.HoverText) ? Answer.HoverText : (object)DBNull.Value);
                    }

                    // If this is a an int answer (FrquencySample)
                    if (Level.IsAnswerIDInt)
                    {
                        // Execute the reader as a scaler to get back the last inserted identity column value.
                        int nNewID = (int)cmd.ExecuteScalar();

                        // If the answer ID as a string does not equal new ID.
                        if (Answer.AnswerIntID != nNewID)
                        {
                            // If there are any assignments.
                            if (Answer.Assignments != null)
                                // Replace all assignment IDs with the old id to new id.
                                Answer.Assignments.ReplaceAnswerID(Answer.AnswerIntID, nNewID);

                            // Now set the NewID.
                            Answer.AnswerIntID = nNewID;
                        }
                    }
                    else
                    {
                        // Guid-keyed answers already carry their final ID, so no result is read.
                        // The int branch above instead reads the first column of the first row as
                        // the saved ID; if the procedure returns no row the cast throws. When that
                        // ID differs from the local one, for example local 5 saved as 42,
                        // assignments pointing at 5 are rewritten to 42 before AnswerIntID becomes
                        // 42; the rewrite must come first because it needs the old ID.
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        #region Question Extra Fields

        /// <summary>
        /// Reads every extra field, then for each row calls GetQuestionExtraFieldValues, which
        /// opens a second connection while this reader is still open, giving one extra round trip
        /// per field. No rows gives an empty list.
        /// </summary>
        public List<QuestionExtraField> LoadAllQuestionExtraFields()
        {
            List<QuestionExtraField> ExtraFields = new List<QuestionExtraField>();

            // Each call gets its own connection; ADO.NET connection pooling, on by default, makes
            // these repeated opens cheap.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetAllQuestionExtraFields", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            QuestionExtraField ExtraField = new QuestionExtraField();

                            // Convert.ToInt32 accepts any numeric column type, while the direct
                            // casts below need exactly a string and a bit column and throw
                            // InvalidCastException if the value is NULL.
                            ExtraField.ID = Convert.ToInt32(reader["QuestionExtraFieldID"]);
                            ExtraField.Name = (string)reader["FieldName"];
                            ExtraField.Required = (bool)reader["Required"];
                            // Nested load per field, run before the field is added to the list.
                            ExtraField.Values = GetQuestionExtraFieldValues(ExtraField.ID);

                            ExtraFields.Add(ExtraField);
                        }
                    }
                }
                // The using block also closes the connection, including when an exception skips
                // this line.
                conn.Close();
            }
            return ExtraFields;
        }

        /// <summary>
        /// Returns the values of one field in the order the procedure returns them; Order is copied
        /// from the FieldValueOrder column, not from the position in the list.
        /// </summary>
        public List<QuestionExtraFieldValue> GetQuestionExtraFieldValues(int ExtraFieldID)
        {
            List<QuestionExtraFieldValue> ExtraFields = new List<QuestionExtraFieldValue>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetQuestionExtraFieldValues", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@ExtraFieldID", ExtraFieldID));
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            QuestionExtraFieldValue ExtraField = new QuestionExtraFieldValue();

                            ExtraField.Order = Convert.ToInt32(reader["FieldValueOrder"]);
                            ExtraField.Value = (string)reader["FieldValue"];

                            ExtraFields.Add(ExtraField);
                        }
                    }
                }
                conn.Close();
            }
            return ExtraFields;
        }

        /// <summary>
        /// Returns true only when the procedure reports at least one affected row. If the procedure
        /// sets NOCOUNT ON, ExecuteNonQuery returns -1 and the result is false even after a delete.
        /// </summary>
        public bool DeleteQuestionExtraField(int ExtraFieldID)
        {
            bool bResult = false;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DeleteQuestionExtraField", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@ExtraFieldID", ExtraFieldID));
                    bResult = cmd.ExecuteNonQuery() > 0;
                }
                conn.Close();
            }
            return bResult;
        }

        /// <summary>
        /// Adds or edits a field and then replaces its whole value list. The field save, the delete
        /// and each value insert run on separate connections with no shared transaction, so each
        /// step commits on its own.
        /// </summary>
        public void AddQuestionExtraField(QuestionExtraField ExtraField)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("AddEditQuestionExtraField", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter parID = cmd.Parameters.Add("@FieldID", SqlDbType.Int);
                    parID.Value = ExtraField.ID;
                    // InputOutput sends the caller's ID and reads back whatever ID the procedure
                    // sets, which is written into ExtraField.ID below.
                    parID.Direction = ParameterDirection.InputOutput;
                    cmd.Parameters.AddWithValue("@FieldName", ExtraField.Name);
                    cmd.Parameters.AddWithValue("@Required", ExtraField.Required);
                    cmd.ExecuteNonQuery();
                    // The cast throws if the procedure leaves the output NULL.
                    ExtraField.ID = (int)parID.Value;
                }
                conn.Close();
            }

            // Must come after the field save so it uses the stored ID; for a new field, values
            // attach to the ID just returned. Every old value is removed, then each current one is
            // re-inserted.
            DeleteQuestionExtraFieldValues(ExtraField.ID);
            foreach (QuestionExtraFieldValue value in ExtraField.Values)
            {
                // Each value keeps its own Order; list position is not used.
                AddQuestionExtraFieldValue(ExtraField.ID, value.Value, value.Order);
            }
        }

        /// <summary>
        /// Removes every value of one extra field.
        /// </summary>
        public void DeleteQuestionExtraFieldValues(int ExtraFieldID)
        {

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DeleteQuestionExtraFieldValues", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@ExtraFieldID", ExtraFieldID));
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Inserts one value row; called once per value by AddQuestionExtraField after the old
        /// values are deleted.
        /// </summary>
        public void AddQuestionExtraFieldValue(int ExtraFieldID, string Value, int Order)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("AddQuestionExtraFieldValue", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@FieldID", ExtraFieldID);
                    cmd.Parameters.AddWithValue("@Value", Value);
                    cmd.Parameters.AddWithValue("@Order", Order);
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Opens a connection and delegates with a null transaction, so the command runs on its own
        /// and commits immediately.
        /// </summary>
        public void AddEditQuestionExtraValues(Guid questionID, QuestionExtraFieldType questionType, string fieldName, string value, int questionIntID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                AddEditQuestionExtraValues(questionID, questionType, fieldName, value, questionIntID, conn, null);
            }
        }

        /// <summary>
        /// Runs the add/edit procedure on the given connection, enlisted in trans when one is
        /// given; what makes it an add or an edit is decided inside the procedure.
        /// </summary>
        private void AddEditQuestionExtraValues(Guid questionID, QuestionExtraFieldType questionType, string fieldName, string value, int questionIntID, SqlConnection conn, SqlTransaction trans)
        {
            using (SqlCommand cmd = new SqlCommand("AddEditQuestionExtraValues", conn, trans))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@QuestionID", questionID);
                // The enum is sent as its integer value.
                cmd.Parameters.AddWithValue("@QuestionType", (int)questionType);
                cmd.Parameters.AddWithValue("@FieldName", fieldName);
                cmd.Parameters.AddWithValue("@Value", value);
                cmd.Parameters.AddWithValue("@QuestionIntID", questionIntID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Opens a connection and delegates with no transaction, like the public add/edit overload.
        /// </summary>
        public void DeleteQuestionExtraValues(Guid questionID, QuestionExtraFieldType questionType, int questionIntID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                DeleteQuestionExtraValues(questionID, questionType, questionIntID, conn, null);
            }
        }

        /// <summary>
        /// Deletes only rows matching all three keys, so both the Guid and the int ID must match,
        /// within one question type.
        /// </summary>
        private void DeleteQuestionExtraValues(Guid questionID, QuestionExtraFieldType questionType, int questionIntID, SqlConnection conn, SqlTransaction trans)
        {
            using (SqlCommand cmd = new SqlCommand("DELETE FROM QuestionExtraValues WHERE QuestionID = @QuestionID AND QuestionType = @QuestionType AND QuestionIntID = @QuestionIntID", conn, trans))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@QuestionID", questionID);
                cmd.Parameters.AddWithValue("@QuestionType", (int)questionType);
                cmd.Parameters.AddWithValue("@QuestionIntID", questionIntID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns the extra values of every question for one question type.
        /// </summary>
        public QuestionExtraValueList GetQuestionExtraValues(QuestionExtraFieldType Type)
        {
            QuestionExtraValueList questionExtraValues = new QuestionExtraValueList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetQuestionExtraValues", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Here the enum is passed without the int cast used by the write methods;
                    // AddWithValue infers the parameter type from it.
                    cmd.Parameters.AddWithValue("@QuestionType", Type);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            QuestionExtraValue questionExtraValue = new QuestionExtraValue();

                            questionExtraValue.FieldName = (string)reader["FieldName"];
                            questionExtraValue.Value = (string)reader["Value"];
                            questionExtraValue.QuestionID = (Guid)reader["QuestionID"];
                            // Unboxing straight to the enum requires the column to come back as
                            // the enum's underlying integer type; the (int) casts below likewise
                            // need int columns, unlike the Convert.ToInt32 used elsewhere.
                            questionExtraValue.FieldType = (QuestionExtraFieldType)reader["QuestionType"];
                            questionExtraValue.ID = (int)reader["ExtraValueID"];
                            questionExtraValue.QuestionIntID = (int)reader["QuestionIntID"];

                            questionExtraValues.Add(questionExtraValue);
                        }
                    }
                }
                conn.Close();
            }
            return questionExtraValues;
        }

        #endregion

        #region Nomenclatures

        /// <summary>
        /// Load all the Hospital Nomenclatures.
        /// </summary>
        /// <returns>List - List of Hospital Nomenclature.</returns>
        public List<Nomenclature> LoadAllNomenclatures()
        {
            List<Nomenclature> Nomenclatures = new List<Nomenclature>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetAllNomenclatures", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Nomenclature oNomenclature = new Nomenclature();

                            oNomenclature.ID = Convert.ToInt32(reader["ID"]);
                            oNomenclature.BackendName = (string)reader["BackendName"];
                            oNomenclature.DisplayName = (string)reader["DisplayName"];
                            // Nullable columns map NULL to 0. Zero is the same value
                            // SaveNomenclature treats as absent for RootNodeID and SeriesID by
                            // leaving those parameters out.
                            oNomenclature.WindowSetID = (reader["WindowSetID"] != DBNull.Value) ? Convert.ToInt32(reader["WindowSetID"]) : 0;

                            object oRole = reader["NomenclatureRole"];
                            // When the role column is NULL, Role keeps whatever default the new
                            // Nomenclature already holds.
                            if (oRole != DBNull.Value)
                                oNomenclature.Role = (NomenclatureRoles)Convert.ToInt32(oRole);
                            oNomenclature.RootNodeID = (reader["RootNodeID"] != DBNull.Value) ? Convert.ToInt32(reader["RootNodeID"]) : 0;
                            oNomenclature.SeriesID = (reader["SeriesID"] != DBNull.Value) ? Convert.ToInt32(reader["SeriesID"]) : 0;

                            Nomenclatures.Add(oNomenclature);
                        }
                    }
                }
                conn.Close();
            }
            return Nomenclatures;
        }

        /// <summary>
        /// No ID parameter is sent; the procedure's RETURN value is written into nomenclature.ID.
        /// WindowSetID is always sent, even when it is 0.
        /// </summary>
        public void SaveNomenclature(Nomenclature nomenclature)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SaveNomenclature", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.Add(new SqlParameter("@BackendName", nomenclature.BackendName));
                    cmd.Parameters.Add(new SqlParameter("@DisplayName", nomenclature.DisplayName));
                    cmd.Parameters.Add(new SqlParameter("@WindowSetID", nomenclature.WindowSetID));
                    cmd.Parameters.Add(new SqlParameter("@NomenclatureRole", (int)nomenclature.Role));
                    // Only positive IDs are sent; 0 or a negative value leaves the parameter out,
                    // so the procedure's own default applies.
                    if (nomenclature.RootNodeID > 0)
                        cmd.Parameters.Add(new SqlParameter("@RootNodeID", nomenclature.RootNodeID));
                    if (nomenclature.SeriesID > 0)
                        cmd.Parameters.Add(new SqlParameter("@SeriesID", nomenclature.SeriesID));

                    SqlParameter spReturnValue = new SqlParameter("@Return_Value", DbType.Int32);
                    // The ReturnValue direction captures the procedure's RETURN integer, which is
                    // only available after ExecuteNonQuery completes.
                    spReturnValue.Direction = ParameterDirection.ReturnValue;
                    cmd.Parameters.Add(spReturnValue);

                    cmd.ExecuteNonQuery();

                    // Get the return value and save teh value to the object.
                    nomenclature.ID = (int)spReturnValue.Value;
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Load the Versions of the specified Nomenclature from the Database.
        /// </summary>
        /// <param name="nVersionID">int - The Version ID</param>
        public NomenclatureVersion LoadNomenclatureVersion(int nVersionID)
        {
            NomenclatureVersion oNewVersion = new NomenclatureVersion();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetNomenclatureVersionByVersionID", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@VersionID", nVersionID));
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // Each row overwrites the same object, so with several rows the last one
                        // wins. With no rows a fresh NomenclatureVersion with default values is
                        // returned rather than null, so callers cannot detect "not found" by a
                        // null check.
                        while (reader.Read())
                        {
                            oNewVersion.ID = Convert.ToInt32(reader["ID"]);
                            oNewVersion.DisplayName = (string)reader["DisplayName"];
                            oNewVersion.BackendName = (string)reader["BackendName"];
                            oNewVersion.EffectiveDate = (DateTime)reader["EffectiveFrom"];
                            oNewVersion.NomenclatureDetails.DisplayName = (string)reader["NomenclatureDisplayName"];
                            oNewVersion.NomenclatureDetails.BackendName = (string)reader["NomenclatureBackendName"];
                            object oRole = reader["NomenclatureRole"];
                            if (oRole != DBNull.Value)
                                oNewVersion.NomenclatureDetails.Role = (NomenclatureRoles)Convert.ToInt32(oRole);
                            // NULL root node and series IDs become 0, as in LoadAllNomenclatures.
                            oNewVersion.NomenclatureDetails.RootNodeID = (reader["RootNodeID"] != DBNull.Value) ? Convert.ToInt32(reader["RootNodeID"]) : 0;
                            oNewVersion.NomenclatureDetails.SeriesID = (reader["SeriesID"] != DBNull.Value) ? Convert.ToInt32(reader["SeriesID"]) : 0;
                        }
                    }
                }
                conn.Close();
            }
            return oNewVersion;
        }

        /// <summary>
        /// Load the Versions of the specified Nomenclature from the Database.
        /// </summary>
        /// <param name="strBackendName">string - The Version backend name</param>
        public NomenclatureVersion LoadNomenclatureVersion(string strBackendName)
        {
            NomenclatureVersion oNewVersion = new NomenclatureVersion();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetNomenclatureVersionByBackendName", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@BackendName", strBackendName));
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // The same last-row-wins rule applies; this lookup fills the version
                        // fields and the nomenclature's display and backend names.
                        while (reader.Read())
                        {
                            oNewVersion.ID = Convert.ToInt32(reader["ID"]);
                            oNewVersion.DisplayName = (string)reader["DisplayName"];
                            oNewVersion.BackendName = (string)reader["BackendName"];
                            oNewVersion.EffectiveDate = (DateTime)reader["EffectiveFrom"];
                            oNewVersion.NomenclatureDetails.DisplayName = (string)reader["NomenclatureDisplayName"];
                            oNewVersion.NomenclatureDetails.BackendName = (string)reader["NomenclatureBackendName"];
                        }
                    }
                }
                conn.Close();
            }
            return oNewVersion;
        }

        /// <summary>
        /// Save a Nomenclatures Version.
        /// </summary>
        /// <param name="oNewVersion">Version - The Version to save</param>
        public int SaveNomenclatureVersion(NomenclatureVersion oNewVersion, bool ImportVersion)
        {
            int nVersionID = 0;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SaveNomenclatureVersion", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.Add(new SqlParameter("@VersionID", oNewVersion.ID));
                    cmd.Parameters.Add(new SqlParameter("@NomenclatureID", oNewVersion.NomenclatureDetails.ID));
                    cmd.Parameters.Add(new SqlParameter("@BackendName", oNewVersion.BackendName));
                    cmd.Parameters.Add(new SqlParameter("@DisplayName", oNewVersion.DisplayName));
                    cmd.Parameters.Add(new SqlParameter("@EffectiveFrom", oNewVersion.EffectiveDate));
                    cmd.Parameters.Add(new SqlParameter("@ImportVersion", ImportVersion));

                    SqlParameter spReturnValue = new SqlParameter("@Return_Value", DbType.Int32);
                    spReturnValue.Direction = ParameterDirection.ReturnValue;
                    cmd.Parameters.Add(spReturnValue);

                    cmd.ExecuteNonQuery();

                    // Get the return value and save teh value to the object.
                    nVersionID = (int)spReturnValue.Value;

                }
                conn.Close();
            }
            return nVersionID;
        }

        /// <summary>
        /// Delete all the Q&A relations to the Specified Nomenclature Version that are in the database.
        /// </summary>
        public bool DeleteNomenclatureVersionQuestionToAnswer(int nVersionID)
        {
            int nRetVal = 0;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DeleteNomenclatureVersionQuestionToAnswer", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@VersionID", nVersionID));

                    nRetVal = cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
            return (nRetVal > 0);
        }
        /// <summary>
        /// Save the Question To Answer relationship to the DB
        /// </summary>
        public bool SaveNomenclatureVersionQuestionToAnswer(int nVersionID, Guid gQuestionID, Guid gAnswerID)
        {
            int nRetVal = 0;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SaveNomenclatureVersionQuestionToAnswer", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@VersionID", nVersionID));
                    cmd.Parameters.Add(new SqlParameter("@QuestionID", gQuestionID));
                    cmd.Parameters.Add(new SqlParameter("@AnswerID", gAnswerID));

                    nRetVal = cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
            return (nRetVal > 0);
        }
        /// <summary>
        /// Save a Nomenclature rule Question
        /// </summary>
        public bool SaveNomenclatureQuestion(NomenclatureRule oRule)
        {
            int nRetVal = 0;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SaveNomenclatureQuestion", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@VersionID", oRule.NomenclatureVersionID));
                    cmd.Parameters.Add(new SqlParameter("@QuestionID", oRule.NomenclatureQuestionID));
                    cmd.Parameters.Add(new SqlParameter("@BackendName", oRule.NomenclatureQuestionBackendName));
                    cmd.Parameters.Add(new SqlParameter("@DisplayName", oRule.NomenclatureQuestionDisplayName));
                    cmd.Parameters.Add(new SqlParameter("@QuestionOrder", oRule.NomenclatureQuestionOrder));

                    nRetVal = cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
            return (nRetVal > 0);
        }

        /// <summary>
        /// Save a Nonclature Rule Answer
        /// </summary>
        public bool SaveNomenclatureAnswer(NomenclatureRule oRule)
        {
            int nRetVal = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SaveNomenclatureAnswer", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.Add(new SqlParameter("@VersionID", oRule.NomenclatureVersionID));
                    cmd.Parameters.Add(new SqlParameter("@AnswerID", oRule.NomenclatureAnswerID));
                    cmd.Parameters.Add(new SqlParameter("@BackendName", oRule.NomenclatureAnswerBackendName));
                    cmd.Parameters.Add(new SqlParameter("@DisplayName", oRule.NomenclatureAnswerDisplayName));
                    cmd.Parameters.Add(new SqlParameter("@AnswerOrder", oRule.NomenclatureAnswerOrder));
                    nRetVal = cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
            return (nRetVal > 0);
        }

        /// <summary>
        /// Delete extra relationships and answers from ModuleVersionQuestionToAnswers which were not added in this session of PPE.
        /// </summary>
        public void CleanupNomenclatureQandA(int nVersionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("CleanupNomenclatureQandA", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.Add(new SqlParameter("@VersionID", nVersionID));
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Delete extra nomenclature mapping rules from ModuleVersionQuestionToAnswers which were not added in this session of PPE.
        /// </summary>
        public void CleanupNomenclatureMappingRules(int nVersionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("CleanupNomenclatureMappingRules", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@VersionID", nVersionID));
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Copy the rules from the previous version to the new version
        /// </summary>
        /// <param name="nNomenclatureID">Nomenclature ID</param>
        /// <param name="nNewVersionID">Version ID</param>
        public void CopyNomenclatureVersionDataFromPreviousVersion(int nNomenclatureID, int nNewVersionID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("CopyNomenclatureVersionDataFromPreviousVersion", conn))
                {
                    cmd.Connection = conn;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@NomenclatureID", nNomenclatureID));
                    cmd.Parameters.Add(new SqlParameter("@NewVersionID", nNewVersionID));
                    cmd.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        #endregion
    }
}
