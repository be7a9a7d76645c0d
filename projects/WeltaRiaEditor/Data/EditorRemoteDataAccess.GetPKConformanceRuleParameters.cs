/*
 * Reads and writes PK conformance rules, their parameters, test sessions and results through
 * stored procedures on m_sBrabeRenConnectionString, and adds, deletes and updates template records
 * with SQL text on m_sPPlusConnectionString. Most methods open and dispose their own connection.
 * DeletePKConformanceRuleTestSession runs on a connection the caller passes in, and
 * GetPKConformanceRuleResultParameters reuses the open connection of
 * GetPKConformanceRuleResultsForTestSession. Saving results writes a session row first, then one
 * result row per passed or failed rule, then that result's parameters, each keyed by the ID
 * returned from the step before. The template methods derive IDs and the WID and WSID strings
 * first, then write the Templates row and series family links, and finally call the window and
 * window set methods after the connection is closed.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Text;
using TormeVex;
using TormeVex.PKConformanceRules;
using System.Globalization;
using ZALDETIA.WebServicesCommon;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Centralizes all direct data communication for the editor.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region PK Conformance Rules methods
        /// <summary>
        /// Builds one PKConformanceRuleParameter per row returned for the rule, and each parameter
        /// fills itself from the current reader row. The list is created before the query, so a
        /// rule with no stored parameters yields an empty list rather than null.
        /// </summary>
        private PKConformanceRuleParameterList GetPKConformanceRuleParameters(int PKConformanceRuleID)
        {
            PKConformanceRuleParameterList parameters = new PKConformanceRuleParameterList();

            // The using blocks dispose the reader, command and connection in reverse order, even
            // if FillFromDataReader throws partway through the rows.
            using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand("GetPKConformanceRuleParametersForRule", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@PKConformanceRuleID", PKConformanceRuleID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PKConformanceRuleParameter parameter = new PKConformanceRuleParameter();
                            parameter.FillFromDataReader(reader);
                            parameters.Add(parameter);
                        }
                    }
                }
            }

            return parameters;
        }

        /// <summary>
        /// For each rule, writes its status, then deletes every stored parameter of the rule and
        /// inserts the current ones. The stored set therefore ends up exactly equal to
        /// rule.Parameters, including removals. One command object is reused throughout, with
        /// CommandText and Parameters reset before each call. The calls run without a transaction,
        /// so an exception partway through leaves the rules already processed written and the
        /// current rule possibly without parameters.
        /// </summary>
        public void UpdatePKConformanceRules(PKConformanceRuleList rules)
        {
            // With the invariant culture, ValueForEditing strings always parse with '.' as the
            // decimal separator whatever the machine locale, so "1.5" becomes 1.5.
            CultureInfo loPlusInvariantCulture = CultureInfo.InvariantCulture;

            using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
            {
                connection.Open();

                // The command is created with empty text because every step below assigns its own
                // procedure name before executing.
                using (SqlCommand command = new SqlCommand(string.Empty, connection))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    foreach (PKConformanceRule rule in rules)
                    {
                        command.CommandText = "dbo.UpdatePKConformanceRule";
                        command.Parameters.Clear();
                        // rule.ID.Value throws InvalidOperationException when ID is null, so only
                        // rules that already have a stored ID can be passed in.
                        command.Parameters.AddWithValue("@PKConformanceRuleID", rule.ID.Value);
                        command.Parameters.AddWithValue("@RuleStatus", rule.Status);
                        command.ExecuteNonQuery();

                        // Delete-then-insert replaces the whole parameter set instead of matching
                        // existing parameters by name.
                        command.CommandText = "dbo.DeletePKConformanceRuleParametersForRule";
                        command.Parameters.Clear();
                        command.Parameters.AddWithValue("@PKConformanceRuleID", rule.ID.Value);
                        command.ExecuteNonQuery();

                        // The text is set once outside the loop because every insert uses the same
                        // procedure; only Parameters needs clearing per item.
                        command.CommandText = "dbo.AddPKConformanceRuleParameters";
                        foreach (PKConformanceRuleParameter parm in rule.Parameters)
                        {
                            command.Parameters.Clear();
                            command.Parameters.AddWithValue("@PKConformanceRuleID", rule.ID.Value);
                            command.Parameters.AddWithValue("@Name", parm.Name);
                            // Exactly one of @DecimalValue and @StringValue carries the value and
                            // the other is sent as DBNull. For any other ValueDBType neither is
                            // added, and the procedure is called with only ID, name and comment.
                            switch (parm.ValueDBType)
                            {
                                case System.Data.SqlDbType.Decimal:
                                    // A ValueForEditing that is not a number in invariant format
                                    // throws FormatException here, which ends the whole update at
                                    // this parameter.
                                    command.Parameters.AddWithValue("@DecimalValue",
                                        Convert.ToDecimal(parm.ValueForEditing, loPlusInvariantCulture));
                                    command.Parameters.AddWithValue("@StringValue", DBNull.Value);
                                    break;

                                case System.Data.SqlDbType.NVarChar:
                                    command.Parameters.AddWithValue("@StringValue", parm.ValueForEditing);
                                    command.Parameters.AddWithValue("@DecimalValue", DBNull.Value);
                                    break;

                                default:
                                    break;
                            }
                            command.Parameters.AddWithValue("@Comment", parm.Comment);
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing when ruleResults is empty. Otherwise inserts one session row and takes its
        /// ID from ExecuteScalar. Then, for each rule whose RunStatus is Passed or Failed, it
        /// stamps that ID on the rule, inserts a result row, and inserts the rule's parameters
        /// under the returned result ID. Rules with any other status are skipped and keep their
        /// previous TestSessionID. A session row is still written when no rule qualifies.
        /// </summary>
        public void SavePKConformanceRuleResults(PKConformanceRuleList ruleResults, Guid userID,
            int? brandID, bool forHotfixDatabase)
        {
            if (ruleResults.Count > 0)
            {
                using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
                {
                    connection.Open();

                    using (SqlCommand command = new SqlCommand("dbo.AddPKConformanceRuleTestSession", connection))
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.AddWithValue("@UserID", userID);
                        // A missing brand is stored as SQL NULL.
                        if (brandID.HasValue)
                        {
                            command.Parameters.AddWithValue("@BrandID", brandID.Value);
                        }
                        else
                        {
                            command.Parameters.AddWithValue("@BrandID", DBNull.Value);
                        }
                        command.Parameters.AddWithValue("@ForHotfixDatabase", forHotfixDatabase);
                        // ExecuteScalar returns the first column of the first row the procedure
                        // yields, which must be the new session ID.
                        int testSessionID = Convert.ToInt32(command.ExecuteScalar());

                        foreach (PKConformanceRule rule in ruleResults)
                        {
                            if (rule.RunStatus == RuleRunStatuses.Passed || rule.RunStatus == RuleRunStatuses.Failed)
                            {
                                // This writes onto the caller's rule object, so after the call the
                                // passed list shows which session each recorded rule belongs to.
                                rule.TestSessionID = testSessionID;

                                // The command that created the session is reused, so its
                                // parameters must be cleared before the result procedure is set.
                                command.Parameters.Clear();
                                command.CommandText = "dbo.AddPKConformanceRuleResult";

                                command.Parameters.AddWithValue("@PKConformanceRuleTestSessionID",
                                    rule.TestSessionID.Value);
                                command.Parameters.AddWithValue("@PKConformanceRuleID", rule.ID.Value);
                                // The enum is sent as its numeric value; Convert.ToByte throws
                                // OverflowException for an underlying value above 255.
                                command.Parameters.AddWithValue("@RunStatus", Convert.ToByte(rule.RunStatus));
                                command.Parameters.AddWithValue("@FailedRecordCount", rule.FailedRecordCount);
                                command.Parameters.AddWithValue("@OutputMessage", rule.RunOutputMessage);

                                // The returned result ID keys every parameter row inserted below
                                // for this rule.
                                long resultID = Convert.ToInt64(command.ExecuteScalar());

                                foreach (PKConformanceRuleParameter parameter in rule.Parameters)
                                {
                                    command.Parameters.Clear();
                                    command.CommandText = "dbo.AddPKConformanceRuleResultParameters";

                                    command.Parameters.AddWithValue("@PKConformanceRuleResultID", resultID);
                                    command.Parameters.AddWithValue("@Name", parameter.Name);
                                    // Unlike UpdatePKConformanceRules, this reads the typed
                                    // DecimalValue and StringValue properties instead of parsing
                                    // ValueForEditing. Other value types add neither value
                                    // parameter.
                                    switch (parameter.ValueDBType)
                                    {
                                        case System.Data.SqlDbType.Decimal:
                                            command.Parameters.AddWithValue("@DecimalValue", parameter.DecimalValue);
                                            command.Parameters.AddWithValue("@StringValue", DBNull.Value);
                                            break;

                                        case System.Data.SqlDbType.NVarChar:
                                            command.Parameters.AddWithValue("@StringValue", parameter.StringValue);
                                            command.Parameters.AddWithValue("@DecimalValue", DBNull.Value);
                                            break;

                                        default:
                                            break;
                                    }
                                    command.ExecuteNonQuery();
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Runs on the caller's connection and neither opens nor closes it, so the caller owns it
        /// and must have it open. The cast throws InvalidCastException for any DbConnection that is
        /// not a SqlConnection.
        /// </summary>
        public void DeletePKConformanceRuleTestSession(int PKConformanceRuleTestSessionID, System.Data.Common.DbConnection BrabeRenConnection)
        {
            using (SqlCommand command = new SqlCommand("dbo.DeletePKConformanceRuleTestSession", (SqlConnection) BrabeRenConnection))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@PKConformanceRuleTestSessionID", PKConformanceRuleTestSessionID);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Creates one PKConformanceRuleTestSession per returned row, each filling itself from the
        /// reader. No rows gives an empty list.
        /// </summary>
        public PKConformanceRuleTestSessionList GetPKConformanceRuleTestSessions()
        {
            PKConformanceRuleTestSessionList testSessions = new PKConformanceRuleTestSessionList();

            using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
            {
                connection.Open();
                using (SqlCommand command = new SqlCommand("dbo.GetPKConformanceRuleTestSessions", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PKConformanceRuleTestSession testSession = new PKConformanceRuleTestSession();
                            testSession.FillFromDataReader(reader);
                            testSessions.Add(testSession);
                        }
                    }
                }
            }

            return testSessions;
        }

        /// <summary>
        /// A new session object is returned even when no row matches; it is then left as freshly
        /// constructed, so the result is never null. Only the first row is read if several come
        /// back.
        /// </summary>
        public PKConformanceRuleTestSession GetPKConformanceRuleTestSession(int testSessionID)
        {
            PKConformanceRuleTestSession testSession = new PKConformanceRuleTestSession();

            using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
            {
                connection.Open();
                using (SqlCommand command = new SqlCommand("dbo.GetPKConformanceRuleTestSession", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@testSessionID", testSessionID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            testSession.FillFromDataReader(reader);
                        }
                    }
                }
            }
        
            return testSession;
        }

        /// <summary>
        /// Works in two phases on one connection. It first reads every result row and disposes the
        /// reader, and only then loads the parameters of each result. A SqlConnection without
        /// multiple active result sets allows only one open reader, so loading parameters inside
        /// the read loop would fail.
        /// </summary>
        public PKConformanceRuleList GetPKConformanceRuleResultsForTestSession(int PKConformanceRuleTestSessionID)
        {
            PKConformanceRuleList results = new PKConformanceRuleList();

            using (SqlConnection connection = new SqlConnection(m_sBrabeRenConnectionString))
            {
                connection.Open();
                using (SqlCommand command = new SqlCommand("dbo.GetPKConformanceRuleResultsForTestSession", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@PKConformanceRuleTestSessionID", PKConformanceRuleTestSessionID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PKConformanceRule result = new PKConformanceRule();
                            // The explicit cast requires the column to come back as a bigint; any
                            // other type or DBNull throws InvalidCastException.
                            result.ResultID = (long) reader["PKConformanceRuleResultID"];
                            result.FillFromDataReader(reader);
                            // The same row fills both the rule fields and the run result fields of
                            // the object.
                            result.FillResultInfoFromDataReader(reader);
                            results.Add(result);
                        }
                    }

                    foreach (PKConformanceRule result in results)
                    {
                        // ResultID.Value is always set by the first loop, so it cannot be null
                        // here. Each result costs one extra procedure call, so five results mean
                        // five more round trips.
                        result.Parameters = GetPKConformanceRuleResultParameters(result.ResultID.Value, connection);
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Uses the caller's open connection without opening or closing it, so no other reader may
        /// be open on it during the call.
        /// </summary>
        private PKConformanceRuleParameterList GetPKConformanceRuleResultParameters(long PKConformanceRuleResultID,
            SqlConnection connection)
        {
            PKConformanceRuleParameterList parameters = new PKConformanceRuleParameterList();

            using (SqlCommand command = new SqlCommand("dbo.GetPKConformanceRuleResultParameters", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@PKConformanceRuleResultID", PKConformanceRuleResultID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        PKConformanceRuleParameter parameter = new PKConformanceRuleParameter();
                        parameter.FillFromDataReader(reader);
                        parameters.Add(parameter);
                    }
                }
            }

            return parameters;
        }
        #endregion

        #region Private helper functions

        /// <summary>
        /// Throws a plain Exception when ValidPPConnectionString reports false, instead of
        /// returning a value.
        /// </summary>
        private void VerifyValidConnectionString()
        {
            if (!this.ValidPPConnectionString())
                throw new Exception("Invalid connection to ParadigmPlus database");
        }

        /// <summary>
        /// Returns true only when m_sPPlusConnectionString is neither null nor empty, which is the
        /// same test as string.IsNullOrEmpty. A string of spaces counts as valid.
        /// </summary>
        private bool ValidPPConnectionString()
        {
            if (m_sPPlusConnectionString == null)
                return false;

            if (m_sPPlusConnectionString.Length == 0)
                return false;

            return true;
        }

        /// <summary>
        /// Applies the same null-or-empty rule to m_sBrabeRenConnectionString and only reports the
        /// result.
        /// </summary>
        private bool ValidCPConnectionString()
        {
            return !string.IsNullOrEmpty(m_sBrabeRenConnectionString);
        }

        /// <summary>
        /// The grille pattern list is passed by ref and then dropped, so only the returned project
        /// text reaches the caller.
        /// </summary>
        private string GenerateProject(PKDLLTypes PKDLLType, int ID)
        {
            List<GrillePatternRecord> matchingGrillePatterns = null;
            return m_SourceCodeHelper.GenerateDefaultProject(PKDLLType, ID, ref matchingGrillePatterns);
        }

        /// <summary>
        /// As with GenerateProject, any grille patterns filled in by the helper are discarded and
        /// only the source text is returned.
        /// </summary>
        private string GenerateScript(PKDLLTypes PKDLLType, int ID)
        {
            List<GrillePatternRecord> matchingGrillePatterns = null;
            return m_SourceCodeHelper.GenerateDefaultSourceCode(PKDLLType, ID, ref matchingGrillePatterns);
        }

        /// <summary>
        /// Joins a fixed prefix, the enum member name, "//" and the ID; for example, a type named X
        /// with ID 7 ends in "X//7".
        /// </summary>
        private string GenerateMoniker(PKDLLTypes PKDLLType, int ID)
        {
            StringBuilder oMoniker = new StringBuilder();

            oMoniker.Append("com.bribetix://paradigmplus//");
            oMoniker.Append(PKDLLType.ToString());

            oMoniker.Append("//");
            oMoniker.Append(ID.ToString());

            return oMoniker.ToString();
        }

        /// <summary>
        /// Assigning null here changes only the local parameter, so the caller's variable still
        /// refers to the now disposed command.
        /// </summary>
        private void DisposeCommand(SqlCommand oCommand)
        {
            if (oCommand != null)
            {
                oCommand.Dispose();
                oCommand = null;
            }
        }

        /// <summary>
        /// Closes an open connection before disposing it. As in DisposeCommand, the null assignment
        /// does not reach the caller's variable.
        /// </summary>
        private void DisposeConnection(SqlConnection oConnection)
        {
            if (oConnection != null)
            {
                if (oConnection.State == ConnectionState.Open)
                {
                    oConnection.Close();
                }

                oConnection.Dispose();
                oConnection = null;
            }
        }

        /// <summary>
        /// Closes and then disposes the reader; the caller's reference is left unchanged.
        /// </summary>
        private void DisposeReader(SqlDataReader oReader)
        {
            if (oReader != null)
            {
                oReader.Close();
                oReader.Dispose();
                oReader = null;
            }
        }

        /// <summary>
        /// Returns whether the specified template has a BackendName that matches a standard enum value
        /// instead of a custom frame.
        /// </summary>
        /// <returns>True if the template is "standard"; false otherwise.</returns>
        private bool IsStandardTemplate(TemplateTypes templateType, string templateBackendName) {
            bool isStandard = false;
            // Compares templateBackendName with the member names of the one enum tied to
            // templateType, using case-sensitive ordinal equality. The loop keeps going after a
            // match, but the result stays true. Any template type not listed, such as Window or
            // SeriesFamily, returns false. For example, "Casement" matches only if it is spelled
            // exactly like a member of that type's enum.
            switch (templateType)
            {
                case TemplateTypes.Product:
                    foreach (ProductTypes currentProductType in Enum.GetValues(typeof(ProductTypes)))
                    {
                        if (currentProductType.ToString().Equals(templateBackendName))
                        {
                            isStandard = true;
                        }
                    }
                    break;
                case TemplateTypes.WindowSet:
                    foreach (WindowTypes currentWindowType in Enum.GetValues(typeof(WindowTypes)))
                    {
                        if (currentWindowType.ToString().Equals(templateBackendName))
                        {
                            isStandard = true;
                        }
                    }
                    break;
                case TemplateTypes.ProductComponent:
                    foreach (ProductConfigurations currentProductConfiguration in Enum.GetValues(typeof(ProductConfigurations)))
                    {
                        if (currentProductConfiguration.ToString().Equals(templateBackendName))
                        {
                            isStandard = true;
                        }
                    }
                    break;
                case TemplateTypes.SubUnitTemplate:
                    foreach (SubUnitTypes currentSubUnitType in Enum.GetValues(typeof(SubUnitTypes)))
                    {
                        if (currentSubUnitType.ToString().Equals(templateBackendName))
                        {
                            isStandard = true;
                        }
                    }
                    break;
            }
            return isStandard;
        }

        #endregion

        #region Template methods

        /// <summary>
        /// Returns false without touching the database when the connection string is empty.
        /// Otherwise the next ID is the largest stored ID for the type plus one. Standard templates
        /// look only below 50000, and custom templates other than windows and series families are
        /// raised to at least 50000. It then derives WID and WSID from the ID, inserts the row, and
        /// links the series family if one is set. After the connection closes it registers the
        /// window and window set, and their results replace the result of the insert.
        /// </summary>
        public bool AddTemplateRecord(Template oTemplate)
        {
            if (!this.ValidPPConnectionString())
                return false;

            bool bSuccess = false;

            string sInsertCommand = "INSERT INTO Templates (Type, ID, BackendName, DisplayName, WID, WSID, Active, ProfileSeriesBackendName, ImageLocation) ";
            // This clause is appended only for standard templates, so their next ID comes from IDs
            // below 50000. For example, with stored IDs 12 and 50001 a standard template gets 13,
            // while a custom Product gets 50002.
            string sWhereClause = " WHERE Type = @TemplateType AND ID < 50000";
            string sMaxCommand = "SELECT MAX(ID) AS MaxID FROM Templates WHERE Type = @TemplateType";
            sInsertCommand += "VALUES (@Type, @ID, @BackendName, @DisplayName, @WID, @WSID, @Active, @ProfileSeriesBackendName, @ImageLocation) ";

            using (SqlConnection oConnection = new SqlConnection(m_sPPlusConnectionString)) {
                oConnection.Open();

                bool isStandard = this.IsStandardTemplate(oTemplate.Type, oTemplate.BackendName);

                int nMaxID = 0;

                using (SqlCommand oMaxCommand = new SqlCommand(sMaxCommand, oConnection))
                {
                    oMaxCommand.Parameters.AddWithValue("TemplateType", (int)oTemplate.Type);
                    if (isStandard) {
                        oMaxCommand.CommandText += sWhereClause;
                    }

                    // With no rows of this type, MAX returns DBNull, so nMaxID stays 0 and the
                    // first template of a type gets ID 1, or 50000 when the floor below applies.
                    object oMaxIDReturn = oMaxCommand.ExecuteScalar();
                    if (oMaxIDReturn == null || oMaxIDReturn == DBNull.Value)
                        oMaxIDReturn = 0;
                    else
                        nMaxID = (int)oMaxIDReturn;

                    nMaxID++;

                    // Custom templates other than windows and series families start at ID 50000.
                    if (!isStandard && oTemplate.Type != TemplateTypes.Window && oTemplate.Type != TemplateTypes.SeriesFamily && nMaxID < 50000)
                    {
                        nMaxID = 50000;
                    }
                }
                // The ID is written onto the caller's template before the insert, so it stays
                // changed even if the insert fails.
                oTemplate.ID = nMaxID;

                // Offsets keep the derived numbers of the different types apart. Window adds
                // 100000, Product 200000, and WindowSet 300000 to both WID and WSID.
                // ProductComponent adds 400000 to WSID only, and SubUnitTemplate adds 600000. For
                // example, a custom Product with ID 50000 gets WID "250000", and a window with ID
                // 5 gets "100005". SeriesFamily and any unlisted type keep whatever WID and WSID
                // they came in with.
                switch (oTemplate.Type)
                {
                    case TemplateTypes.Window:
                        oTemplate.WID = Convert.ToString(100000 + nMaxID);
                        break;
                    case TemplateTypes.Product:
                        oTemplate.WID = Convert.ToString(200000 + nMaxID);
                        break;
                    case TemplateTypes.WindowSet:
                        // Window Sets are also Windows
                        oTemplate.WID = Convert.ToString(300000 + nMaxID);
                        oTemplate.WSID = oTemplate.WID;
                        break;
                    case TemplateTypes.ProductComponent:
                        oTemplate.WSID = Convert.ToString(400000 + nMaxID);
                        break;
                    case TemplateTypes.SubUnitTemplate:
                        oTemplate.WID = Convert.ToString(600000 + nMaxID);
                        break;
                    case TemplateTypes.SeriesFamily:
                        // Series family - no extra processing needed
                        break;
                }

                using (SqlCommand oCommand = new SqlCommand(sInsertCommand, oConnection))
                {
                    oCommand.Parameters.AddWithValue("@Type", (int)oTemplate.Type);
                    oCommand.Parameters.AddWithValue("@ID", oTemplate.ID);
                    oCommand.Parameters.AddWithValue("@BackendName", oTemplate.BackendName);
                    oCommand.Parameters.AddWithValue("@DisplayName", oTemplate.DisplayName);

                    // Null or empty WID is stored as SQL NULL. A non-numeric WID that came in
                    // unchanged would make Convert.ToInt32 throw FormatException.
                    if (!String.IsNullOrEmpty(oTemplate.WID))
                    {
                        oCommand.Parameters.AddWithValue("@WID", Convert.ToInt32(oTemplate.WID));
                    }
                    else
                    {
                        oCommand.Parameters.AddWithValue("@WID", DBNull.Value);
                    }

                    if (!String.IsNullOrEmpty(oTemplate.WSID))
                    {
                        oCommand.Parameters.AddWithValue("@WSID", Convert.ToInt32(oTemplate.WSID));
                    }
                    else
                    {
                        oCommand.Parameters.AddWithValue("@WSID", DBNull.Value);
                    }

                    oCommand.Parameters.AddWithValue("@Active", oTemplate.Active);

                    if (!String.IsNullOrEmpty(oTemplate.ProfileSeriesBackendName))
                    {
                        oCommand.Parameters.AddWithValue("@ProfileSeriesBackendName", oTemplate.ProfileSeriesBackendName);
                    }
                    else
                    {
                        oCommand.Parameters.AddWithValue("@ProfileSeriesBackendName", DBNull.Value);
                    }

                    if (!String.IsNullOrEmpty(oTemplate.ImagePath))
                    {
                        //Use the location of the image, or none is set.
                        oCommand.Parameters.AddWithValue("@ImageLocation", oTemplate.ImagePath);
                    }
                    else
                    {
                        oCommand.Parameters.AddWithValue("@ImageLocation", DBNull.Value);
                    }

                    // Success means exactly one row was inserted.
                    int iRowsAffected = oCommand.ExecuteNonQuery();
                    if (iRowsAffected == 1)
                        bSuccess = true;
                }

                // If the template is part of a series family, we need to add it to the SeriesToSeriesFamily table as well.
                if (oTemplate.SeriesFamilyID.HasValue)
                {
                    // The new template ID is sent as the SeriesID. This runs whether or not the
                    // insert above succeeded.
                    using (SqlCommand oCommand = new SqlCommand("SaveSeriesToSeriesFamily", oConnection)) {
                        oCommand.CommandType = CommandType.StoredProcedure;
                        oCommand.Parameters.AddWithValue("@SeriesID", oTemplate.ID);
                        oCommand.Parameters.AddWithValue("@SeriesFamilyID", oTemplate.SeriesFamilyID);
                        oCommand.ExecuteNonQuery();
                    }
                }
            }
             
             // AddWindow's result overwrites bSuccess. For a WindowSet, which has both numbers,
             // AddWindowSet overwrites it again, so the return value reflects the last call made.
             if (oTemplate.WID != null && oTemplate.WID.Length > 0)
             {
                 bSuccess = this.AddWindow(int.Parse(oTemplate.WID), oTemplate.BackendName, (int)oTemplate.Type);
             }

             if (oTemplate.WSID != null && oTemplate.WSID.Length > 0)
             {
                 bSuccess = this.AddWindowSet(int.Parse(oTemplate.WSID), oTemplate.BackendName, (int)oTemplate.Type);
             }

            return bSuccess;
        }

        /// <summary>
        /// Deletes the Templates row by type and ID, and reports success only when exactly one row
        /// went. After a successful delete, a series family loses all its series links and a window
        /// loses its own link. Once the connection is closed, the window and window set numbers are
        /// deleted as well. Those calls run even when the row delete failed, and their results are
        /// ignored.
        /// </summary>
        public bool DeleteTemplateRecord(Template oTemplate)
        {
            string sCommand;

            if (!this.ValidPPConnectionString())
                return false;

            bool bSuccess = false;

            using (SqlConnection oConnection = new SqlConnection(m_sPPlusConnectionString))
            {
                StringBuilder oSQLCommandText = new StringBuilder();
                // The SQL text is built only from integer values, so it contains nothing but
                // digits and a possible minus sign besides the fixed words.
                oSQLCommandText.Append("DELETE FROM Templates WHERE Templates.Type = ");
                oSQLCommandText.Append(((int)oTemplate.Type).ToString());
                oSQLCommandText.Append(" AND Templates.ID = ");
                oSQLCommandText.Append(oTemplate.ID.ToString());
                oSQLCommandText.Append(";");

                sCommand = oSQLCommandText.ToString();


                oConnection.Open();
                using (SqlCommand oCommand = new SqlCommand(sCommand, oConnection))
                {
                    int iRowsAffected = oCommand.ExecuteNonQuery();
                    if (iRowsAffected == 1)
                        bSuccess = true;
                }

                // The single & evaluates both boolean operands but gives the same result as &&.
                if (oTemplate.Type == TemplateTypes.SeriesFamily & bSuccess)
                {
                    sCommand = "DELETE FROM SeriesToSeriesFamily WHERE SeriesFamilyID = " + oTemplate.ID.ToString();
                    using (SqlCommand oCommand = new SqlCommand(sCommand, oConnection))
                    {
                        oCommand.ExecuteNonQuery();
                    }
                }
                if (oTemplate.Type == TemplateTypes.Window & bSuccess)
                {
                    sCommand = "DELETE FROM SeriesToSeriesFamily WHERE SeriesID = " + oTemplate.ID.ToString();
                    using (SqlCommand oCommand = new SqlCommand(sCommand, oConnection))
                    {
                        oCommand.ExecuteNonQuery();
                    }
                }
            }

            if (oTemplate.WID != null && oTemplate.WID.Length > 0)
            {
                this.DeleteWindow(int.Parse(oTemplate.WID));
            }

            if (oTemplate.WSID != null && oTemplate.WSID.Length > 0)
            {
                this.DeleteWindowSet(int.Parse(oTemplate.WSID));
            }

            return bSuccess;
        }

        /// <summary>
        /// This function allows the caller to update a template record.
        /// </summary>
        public bool UpdateTemplateRecord(Template oTemplate)
        {
            // Returns false for an empty connection string or a null template before any query
            // runs.
            if (!this.ValidPPConnectionString() || oTemplate == null)
                return false;

            var oDataSet = new DataSet();
            DataRow oDataRow;

            String sSQLCommand;

            bool bSuccess = false;
            bool bBackendNameChange = false;
            bool bDisplayNameChange = false;

            // SqlCommandBuilder derives the UPDATE statement from this SELECT, so the Templates
            // result must include key column information or Update throws
            // InvalidOperationException.
            sSQLCommand = "SELECT * FROM Templates WHERE Templates.Type = " + ((int)oTemplate.Type).ToString() + " AND Templates.ID = " + oTemplate.ID.ToString();

            using (var oConnection = new SqlConnection(m_sPPlusConnectionString))
            using (var oCommand = new SqlCommand(sSQLCommand, oConnection))
            using (var oAdapter = new SqlDataAdapter(oCommand))
            using (var oCommandBuilder = new SqlCommandBuilder(oAdapter))
            {
                // Set the command type
                oCommand.CommandType = CommandType.Text;
                // Fill opens the closed connection itself and closes it again, which is why the
                // series family code below must call Open explicitly.
                oAdapter.Fill(oDataSet);

                if (oDataSet.Tables != null
                    && oDataSet.Tables.Count > 0
                    && oDataSet.Tables[0].Rows != null
                    && oDataSet.Tables[0].Rows.Count > 0 )
                {
                    oDataRow = oDataSet.Tables[0].Rows[0];

                    // The change flags compare against the stored values before they are
                    // overwritten. A stored DBNull reads as an empty string through ToString.
                    bBackendNameChange = oTemplate.BackendName != oDataRow["BackendName"].ToString();
                    bDisplayNameChange = oTemplate.DisplayName != oDataRow["DisplayName"].ToString();

                    oDataRow["BackendName"] = oTemplate.BackendName;
                    oDataRow["DisplayName"] = oTemplate.DisplayName;

                    // Only Active is checked for existence. ProfileSeriesBackendName and
                    // ImageLocation are written unconditionally, so the row must contain those
                    // columns, or the indexer throws ArgumentException.
                    if (oDataRow.Table.Columns.Contains("Active"))
                    {
                        oDataRow["Active"] = oTemplate.Active;
                    }

                    if (string.IsNullOrEmpty(oTemplate.ProfileSeriesBackendName))
                    {
                        oDataRow["ProfileSeriesBackendName"] = System.DBNull.Value;
                    }
                    else
                    {
                        oDataRow["ProfileSeriesBackendName"] = oTemplate.ProfileSeriesBackendName;
                    }

                    if (!String.IsNullOrEmpty(oTemplate.ImagePath))
                    {
                        //Use the location of the image, or none is set.
                        oDataRow["ImageLocation"] = oTemplate.ImagePath;
                    }
                    else
                    {
                        oDataRow["ImageLocation"] = DBNull.Value;
                    }

                    // Update sends the modified row through the generated command and returns the
                    // number of rows it changed.
                    int iRowsAffected = oAdapter.Update(oDataSet);
                    if (iRowsAffected == 1)
                        bSuccess = true;
                }

                // If this is a window template we also have to save the window template's relationship with its series family
                if (oTemplate.Type == TemplateTypes.Window)
                {
                    if (oTemplate.SeriesFamilyID.HasValue)
                    {
                        using (SqlCommand saveSeriesToSeriesFamilyCommand = new SqlCommand("SaveSeriesToSeriesFamily", oConnection))
                        {
                            // Only one of the two branches runs, so the connection that Fill left
                            // closed is opened exactly once.
                            oConnection.Open();
                            saveSeriesToSeriesFamilyCommand.CommandType = CommandType.StoredProcedure;
                            saveSeriesToSeriesFamilyCommand.Parameters.AddWithValue("@SeriesID", oTemplate.ID);
                            saveSeriesToSeriesFamilyCommand.Parameters.AddWithValue("@SeriesFamilyID", oTemplate.SeriesFamilyID);
                            saveSeriesToSeriesFamilyCommand.ExecuteNonQuery();
                        }
                    }
                    else
                    {
                        using (SqlCommand deleteSeriesToSeriesFamilyCommand = new SqlCommand("DELETE FROM SeriesToSeriesFamily WHERE SeriesID = @SeriesID", oConnection))
                        {
                            oConnection.Open();
                            deleteSeriesToSeriesFamilyCommand.Parameters.AddWithValue("@SeriesID", oTemplate.ID);
                            deleteSeriesToSeriesFamilyCommand.ExecuteNonQuery();
                        }
                    }
                }
            }

            // Window and window set names are renamed only after a successful row update with a
            // changed backend name. Each result overwrites bSuccess, and
            // FixCallSizesAfterTemplateNameChange runs whatever those results were.
            if (bSuccess && bBackendNameChange)
            {
                if (oTemplate.WID != null && oTemplate.WID.Length > 0)
                {
                    bSuccess = this.UpdateWindow(int.Parse(oTemplate.WID), oTemplate.BackendName);
                }

                if (oTemplate.WSID != null && oTemplate.WSID.Length > 0)
                {
                    bSuccess = this.UpdateWindowSet(int.Parse(oTemplate.WSID), oTemplate.BackendName);
                }
                FixCallSizesAfterTemplateNameChange(oTemplate);
            }

            // bDisplayNameChange can only be true when a stored row was found, but the BOM fix
            // runs even if the adapter update itself did not report exactly one row.
            if (bDisplayNameChange)
            {
                FixBOMAfterTemplateDisplayNameChange(oTemplate);
            }

            return bSuccess;
        }

        /// <summary>
        /// This function returns all the templates in the database.
        /// </summary>
        /// <returns></returns>
        public TemplateList GetAllTemplates()
        {
            return this.GetMatchingTemplates(String.Empty, null);
        }
        #endregion
    }

}
