using System;
using System.Data;
using System.Data.SqlClient;

namespace PKToolsDataAccess
{
    using WeltaRiaEditor;

    /// <summary>
    /// The rest of the PK tools' shared SQL: rule list IDs, NFRC ratings, call size group answers,
    /// the QA/GC preference tables and lookup column questions. Table and column names that no
    /// query in the tree shows are taken from the callers' own words (see the README).
    /// </summary>
    internal static partial class PKToolsDataAccess
    {
        /// <summary>The rule list of the type, price book, parametric and BOM target; a new one when none is found and generate is true, else 0.</summary>
        internal static int GetRuleListID(SqlConnection conn, SimpleRuleTypes ruleType, int priceBookID, int parametricID, int assemblyID, int partID,
            int assmInstrID, int partInstrID, int routingCodeID, bool generateNewRuleList)
        {
            const string where = "RuleType = @RuleType AND PriceBookID = @PriceBookID AND ParametricID = @ParametricID AND AssemblyID = @AssemblyID AND PartID = @PartID " +
                "AND InstructionID = @InstructionID AND PartInstructionID = @PartInstructionID AND RoutingCodeID = @RoutingCodeID";
            using (SqlCommand cmd = new SqlCommand("SELECT TOP 1 RuleListID FROM RuleList WHERE " + where, conn))
            {
                cmd.Parameters.AddWithValue("@RuleType", (int)ruleType);
                cmd.Parameters.AddWithValue("@PriceBookID", priceBookID);
                cmd.Parameters.AddWithValue("@ParametricID", parametricID);
                cmd.Parameters.AddWithValue("@AssemblyID", assemblyID);
                cmd.Parameters.AddWithValue("@PartID", partID);
                cmd.Parameters.AddWithValue("@InstructionID", assmInstrID);
                cmd.Parameters.AddWithValue("@PartInstructionID", partInstrID);
                cmd.Parameters.AddWithValue("@RoutingCodeID", routingCodeID);
                object found = cmd.ExecuteScalar();
                if (found != null && found != DBNull.Value)
                    return Convert.ToInt32(found);
                if (!generateNewRuleList)
                    return 0;
                cmd.CommandText = "INSERT INTO RuleList (RuleType, PriceBookID, ParametricID, AssemblyID, PartID, InstructionID, PartInstructionID, RoutingCodeID) OUTPUT INSERTED.RuleListID " +
                    "VALUES (@RuleType, @PriceBookID, @ParametricID, @AssemblyID, @PartID, @InstructionID, @PartInstructionID, @RoutingCodeID)";
                return Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        /// <summary>True when the dynamic NFRC ratings table exists and holds ratings; dynamicTableExists tells whether it exists.</summary>
        internal static bool UseDynamicNFRCRatings(SqlConnection conn, out bool dynamicTableExists)
        {
            bool hasRatings, staticTableExists;
            return UseDynamicNFRCRatings(conn, out dynamicTableExists, out hasRatings, out staticTableExists);
        }

        /// <summary>True when the dynamic NFRC ratings table exists and holds ratings, with what was found of each table.</summary>
        internal static bool UseDynamicNFRCRatings(SqlConnection conn, out bool dynamicTableExists, out bool dynamicTableHasRatings, out bool staticTableExists)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT CASE WHEN OBJECT_ID('dbo.NFRCRatingsDynamic') IS NULL THEN 0 ELSE 1 END, CASE WHEN OBJECT_ID('dbo.NFRCRatings') IS NULL THEN 0 ELSE 1 END", conn))
            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                dr.Read();
                dynamicTableExists = Convert.ToInt32(dr[0]) == 1;
                staticTableExists = Convert.ToInt32(dr[1]) == 1;
            }
            dynamicTableHasRatings = false;
            if (dynamicTableExists)
            {
                using (SqlCommand cmd = new SqlCommand("SELECT COUNT(*) FROM NFRCRatingsDynamic WHERE IGNORE = 0", conn))
                {
                    dynamicTableHasRatings = Convert.ToInt32(cmd.ExecuteScalar()) > 0;
                }
            }
            return dynamicTableExists && dynamicTableHasRatings;
        }

        /// <summary>The ID of the CPD manufacturer identifier in its NFRCRatingsUnique table, 0 when it isn't there.</summary>
        internal static int GetCPDManufacturerIdentifierID(SqlConnection conn, string cpdManufacturerIdentifier)
        {
            return GetUniqueNFRCValueID(conn, "CPDManufacturerIdentifier", cpdManufacturerIdentifier);
        }

        /// <summary>The ID of the CPD IA code in its NFRCRatingsUnique table, 0 when it isn't there.</summary>
        internal static int GetCPDIACodeID(SqlConnection conn, string code)
        {
            return GetUniqueNFRCValueID(conn, "CPDIACode", code);
        }

        private static int GetUniqueNFRCValueID(SqlConnection conn, string baseName, string value)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT TOP 1 ID FROM NFRCRatingsUnique" + baseName + " WHERE " + baseName + " = @Value", conn))
            {
                cmd.Parameters.AddWithValue("@Value", (object)value ?? DBNull.Value);
                object found = cmd.ExecuteScalar();
                return found == null || found == DBNull.Value ? 0 : Convert.ToInt32(found);
            }
        }

