using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// The RuleList rows of the load case: the list holding the single rule, the one list, or
        /// every list of the type (the columns as GetRuleListID writes them).
        /// </summary>
        private static List<RuleListDetails> LoadFromRuleList(SqlConnection connection, RuleLoadParameters rlp)
        {
            List<RuleListDetails> ret = new List<RuleListDetails>();
            using (var cmd = connection.CreateCommand())
            {
                string query = "SELECT RuleListID, RuleType, PriceBookID, ParametricID, AssemblyID FROM RuleList WITH (NOLOCK)";
                switch (rlp.Case)
                {
                    case RuleLoadCases.SingleRule:
                        query += " WHERE RuleListID IN (SELECT RuleListID FROM Rules WHERE RuleID = @RuleID)";
                        cmd.Parameters.Add("@RuleID", SqlDbType.Int).Value = rlp.RuleID.Value;
                        break;
                    case RuleLoadCases.RuleList:
                        query += " WHERE RuleListID = @RuleListID";
                        cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                        break;
                    case RuleLoadCases.RuleListsByType:
                        query += " WHERE RuleType = @RuleListType";
                        cmd.Parameters.Add("@RuleListType", SqlDbType.Int).Value = (int)rlp.RuleListType.Value;
                        break;
                    default:
                        throw new NotImplementedException();
                }
                cmd.CommandText = query;
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        ret.Add(new RuleListDetails
                        {
                            RuleListID = Convert.ToInt32(rd["RuleListID"]),
                            RuleType = (SimpleRuleTypes)Convert.ToInt32(rd["RuleType"]),
                            PriceBookID = Convert.ToInt32(rd["PriceBookID"]),
                            ParametericID = Convert.ToInt32(rd["ParametricID"]),
                            BomTargetID = rd["AssemblyID"] == DBNull.Value ? -1 : Convert.ToInt32(rd["AssemblyID"])
                        });
                    }
                }
            }
            return ret;
        }

        // Not yet written: the actions and conditions of every action and condition type (issue 23).
        private void LoadFromRuleActions(SqlConnection connection, RuleLoadParameters rlp, Dictionary<int, RuleDefinition> rulesByID, RuleSupportRecords supportingRecords)
        {
            throw new NotImplementedException();
        }

        private void LoadFromRuleConditions(SqlConnection connection, RuleLoadParameters rlp, RuleDefinitionList rules, RuleSupportRecords supportingRecords)
        {
            throw new NotImplementedException();
        }
    }
}
