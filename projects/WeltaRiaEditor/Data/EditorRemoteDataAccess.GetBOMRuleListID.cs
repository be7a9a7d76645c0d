/*
 * Provides the editor's database reads and writes for simple-rule lists, rule groups and rules,
 * question ordering, library scripts, EDML models and drawing offset types. Each public method
 * opens its own SqlConnection from m_sPPlusConnectionString and disposes it before returning. The
 * private helpers take a connection that is already open, so one caller can run several statements
 * on it, as DeleteRule does for a rule's conditions, actions and Rules row. BOM rule types are
 * first reduced to a BOMRuleCategories value, which decides which target ID slot, column or table
 * is used. Within a connection each reader is disposed before the next command runs, so no
 * connection ever holds two open readers.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Xml.Serialization;
using System.Text;
using System.IO.Compression;

using ZALDETIA.Services.Common;
using WeltaRiaEditor.DataTransfer;
using ZALDETIA.Framework.Services;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// An implementation of the editor's data access layer.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Shared SimpleRule Helper Functions

        #region For creating CondtionGroup tree view in SimpleRuleForm2, which is used by MFC Editor and Explorer

        /// <summary>
        /// Turns a BOM simple-rule type and one target ID into the rule list ID for that target.
        /// The category of the type decides which of five ID slots gets targetID, and the other
        /// four stay at -1. Price book and parametric are passed as -1, and the final true asks for
        /// a rule list to be created if none exists, matching the generateNewRuleListOnTheFly
        /// argument of GetRuleListID below. For example, a Part category with targetID 42 sends
        /// AssemblyID -1, PartID 42 and -1 in every other slot.
        /// </summary>
        public int GetBOMRuleListID(SimpleRuleTypes simpleRuleType, int targetID)
        {
            int AssemblyID = -1;
            int PartID = -1;
            int RoutingCodeID = -1;
            int InstructionID = -1;
            int PartInstructionID = -1;
            // The category is computed before any connection is opened, so an unmapped type fails
            // in the switch without touching the database.
            BOMRuleCategories category = BOMHelperFunctions.GetBOMRuleCategory(simpleRuleType);
            switch (category)
            {
                case BOMRuleCategories.Assembly:
                case BOMRuleCategories.AssemblyExclusion:
                    AssemblyID = targetID;
                    break;
                // The local names do not match their argument positions, so go by position.
                // Instruction-type categories fill the slot after PartID, which the GetRuleListID
                // wrapper below calls targetAssmInstrID.
                case BOMRuleCategories.Instruction:
                case BOMRuleCategories.PreProductionInstruction:
                case BOMRuleCategories.AssemblyInstructionExclusion:
                case BOMRuleCategories.AssemblyInstructionValue:
                    RoutingCodeID = targetID;
                    break;
                case BOMRuleCategories.Part:
                case BOMRuleCategories.RuledPartApplicability:
                case BOMRuleCategories.RuledPartPhantom:
                case BOMRuleCategories.BillOfMaterials:
                case BOMRuleCategories.PartExclusion:
                case BOMRuleCategories.PartValue:
                case BOMRuleCategories.PartCode:
                case BOMRuleCategories.PartWarehouseLocation:
                    PartID = targetID;
                    break;
                // Part-instruction categories fill the slot that the wrapper calls
                // targetPartInstrID.
                case BOMRuleCategories.PartInstruction:
                case BOMRuleCategories.RuledPartInstruction:
                case BOMRuleCategories.PartInstructionExclusion:
                case BOMRuleCategories.PartInstructionValue:
                    PartInstructionID = targetID;
                    break;
                // Routing-code categories fill the last ID slot, which the wrapper calls
                // targetRoutingCodeID, even though the local variable is named InstructionID.
                case BOMRuleCategories.RoutingCode:
                case BOMRuleCategories.RoutingCodeExclusion:
                    InstructionID = targetID;
                    break;
                // Any category not listed throws before a connection is opened, so a newly added
                // BOMRuleCategories value must be mapped here too.
                default:
                    throw new NotImplementedException("Unrecognized BOM rule type ");
            }

            using (SqlConnection pPlusConn = new SqlConnection(m_sPPlusConnectionString))
            {
                pPlusConn.Open();

                // The argument order is the one GetRuleListID below forwards: assembly, part,
                // assembly instruction, part instruction, routing code. Reordering these locals
                // would silently attach the rule list to the wrong kind of target.
                return PKToolsDataAccess.PKToolsDataAccess.GetRuleListID(pPlusConn, simpleRuleType,
                    -1,
                    -1,
                    AssemblyID,
                    PartID,
                    RoutingCodeID,
                    PartInstructionID,
                    InstructionID,
                    true);
            }
        }

        /// <summary>
        /// Runs the MoveSimpleRuleIntoGroup stored procedure with the rule and destination group
        /// IDs. Any re-parenting or reordering is done in the database, and nothing is returned to
        /// the caller.
        /// </summary>
        public void MoveSimpleRuleIntoGroup(int ruleID, int targetGroupID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("MoveSimpleRuleIntoGroup", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("RuleID", ruleID));
                    cmd.Parameters.Add(new SqlParameter("TargetGroupID", targetGroupID));
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Runs the MoveSimpleRule stored procedure to place a rule at targetOrder inside
        /// targetGroupID of the given rule list. The parameter names mix forms with and without the
        /// @ prefix, which SqlClient accepts for both.
        /// </summary>
        public void MoveSimpleRule(int ruleID, int targetOrder, int ruleListID, int targetGroupID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("MoveSimpleRule", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("RuleID", ruleID));
                    cmd.Parameters.Add(new SqlParameter("TargetOrder", targetOrder));
                    cmd.Parameters.AddWithValue("RuleListID", ruleListID);
                    cmd.Parameters.AddWithValue("@TargetGroupID", targetGroupID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Inserts a new group row under parentGroupID with the fixed name "NewGroup" and a NULL
        /// description, then returns a RuleDefinition built from the inserted identity.
        /// </summary>
        public RuleDefinition AddNewBlankRuleGroup(SimpleRuleTypes type, int ruleListID, int parentGroupID, int ruleOrder)
        {
            RuleDefinition ruleGroup = new RuleDefinition();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    // The INSERT and SELECT SCOPE_IDENTITY() run as one batch on the same command,
                    // so the identity returned is the one produced by this insert in this scope.
                    string tsql = @"INSERT INTO Rules([RuleListID],[IsGroup],[ParentID],[GroupName],[GroupDescription], [RuleOrder]) VALUES (@rlid,@ig,@pid,@gname,@gdesc, @RuleOrder) SELECT SCOPE_IDENTITY() ";
                    cmd.CommandText = tsql;
                    cmd.Parameters.AddWithValue("rlid", ruleListID);
                    cmd.Parameters.AddWithValue("ig", true);
                    cmd.Parameters.AddWithValue("pid", parentGroupID);
                    cmd.Parameters.AddWithValue("gname", "NewGroup");
                    cmd.Parameters.AddWithValue("gdesc", System.DBNull.Value);
                    cmd.Parameters.AddWithValue("@RuleOrder", ruleOrder);
                    // The identity comes back as a numeric value from SCOPE_IDENTITY, hence the
                    // Convert to int.
                    int ruleGrpId = Convert.ToInt32(cmd.ExecuteScalar());

                    // The returned object carries only the ID, list, parent, order and IsGroup.
                    // The group name and description written to the row are not copied onto it.
                    ruleGroup.RuleID = ruleGrpId;
                    ruleGroup.RuleListID = ruleListID;
                    ruleGroup.ParentID = parentGroupID;
                    ruleGroup.RuleOrder = ruleOrder;
                    ruleGroup.IsGroup = true;
                }
            }
            return ruleGroup;
        }

        /// <summary>
        /// Runs the DeleteRuleGroup stored procedure, passing both the group to delete and its
        /// parent. Whatever happens to the group's children is decided inside the procedure.
        /// </summary>
        public void DeleteRuleGroup(int groupID, int parentGroupID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DeleteRuleGroup", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ParentGroupID", parentGroupID);
                    cmd.Parameters.AddWithValue("@GroupToDelete", groupID);             
                    cmd.ExecuteNonQuery();
                }
            }
        }

        #endregion

        /// <summary>
        /// Deletes a rule in three steps on one open connection: its conditions, then its actions
        /// and action-specific rows, then its Rules row. The Rules row goes last so the two earlier
        /// steps can still find data keyed by the rule ID. Each step is a separate command with no
        /// transaction here, so an exception part-way leaves the earlier deletions in place and
        /// propagates to the caller. The method returns true whenever it returns normally.
        /// </summary>
        public bool DeleteRule(int ruleIDToDelete)
        {

            using (SqlConnection pplusConn = new SqlConnection(m_sPPlusConnectionString))
            {
                pplusConn.Open();
                DeleteAllRuleConditions(pplusConn, ruleIDToDelete);
                DeleteRuleAction(pplusConn, ruleIDToDelete);
                DeleteRuleMetadata(pplusConn, ruleIDToDelete);
                
            }
            return true;
        }

        private static bool DeleteRuleAction(SqlConnection pplusConn, int ruleIDToDeleteFrom)
        {
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = pplusConn;
                // SimpleRuleQuestions is cleared first because its IDs are found through
                // RuleActions.TargetQuestionID. If RuleActions were deleted first, the subquery
                // would find no rows and those questions would remain. The translations table is
                // cleared before RuleActions_Limitations, and the base RuleActions table last.
                string tsql = "DELETE FROM SimpleRuleQuestions WHERE ID IN " +
                                  "(SELECT TargetQuestionID FROM RuleActions WHERE RuleID = @rid); " +
                                  "DELETE FROM RuleActions_Pricing WHERE RuleID = @rid; " +
                                  "DELETE FROM RuleActions_Drawing WHERE RuleID = @rid; " +
                                  "DELETE FROM RuleActions_BOM WHERE RuleID = @rid; " +
                                  "DELETE FROM RuleActions_LimitationsTranslations WHERE RuleID = @rid; " +
                                  "DELETE FROM RuleActions_Limitations WHERE RuleID = @rid; " +
                                  "DELETE FROM RuleActions_EntryDoor WHERE RuleID = @rid; " +
                                  "DELETE FROM RuleActions WHERE RuleID = @rid; ";

                cmd.CommandText = tsql;
                cmd.Parameters.AddWithValue("rid", ruleIDToDeleteFrom);
                cmd.ExecuteNonQuery();
            }
            return true;
        }

        /// <summary>
        /// DeletesSimpleRuleQuestion table data with specificed ID
        /// </summary>
        private static void DeleteSimpleRuleQuestion(SqlConnection pplusConn, int simpleRuleQuestionID)
        {
            using (SqlCommand cmd = pplusConn.CreateCommand())
            {
                cmd.CommandText = "DELETE FROM SimpleRuleQuestions WHERE ID = @id";
                cmd.Parameters.AddWithValue("id", simpleRuleQuestionID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes the rule's own row from Rules. DeleteRule calls it only after the conditions and
        /// actions are gone.
        /// </summary>
        private static bool DeleteRuleMetadata(SqlConnection pplusConn, int ruleIDToDeleteFrom)
        {
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = pplusConn;
                string tsql = "DELETE FROM Rules WHERE RuleID = @rid";
                cmd.CommandText = tsql;
                cmd.Parameters.AddWithValue("rid", ruleIDToDeleteFrom);
                cmd.ExecuteNonQuery();
            }
            return true;
        }

        /// <summary>
        /// Returns the RuleList ID for the specified type, pricebook, parametric
        /// </summary>
        public int GetRuleListID(SimpleRuleTypes ruleType, int priceBookID, int currentParametricID, int targetAssemblyID, int targetPartID, int targetAssmInstrID, int targetPartInstrID, int targetRoutingCodeID, bool generateNewRuleListOnTheFly)
        {
            // Opens a connection and forwards every argument unchanged, in the same order. The
            // caller must pass -1 for the ID slots that do not apply, as GetBOMRuleListID does.
            using (SqlConnection pPlusConn = new SqlConnection(m_sPPlusConnectionString))
            {
                pPlusConn.Open();

                return PKToolsDataAccess.PKToolsDataAccess.GetRuleListID(pPlusConn, ruleType, priceBookID, currentParametricID, targetAssemblyID, targetPartID, targetAssmInstrID, targetPartInstrID, targetRoutingCodeID, generateNewRuleListOnTheFly);
            }
        }

        /// <summary>
        /// requires that the RuleListID is correct
        /// </summary>
        public RuleListDetails GetRuleListDetails(int ruleListID)
        {
            // Returns null when no RuleList row has this ID, so callers must check for null before
            // using the result.
            RuleListDetails rld = null;
            using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                conn.Open();
                // LEFT JOINs keep the rule list row even when it has no price book or parametric.
                // In that case the joined name columns come back NULL.
                using (SqlCommand sqlc = new SqlCommand("SELECT rl.RuleType, rl.PriceBookID, pb.Name as PriceBookName, rl.ParametricID, dp.BackendName as ParametricBackendName FROM RuleList rl LEFT JOIN PricebooksIdentityID pb on rl.PriceBookID = pb.ID LEFT JOIN DrawingParametrics dp on rl.ParametricID = dp.ID WHERE rl.RuleListID = @RuleListID", conn))
                {
                    // The same command and this parameter are reused for the BOM target query
                    // below, so the parameter must not be cleared between the two reads.
                    sqlc.Parameters.Add("@RuleListID", SqlDbType.Int).Value = ruleListID;
                    using (SqlDataReader reader = sqlc.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            rld = new RuleListDetails();
                            rld.RuleListID = ruleListID;
                            // GetByte means the RuleType column is read as a one-byte integer, and
                            // its value is cast straight to SimpleRuleTypes.
                            rld.RuleType = (SimpleRuleTypes)reader.GetByte(0);
                            // A NULL price book ID is stored as -1 with an empty name, rather than
                            // left at the type's defaults.
                            if (!reader.IsDBNull(1))
                            {
                                rld.PriceBookID = reader.GetInt32(1);
                                rld.PriceBookName = reader[2].ToString();
                            }
                            else
                            {
                                rld.PriceBookID = -1;
                                rld.PriceBookName = string.Empty;
                            }
                            // The parametric ID and backend name follow the same -1 and
                            // empty-string rule as the price book.
                            if (!reader.IsDBNull(3))
                            {
                                rld.ParametericID = reader.GetInt32(3);
                                rld.ParametericBackendName = reader[4].ToString();
                            }
                            else
                            {
                                rld.ParametericID = -1;
                                rld.ParametericBackendName = string.Empty;
                            }
                        }
                    }

                    // The first reader is already disposed here, which lets the same connection
                    // run a second reader. Only BOM rule types get a target name and ID. For other
                    // types, BomTargetName and BomTargetID are not set by this method.
                    if (rld != null && BOMHelperFunctions.IsBOMSimpleRuleType(rld.RuleType))
                    {
                        // These defaults stay in place when the second query returns no row or the
                        // join finds no target.
                        rld.BomTargetName = string.Empty;
                        rld.BomTargetID = -1;
                        BOMRuleCategories category = BOMHelperFunctions.GetBOMRuleCategory(rld.RuleType);
                        switch (category)
                        {
                            case BOMRuleCategories.Assembly:
                            case BOMRuleCategories.AssemblyExclusion:
                                sqlc.CommandText = "SELECT ba.asm_Name, ba.asm_ID FROM RuleList rl LEFT JOIN BOM_Assemblies ba ON ba.asm_ID = rl.AssemblyID WHERE rl.RuleListID = @RuleListID";
                                break;
                            // Every instruction-related category, assembly or part, reads its name
                            // from BOM_Instructions through the RuleList.InstructionID column.
                            case BOMRuleCategories.Instruction:
                            case BOMRuleCategories.PartInstruction:
                            case BOMRuleCategories.PreProductionInstruction:
                            case BOMRuleCategories.RuledPartInstruction:
                            case BOMRuleCategories.AssemblyInstructionExclusion:
                            case BOMRuleCategories.AssemblyInstructionValue:
                            case BOMRuleCategories.PartInstructionExclusion:
                            case BOMRuleCategories.PartInstructionValue:
                                sqlc.CommandText = "SELECT bi.inst_Name, bi.inst_ID FROM RuleList rl LEFT JOIN BOM_Instructions bi ON bi.inst_ID = rl.InstructionID WHERE rl.RuleListID = @RuleListID";
                                break;
                            case BOMRuleCategories.Part:
                            case BOMRuleCategories.RuledPartApplicability:
                            case BOMRuleCategories.RuledPartPhantom:
                            case BOMRuleCategories.BillOfMaterials:
                            case BOMRuleCategories.PartExclusion:
                            case BOMRuleCategories.PartValue:
                            case BOMRuleCategories.PartCode:
                            case BOMRuleCategories.PartWarehouseLocation:
                                sqlc.CommandText = "SELECT bp.prt_Name, bp.prt_ID FROM RuleList rl LEFT JOIN BOM_Parts bp ON bp.prt_ID = rl.PartID WHERE rl.RuleListID = @RuleListID";
                                break;
                            case BOMRuleCategories.RoutingCode:
                            case BOMRuleCategories.RoutingCodeExclusion:
                                sqlc.CommandText = "SELECT rc.rc_Code, rc.rc_ID FROM RuleList rl LEFT JOIN BOM_RoutingCodes rc ON rc.rc_ID = rl.RoutingCodeID WHERE rl.RuleListID = @RuleListID";
                                break;
                            default:
                                // An unmapped category throws after the first read has succeeded,
                                // so an unrecognized BOM type ends the call with an exception
                                // instead of returning partial details.
                                throw new NotImplementedException(string.Format("{0} details have not been implemented.", BOMHelperFunctions.GetBOMRuleCategory(rld.RuleType)));
                        }

                        using(SqlDataReader reader = sqlc.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                // ToString on a DBNull gives an empty string, so an unmatched LEFT
                                // JOIN leaves the name empty. Only a non-NULL ID overwrites the -1
                                // default.
                                rld.BomTargetName = reader[0].ToString();
                                if (!reader.IsDBNull(1))
                                {
                                    rld.BomTargetID = reader.GetInt32(1);
                                }
                            }
                        }
                    }
                }
            }
            return rld;
        }

        #endregion

        #region Question Order
        /// <summary>
        /// Builds one sortable number from the question's group order and its order within the
        /// group: GroupOrder * 10000 + QuestionOrder. For example, group 3 and question 7 give
        /// 30007. The values stay distinct only while QuestionOrder is below 10000. The result is 0
        /// when no row matches or QuestionOrder is NULL.
        /// </summary>
        public int GetWindowQuestionOrder(Guid windowQuestionID)
        {
            int order = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("select qg.GroupOrder, q.QuestionOrder  from QuestionGroups qg inner join Questions q on q.GroupID = qg.GroupID WHERE QuestionID = @ID", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ID", windowQuestionID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        // If several rows match, the last row read gives the result.
                        while (reader.Read())
                        {
                            if (reader["QuestionOrder"] != DBNull.Value)
                            {
                                // The (int) casts require both columns to be int. A NULL
                                // GroupOrder with a non-NULL QuestionOrder makes the cast throw.
                                order = (((int)reader["GroupOrder"]) * 10000) + ((int)reader["QuestionOrder"]);
                            }
                        }
                    }
                }
            }
            return order;
        }

        /// <summary>
        /// Computes the same GroupOrder * 10000 + QuestionOrder number as GetWindowQuestionOrder,
        /// but over the wrapping question tables. It also returns 0 when nothing matches.
        /// </summary>
        public int GetWrappingQuestionOrder(Guid wrappingQuestionID)
        {
            int order = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("select qg.GroupOrder, q.QuestionOrder  from WrappingQuestionGroups qg inner join WrappingQuestions q on q.GroupID = qg.GroupID WHERE QuestionID = @ID", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ID", wrappingQuestionID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (reader["QuestionOrder"] != DBNull.Value)
                            {
                                order = (((int)reader["GroupOrder"]) * 10000) + ((int)reader["QuestionOrder"]);
                            }
                        }
                    }
                }
            }
            return order;
        }

        /// <summary>
        /// Uses the same 10000 multiplier with GQGOrder as the group part. Unlike the two methods
        /// above, only the first row returned is used.
        /// </summary>
        public int GetGrilleAppQuestionOrder(Guid grilleAppQuestionID)
        {
            int order = 0;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The two tables are listed with a comma and no join condition, so the group order
                // comes from whichever row the server returns first.
                using (SqlCommand cmd = new SqlCommand("SELECT GQGOrder, QuestionOrder FROM GrilleQuestionGroup, GrilleAppQuestion WHERE QuestionID = @ID", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ID", grilleAppQuestionID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read() && reader["QuestionOrder"] != DBNull.Value)
                        {
                            order = (((int)reader["GQGOrder"]) * 10000) + ((int)reader["QuestionOrder"]);
                        }
                    }
                }
            }
            return order;
        }
        #endregion

        #region Script

        /// <summary>
        /// Overwrites the Script column of the PKLibrary row with this ID. If no row has that ID,
        /// nothing changes and no error is raised.
        /// </summary>
        public void SavePKLibraryScript(string script, int libraryID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("UPDATE PKLibrary SET Script = @script WHERE ID = @libraryID", conn))
                {
                    // CommandTimeout is in seconds. This value allows very long reads and writes
                    // of large scripts.
                    cmd.CommandTimeout = 1000000;
                    // A size of -1 declares the parameter as nvarchar(max), so long scripts are
                    // not truncated to a fixed parameter length.
                    cmd.Parameters.Add("@script", SqlDbType.NVarChar, -1).Value = script;
                    cmd.Parameters.AddWithValue("@libraryID", libraryID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns an empty string when the row is missing. A NULL Script also gives an empty
        /// string, because DBNull.ToString() returns one.
        /// </summary>
        public string GetPKLibraryScript(int libraryID)
        {
            string script = string.Empty;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT Script FROM PKLibrary WHERE ID = @libraryID", conn))
                {
                    cmd.CommandTimeout = 1000000;
                    cmd.Parameters.AddWithValue("@libraryID", libraryID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            script = reader["Script"].ToString();
                        }
                    }
                }
            }
            return script;
        }
        #endregion

        #region EDMLModels

        public List<EDMLCoreModelDetails> GetEDMLModels(EdmlModelTypes modelType, bool includeDefinition, bool uncompressedOnly)
        {
            List<EDMLCoreModelDetails> eCoreModelList = new List<EDMLCoreModelDetails>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                string sqlCmd = "SELECT ID, Name ";
                // The definition columns are selected only when asked for. That is why the loop
                // below touches them only under the same flag, since reading a column the query
                // does not return would throw.
                if (includeDefinition) { sqlCmd += ",Definition, CompressedDefinition "; }
                sqlCmd += "FROM EDMLModels WHERE Type = @type";
                if (uncompressedOnly) { sqlCmd += " AND CompressedDefinition IS NULL"; }
                sqlCmd += " ORDER BY Name";

                using (SqlCommand cmd = new SqlCommand(sqlCmd, conn))
                {
                    // The enum is sent as its int value to match the stored Type column.
                    cmd.Parameters.AddWithValue("@type", Convert.ToInt32(modelType));
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            EDMLCoreModelDetails eCoreModelData = new EDMLCoreModelDetails();
                            eCoreModelData.ID = Convert.ToInt32(reader["ID"]);
                            eCoreModelData.Name = reader["Name"].ToString();
                            if (includeDefinition)
                            {
                                string definitionData = string.Empty;
                                // A compressed definition takes priority over the plain one. When
                                // both are NULL the model gets an empty string, not null.
                                if (reader["CompressedDefinition"] != DBNull.Value)
                                {
                                    // The bytes are GZip-decompressed and read as text with
                                    // StreamReader's default encoding, the counterpart of the
                                    // StreamWriter used in SaveEDMLModel.
                                    StreamReader gZipReader = new StreamReader(new GZipStream(new MemoryStream((byte[])reader["CompressedDefinition"]), CompressionMode.Decompress));
                                    definitionData = gZipReader.ReadToEnd();
                                    gZipReader.Close();
                                }
                                else if (reader["Definition"] != DBNull.Value)
                                {
                                    definitionData = reader["Definition"].ToString();
                                }
                                eCoreModelData.Definition = definitionData;
                            }
                            eCoreModelList.Add(eCoreModelData);
                        }
                    }
                }
            }
            return eCoreModelList;
        }

        /// <summary>
        /// Always returns an object with ID set to modelID. When no row exists, Name and Definition
        /// keep their default values, so a missing model cannot be told apart by a null result.
        /// </summary>
        public EDMLCoreModelDetails GetEDMLModel(int modelID)
        {
            EDMLCoreModelDetails eCoreModelData = new EDMLCoreModelDetails();
            eCoreModelData.ID = modelID;
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT Name, Definition, CompressedDefinition FROM EDMLModels WHERE ID = @modelID", conn))
                {
                    cmd.Parameters.AddWithValue("@modelID", modelID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            string definitionData = string.Empty;
                            if (reader["CompressedDefinition"] != DBNull.Value)
                            {
                                StreamReader gZipReader = new StreamReader(new GZipStream(new MemoryStream((byte[])reader["CompressedDefinition"]), CompressionMode.Decompress));
                                definitionData = gZipReader.ReadToEnd();
                                gZipReader.Close();
                            }
                            else if (reader["Definition"] != DBNull.Value)
                            {
                                definitionData = reader["Definition"].ToString();
                            }
                            eCoreModelData.Definition = definitionData;
                            eCoreModelData.Name = reader["Name"].ToString();
                        }
                    }
                }
            }
            return eCoreModelData;
        }

        /// <summary>
        /// Saves a model as an upsert. It first tries an UPDATE by ID, and if no row was changed it
        /// INSERTs a new row and writes the new ID back into sourceModel.ID. Either way only the
        /// compressed form is stored.
        /// </summary>
        public void SaveEDMLModel(EDMLCoreModelDetails sourceModel)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.Parameters.AddWithValue("@Name", sourceModel.Name);
                    cmd.Parameters.AddWithValue("@Type", (int)sourceModel.ModelType);
                    cmd.Parameters.AddWithValue("@ID", sourceModel.ID);

                    // The definition is GZip-compressed into memory before the command runs, so
                    // both the UPDATE and the fallback INSERT share one @CompressedDefinition
                    // parameter.
                    MemoryStream gZipMemoryStream = new MemoryStream();
                    StreamWriter gZipWriter = new StreamWriter(new GZipStream(gZipMemoryStream, CompressionMode.Compress));
                    gZipWriter.Write(sourceModel.Definition);
                    // Closing the writer flushes it and finishes the GZip stream, including its
                    // trailer, so ToArray must come after Close or the stored bytes would be
                    // incomplete. MemoryStream.ToArray still works after the stream is closed.
                    gZipWriter.Close();
                    cmd.Parameters.Add("@CompressedDefinition", SqlDbType.Image).Value = gZipMemoryStream.ToArray();

                    // Setting Definition to NULL leaves only the compressed copy, which readers
                    // use first anyway.
                    cmd.CommandText = "UPDATE EDMLModels SET Name = @Name, Type = @Type, Definition = NULL, CompressedDefinition = @CompressedDefinition WHERE ID = @ID ";
                    // A zero row count means no model had this ID, for example a new model whose
                    // ID is still 0. The INSERT then reuses the parameters already added, and the
                    // unused @ID is harmless.
                    if (cmd.ExecuteNonQuery() == 0)
                    {
                        cmd.CommandText = "INSERT INTO EDMLModels (Name, Type, CompressedDefinition) OUTPUT INSERTED.ID VALUES (@Name, @Type, @CompressedDefinition)";
                        // The (int) cast requires the ID column to be int, because OUTPUT
                        // INSERTED.ID returns the column's own type.
                        sourceModel.ID = (int)cmd.ExecuteScalar();
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the model row by ID. Rules whose drawing actions name this model are not touched
        /// here, and GetSimpleRuleIDsFromModelID can find them.
        /// </summary>
        public void DeleteEDMLModel(int modelID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DELETE FROM EDMLModels WHERE ID = @ID", conn))
                {
                    cmd.Parameters.AddWithValue("@ID", modelID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Finds the rules with a drawing action that names this model. The join goes through
        /// EDMLModels.Name, so a rename breaks the link, and any models sharing a name are matched
        /// together. IDs are returned as strings.
        /// </summary>
        public List<string> GetSimpleRuleIDsFromModelID(int modelID)
        {
            List<string> resultRuleList = new List<string>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // NOLOCK table hints let this read see uncommitted rows and avoid waiting on
                // locks.
                using (SqlCommand cmd = new SqlCommand("SELECT Rules.RuleID FROM Rules WITH (NOLOCK) INNER JOIN RuleActions_Drawing WITH (NOLOCK) ON Rules.RuleID = RuleActions_Drawing.RuleID INNER JOIN EDMLModels WITH (NOLOCK) ON EDMLModels.Name = RuleActions_Drawing.EDMLModelName WHERE EDMLModels.ID = @ModelID", conn))
                {
                    cmd.Parameters.AddWithValue("@ModelID", modelID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                            resultRuleList.Add(reader[0].ToString());
                    }
                }
            }
            return resultRuleList;
        }
        #endregion

        #region Drawing Offsets

        /// <summary>
        /// Loads every offset group type, then fills each group's DrawingOffsetTypes with one query
        /// per group. The first reader is fully consumed and disposed before those queries run,
        /// because the connection can only have one open reader at a time.
        /// </summary>
        public DrawingOffsetGroupType[] GetAllDrawingOffsetGroupTypes()
        {
            List<DrawingOffsetGroupType> offsetGroupList = new List<DrawingOffsetGroupType>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT * FROM DrawingOffsetGroupTypes", conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DrawingOffsetGroupType offsetGroup = new DrawingOffsetGroupType();
                            PopulateDrawingOffsetGroupType(offsetGroup, reader);
                            offsetGroupList.Add(offsetGroup);
                        }
                    }

                    foreach (DrawingOffsetGroupType offsetGroup in offsetGroupList)
                    {
                        foreach (DrawingOffsetType offsetType in GetAssignedDrawingOffsetTypes(conn, offsetGroup.ID))
                        {
                            offsetGroup.DrawingOffsetTypes.Add(offsetType);
                        }
                    }
                }
            }

            return offsetGroupList.ToArray();
        }

        /// <summary>
        /// Copies ID, Name and an optional help image from the current reader row. Name is read
        /// with GetString, so a NULL Name throws, and a NULL HelpImage leaves Image unset.
        /// </summary>
        private void PopulateDrawingOffsetGroupType(DrawingOffsetGroupType offsetGroup, SqlDataReader reader)
        {
            offsetGroup.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            offsetGroup.Name = reader.GetString(reader.GetOrdinal("Name"));
            if (!reader.IsDBNull(reader.GetOrdinal("HelpImage")))
            {
                // The stream stays open for the lifetime of the image, as GDI+ requires.
                MemoryStream msImage = new MemoryStream((byte[])reader["HelpImage"]);
                offsetGroup.Image = System.Drawing.Image.FromStream(msImage);
            }
        }

        /// <summary>
        /// Returns the offset types linked to a group through the link table. It runs on the
        /// caller's open connection, so the caller must not have another reader open on it.
        /// </summary>
        private static DrawingOffsetType[] GetAssignedDrawingOffsetTypes(SqlConnection oConnection, int drawingOffsetGroupID)
        {
            List<DrawingOffsetType> assignedOffsetTypeList = new List<DrawingOffsetType>();
            // SELECT * over the join lists DrawingOffsetTypes columns first. If both tables had a
            // column named ID, GetOrdinal would return the first one, which is the offset type's
            // ID.
            using (SqlCommand assignmentCmd = new SqlCommand("SELECT * FROM DrawingOffsetTypes INNER JOIN DrawingOffsetGroupTypeToDrawingOffsetType ON (DrawingOffsetTypes.ID = DrawingOffsetGroupTypeToDrawingOffsetType.OffsetTypeID)  WHERE GroupTypeID = @id", oConnection))
            {
                assignmentCmd.Parameters.AddWithValue("@id", drawingOffsetGroupID);
                using (SqlDataReader assignmentReader = assignmentCmd.ExecuteReader())
                {
                    while (assignmentReader.Read())
                    {
                        DrawingOffsetType offsetType = new DrawingOffsetType();
                        PopulateDrawingOffsetType(offsetType, assignmentReader);
                        assignedOffsetTypeList.Add(offsetType);
                    }
                }
            }
            return assignedOffsetTypeList.ToArray();
        }

        /// <summary>
        /// Copies one offset type from the current row. DisplayName, BackendName and OffsetCatagory
        /// are read with typed getters, so a NULL in any of them throws.
        /// </summary>
        private static void PopulateDrawingOffsetType(DrawingOffsetType offsetType, SqlDataReader reader)
        {
            offsetType.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            offsetType.DisplayName = reader.GetString(reader.GetOrdinal("DisplayName"));
            offsetType.BackendName = reader.GetString(reader.GetOrdinal("BackendName"));
            if (reader["DrawingSubLabel"] != DBNull.Value)
            {
                // A non-NULL sub-label is stored wrapped in parentheses. For example, a label
                // "Top" becomes "(Top)". A NULL one leaves SubLabelName unset.
                offsetType.SubLabelName = "(" + reader.GetString(reader.GetOrdinal("DrawingSubLabel")) + ")";
            }
            // The integer is cast to DrawingOffsetTypeCatagories without a range check, so an
            // unknown number still becomes an enum value.
            offsetType.Catagory = (DrawingOffsetTypeCatagories)reader.GetInt32(reader.GetOrdinal("OffsetCatagory"));
        }

        /// <summary>
        /// Returns a group type by ID, with its assigned offset types. If no row matches, the
        /// returned group keeps its default ID, and the offset-type lookup then runs with that
        /// default.
        /// </summary>
        public DrawingOffsetGroupType GetDrawingOffsetGroupType(int targetID)
        {
            DrawingOffsetGroupType offsetGroup = new DrawingOffsetGroupType();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT * FROM DrawingOffsetGroupTypes WHERE ID = @id", conn))
                {
                    cmd.Parameters.AddWithValue("@id", targetID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PopulateDrawingOffsetGroupType(offsetGroup, reader);
                        }
                    }

                    // This runs after the group reader's using block has ended, so the nested
                    // ExecuteReader does not conflict with it on the same connection.
                    foreach (DrawingOffsetType offsetType in GetAssignedDrawingOffsetTypes(conn, offsetGroup.ID))
                    {
                        offsetGroup.DrawingOffsetTypes.Add(offsetType);
                    }
                }
            }
            return offsetGroup;
        }

        /// <summary>
        /// Returns one offset type by ID. The group condition sits in the LEFT JOIN's ON clause, so
        /// the type is still returned when it is not assigned to groupTypeID. Only offset type
        /// columns are read, and a missing ID gives a default-valued object.
        /// </summary>
        public DrawingOffsetType GetDrawingOffsetType(int targetID, int groupTypeID)
        {
            DrawingOffsetType offsetType = new DrawingOffsetType();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT * FROM DrawingOffsetTypes T1 LEFT JOIN DrawingOffsetGroupTypeToDrawingOffsetType T2 ON T1.ID = T2.OffsetTypeID AND T2.GroupTypeID = @groupTypeID WHERE T1.ID = @targetID", conn))
                {
                    cmd.Parameters.AddWithValue("@groupTypeID", groupTypeID);
                    cmd.Parameters.AddWithValue("@targetID", targetID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PopulateDrawingOffsetType(offsetType, reader);
                        }
                    }
                }
            }

            return offsetType;
        }

        /// <summary>
        /// Returns the GroupID of every row in DrawingOffsets, in server order. There is no
        /// DISTINCT, so a group referenced by several rows appears several times.
        /// </summary>
        public List<int> GetDrawingOffsetGroupIDs()
        {
            List<int> offsetList = new List<int>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT GroupID FROM DrawingOffsets", conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            offsetList.Add(reader.GetInt32(reader.GetOrdinal("GroupID")));
                        }
                    }
                }
            }
            return offsetList;
        }

        /// <summary>
        /// Fills an offset case from integer columns, casting each one straight to its enum without
        /// a range check. Any NULL among these columns makes GetInt32 throw.
        /// </summary>
        private void PouplateDrawingOffsetCaseFromReader(DrawingOffsetCase offsetCase, SqlDataReader reader)
        {
            offsetCase.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            offsetCase.SeriesID = reader.GetInt32(reader.GetOrdinal("SeriesID"));
            offsetCase.Shape = (WindowTypes)reader.GetInt32(reader.GetOrdinal("ShapeID"));
            offsetCase.ProductType = (ProductTypes)reader.GetInt32(reader.GetOrdinal("ProductTypeID"));
            offsetCase.BaseProductType = (ProductTypes)reader.GetInt32(reader.GetOrdinal("BaseProductTypeID"));
            offsetCase.ProductConfiguration = (ProductConfigurations)reader.GetInt32(reader.GetOrdinal("ProductConfigurationID"));
        }
        #endregion
    }
}