        /// <summary>Whether the window sets of the call size group use the call size grid.</summary>
        internal static bool UpdateWindowsetCallSizeGroupAnswers(SqlConnection conn, int groupID, bool usesCallSizeGrid)
        {
            return UpdateCallSizeGroupAnswers(conn, "WindowSets", groupID, usesCallSizeGrid);
        }

        /// <summary>Whether the windows of the call size group use the call size grid.</summary>
        internal static bool UpdateWindowCallSizeGroupAnswers(SqlConnection conn, int groupID, bool usesCallSizeGrid)
        {
            return UpdateCallSizeGroupAnswers(conn, "Windows", groupID, usesCallSizeGrid);
        }

        private static bool UpdateCallSizeGroupAnswers(SqlConnection conn, string table, int groupID, bool usesCallSizeGrid)
        {
            using (SqlCommand cmd = new SqlCommand("UPDATE " + table + " SET UsesCallSizeGrid = @UsesCallSizeGrid WHERE CallSizeGroupID = @CallSizeGroupID", conn))
            {
                cmd.Parameters.AddWithValue("@UsesCallSizeGrid", usesCallSizeGrid);
                cmd.Parameters.AddWithValue("@CallSizeGroupID", groupID);
                cmd.ExecuteNonQuery();
                return true;
            }
        }

        /// <summary>The window QA/GC preferences (or the other rows when preferences is false) with IDs between the two values, -1 for no bound.</summary>
        internal static DataTable GetWindowQAGCPref(SqlConnection conn, bool preferences, int greaterThanValue, int lessThanValue, SqlTransaction tran)
        {
            return GetGCPref(conn, "WindowQAGCPreferences", preferences, greaterThanValue, lessThanValue, tran);
        }

        internal static DataTable GetWrappingQAGCPref(SqlConnection conn, bool preferences)
        {
            return GetGCPref(conn, "WrappingQAGCPreferences", preferences, -1, -1, null);
        }

        internal static DataTable GetGrilleAppQAGCPref(SqlConnection conn, bool preferences, SqlTransaction tran)
        {
            return GetGCPref(conn, "GrilleAppQAGCPreferences", preferences, -1, -1, tran);
        }

        internal static DataTable GetGrilleAppGCPref(SqlConnection conn, bool preferences, SqlTransaction tran)
        {
            return GetGCPref(conn, "GrilleAppGCPreferences", preferences, -1, -1, tran);
        }

        internal static DataTable GetGrillePatternGCPref(SqlConnection conn, bool preferences, SqlTransaction tran)
        {
            return GetGCPref(conn, "GrillePatternGCPreferences", preferences, -1, -1, tran);
        }

        private static DataTable GetGCPref(SqlConnection conn, string table, bool preferences, int greaterThanValue, int lessThanValue, SqlTransaction tran)
        {
            string sql = "SELECT * FROM " + table + " WHERE Preference = @Preference";
            if (greaterThanValue >= 0)
                sql += " AND ID > @GreaterThan";
            if (lessThanValue >= 0)
                sql += " AND ID < @LessThan";
            using (SqlCommand cmd = new SqlCommand(sql + " ORDER BY ID", conn, tran))
            {
                cmd.Parameters.AddWithValue("@Preference", preferences);
                cmd.Parameters.AddWithValue("@GreaterThan", greaterThanValue);
                cmd.Parameters.AddWithValue("@LessThan", lessThanValue);
                DataTable table_ = new DataTable(table);
                using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                {
                    da.Fill(table_);
                }
                return table_;
            }
        }

        /// <summary>The generic question IDs of the grille type, grille pattern and grille question group; empty when not set.</summary>
        internal static void GetGroupQuestionIDs(SqlConnection conn, out string grilleTypeGQID, out string grillePatternGQID, out string grilleQuestionGroupGQID)
        {
            grilleTypeGQID = grillePatternGQID = grilleQuestionGroupGQID = "";
            using (SqlCommand cmd = new SqlCommand("SELECT TOP 1 GrilleTypeGQID, GrillePatternGQID, GrilleQuestionGroupGQID FROM GroupQuestionIDs", conn))
            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                if (dr.Read())
                {
                    grilleTypeGQID = dr["GrilleTypeGQID"].ToString();
                    grillePatternGQID = dr["GrillePatternGQID"].ToString();
                    grilleQuestionGroupGQID = dr["GrilleQuestionGroupGQID"].ToString();
                }
            }
        }

        /// <summary>A simple rule question for a lookup table column; its new ID is written back to it.</summary>
        internal static void AddSimpleRuleQuestionForLookupColumn(SqlConnection conn, SimpleRuleQuestion srq)
        {
            using (SqlCommand cmd = new SqlCommand("INSERT INTO SimpleRuleQuestions (Type, GenericIntID, QuestionName) OUTPUT INSERTED.ID VALUES (@Type, @GenericIntID, @QuestionName)", conn))
            {
                cmd.Parameters.AddWithValue("@Type", (int)srq.Type);
                cmd.Parameters.AddWithValue("@GenericIntID", srq.GenericIntID);
                cmd.Parameters.AddWithValue("@QuestionName", (object)srq.QuestionName ?? DBNull.Value);
                srq.ID = Convert.ToInt32(cmd.ExecuteScalar());
            }
        }
    }
}
