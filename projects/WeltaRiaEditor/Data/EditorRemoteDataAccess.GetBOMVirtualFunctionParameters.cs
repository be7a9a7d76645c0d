/*
 * Reads and writes the editor's rule, custom function, detail drawing, model and question data in
 * SQL Server through the connection string in m_sPPlusConnectionString. Every method opens its own
 * connection, runs parameterized SQL or a stored procedure, and copies the rows into lists, arrays
 * or key/value pairs before the connection is disposed, so no connection or reader outlives a
 * call. The longest method takes a stored parameter string of a virtual function and builds a list
 * of candidate values for each parameter, either by querying a lookup table picked by function and
 * parameter name or from values embedded in the string itself. The methods share no state besides
 * the connection string and need no particular call order; the add methods write the new database
 * ID back onto the object passed in.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using TormeVex.NameValue;
using WeltaRiaCommon.Data;
using WeltaRiaCommon.Data.Presenter;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Rules

        #region Virtual Functions

        /// <summary>
        /// Returns an array of Key/Value pair where the key is a valid set of parameter name and the
        /// value is an array of valid or likely values the parameter can be.
        /// this will retrieve a likely list based on the function used and other parameters involved.
        /// </summary>
        /// <param name="functionID">The ID of the Virtual Function to retrieve values for</param>
        public KeyValuePair<string,string[]>[] GetBOMVirtualFunctionParameters(string functionID)
        {
            // One entry per non-empty parameter segment is collected here, in the order the
            // segments appear in the stored string, and returned as an array at the end.
            var pairs = new List<KeyValuePair<string, string[]>>();
            string sFunction = string.Empty;
            // Each row becomes a (function name, parameter string) pair; buffering them lets the
            // first reader close before further queries run on the same connection.
            var lFunctionParameters = new List<Tuple<string, string>>();
            using (var cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (var cmd = new SqlCommand(
                    "SELECT vf_FunctionParametersString, vf_FunctionName " +
                    "FROM BOM_VirtualFunctions " +
                    "WHERE vf_ID = @id", cnn))
                {
                    cmd.Parameters.AddWithValue("@id", functionID);
                    // Several rows are handled if more than one record carries this ID, and none
                    // if the ID is unknown, in which case an empty array is returned.
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            lFunctionParameters.Add(new Tuple<string, string>(dr["vf_FunctionName"].ToString(),
                                dr["vf_FunctionParametersString"].ToString()));
                        }
                    }
                }

                // Declared outside the loops, so once an instruction function turns sorting off it
                // stays off for every later parameter processed in this call.
                var bSort = true;
                foreach (Tuple<string, string> tParameters in lFunctionParameters)
                {
                    sFunction = tParameters.Item1;
                    // The parameter string is a "::"-separated list of parameters, each a
                    // "||"-separated list whose first item is the parameter name. For example
                    // "Dimension Name||A||B::Other" splits into "Dimension Name||A||B" and
                    // "Other".
                    string[] sParameters = tParameters.Item2.Split(new string[] {"::"}, StringSplitOptions.None);
                    foreach (string sParameter in sParameters)
                    {
                        // Empty segments, such as the one left by a trailing "::" or a blank
                        // string, are skipped and produce no entry.
                        if (0 < sParameter.Length)
                        {
                            string sParameterName = "";
                            List<string> values = new List<string>();
                            // The first element is always present because Split returns at least
                            // one item; any elements after it are inline values that only the
                            // default case uses.
                            string[] sParameterSet = sParameter.Split(new string[] {"||"}, StringSplitOptions.None);
                            sParameterName = sParameterSet[0];
                            string sQuery = string.Empty;
                            bool bRetrieveValues = false;

                            // Known function names choose a lookup query for one particular
                            // parameter name. A known function given any other parameter name
                            // still yields an entry, but with an empty value array, and the inline
                            // values after "||" are ignored for it.
                            switch (sFunction)
                            {
                                #region Handle Windows

                                case "GetWindowsetDimensionValue":
                                    if (sParameterName.Equals("Dimension Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM Dimensions";
                                        bRetrieveValues = true;
                                        // This break leaves the whole switch, the same as the one
                                        // after the if block, so the matched and unmatched paths
                                        // end identically.
                                        break;
                                    }
                                    break;
                                // Decrease, increase and get of a window dimension share the
                                // WindowDimensions list, whereas the windowset variant above reads
                                // the Dimensions table.
                                case "DecreaseWindowDimensionValue":
                                case "IncreaseWindowDimensionValue":
                                case "GetWindowDimensionValue":
                                    if (sParameterName.Equals("Dimension Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM WindowDimensions";
                                        bRetrieveValues = true;
                                        break;
                                    }
                                    break;

                                #endregion

                                #region Handle Grille App

                                case "GetGrilleQuestionCurrentAnswerDisplayName":
                                case "GetGrilleQuestionCurrentAnswerBackendName":
                                    if (sParameterName.Equals("Question Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM GrilleAppQuestion";
                                        bRetrieveValues = true;
                                        break;
                                    }
                                    break;

                                #endregion

                                #region Handle Layout

                                case "GetLayoutQuestionCurrentAnswerDisplayName":
                                case "GetLayoutQuestionCurrentAnswerBackendName":
                                    if (sParameterName.Equals("Question Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM LayoutQuestions";
                                        bRetrieveValues = true;
                                        break;
                                    }
                                    break;

                                #endregion

                                #region Handle Window

                                // All four window question functions offer the question group
                                // names for "Question Group Name"; the questions inside a chosen
                                // group come from GetQuestionsForGroup.
                                case "GetWindowQuestionCurrentAnswerBackendName":
                                case "GetWindowQuestionCurrentAnswerDisplayName":
                                case "GetWindowQuestionCurrentStringValue":
                                case "GetWindowQuestionCurrentFloatValue":
                                    if (sParameterName.Equals("Question Group Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM QuestionGroups";
                                        bRetrieveValues = true;
                                        break;
                                    }
                                    break;

                                #endregion

                                #region Handle Wrapping

                                case "GetWrappingQuestionCurrentAnswerDisplayName":
                                case "GetWrappingQuestionCurrentAnswerBackendName":
                                case "GetWrappingQuestionFloatValue":
                                    if (sParameterName.Equals("Question Group Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM WrappingQuestionGroups";
                                        bRetrieveValues = true;
                                        break;
                                    }
                                    break;

                                #endregion

                                #region Handle Instructions

                                // These two functions accept an assembly, a part and an
                                // instruction parameter, each with its own source, and are the
                                // only cases that turn sorting off.
                                case "GetOtherAssemblyInstructionValue":
                                case "GetOtherPartInstructionValue":
                                    if (sParameterName.Equals("Assembly"))
                                    {
                                        // The placeholder is added before the query rows, and
                                        // because sorting is turned off below it stays the first
                                        // choice. For a database holding assemblies "B" and "A"
                                        // the list becomes "Current Assembly", "A", "B" from the
                                        // ORDER BY.
                                        values.Add("Current Assembly");
                                        sQuery = "SELECT asm_Name FROM BOM_Assemblies ORDER BY asm_Name";
                                        bRetrieveValues = true;
                                    }
                                    else if (sParameterName.Equals("Part"))
                                    {
                                        values.Add("Current Part");
                                        sQuery = "SELECT prt_Name FROM BOM_Parts ORDER BY prt_Name";
                                        bRetrieveValues = true;
                                    }
                                    else if (sParameterName.Equals("Instruction"))
                                    {
                                        // Instructions classified as Both are offered to either
                                        // function; the inner switch adds the classification
                                        // matching the function being handled.
                                        sQuery = "SELECT inst_Name FROM BOM_Instructions " +
                                                 "WHERE inst_Clasification = N'Both'";

                                        // This inner switch repeats the outer case labels, so
                                        // exactly one of its two branches runs here.
                                        switch (sFunction)
                                        {
                                            case "GetOtherAssemblyInstructionValue":
                                                sQuery += " OR inst_Clasification = N'Assembly'";
                                                break;

                                            case "GetOtherPartInstructionValue":
                                                sQuery += " OR inst_Clasification = N'Part'";
                                                break;
                                        }

                                        sQuery += "ORDER BY inst_Name";
                                        bRetrieveValues = true;
                                    }
                                    // Sorting is disabled for this function group whichever
                                    // parameter is being handled, so the query's ORDER BY decides
                                    // the order and the placeholder entries stay at the top.
                                    bSort = false;
                                    break;

                                #endregion

                                #region Handle Mull

                                case "GetMullQuestionCurrentAnswerBackendName":
                                case "GetMullQuestionCurrentAnswerDisplayName":
                                case "GetMullQuestionCurrentAnswerFloatValue":
                                case "GetMullQuestionCurrentAnswerStringValue":
                                    if (sParameterName.Equals("Question Name"))
                                    {
                                        sQuery = "SELECT BackendName FROM MullQuestions";
                                        bRetrieveValues = true;
                                        break;
                                    }
                                    break;

                                #endregion
                                // Unrecognized function names fall back to the inline values in
                                // the stored string. With "Other||X||Y" the entry becomes "Other"
                                // with values X and Y, sorted to X, Y when sorting is on.
                                default:
                                    for (int i = 1; i < sParameterSet.Length; ++i)
                                    {
                                        values.Add(sParameterSet[i]);
                                    }
                                    break;
                            }

                            // Runs on the connection already opened above; the earlier reader has
                            // been disposed, so a second command can execute on it.
                            if (bRetrieveValues)
                            {
                                using (SqlCommand cmd = new SqlCommand(sQuery, cnn))
                                {
                                    using (SqlDataReader dr = cmd.ExecuteReader())
                                    {
                                        while (dr.Read())
                                        {
                                            // Only the first column is read, and every value is
                                            // converted to a string; a NULL column becomes an
                                            // empty string through DBNull's ToString.
                                            values.Add(dr[0].ToString());
                                        }
                                    }
                                }
                            }

                            // Ordinal-free default string comparison; with sorting on, database
                            // rows and any placeholder are mixed together in sorted order.
                            if (bSort)
                            {
                                values.Sort();
                            }
                            // Duplicate parameter names in the stored string produce duplicate
                            // entries; nothing here merges them.
                            pairs.Add(new KeyValuePair<string, string[]>(sParameterName, values.ToArray()));
                        }
                    }
                }
            }
            return pairs.ToArray();
        }

        #endregion

        /// <summary>
        /// Gets a list of questions in a question group by name
        /// </summary>
        /// <param name="sQuestionGroup">A String containing the Question group backend name</param>
        /// <returns>A list containing the backend names of the questions in a question group</returns>
        public List<string> GetQuestionsForGroup(string sFunctionName, string sQuestionGroup)
        {
            // The function name selects which question/group table pair is joined; the group is
            // matched on its backend name, not its ID.
            var sQueryString = string.Empty;
            List<string> questions = new List<string>();
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                switch (sFunctionName)
                {
                    // These cases are keyed on spaced, human-readable function names, unlike the
                    // internal names matched in GetBOMVirtualFunctionParameters.
                    case "Get Question Current Answer Display Name (Window)":
                    case "Get Question Current Answer Backend Name (Window)":
                    case "Get Question String Value (Window)":
                    case "Get Question Float Value (Window)":
                        {
                            // NOLOCK reads without taking shared locks, so rows from uncommitted
                            // transactions can appear in the list.
                            sQueryString = "SELECT Questions.BackendName FROM Questions WITH (NOLOCK) " +
                                           "JOIN QuestionGroups WITH (NOLOCK) ON QuestionGroups.GroupID = Questions.GroupID " +
                                           "WHERE QuestionGroups.BackendName = @backendName " +
                                           "ORDER BY Questions.BackendName";
                        }
                        break;
                    case "Get Wrapping Question Current Answer Display Name":
                    case "Get Wrapping Question Current Answer Backend Name":
                    case "Get Wrapping Question Float Value":
                        {
                            sQueryString = "SELECT WrappingQuestions.BackendName FROM WrappingQuestions WITH (NOLOCK) " +
                                           "JOIN WrappingQuestionGroups WITH (NOLOCK) ON WrappingQuestionGroups.GroupID = WrappingQuestions.GroupID " +
                                           "WHERE WrappingQuestionGroups.BackendName = @backendName " +
                                           "ORDER BY WrappingQuestions.BackendName";
                        }
                        break;
                }

                using (SqlCommand cmd = new SqlCommand(sQueryString, cnn))
                {
                    // A null group name is sent as an empty string so the parameter always has a
                    // value; it then matches only groups whose backend name is empty.
                    cmd.Parameters.AddWithValue("@backendName", sQuestionGroup ?? string.Empty);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // The column alias is the unqualified BackendName, which both queries
                            // produce, so one reader loop serves either table pair.
                            questions.Add(dr["BackendName"].ToString());
                        }
                    }
                }
            }
            return questions;
        }

        /// <summary>
        /// Gets a list of Custom Functions and type by the given type. Either custom condition or custom action.
        /// </summary>
        public KeyValuePair<string, int>[] GetCustomFunctions(CustomFunctionTypes targetType, int priceBookID)
        {
            // Each pair holds the function name as key and its database ID as value, ordered by
            // name.
            var Functions = new List<KeyValuePair<string, int>>();
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                var sQueryString = "SELECT ID, Name FROM CustomFunctionsIdentityID WHERE Type = @targetType";
                // A price book ID of zero or less means no price book filter, so functions of the
                // type from every price book are returned.
                if (priceBookID > 0)
                {
                    sQueryString += " AND PricebookID = @priceBookID";
                }
                sQueryString += " ORDER BY Name";
                using (SqlCommand cmd = new SqlCommand(sQueryString, cnn))
                {
                    // The enum is sent as its underlying integer value, which is what the Type
                    // column is compared against.
                    cmd.Parameters.AddWithValue("@targetType", Convert.ToInt32(targetType));
                    // Checked with the same condition as the query text, so the @priceBookID
                    // parameter exists exactly when the SQL references it.
                    if (priceBookID > 0)
                    {
                        cmd.Parameters.AddWithValue("@priceBookID", priceBookID);
                    }
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Functions.Add(new KeyValuePair<string, int>(dr["Name"].ToString(),
                                Convert.ToInt32(dr["ID"])));
                        }
                    }
                }
            }
            return Functions.ToArray();
        }

        /// <summary>
        /// Gets a list of custom rule calculations the key is the function name and the value is the id.
        /// </summary>
        public List<KeyValuePair<string, int>> GetRuleCustomCalculations()
        {
            // Each entry pairs a calculation name with its integer ID, in name order; the table is
            // read whole with no filter.
            var functions = new List<KeyValuePair<string, int>>();

            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name FROM RuleCustomCalculations ORDER BY Name", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            functions.Add(new KeyValuePair<string, int>(dr["Name"].ToString(),
                                Convert.ToInt32(dr["ID"])));
                        }
                    }
                }
            }
            return functions;
        }

        /// <summary>
        /// Gets a list of rule lookup tables the key is the name and the value is the id
        /// </summary>
        public List<KeyValuePair<string, string>> GetRuleLookupTables(RuleLookupUseTypes eUseType)
        {
            // Key is the table name and value is its ID converted to a string.
            var tables = new List<KeyValuePair<string, string>>();
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = cnn.CreateCommand())
                {
                    switch (eUseType)
                    {
                        // Drawing parameter lookup tables live in their own table, which has no
                        // use type column, so every row is returned.
                        case RuleLookupUseTypes.DrawingParameterLookupTable:
                            cmd.CommandText = "SELECT ID, Name FROM DrawingParameterLookupTables";
                            break;

                        default:
                            // All other use types share RuleLookupTables and are filtered by the
                            // enum's integer value.
                            cmd.CommandText = "SELECT ID, Name FROM RuleLookupTables WHERE UseType = @UseType";
                            cmd.Parameters.AddWithValue("@UseType", (int) eUseType);
                            break;
                    }

                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            tables.Add(new KeyValuePair<string, string>(dr["Name"].ToString(),
                                dr["ID"].ToString()));
                        }
                    }
                }
            }
            return tables;
        }

        /// <summary>
        /// Gets the function name by the ID
        /// </summary>
        public string GetCustomFunctionName(int RecordID)
        {
            // The result is null when the ID is not found or the stored name is NULL; otherwise it
            // is the stored name.
            var sName = string.Empty;
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("select Name from CustomFunctionsIdentityID where ID = @id", cnn))
                {
                    cmd.Parameters.AddWithValue("@id", RecordID);
                    // ExecuteScalar returns the first column of the first row, or null when no row
                    // matches.
                    object oName = cmd.ExecuteScalar();
                    if (oName == null || oName == DBNull.Value)
                    {
                        sName = null;
                    }
                    else
                    {
                        sName = oName.ToString();
                    }
                }
            }
            return sName;
        }

        /// <summary>
        /// Returns the IDs of rules whose conditions or actions refer to the given custom function;
        /// the function type picks which rule table and column are searched.
        /// </summary>
        public List<int> GetRulesUsingCustomFunction(int functionID, CustomFunctionTypes functionType)
        {
            var sQueryString = string.Empty;

            var rules = new List<int>();
            // The query is chosen before any connection is opened, so an unsupported type throws
            // without touching the database.
            switch (functionType)
            {
                // Condition types look in RuleConditions.CustomConditionFunctionID; action types
                // below use RuleActions.CustomActionFunctionID.
                case CustomFunctionTypes.RuleConditionPricing:
                case CustomFunctionTypes.RuleConditionLookupPricing:
                case CustomFunctionTypes.RuleConditionLookupDrawing:
                case CustomFunctionTypes.RuleConditionBOM:
                case CustomFunctionTypes.RuleConditionLookupBOM:
                case CustomFunctionTypes.RuleConditionOrdering:
                case CustomFunctionTypes.RuleConditionDrawing:
                    sQueryString =
                        "select DISTINCT Rules.RuleID from Rules with (NOLOCK)" +
                        "Left Join RuleConditions with (NOLOCK) ON Rules.RuleID = RuleConditions.RuleID " +
                        "where CustomConditionFunctionID =  @id";
                    break;
                case CustomFunctionTypes.RuleActionPricing:
                case CustomFunctionTypes.RuleActionOrdering:
                case CustomFunctionTypes.RuleActionBOM:
                case CustomFunctionTypes.RuleActionOrderPriceOption:
                case CustomFunctionTypes.RuleActionOrderProductGroup:
                    sQueryString =
                        "select DISTINCT Rules.RuleID from Rules with (NOLOCK)" +
                        "INNER Join RuleActions with (NOLOCK) ON Rules.RuleID = RuleActions.RuleID " +
                        "where CustomActionFunctionID =  @id";
                    break;

                // Value functions are matched through the action-specific tables by
                // CustomValueFunctionID, one table each for pricing, BOM and drawing.
                case CustomFunctionTypes.RuleActionValuePricing:
                    sQueryString =
                        "SELECT DISTINCT Rules.RuleID FROM Rules with (NOLOCK) " +
                        "INNER JOIN RuleActions_Pricing with (NOLOCK) ON Rules.RuleID = RuleActions_Pricing.RuleID " +
                        "WHERE RuleActions_Pricing.CustomValueFunctionID = @id";
                    break;

                case CustomFunctionTypes.RuleActionValueBOM:
                    sQueryString =
                        "SELECT DISTINCT Rules.RuleID FROM Rules with (NOLOCK) " +
                        "INNER JOIN RuleActions_BOM with (NOLOCK) ON Rules.RuleID = RuleActions_BOM.RuleID " +
                        "WHERE RuleActions_BOM.CustomValueFunctionID = @id";
                    break;

                case CustomFunctionTypes.RuleActionValueDrawing:
                // Calculated part status functions are looked up in the drawing action table, the
                // same as drawing value functions.
                case CustomFunctionTypes.CalculatedPartStatus:
                    sQueryString =
                        "SELECT DISTINCT Rules.RuleID FROM Rules with (NOLOCK) " +
                        "INNER JOIN RuleActions_Drawing ON Rules.RuleID = RuleActions_Drawing.RuleID " +
                        "WHERE RuleActions_Drawing.CustomValueFunctionID = @id";
                    break;
                // The order message cases query a single table without DISTINCT, so the same rule
                // can come back more than once.
                case CustomFunctionTypes.RuleActionOrderMessage:
                    sQueryString = "select RuleID from RuleActions with (NOLOCK) where CustomActionFunctionID = @id";
                    break;
                case CustomFunctionTypes.OrderMessage:
                    sQueryString =
                        "select RuleID from RuleConditions with (NOLOCK) where CustomConditionFunctionID = @id";
                    break;
                default:
                    throw new NotImplementedException("Custom function type " + functionType +
                                                      " has not been implemented");
            }
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand(sQueryString, cnn))
                {
                    cmd.Parameters.AddWithValue("@id", functionID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            int RuleID = Convert.ToInt32(dr["RuleID"]);
                            // Duplicate IDs are dropped while first-seen order is kept; for rows
                            // 5, 7, 5 the result is 5, 7.
                            if (!rules.Contains(RuleID))
                            {
                                rules.Add(RuleID);
                            }
                        }
                    }
                }
            }
            return rules;
        }

        /// <summary>
        /// Removes the custom function row by ID; a missing ID deletes nothing and raises no error.
        /// </summary>
        public void DeleteCustomFunction(int RecordID)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("delete from CustomFunctionsIdentityID where ID = @id", cnn))
                {
                    cmd.Parameters.AddWithValue("@id", RecordID);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Creates the function through the AddCustomFunction stored procedure and stores the
        /// returned ID back into function.ID.
        /// </summary>
        public void AddCustomFunction(CustomFunction function)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("AddCustomFunction", cnn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.Add("@Name", System.Data.SqlDbType.NVarChar).Value = function.Name;
                    cmd.Parameters.Add("@Type", System.Data.SqlDbType.SmallInt).Value = (int) function.Type;
                    // The price book and description parameters are left out entirely when the
                    // price book ID is zero or less or the description is null or empty, leaving
                    // their handling to the procedure.
                    if (function.PriceBookID > 0)
                    {
                        cmd.Parameters.Add("@PricebookID", System.Data.SqlDbType.Int).Value = function.PriceBookID;
                    }
                    if (!string.IsNullOrEmpty(function.Description))
                    {
                        // A size of -1 declares NVarChar(max), so long descriptions are not
                        // truncated by the parameter.
                        cmd.Parameters.Add("@Description", System.Data.SqlDbType.NVarChar, -1).Value =
                            function.Description;
                    }
                    // Convert.ToInt32 turns a null scalar into 0, so function.ID becomes 0 if the
                    // procedure returns no value.
                    function.ID = Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Only the name and description are updated; the type and price book of an existing
        /// function stay as stored.
        /// </summary>
        public void UpdateCustomFunction(CustomFunction function)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd =
                    new SqlCommand(
                        "update CustomFunctionsIdentityID set [Name] = @Name, [Description] = @Description where ID = @id",
                        cnn))
                {
                    cmd.Parameters.AddWithValue("@id", function.ID);
                    cmd.Parameters.Add("@Name", System.Data.SqlDbType.NVarChar).Value = function.Name;
                    // A null or empty description is written as database NULL rather than as an
                    // empty string.
                    if (string.IsNullOrEmpty(function.Description))
                    {
                        cmd.Parameters.Add("@Description", System.Data.SqlDbType.NVarChar, -1).Value = DBNull.Value;
                    }
                    else
                    {
                        cmd.Parameters.Add("@Description", System.Data.SqlDbType.NVarChar, -1).Value =
                            function.Description;
                    }
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets a product group name by id.
        /// </summary>
        public string GetProductGroupNameFromID(int productGroupID)
        {
            // Returns the group name, or null when the ID is unknown or the group is flagged
            // deleted.
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                // ISNULL treats a NULL Deleted flag as not deleted, so only rows with a non-zero
                // flag are excluded.
                using (
                    SqlCommand cmd =
                        new SqlCommand("SELECT [Name] FROM ProductGroups WHERE ID=@ID AND ISNULL(Deleted, 0) = 0", cnn)
                    )
                {
                    cmd.Parameters.AddWithValue("@ID", productGroupID);
                    object name = cmd.ExecuteScalar();
                    if (name == null || name == DBNull.Value)
                    {
                        return null;
                    }
                    // The direct cast requires the Name column to come back as a string.
                    return (string) name;
                }
            }
        }

        #endregion

        #region Drawings

        /// <summary>
        /// Returns the list of rules that has the given drawing as a target
        /// </summary>
        public List<int> GetRulesUsingDetailDrawing(int detailDrawingID)
        {
            // Collects the rules whose drawing actions target the given detail drawing.
            var detailDrawings = new List<int>();
            const string queryString =
                @"SELECT Rules.RuleID FROM Rules WITH (NOLOCK) INNER JOIN RuleActions_Drawing WITH (NOLOCK) ON Rules.RuleID = RuleActions_Drawing.RuleID WHERE RuleActions_Drawing.TargetDetailDrawingID = @TargetDetailDrawingID";

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(queryString, conn))
                {
                    cmd.Parameters.AddWithValue("@TargetDetailDrawingID", detailDrawingID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // The query has no DISTINCT, so a rule with several actions targeting
                            // the drawing would repeat; the Contains check keeps each ID once, in
                            // first-seen order.
                            int RuleID = Convert.ToInt32(dr[0]);
                            if (!detailDrawings.Contains(RuleID))
                            {
                                detailDrawings.Add(RuleID);
                            }
                        }
                    }
                }
            }
            return detailDrawings;
        }

        /// <summary>
        /// Deletes the detail drawing row by ID; rules referring to it can be found first with
        /// GetRulesUsingDetailDrawing.
        /// </summary>
        public void DeleteDetailDrawing(int detailDrawingID)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd = new SqlCommand("DELETE FROM DetailDrawingsIdentityID WHERE ID = @ID", cnn)
                    )
                {
                    cmd.Parameters.Add("@ID", System.Data.SqlDbType.Int).Value = detailDrawingID;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Inserts a detail drawing and writes the new identity value back into detailDrawing.ID.
        /// </summary>
        public void AddDetailDrawing(DetailDrawing detailDrawing)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd =
                        new SqlCommand(
                            "INSERT INTO DetailDrawingsIdentityID (Name, SaveToLineItem, DesignPointDetail, Type, DisplayOrder, PrimaryOnLineItem) OUTPUT INSERTED.ID VALUES (@Name, @SaveToLineItem, @DesignPointDetail, @Type, @DisplayOrder, @PrimaryOnLineItem)",
                            cnn)
                    )
                {
                    cmd.Parameters.Add("@Name", System.Data.SqlDbType.NVarChar).Value = detailDrawing.Name;
                    // SaveToLineItem and DesignPointDetail are sent as 1 or 0, while
                    // PrimaryOnLineItem is passed as its own value; the Bit parameters accept both
                    // forms.
                    cmd.Parameters.Add("@SaveToLineItem", System.Data.SqlDbType.Bit).Value =
                        Convert.ToInt32(detailDrawing.SaveToLineItem);
                    cmd.Parameters.Add("@DesignPointDetail", System.Data.SqlDbType.Bit).Value =
                        Convert.ToInt32(detailDrawing.DesignPointDetail);
                    cmd.Parameters.Add("@Type", System.Data.SqlDbType.TinyInt).Value = detailDrawing.Type;
                    cmd.Parameters.Add("@DisplayOrder", System.Data.SqlDbType.Int).Value = detailDrawing.DisplayOrder;
                    cmd.Parameters.Add("@PrimaryOnLineItem", System.Data.SqlDbType.Bit).Value =
                        detailDrawing.PrimaryOnLineItem;
                    detailDrawing.ID = Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Overwrites all six editable columns of the row with the given ID; the ID itself is never
        /// changed.
        /// </summary>
        public void UpdateDetailDrawing(DetailDrawing detailDrawing)
        {
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd =
                        new SqlCommand(
                            "UPDATE DetailDrawingsIdentityID SET Name = @Name, SaveToLineItem = @SaveToLineItem, DesignPointDetail = @DesignPointDetail, Type = @Type, DisplayOrder = @DisplayOrder, PrimaryOnLineItem = @PrimaryOnLineItem WHERE ID = @ID",
                            cnn))
                {
                    cmd.Parameters.Add("@ID", System.Data.SqlDbType.Int).Value = detailDrawing.ID;
                    cmd.Parameters.Add("@Name", System.Data.SqlDbType.NVarChar).Value = detailDrawing.Name;
                    cmd.Parameters.Add("@SaveToLineItem", System.Data.SqlDbType.Bit).Value = detailDrawing.SaveToLineItem;
                    cmd.Parameters.Add("@DesignPointDetail", System.Data.SqlDbType.Bit).Value =
                        detailDrawing.DesignPointDetail;
                    cmd.Parameters.Add("@Type", System.Data.SqlDbType.TinyInt).Value = detailDrawing.Type;
                    cmd.Parameters.Add("@DisplayOrder", System.Data.SqlDbType.Int).Value = detailDrawing.DisplayOrder;
                    cmd.Parameters.Add("@PrimaryOnLineItem", System.Data.SqlDbType.Bit).Value =
                        detailDrawing.PrimaryOnLineItem;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        #endregion

        #region EDML

        /// <summary>
        /// Pairs are keyed by model ID with the name as value, the reverse of most other lookups
        /// here, and ordered by name.
        /// </summary>
        public KeyValuePair<int, string>[] GetEDMLModels()
        {
            var models = new List<KeyValuePair<int, string>>();
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd =
                        new SqlCommand("SELECT Name, ID FROM EDMLModels WITH (NOLOCK) ORDER BY Name", cnn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // The direct (int) cast requires the ID column to be a 32-bit integer.
                            models.Add(new KeyValuePair<int, string>((int) dr["ID"], dr["Name"].ToString()));
                        }
                    }
                }
            }
            return models.ToArray();
        }

        #endregion

        #region Lists

        #region Window Lists

        /// <summary>
        /// Returns TrueFalse when no question has the given ID, so a missing question cannot be
        /// told apart from a real TrueFalse question.
        /// </summary>
        public QuestionTypes GetWindowQuestionType(Guid questionID)
        {
            var type = QuestionTypes.TrueFalse;
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT QuestionType FROM Questions WHERE QuestionID = @questionID", cnn))
                {
                    cmd.Parameters.AddWithValue("@questionID", questionID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            type = (QuestionTypes) Convert.ToInt32(dr["QuestionType"]);
                        }
                    }
                }
            }
            return type;
        }

        /// <summary>
        /// Same lookup as GetWindowQuestionType, but against WrappingQuestions, with the same
        /// TrueFalse fallback.
        /// </summary>
        public QuestionTypes GetWrappingQuestionType(Guid questionID)
        {
            var type = QuestionTypes.TrueFalse;
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd =
                        new SqlCommand("SELECT QuestionType FROM WrappingQuestions WHERE QuestionID = @questionID", cnn))
                {
                    cmd.Parameters.AddWithValue("@questionID", questionID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            type = (QuestionTypes) Convert.ToInt32(dr["QuestionType"]);
                        }
                    }
                }
            }
            return type;
        }

        /// <summary>
        /// Same lookup again against GrilleAppQuestion, with the same TrueFalse fallback.
        /// </summary>
        public QuestionTypes GetGrilleAppQuestionType(Guid questionID)
        {
            var type = QuestionTypes.TrueFalse;
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd =
                        new SqlCommand(
                            "SELECT QuestionType FROM GrilleAppQuestion WHERE QuestionID = @questionID", cnn))
                {
                    cmd.Parameters.AddWithValue("@questionID", questionID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            type = (QuestionTypes) Convert.ToInt32(dr["QuestionType"]);
                        }
                    }
                }
            }
            return type;
        }

        /// <summary>
        /// Lists every window question group by backend name, in name order.
        /// </summary>
        public NameGUIDList GetWindowQuestionGroupNames()
        {
            var groups = new NameGUIDList();
            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd = new SqlCommand("SELECT GroupID, BackendName FROM QuestionGroups ORDER BY BackendName", cnn)
                    )
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // Columns are read by position: 0 is GroupID, read as a Guid, and 1 is
                            // BackendName.
                            groups.Add(new NameGUID {Name = dr[1].ToString(), ID = dr.GetGuid(0)});
                        }
                    }
                }
            }
            return groups;
        }

        /// <summary>
        /// Lists the questions of one window group; the flags restrict the question types and
        /// choose name ordering.
        /// </summary>
        public NameGUIDList GetWindowQuestionNames(Guid questionGroupID, bool multiChoiceOnly, bool sortByName)
        {
            var questions = new NameGUIDList();
            var queryString = "SELECT QuestionID, BackendName, QuestionType FROM Questions WHERE GroupID = @groupID";

            if (multiChoiceOnly)
            {
                // Keeps only questions whose type value is 0 or 3; the trailing space keeps a
                // following ORDER BY separated.
                queryString += " AND (QuestionType = 0 OR QuestionType = 3) ";
            }

            // Without this clause the SQL sets no order, so the row order is whatever the server
            // returns.
            if (sortByName)
            {
                queryString += " ORDER BY BackendName";
            }

            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (SqlCommand cmd = new SqlCommand(queryString, cnn))
                {
                    cmd.Parameters.AddWithValue("@groupID", questionGroupID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // The question's type number is stored in QuantityValue, so callers
                            // read the type from that field.
                            questions.Add(new NameGUID
                            {
                                Name = dr[1].ToString(),
                                ID = dr.GetGuid(0),
                                QuantityValue = Convert.ToInt32(dr[2])
                            });
                        }
                    }
                }
            }
            return questions;
        }

        /// <summary>
        /// Key is the answer's display name and value its backend name, ordered by display name.
        /// </summary>
        public KeyValuePair<string, string>[] GetWindowAnswerNamesForQuestion(Guid questionID)
        {
            List<KeyValuePair<string, string>> answers = new List<KeyValuePair<string, string>>();

            using (SqlConnection cnn = new SqlConnection(m_sPPlusConnectionString))
            {
                cnn.Open();
                using (
                    SqlCommand cmd =
                        new SqlCommand(
                            "SELECT DISTINCT Answers.BackendName, Answers.DisplayName FROM Answers INNER JOIN WindowQuestionsToAnswers ON (WindowQuestionsToAnswers.AnswerID = Answers.AnswerID) WHERE WindowQuestionsToAnswers.QuestionID = @questionID ORDER BY Answers.DisplayName",
                            cnn))
                {
                    cmd.Parameters.AddWithValue("@questionID", questionID);

                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            answers.Add(new KeyValuePair<string, string>(dr["DisplayName"].ToString(),
                                dr["BackendName"].ToString()));
                        }
                    }
                }
            }
            return answers.ToArray();
        }

        #endregion

        #endregion
    }
}
