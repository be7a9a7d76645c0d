using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The data access's own helpers that the pieces call and no piece holds, written from their
    /// callers over the tables the pieces' SQL names (Windows, WindowSets, Presets,
    /// CustomFunctionsIdentityID); values go in as parameters.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>A new template's window row: its ID, backend name and window type.</summary>
        private bool AddWindow(int windowID, string name, int windowType)
        {
            return ExecuteOnPPlus("INSERT INTO Windows (WindowID, Name, WindowType) VALUES (@ID, @Name, @Type)", windowID, name, windowType);
        }

        /// <summary>A new template's window set row: its ID and backend name (the template type has no column there).</summary>
        private bool AddWindowSet(int windowSetID, string name, int templateType)
        {
            return ExecuteOnPPlus("INSERT INTO WindowSets (WindowSetID, Name) VALUES (@ID, @Name)", windowSetID, name, null);
        }

        /// <summary>The window's name follows its template's backend name.</summary>
        private bool UpdateWindow(int windowID, string name)
        {
            return ExecuteOnPPlus("UPDATE Windows SET Name = @Name WHERE WindowID = @ID", windowID, name, null);
        }

        /// <summary>The window set's name follows its template's backend name.</summary>
        private bool UpdateWindowSet(int windowSetID, string name)
        {
            return ExecuteOnPPlus("UPDATE WindowSets SET Name = @Name WHERE WindowSetID = @ID", windowSetID, name, null);
        }

        /// <summary>True when the command wrote a row.</summary>
        private bool ExecuteOnPPlus(string sql, int id, string name, int? type)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.Parameters.AddWithValue("@ID", id);
                    cmd.Parameters.AddWithValue("@Name", name);
                    if (type.HasValue)
                        cmd.Parameters.AddWithValue("@Type", type.Value);
                    return cmd.ExecuteNonQuery() > 0;
                }
            }
        }

        /// <summary>
        /// Deletes the model's preset ranges and presets in the caller's command and transaction; the caller then
        /// writes the model with no preset list, and the save's clean-up drops the orphaned preset rows.
        /// </summary>
        private static void DeleteDoorModelPresets(int modelID, SqlCommand cmd)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@ModelID", modelID);
            cmd.CommandText = @"delete from DoorModelPresetRanges where DoorModelID = @ModelID;
