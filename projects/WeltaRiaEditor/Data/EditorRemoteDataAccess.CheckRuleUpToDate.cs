/*
 * Reads and writes rule and editor settings in the PPlus database through
 * m_sPPlusConnectionString, where each public method opens its own connection, runs one stored
 * procedure or SQL statement, and maps the first column of the result into a plain value or
 * object. Template settings round-trip as name/value rows: saving writes bool.ToString() text that
 * the reading side parses back, and it also accepts "1". RuleLoadParameters ties a RuleLoadCases
 * value to the one identifier that case needs, with its constructors rejecting mismatched pairs.
 */
using ZALDETIA.ABL;
using ZALDETIA.ABL.SymbolLogic;
using ZALDETIA.LogicSheets;
using ZALDETIA.LogicSheetsRaptorDB;
using PKTools;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Returns the boolean in the first column of the stored procedure's first row, or false
        /// when it returns no row, so an empty result reads as not up to date.
        /// </summary>
        public bool CheckRuleUpToDate(int ruleID, decimal ruleOrder, int parentID)
        {
            bool valid = false;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("CheckRuleUpToDate", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@RuleID", ruleID);
                    cmd.Parameters.AddWithValue("@RuleOrder", ruleOrder);
                    cmd.Parameters.AddWithValue("@ParentID", parentID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                            valid = rdr.GetBoolean(0);
                    }
                }
            }
            return valid;
        }

        /// <summary>
        /// Starts at 1, which is returned when the procedure yields no row or a NULL first column.
        /// Otherwise the decimal is floored before conversion, so 4.7 gives 4. A value outside the
        /// int range makes Convert.ToInt32 throw OverflowException.
        /// </summary>
        public int GetNextAvailableRuleOrderForGroup(int groupID, int ruleListID)
        {
            int ruleOrder = 1;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetNextAvailableRuleOrderForGroup", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@GroupID", groupID);
                    cmd.Parameters.AddWithValue("@RuleListID", ruleListID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read() && !rdr.IsDBNull(0))
                            ruleOrder = Convert.ToInt32(Math.Floor(rdr.GetDecimal(0)));
                    }
                }
            }
            return ruleOrder;
        }
        #region Template Settings

        //Need a series of named settings so the user can define what they want the editor to do
        public TemplateSettings GetTemplateSettings()
        {
            // Settings with no row in the table keep whatever value the TemplateSettings
            // constructor gave them.
            TemplateSettings settings = new TemplateSettings();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                string sql = "SELECT Name, Value FROM TemplateSettings";
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        // Rows whose Name matches no case are skipped, and if a name appears twice
                        // the later row read wins. A NULL Value makes GetString throw.
                        while (rdr.Read())
                        {
                            switch (rdr.GetString(0))
                            {
                                case "LoadAllVirtualFunctionsOnNoneAvailable":
                                    settings.LoadAllVirtualFunctionsOnNoneAvailable = ParseTemplateSettingAsBoolean(rdr.GetString(1));
                                    break;
                                case "ComplexGCPreferences":
                                    settings.ComplexGCPreferences = ParseTemplateSettingAsBoolean(rdr.GetString(1));
                                    break;
                                case "SubUnitConditionUsesUnitGrilles":
                                    settings.SubUnitConditionUsesUnitGrilles = ParseTemplateSettingAsBoolean(rdr.GetString(1));
                                    break;
                            }
                        }
                    }
                }
            }
            return settings;
        }

        /// <summary>
        /// TryParse accepts "True" or "false" in any letter case. Any other text is true only if it
        /// is exactly "1", so "0", "yes", empty text and null all give false.
        /// </summary>
        private bool ParseTemplateSettingAsBoolean(string value)
        {
            //Try to parse the value and if it fails assume a 1 or 0 has been stored
            bool result;
            if (!Boolean.TryParse(value, out result))
                result = (value == "1");
            return result;
        }

        /// <summary>
        /// Each setting is saved by its own command on the shared open connection, with no
        /// transaction here, so a failure partway leaves the earlier settings already written.
        /// </summary>
        public void SaveTemplateSettings(TemplateSettings settingsToSave)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // bool.ToString() stores "True" or "False", which ParseTemplateSettingAsBoolean
                // reads back through TryParse.
                SaveTemplateSetting(conn, "LoadAllVirtualFunctionsOnNoneAvailable", settingsToSave.LoadAllVirtualFunctionsOnNoneAvailable.ToString());
                SaveTemplateSetting(conn, "ComplexGCPreferences", settingsToSave.ComplexGCPreferences.ToString());
                SaveTemplateSetting(conn, "SubUnitConditionUsesUnitGrilles", settingsToSave.SubUnitConditionUsesUnitGrilles.ToString());
            }
        }

        private void SaveTemplateSetting(SqlConnection pplusConn, string name, string value)
        {
            // The statement updates the row with this Name and inserts a new row only when
            // @@ROWCOUNT shows that no row matched.
            string sqlUpdate = "UPDATE TemplateSettings SET Value=@value WHERE Name=@name " +
                                "IF @@ROWCOUNT = 0 " +
                                "INSERT INTO TemplateSettings(Name, Value) VALUES (@name, @value)";
            using (SqlCommand cmd = new SqlCommand(sqlUpdate, pplusConn))
            {
                cmd.Parameters.AddWithValue("@name", name);
                cmd.Parameters.AddWithValue("@value", value);
                cmd.ExecuteNonQuery();
            }
        }
        #endregion

        #region Rule Relationship Management

        /// <summary>
        /// Returns the IDs of the direct children of parentID, sorted by RuleOrder, or an empty
        /// list when there are none.
        /// </summary>
        public List<int> GetChildRuleIDs(int parentID)
        {
            List<int> childRuleIDs = new List<int>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                string sqlString = "SELECT RuleID FROM Rules WHERE ParentID=@ParentID ORDER BY RuleOrder";
                using (SqlCommand cmd = new SqlCommand(sqlString, conn))
                {
                    cmd.Parameters.AddWithValue("ParentID", parentID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            childRuleIDs.Add(rdr.GetInt32(0));
                        }
                    }
                }
            }
            return childRuleIDs;
        }

        #endregion

        private enum RuleLoadCases
        {
            SingleRule,
            RuleList,
            RuleListsByType
        }

        /// <summary>
        /// Carries the identifier for one load case: a rule ID for SingleRule, a rule list ID for
        /// RuleList, or a SimpleRuleTypes value for RuleListsByType.
        /// </summary>
        private class RuleLoadParameters
        {
            #region Properties
            public int? RuleID { get; private set; }

            private int? _ruleListID;
            public int? RuleListID
            {
                get { return _ruleListID; }
                set
                {
                    // Assignment is allowed only when Case is SingleRule, and any other case
                    // throws. The RuleList constructor sets the backing field directly, bypassing
                    // this check.
                    if (Case != RuleLoadCases.SingleRule)
                        throw new InvalidOperationException();
                    _ruleListID = value;
                }
            }

            private SimpleRuleTypes? _ruleListType;
            public SimpleRuleTypes? RuleListType
            {
                get { return _ruleListType; }
                set
                {
                    // When Case is RuleListsByType, assigning a value different from the current
                    // one throws, while reassigning the same value passes. In other cases any
                    // value is stored.
                    if (_ruleListType != value && Case == RuleLoadCases.RuleListsByType)
                        throw new InvalidOperationException();
                    _ruleListType = value;
                }
            }

            public RuleLoadCases Case { get; private set; }
            #endregion

            #region Constructors
            /// <summary>
            /// Only SingleRule and RuleList are accepted, and RuleListsByType throws
            /// ArgumentException because it needs a type rather than an int.
            /// </summary>
            public RuleLoadParameters(RuleLoadCases rlc, int id)
            {
                Case = rlc;
                switch (rlc)
                {
                    case RuleLoadCases.SingleRule:
                        RuleID = id;
                        break;
                    case RuleLoadCases.RuleList:
                        _ruleListID = id;
                        break;
                    default:
                        throw new ArgumentException();
                }
            }

            /// <summary>
            /// Only RuleListsByType is accepted here, and any other case throws ArgumentException.
            /// </summary>
            public RuleLoadParameters(RuleLoadCases rlc, SimpleRuleTypes type)
            {
                Case = rlc;
                if (rlc == RuleLoadCases.RuleListsByType)
                    _ruleListType = type;
                else
                    throw new ArgumentException();
            }
            #endregion
        }
    }

    internal static class DataAccessExtensions
    {
        /// <summary>
        /// Maps true to 1 and false to 0, matching the numeric form of a SQL bit value.
        /// </summary>
        public static int ToBit(this bool value)
        {
            return (value ? 1 : 0);
        }
    }
}
