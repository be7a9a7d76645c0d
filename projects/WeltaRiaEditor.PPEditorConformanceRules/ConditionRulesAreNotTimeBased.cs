/*
 * Reports each condition rule returned by the GetAllTimeBasedConditionRules stored procedure as a
 * conformance failure. The global Conforms overload reads every row into one message with a single
 * header and numbered entries, and passes only when the procedure returns no rows. The
 * window-group overload is not supported and always throws.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;

using WeltaRia;
using TormeVex;
using TormeVex.PKConformanceRules;


namespace WeltaRiaEditor.PPEditorConformanceRules
{
    class ConditionRulesAreNotTimeBased : ARunPKConformanceRule
    {
        #region Properties
        #region PKConformanceRule Properties

        public override PKEnvironment Environment { get; set; }

        public override PKConformanceRule ConformanceRule { get; set; }

        #endregion
        #endregion

        #region PKConformanceRule Method Overrides

        /// <summary>
        /// This conformance rule will be checking to see if the condition is time based.
        /// </summary>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;

            StringBuilder sb = new StringBuilder();

            using (SqlConnection connection = new SqlConnection(this.Environment.ParadigmPlusConnectionString))
            {
                // Get a list of all the rules that are time based conditions
                connection.Open();
                // The stored procedure does all the filtering, so every row it returns counts as
                // one failure.
                SqlCommand cmd = new SqlCommand("GetAllTimeBasedConditionRules", connection);
                cmd.CommandType = CommandType.StoredProcedure;
                using (SqlDataReader dataReader = cmd.ExecuteReader())
                {

                    if (dataReader.HasRows)
                    {
                        while (dataReader.Read())
                        {
                            // The builder is empty only before the first row is written, so the
                            // header appears once and only when at least one rule fails.
                            if (sb.Length == 0)
                            {
                                sb.AppendLine();
                                sb.AppendLine(string.Format(Strings.TheFollowingConditionsAreTimeBased));
                                sb.AppendLine(Strings.VisibleRuleGroupName);
                            }


                            // We have results
                            sb.AppendLine();
                            // The counter doubles as the error number shown, so entries are
                            // numbered 1, 2, 3 in reader order.
                            failedRecordCount = failedRecordCount + 1;
                            sb.AppendLine(string.Format(Strings.ErrorNumber, failedRecordCount.ToString()));
                            // Enum.Parse accepts either a member name or a numeric string from
                            // RuleListID; a name that matches no member throws ArgumentException
                            // and ends the check.
                            SimpleRuleTypes ruleType = (SimpleRuleTypes)Enum.Parse(typeof(SimpleRuleTypes), dataReader["RuleListID"].ToString());
                            sb.AppendLine("Rule Type: " + EnumUIStaticLibrary.GetLocalizedName(ruleType, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager));
                            // GroupName may be NULL, so its line is written only when a value
                            // exists; RuleID and Description are cast directly and are expected to
                            // hold values.
                            if (dataReader["GroupName"] != DBNull.Value)
                            {
                                sb.AppendLine(Strings.RuleGroupName + (string)dataReader["GroupName"]);
                            }
                            sb.AppendLine(Strings.RuleID + Convert.ToString((int)dataReader["RuleID"]));

                            sb.AppendLine((string)dataReader["Description"]);
                        }


                    }

                }
            }

            message = sb.ToString();

            return failedRecordCount == 0;
        }

        /// <summary>
        /// Method meant for a conformance rule type of window group. Stub not in use
        /// </summary>
        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        #endregion
    }
}