delete from Presets where PresetListID = (select PresetListID from DoorModels where ID = @ModelID)";
            cmd.ExecuteNonQuery();
            cmd.Parameters.Clear();
        }

        /// <summary>
        /// The custom functions of the given types, in the price book when one is given (above 0),
        /// by name; with detailedMetaNeeded their descriptions too. The functions come from the
        /// table alone, so excludeLoadingFromResource changes nothing here.
        /// </summary>
        private static CustomFunctionList GetCustomFunctions(SqlConnection conn, List<CustomFunctionTypes> types, int priceBookID, bool detailedMetaNeeded, bool excludeLoadingFromResource)
        {
            CustomFunctionList result = new CustomFunctionList();
            if (types == null || types.Count == 0)
                return result;
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = conn;
                List<string> typeParameters = new List<string>();
                for (int i = 0; i < types.Count; i++)
                {
                    typeParameters.Add("@Type" + i);
                    cmd.Parameters.AddWithValue("@Type" + i, Convert.ToInt32(types[i]));
                }
                string sql = "SELECT ID, Name, Type, PricebookID" + (detailedMetaNeeded ? ", Description" : "") +
                    " FROM CustomFunctionsIdentityID WHERE Type IN (" + string.Join(", ", typeParameters) + ")";
                if (priceBookID > 0)
                {
                    sql += " AND PricebookID = @PriceBookID";
                    cmd.Parameters.AddWithValue("@PriceBookID", priceBookID);
                }
                cmd.CommandText = sql + " ORDER BY Name";
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        CustomFunction function = new CustomFunction(Convert.ToInt32(dr["ID"]), dr["Name"].ToString(), (CustomFunctionTypes)Convert.ToInt32(dr["Type"]));
                        if (dr["PricebookID"] != DBNull.Value)
                            function.PriceBookID = Convert.ToInt32(dr["PricebookID"]);
                        if (detailedMetaNeeded && dr["Description"] != DBNull.Value)
                            function.Description = dr["Description"].ToString();
                        result[function.ID] = function;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// One list's rules, in the order given, as a tree: a rule whose parent is among the loaded
        /// rules goes into that parent's SubRules, the others stand at the top.
        /// </summary>
        private RuleDefinitionList BuildRuleTree(Dictionary<int, RuleDefinition> rulesByID, List<RuleDefinition> rulesOfList)
        {
            RuleDefinitionList tree = new RuleDefinitionList();
            foreach (RuleDefinition rule in rulesOfList)
            {
                RuleDefinition parent;
                if (rule.ParentID != rule.RuleID && rulesByID.TryGetValue(rule.ParentID, out parent))
                    parent.SubRules.Add(rule);
                else
                    tree.Add(rule);
            }
            return tree;
        }

        /// <summary>The question's answers over its window mappings, once each, in answer order.</summary>
        private static GenericQuestionAnswerObjectList GetGenericAnswers(SqlConnection conn, Guid questionID)
        {
            GenericQuestionAnswerObjectList answers = new GenericQuestionAnswerObjectList();
            using (SqlCommand cmd = new SqlCommand("SELECT DISTINCT A.AnswerID, A.BackendName, A.DisplayName, A.AnswerOrder FROM Answers A " +
                "INNER JOIN WindowQuestionsToAnswers WQTA ON WQTA.AnswerID = A.AnswerID WHERE WQTA.QuestionID = @QuestionID ORDER BY A.AnswerOrder", conn))
            {
                cmd.Parameters.AddWithValue("@QuestionID", questionID);
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                        answers.Add(new GenericQuestionAnswerObject((Guid)dr["AnswerID"], dr["BackendName"].ToString(), dr["DisplayName"].ToString(), float.Epsilon));
                }
            }
            return answers;
        }

        /// <summary>
        /// The layout question of the given kind for the window set, the one already assigned to it
        /// first (RecordExists), in the save's transaction; null when there is no such question.
        /// </summary>
        private static QuestionAssignment GetLayoutQuestionAssignment(int windowSetID, SqlConnection conn, SqlTransaction trans, int layoutQuestionType)
        {
            QuestionLevel level = QuestionLevel.WindowSetLayoutQuestions;
            string sql = "SELECT TOP 1 Q." + level.QuestionIDColumnName + " AS QuestionID, CASE WHEN E2Q." + level.EntityIDColE2Q + " IS NULL THEN 0 ELSE 1 END AS Assigned " +
                "FROM " + level.TableQuestion + " Q LEFT OUTER JOIN " + level.TableE2Q + " E2Q ON E2Q." + level.EntityQuestionIDColE2Q + " = Q." + level.QuestionIDColumnName +
                " AND E2Q." + level.EntityIDColE2Q + " = @WindowSetID WHERE Q.LayoutQuestionType = @LayoutQuestionType ORDER BY Assigned DESC";
            using (SqlCommand cmd = new SqlCommand(sql, conn, trans))
            {
                cmd.Parameters.AddWithValue("@WindowSetID", windowSetID);
                cmd.Parameters.AddWithValue("@LayoutQuestionType", layoutQuestionType);
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    if (!dr.Read())
                        return null;
                    QuestionAssignment assignment = new QuestionAssignment();
                    assignment.QuestionID = (Guid)dr["QuestionID"];
                    assignment.MappedID = windowSetID;
                    assignment.RecordExists = Convert.ToInt32(dr["Assigned"]) == 1;
                    return assignment;
                }
            }
        }

        // The BOM support records over the caller's connection, each by name, from the BOM tables
        // the data access's own lists read.
        private static BOMAssemblyList GetBOMAssemblies(SqlConnection conn)
        {
            return ReadBOMList<BOMAssemblyList, BOMAssembly>(conn, "SELECT asm_ID, asm_Name FROM BOM_Assemblies ORDER BY asm_Name", r => new BOMAssembly { ID = Convert.ToInt32(r[0]), Name = r[1].ToString() });
        }

        private static BOMBaseUnitList GetBOMBaseUnits(SqlConnection conn)
        {
            return ReadBOMList<BOMBaseUnitList, BOMBaseUnit>(conn, "SELECT sd_ID, sd_ShortDescription FROM BOM_ShortDescID ORDER BY sd_ShortDescription", r => new BOMBaseUnit { ID = Convert.ToInt32(r[0]), Name = r[1].ToString() });
        }

        private static BOMInstructionList GetBOMInstructions(SqlConnection conn)
        {
            return ReadBOMList<BOMInstructionList, BOMInstruction>(conn, "SELECT inst_ID, inst_Name FROM BOM_Instructions ORDER BY inst_Name", r => new BOMInstruction { ID = Convert.ToInt32(r[0]), Name = r[1].ToString() });
        }

        private static BOMPartList GetBOMParts(SqlConnection conn)
        {
            return ReadBOMList<BOMPartList, BOMPart>(conn, "SELECT prt_ID, prt_Name FROM BOM_Parts ORDER BY prt_Name", r => new BOMPart { ID = Convert.ToInt32(r[0]), Name = r[1].ToString() });
        }

        private static BOMRoutingCodeList GetBOMRoutingCodes(SqlConnection conn)
        {
            return ReadBOMList<BOMRoutingCodeList, BOMRoutingCode>(conn, "SELECT rc_ID, rc_Code FROM BOM_RoutingCodes ORDER BY rc_Code", r => new BOMRoutingCode { ID = Convert.ToInt32(r[0]), Name = r[1].ToString() });
        }

        private static BOMVirtualFunctionList GetBOMVirtualFunctions(SqlConnection conn)
        {
            return ReadBOMList<BOMVirtualFunctionList, BOMVirtualFunction>(conn, "SELECT vf_ID, vf_Name, vf_FunctionName FROM BOM_VirtualFunctions ORDER BY vf_Name", r => new BOMVirtualFunction(Convert.ToInt32(r[0]), r[1].ToString(), r[2].ToString()));
        }

        private static TList ReadBOMList<TList, T>(SqlConnection conn, string sql, Func<SqlDataReader, T> read) where TList : List<T>, new()
        {
            TList list = new TList();
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                while (dr.Read())
                    list.Add(read(dr));
            }
            return list;
        }
    }
}
