/*
 * Writes an edited rule to SQL Server on one open connection: its metadata row in Rules, its
 * condition tree as rows in RuleConditions (plus RuleConditions_BOM for part, assembly and
 * base-unit targets), and its action row in RuleActions. SaveRuleMetaData runs first because it
 * fills in RuleListID and, for a new rule, RuleID, and the condition and action writers copy both
 * values into every row they insert. SaveConditions flattens the nested OR/AND condition tree into
 * one insert per node through SaveSingleCondition. DeleteAllRuleConditions removes a rule's
 * condition rows and the question and condition-type rows they reference. AddTextParameter turns
 * string values into numbered command parameters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Newtonsoft.Json;
using System.Globalization;

using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// This is the main data layer object for the application.  Contains methods for interaction with the underlying data
    /// for the application.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        
        #region Save Methods

        /// <summary>
        /// Walks the rule's condition tree and inserts one condition per node, depth first: inside
        /// each OR branch its ANDed children go first and the branch itself last, then the root's
        /// own ANDed children, and finally the root. Where a node has a ConditionTargetFilterRule,
        /// that filter is always saved just before the node. Nodes are written flat, each carrying
        /// the same RuleID and RuleListID, and none is given a link to its parent here. For
        /// example, a root with one OR branch that has two ANDed children gives four inserts: child
        /// 1, child 2, the branch, the root.
        /// </summary>
        private static void SaveConditions(SqlConnection conn, RuleDefinition RuleToSave)
        {

            SimpleRule NewSimpleRule = RuleToSave.ConditionInformation;

            //Save conditions to database (SimpleRuleConditions)
            if (NewSimpleRule.OrRules != null)
            {
                foreach (SimpleRule SRC in NewSimpleRule.OrRules)
                {
                    // AndedRules of an OR branch is read without a null check, unlike the root's
                    // OrRules and AndedRules.
                    foreach (SimpleRule AndedSRC in SRC.AndedRules)
                    {
                        // The filter rule is inserted as a condition row of its own, ahead of the
                        // condition it belongs to.
                        if (AndedSRC.ConditionTargetFilterRule != null)
                        {
                            SaveSingleCondition(conn, AndedSRC.ConditionTargetFilterRule, RuleToSave.RuleID, RuleToSave.RuleListID);
                        }
                        SaveSingleCondition(conn, AndedSRC, RuleToSave.RuleID, RuleToSave.RuleListID);
                    }

                    if (SRC.ConditionTargetFilterRule != null)
                    {
                        SaveSingleCondition(conn, SRC.ConditionTargetFilterRule, RuleToSave.RuleID, RuleToSave.RuleListID);
                    }
                    SaveSingleCondition(conn, SRC, RuleToSave.RuleID, RuleToSave.RuleListID);

                }
            }

            // ANDed conditions hung directly on the root are saved after every OR branch is done.
            if (NewSimpleRule.AndedRules != null)
            {
                foreach (SimpleRule AndedSRC in NewSimpleRule.AndedRules)
                {
                    if (AndedSRC.ConditionTargetFilterRule != null)
                    {
                        SaveSingleCondition(conn, AndedSRC.ConditionTargetFilterRule, RuleToSave.RuleID, RuleToSave.RuleListID);
                    }
                    SaveSingleCondition(conn, AndedSRC, RuleToSave.RuleID, RuleToSave.RuleListID);
                }
            }

            if (NewSimpleRule.ConditionTargetFilterRule != null)
            {
                SaveSingleCondition(conn, NewSimpleRule.ConditionTargetFilterRule, RuleToSave.RuleID, RuleToSave.RuleListID);
            }

            // The root condition is always inserted, even when it has no OR or AND children.
            SaveSingleCondition(conn, NewSimpleRule, RuleToSave.RuleID, RuleToSave.RuleListID);
        }

        /// <summary>
        /// Inserts one row into RuleConditions and reads back its RuleConditionID; when the
        /// condition names a base unit, part or assembly target, it then inserts a
        /// RuleConditions_BOM row tied to that ID. Numbers and enums are written into the SQL as
        /// literal text, and free strings go in as command parameters via AddTextParameter. Unset
        /// values are written as SQL NULL, and each field has its own test for "unset" (zero, -1, a
        /// NotSpecified member, int.MinValue, DateTime.MinValue, a null Nullable).
        /// </summary>
        private static void SaveSingleCondition(SqlConnection conn, SimpleRule ConditionToSave, int? RuleID, int? RuleListID)
        {
            // Holds the identity from the first insert so the BOM insert below can point back to
            // the same condition row.
            int NewConditionID = 0;
            string SaveStatement = "";

            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = conn;
                // Column names and SQL value texts are kept in two lists filled in pairs, so index
                // i of one matches index i of the other when the statement is joined.
                List<string> columns = new List<string>();
                List<string> values = new List<string>();



                string NewSource = "";

                // Runs before the insert because its out value becomes SourceQuestionID; with no
                // Source, NewSource stays empty and the column gets NULL.
                if (ConditionToSave.Source != null)
                {
                    AddSimpleRuleQuestion(conn, ConditionToSave.Source, out NewSource);
                }

                // Called before the insert, which writes ConditionTypes.ID into ConditionTypesID
                // under the same null and IsDefault test.
                if (ConditionToSave.ConditionTypes != null && !ConditionToSave.ConditionTypes.IsDefault)
                {
                    SaveSimpleRuleConditionDesignation(conn, ConditionToSave.ConditionTypes);
                }

                #region Columns / Values
                columns.Add("RuleListID");
                values.Add(RuleListID.ToString());
                columns.Add("RuleID");
                values.Add(RuleID.ToString());
                columns.Add("ConditionOrder");
                // Fixed-point with two decimals under the invariant culture, so a RuleOrder of 1.5
                // becomes "1.50" with a dot even on a machine whose culture uses a decimal comma.
                values.Add(ConditionToSave.RuleOrder.ToString("F2", System.Globalization.CultureInfo.InvariantCulture));
                columns.Add("SeriesID");
                // IDs like SeriesID count as set only when positive, so 0 becomes NULL, whereas
                // ProductGroupID below treats 0 as a real value.
                values.Add(ConditionToSave.SeriesID > 0 ? ConditionToSave.SeriesID.ToString() : "NULL");
                columns.Add("ProductTypeID");
                // Enum columns are stored as their integer value; a negative value or the
                // NotSpecified member gives NULL, so the member's own number is never saved.
                values.Add((int)ConditionToSave.ProductType >= 0 && ConditionToSave.ProductType != ProductTypes.NotSpecified ? Convert.ToInt32(ConditionToSave.ProductType).ToString() : "NULL");
                columns.Add("ShapeID");
                values.Add((int)ConditionToSave.Shape >= 0 && ConditionToSave.Shape != WindowTypes.NotSet ? Convert.ToInt32(ConditionToSave.Shape).ToString() : "NULL");
                columns.Add("ShapeGroup");
                values.Add((int)ConditionToSave.ShapeGroup >= 0 && ConditionToSave.ShapeGroup != ShapeGroups.NotSpecified ? Convert.ToInt32(ConditionToSave.ShapeGroup).ToString() : "NULL");
                columns.Add("BaseProductTypeID");
                values.Add((int)ConditionToSave.BaseProductType >= 0 && ConditionToSave.BaseProductType != ProductTypes.NotSpecified ? Convert.ToInt32(ConditionToSave.BaseProductType).ToString() : "NULL");
                columns.Add("ProductConfigurationID");
                // Here only negative values become NULL; there is no "not specified" member to
                // exclude.
                values.Add((int)ConditionToSave.ProductConfiguration >= 0 ? Convert.ToInt32(ConditionToSave.ProductConfiguration).ToString() : "NULL");
                columns.Add("SourceQuestionID");
                values.Add(!string.IsNullOrEmpty(NewSource) ? NewSource : "NULL");
                columns.Add("BoolConditionType");
                values.Add((int)ConditionToSave.Action >= 0 && ConditionToSave.Action != SRActions.None ? Convert.ToInt32(ConditionToSave.Action).ToString() : "NULL");
                columns.Add("WindowLocation");
                values.Add((int)ConditionToSave.WindowLocation >= 0 && ConditionToSave.WindowLocation != StandardWindowLocations.NotSpecified ? Convert.ToInt32(ConditionToSave.WindowLocation).ToString() : "NULL");
                columns.Add("CustomSizing");
                values.Add((int)ConditionToSave.CustomSizing >= 0 && ConditionToSave.CustomSizing != CustomSizings.NoValue ? Convert.ToInt32(ConditionToSave.CustomSizing).ToString() : "NULL");
                columns.Add("CustomConditionFunctionID");
                values.Add(ConditionToSave.CustomConditionFunctionID > 0 ? ConditionToSave.CustomConditionFunctionID.ToString() : "NULL");
                columns.Add("CustomCalculationID");
                // A missing CustomCalculation and one whose ID is not positive both store NULL.
                if (ConditionToSave.CustomCalculation != null)
                {
                    values.Add(ConditionToSave.CustomCalculation.ID > 0 ? ConditionToSave.CustomCalculation.ID.ToString() : "NULL");
                }
                else
                {
                    values.Add("NULL");
                }

                columns.Add("CustomCalculationValue");
                // The round-trip "R" format writes the double with enough digits to read back the
                // same value, using a dot as decimal separator.
                values.Add(ConditionToSave.CustomCalculationValue.HasValue ? ConditionToSave.CustomCalculationValue.Value.ToString("R", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("SubUnitTypeID");
                // -1 is the only SubUnitType value mapped to NULL; any other value, negatives
                // included, is stored as its integer.
                values.Add((int)ConditionToSave.SubUnitType != -1 ? Convert.ToInt32(ConditionToSave.SubUnitType).ToString() : "NULL");
                columns.Add("SubUnitName");
                // The SQL text holds only the parameter name (e.g. @p0), so the string value
                // itself never becomes part of the statement.
                values.Add(!string.IsNullOrEmpty(ConditionToSave.SubUnitName) ? AddTextParameter(cmd, SqlDbType.NVarChar, ConditionToSave.SubUnitName) : "NULL");
                columns.Add("LookRow");
                // int.MinValue marks "no row"; any other value is written as a quoted string
                // literal, e.g. 3 becomes '3'.
                values.Add(ConditionToSave.LookRow != int.MinValue ? "'" + ConditionToSave.LookRow.ToString() + "'" : "NULL");
                columns.Add("ConditionTypesID");
                values.Add(ConditionToSave.ConditionTypes != null && !ConditionToSave.ConditionTypes.IsDefault ? Convert.ToInt32(ConditionToSave.ConditionTypes.ID).ToString() : "NULL");
                columns.Add("QuoteEffectiveDate");
                // Written as a quoted yyyy-MM-dd literal, e.g. '2000-01-31', and DateTime.MinValue
                // marks an unset date.
                values.Add(ConditionToSave.QuoteEffectiveDate != DateTime.MinValue ? "'" + ConditionToSave.QuoteEffectiveDate.ToString("yyyy-MM-dd") + "'" : "NULL");
                columns.Add("MullLength");
                // G29 on a decimal drops trailing zeros, so 12.500 becomes "12.5"; the invariant
                // culture keeps a dot as separator.
                values.Add(ConditionToSave.MullLength.HasValue ? ConditionToSave.MullLength.Value.ToString("G29", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("MullThickness");
                values.Add(ConditionToSave.MullThickness.HasValue ? ConditionToSave.MullThickness.Value.ToString("G29", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("MullOption");
                values.Add(!string.IsNullOrEmpty(ConditionToSave.MullOption) ? AddTextParameter(cmd, SqlDbType.NVarChar, ConditionToSave.MullOption) : "NULL");
                columns.Add("MullOrientation");
                values.Add(ConditionToSave.MullOrientation.HasValue ? Convert.ToInt32(ConditionToSave.MullOrientation.Value).ToString() : "NULL");
                columns.Add("MullType");
                values.Add(ConditionToSave.MullType.HasValue ? Convert.ToInt32(ConditionToSave.MullType.Value).ToString() : "NULL");
                columns.Add("ConditionSearchType");
                values.Add(ConditionToSave.RuleConditionSearchType != RuleConditionSearchType.None ? Convert.ToInt32(ConditionToSave.RuleConditionSearchType).ToString() : "NULL");
                columns.Add("ConditionSearchString");
                values.Add(!string.IsNullOrEmpty(ConditionToSave.RuleConditionSearchString) ? AddTextParameter(cmd, SqlDbType.NVarChar, ConditionToSave.RuleConditionSearchString) : "NULL");
                columns.Add("ProductGroupID");
                // Non-negative means set here, so a ProductGroupID of 0 is stored as 0 and only
                // negatives become NULL.
                values.Add(ConditionToSave.ProductGroupID >= 0 ? ConditionToSave.ProductGroupID.ToString() : "NULL");
                columns.Add("WrappingWidth");
                values.Add(ConditionToSave.WrappingWidth != null ? ConditionToSave.WrappingWidth.Value.ToString("R", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("WrappingHeight");
                values.Add(ConditionToSave.WrappingHeight != null ? ConditionToSave.WrappingHeight.Value.ToString("R", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("WindowGroupWidth");
                values.Add(ConditionToSave.WindowGroupWidth != null ? ConditionToSave.WindowGroupWidth.Value.ToString("R", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("WindowGroupHeight");
                values.Add(ConditionToSave.WindowGroupHeight != null ? ConditionToSave.WindowGroupHeight.Value.ToString("R", System.Globalization.CultureInfo.InvariantCulture) : "NULL");
                columns.Add("TemplateForWindowSet");
                values.Add(ConditionToSave.TemplateForWindowSet.HasValue ? Convert.ToInt32(ConditionToSave.TemplateForWindowSet.Value).ToString() : "NULL");
                columns.Add("CheckManufacturerUser");
                // True is stored as 1 and false as NULL; this column never receives 0.
                values.Add(ConditionToSave.CheckManufacturerUser ? "1" : "NULL");

                //Client per Rule
                ClientInfoForRule ClientForRule = ConditionToSave.Client;
                columns.Add("ClientID");
                // The client ID goes in as a VarChar parameter built from ID.ToString(), and the
                // two integration IDs are each written only when the client exists and that ID is
                // not null.
                values.Add(ClientForRule != null ? AddTextParameter(cmd, SqlDbType.VarChar, ClientForRule.ID.ToString()) : "NULL");
                columns.Add("ClientIntegrationID");
                values.Add(ClientForRule != null && ClientForRule.IntegrationID != null ? AddTextParameter(cmd, SqlDbType.NVarChar, ClientForRule.IntegrationID) : "NULL");
                columns.Add("ClientIntegrationID2");
                values.Add(ClientForRule != null && ClientForRule.IntegrationID2 != null ? AddTextParameter(cmd, SqlDbType.NVarChar, ClientForRule.IntegrationID2) : "NULL");

                //Client Grouping
                ClientInfoForRule ClientGroupingForRule = ConditionToSave.ClientGrouping;
                columns.Add("ClientGroupingID");
                values.Add(ClientGroupingForRule != null ? AddTextParameter(cmd, SqlDbType.VarChar, ClientGroupingForRule.ID.ToString()) : "NULL");
                columns.Add("ClientGroupingIntegrationID");
                values.Add(ClientGroupingForRule != null && ClientGroupingForRule.IntegrationID != null ? AddTextParameter(cmd, SqlDbType.NVarChar, ClientGroupingForRule.IntegrationID) : "NULL");
                columns.Add("ClientGroupingIntegrationID2");
                values.Add(ClientGroupingForRule != null && ClientGroupingForRule.IntegrationID2 != null ? AddTextParameter(cmd, SqlDbType.NVarChar, ClientGroupingForRule.IntegrationID2) : "NULL");

                columns.Add("PKClientGroupingID");
                values.Add(ConditionToSave.PKClientGroupingID > 0 ? ConditionToSave.PKClientGroupingID.ToString() : "NULL");
                columns.Add("ConditionTarget");
                // ConditionTarget is the one enum here with no NULL case; its value is always
                // written, converted through Int16.
                values.Add(Convert.ToInt16(ConditionToSave.ConditionTarget).ToString());
                columns.Add("ConfiguratorContext");
                values.Add(ConditionToSave.ConfiguratorContext.HasValue ? ((int)ConditionToSave.ConfiguratorContext.Value).ToString() : "NULL");

                columns.Add("ParentCulture");
                values.Add(ConditionToSave.ParentCulture != null ? AddTextParameter(cmd, SqlDbType.VarChar, ConditionToSave.ParentCulture.ToString()) : "NULL");
                
                columns.Add("ActionCode");
                values.Add(ConditionToSave.ActionCode != null ? AddTextParameter(cmd, SqlDbType.VarChar, ConditionToSave.ActionCode.ToString()) : "NULL");

                columns.Add("Discount");
                values.Add(!string.IsNullOrWhiteSpace(ConditionToSave.DiscountForCondition) ? AddTextParameter(cmd, SqlDbType.NVarChar, ConditionToSave.DiscountForCondition) : "NULL");

                columns.Add("PromotionDiscount");
                values.Add(!string.IsNullOrWhiteSpace(ConditionToSave.PromotionDiscountForCondition) ? AddTextParameter(cmd, SqlDbType.NVarChar, ConditionToSave.PromotionDiscountForCondition) : "NULL");

                columns.Add("DetailDrawingID");
                values.Add(ConditionToSave.DetailDrawingID > 0 ? ConditionToSave.DetailDrawingID.ToString() : "NULL");

                #endregion

                // The paired adds above always keep the counts equal; if they ever differ, the
                // method leaves without inserting anything and without the BOM step.
                if (columns.Count != values.Count)
                {
                    return;
                }
                // Produces INSERT INTO RuleConditions (RuleListID, RuleID, ...) OUTPUT
                // INSERTED.RuleConditionID VALUES (..., @p0, ...), with parameters in the order
                // they were added.
                SaveStatement += "INSERT INTO RuleConditions ";
                SaveStatement += "(" + String.Join(", ", columns.ToArray()) + ")";
                SaveStatement += " OUTPUT INSERTED.RuleConditionID VALUES ";
                SaveStatement += "(" + String.Join(", ", values.ToArray()) + ")";

                cmd.CommandText = SaveStatement;
                // OUTPUT INSERTED.RuleConditionID makes the insert return one value, which
                // ExecuteScalar reads as the new condition's ID.
                NewConditionID = Convert.ToInt32(cmd.ExecuteScalar());

            }
            //If we have condition info that pertains to the GQDesignDB, save it here.
            if (ConditionToSave.TargetBaseUnitID > 0 || ConditionToSave.TargetPartID > 0 || ConditionToSave.TargetAssemblyID > 0)
            {
                // A second command is built because the first one's parameters and text belong to
                // the RuleConditions insert.
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    List<string> columns = new List<string>();
                    List<string> values = new List<string>();
                    // Only target IDs above zero are added as columns, so a condition with just a
                    // part target writes TargetPartID and none of the other target IDs.
                    if (ConditionToSave.TargetBaseUnitID > 0)
                    {
                        columns.Add("TargetShortDescID");
                        values.Add(ConditionToSave.TargetBaseUnitID.ToString());
                    }
                    if (ConditionToSave.TargetPartID > 0)
                    {
                        columns.Add("TargetPartID");
                        values.Add(ConditionToSave.TargetPartID.ToString());
                    }
                    if (ConditionToSave.TargetAssemblyID > 0)
                    {
                        columns.Add("TargetAssemblyID");
                        values.Add(ConditionToSave.TargetAssemblyID.ToString());
                    }
                    // Each target's comparison type is written only when ConditionTypes exists and
                    // that comparison is not NoValue; columns left out get whatever the table
                    // defaults to.
                    if (ConditionToSave.ConditionTypes != null && ConditionToSave.ConditionTypes.TargetBaseUnitCondition != ConditionTypes.NoValue)
                    {
                        columns.Add("TargetShortDescCondition");
                        values.Add(((int)ConditionToSave.ConditionTypes.TargetBaseUnitCondition).ToString());
                    }
                    if (ConditionToSave.ConditionTypes != null && ConditionToSave.ConditionTypes.TargetPartCondition != ConditionTypes.NoValue)
                    {
                        columns.Add("TargetPartCondition");
                        values.Add(((int)ConditionToSave.ConditionTypes.TargetPartCondition).ToString());
                    }
                    if (ConditionToSave.ConditionTypes != null && ConditionToSave.ConditionTypes.TargetAssemblyCondition != ConditionTypes.NoValue)
                    {
                        columns.Add("TargetAssemblyCondition");
                        values.Add(((int)ConditionToSave.ConditionTypes.TargetAssemblyCondition).ToString());
                    }
                    columns.Add("RuleListID");
                    values.Add(RuleListID.ToString());
                    columns.Add("RuleID");
                    values.Add(RuleID.ToString());
                    columns.Add("RuleConditionID");
                    // Links the BOM row to the RuleConditions row inserted above through the
                    // identity it returned.
                    values.Add(NewConditionID.ToString());

                    // Cleared first, since it still holds the RuleConditions insert text.
                    SaveStatement = "";
                    SaveStatement += "INSERT INTO RuleConditions_BOM ";
                    SaveStatement += "(" + String.Join(", ", columns.ToArray()) + ")";
                    SaveStatement += " VALUES ";
                    SaveStatement += "(" + String.Join(", ", values.ToArray()) + ")";

                    cmd.CommandText = SaveStatement;
                    cmd.ExecuteNonQuery();
                }
            }
        }


        private static string AddTextParameter(SqlCommand cmd, SqlDbType type, string value)
        {
            string name = "@p" + cmd.Parameters.Count.ToString(CultureInfo.InvariantCulture);
            cmd.Parameters.Add(name, type).Value = value;
            return name;
        }

        /// <summary>
        /// Deletes a rule's saved conditions in one batch; rule IDs of zero or less do nothing, so
        /// an unsaved rule (RuleID -1) never reaches the database here.
        /// </summary>
        private static void DeleteAllRuleConditions(SqlConnection conn, int ruleIDToDeleteConditionsFrom)
        {
            if (ruleIDToDeleteConditionsFrom > 0)
            {
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    // The question and condition-type deletes run first because their subqueries
                    // read SourceQuestionID and ConditionTypesID from the RuleConditions rows the
                    // third statement removes; run in the other order they would match nothing.
                    string CommandText = "DELETE FROM SimpleRuleQuestions WHERE ID IN (SELECT SourceQuestionID FROM RuleConditions WHERE RuleID = @rid); "
                        + "DELETE FROM SimpleRuleConditions WHERE ID IN (SELECT ConditionTypesID FROM RuleConditions WHERE RuleID = @rid); "
                        + "DELETE FROM RuleConditions WHERE RuleID = @rid; "
                        + "DELETE FROM RuleConditions_BOM WHERE RuleID = @rid; ";
                    cmd.CommandText = CommandText;
                    // One parameter serves all four statements in the batch.
                    cmd.Parameters.AddWithValue("rid", ruleIDToDeleteConditionsFrom);
                    cmd.ExecuteNonQuery();
                }
            }

        }

        /// <summary>
        /// Inserts or updates the rule's row in Rules, first getting a RuleListID when the rule has
        /// none. A RuleID of -1 selects the insert path, and the insert writes the new identity
        /// back into RuleToSave.RuleID. After that, a later save of the same object takes the
        /// update path, and the condition and action writers have a real RuleID and RuleListID to
        /// store.
        /// </summary>
        private static void SaveRuleMetaData(SqlConnection conn, RuleDefinition RuleToSave)
        {
            //Determine if this is an insert or an update (are we creating a rule or are we saving an existing rule)

            bool IsInsert = false;

            // Only -1 means new; any other value, 0 included, is treated as an existing rule and
            // updated.
            if (RuleToSave.RuleID == -1)
            {
                IsInsert = true;
            }

            //Save off all the RuleBasicInformation (do a create db call when in an Entity)

            if (RuleToSave.RuleListID < 1)
            {
                int NewRuleListID = 0;
                // For a BOM action, the action's assembly, part, instruction and routing-code
                // targets are passed to GetRuleListID; other actions pass -1 for all five.
                if (RuleToSave.ActionInformation is BOMRuleAction)
                {
                    BOMRuleAction bomRuleRuleAction = RuleToSave.ActionInformation as BOMRuleAction;
                    NewRuleListID = PKToolsDataAccess.PKToolsDataAccess.GetRuleListID(conn, RuleToSave.RuleType, RuleToSave.PriceBookID, RuleToSave.ParametricID, bomRuleRuleAction.TargetAssemblyID, bomRuleRuleAction.TargetPartID, bomRuleRuleAction.TargetAssmInstrID, bomRuleRuleAction.TargetPartInstrID, bomRuleRuleAction.TargetRoutingCodeID, true);
                }
                else
                {
                    NewRuleListID = PKToolsDataAccess.PKToolsDataAccess.GetRuleListID(conn, RuleToSave.RuleType, RuleToSave.PriceBookID, RuleToSave.ParametricID, -1, -1, -1, -1, -1, true);
                }
                //Creation of new RuleListID failed. End.
                if (NewRuleListID > 0)
                {
                    RuleToSave.RuleListID = NewRuleListID;
                }
                else
                {
                    // A RuleListID of zero or less aborts the save before any Rules row is
                    // written.
                    throw new ApplicationException("Creation of a new RuleListID failed, causing saving to fail.");
                }
            }


            // RuleListID is set by this point, so the @rlid parameter below always gets the list
            // this rule belongs to.
            if (IsInsert)
            {
                // The trailing SELECT SCOPE_IDENTITY() makes ExecuteScalar return the
                // identity value, which becomes the new RuleID.
                using (SqlCommand cmd = new SqlCommand("INSERT INTO Rules (RuleListID,IsGroup,ParentID,RuleOrder,GroupName,GroupDescription,Description, PriceModType, Disabled, ValidateFullPartNumber, SplitPoint) VALUES(@rlid,@ig,@pid,@ro,@gn,@gd,@desc, @PriceModType, @Disabled, @vFullPartNumber,@SplitPoint) SELECT SCOPE_IDENTITY() ", conn))
                {

                    cmd.Parameters.AddWithValue("rlid", RuleToSave.RuleListID);
                    cmd.Parameters.AddWithValue("ig", RuleToSave.IsGroup);
                    cmd.Parameters.AddWithValue("pid", RuleToSave.ParentID);
                    cmd.Parameters.AddWithValue("ro", RuleToSave.RuleOrder);

                    // An empty GroupName is stored as NULL instead of an empty string; Description
                    // below is handled the same way.
                    if (string.IsNullOrEmpty(RuleToSave.GroupName))
                    {
                        cmd.Parameters.AddWithValue("gn", System.DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("gn", RuleToSave.GroupName);
                    }

                    // GroupDescription is always written as NULL, on insert and on update alike.
                    cmd.Parameters.AddWithValue("gd", System.DBNull.Value);

                    if (string.IsNullOrEmpty(RuleToSave.Description))
                    {
                        cmd.Parameters.AddWithValue("desc", System.DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("desc", RuleToSave.Description);
                    }

                    // PriceModTypes.NotSet is stored as NULL; any other member is stored as its
                    // integer.
                    if (RuleToSave.PriceModType == PriceModTypes.NotSet)
                    {
                        cmd.Parameters.AddWithValue("@PriceModType", System.DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@PriceModType", (int)RuleToSave.PriceModType);
                    }

                    cmd.Parameters.AddWithValue("@Disabled", RuleToSave.Disabled);
                    cmd.Parameters.AddWithValue("vFullPartNumber", RuleToSave.ValidateFullPartNumber);
                    cmd.Parameters.AddWithValue("@SplitPoint", RuleToSave.SplitPoint);

                    object execOutput = cmd.ExecuteScalar();
                    RuleToSave.RuleID = Convert.ToInt32(execOutput);

                }
            }
            else
            {
                // Rewrites every column of the existing row, so each value left unset on
                // RuleToSave clears the stored one.
                using (SqlCommand cmd = new SqlCommand("UPDATE Rules SET RuleListID = @rlid,IsGroup = @ig,ParentID = @pid,RuleOrder = @ro,GroupName = @gn,GroupDescription = @gd,Description = @desc , PriceModType = @PriceModType, Disabled = @Disabled, ValidateFullPartNumber = @vFullPartNumber, SplitPoint=@SplitPoint WHERE RuleID = @rid", conn))
                {
                    cmd.Parameters.AddWithValue("rid", RuleToSave.RuleID);
                    cmd.Parameters.AddWithValue("rlid", RuleToSave.RuleListID);
                    cmd.Parameters.AddWithValue("ig", RuleToSave.IsGroup);
                    cmd.Parameters.AddWithValue("pid", RuleToSave.ParentID);
                    cmd.Parameters.AddWithValue("ro", RuleToSave.RuleOrder);

                    if (string.IsNullOrEmpty(RuleToSave.GroupName))
                    {
                        cmd.Parameters.AddWithValue("gn", System.DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("gn", RuleToSave.GroupName);
                    }

                    cmd.Parameters.AddWithValue("gd", System.DBNull.Value);

                    if (string.IsNullOrEmpty(RuleToSave.Description))
                    {
                        cmd.Parameters.AddWithValue("desc", System.DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("desc", RuleToSave.Description);
                    }

                    if (RuleToSave.PriceModType == PriceModTypes.NotSet)
                    {
                        cmd.Parameters.AddWithValue("@PriceModType", System.DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@PriceModType", (int)RuleToSave.PriceModType);
                    }

                    cmd.Parameters.AddWithValue("@Disabled", RuleToSave.Disabled);
                    cmd.Parameters.AddWithValue("vFullPartNumber", RuleToSave.ValidateFullPartNumber);
                    cmd.Parameters.AddWithValue("@SplitPoint", RuleToSave.SplitPoint);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Inserts or updates the rule's single RuleActions row. A positive RuleActionID means the
        /// row exists: its old target question is deleted first, then the action's current
        /// TargetQuestion, if any, is saved and its new ID goes into TargetQuestionID. On insert
        /// the new identity is written back to RuleActionID, so saving the same object again
        /// updates that row.
        /// </summary>
        private static void SaveBasicRuleActionInformation(SqlConnection conn, RuleDefinition RuleToSave)
        {
            // Determine if this is an insert or an update (are we creating a rule or are we saving an existing rule)
            string InsertOrUpdate = null;

            bool IsInsert = true;

            if (RuleToSave.ActionInformation.RuleActionID > 0)
            {
                IsInsert = false;

                //Remove filter if it is there, this allows for removal of filters when they are no longer present.
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "DELETE FROM SimpleRuleQuestions WHERE ID IN (SELECT TargetQuestionID FROM RuleActions WHERE RuleActionID = @raid)";
                    cmd.Parameters.AddWithValue("raid", RuleToSave.ActionInformation.RuleActionID);
                    cmd.ExecuteNonQuery();
                }
            }

            string NewTarget = null;
            // With no TargetQuestion, TargetQuestionID is written as NULL below, leaving the
            // action with no question after the old one was deleted.
            if (RuleToSave.ActionInformation.TargetQuestion != null)
            {
                //Save off target question and put the target question ID number into NewTarget
                if (AddSimpleRuleQuestion(conn, RuleToSave.ActionInformation.TargetQuestion, out NewTarget))
                {
                    // When AddSimpleRuleQuestion returns true, its out text is parsed as the new
                    // question ID; int.Parse throws if that text is not an integer.
                    RuleToSave.ActionInformation.TargetQuestion.ID = int.Parse(NewTarget);
                }
            }

            //Generate SQL INSERT or UPDATE statement
            if (IsInsert)
            {
                // As with Rules, SCOPE_IDENTITY supplies the new RuleActionID to ExecuteScalar.
                InsertOrUpdate = "INSERT INTO RuleActions (RuleListID,RuleId,Action,TargetQuestionID,TargetProductTypeID,TargetShapeID,CustomActionFunctionID,RuleLookupTableID,TargetSeriesID,TargetBaseProductTypeID,TargetProductConfigurationID,TargetPropertyName,TargetPropertyValue,StepSetID) VALUES(@rlid,@rid,@act,@tqid,@tptid,@tsid,@cafid,@rtlid,@tseriesid,@tbaseproductid,@tproductcofigid,@tpn,@tpv,@stepsetid) SELECT SCOPE_IDENTITY() ";

            }
            else
            {
                // Unlike Rules, the action row's own RuleActionID picks the row, and RuleId is
                // rewritten along with the other columns.
                InsertOrUpdate = "UPDATE RuleActions SET RuleListID = @rlid,RuleId = @rid,Action = @act,TargetQuestionID = @tqid,TargetProductTypeID = @tptid,TargetShapeID = @tsid,CustomActionFunctionID = @cafid,RuleLookupTableID = @rtlid,TargetSeriesID=@tseriesid,TargetBaseProductTypeID=@tbaseproductid,TargetProductConfigurationID=@tproductcofigid,TargetPropertyName=@tpn,TargetPropertyValue=@tpv,StepSetID=@stepsetid WHERE RuleActionID = @raid  ";
            }

            using (SqlCommand cmd = new SqlCommand(InsertOrUpdate, conn))
            {
                //Update statements have a WHERE clause, all pieces have been collected for that and it's safe to add it to the SQL command

                if (!IsInsert)
                {
                    cmd.Parameters.AddWithValue("raid", RuleToSave.ActionInformation.RuleActionID);
                }

                cmd.Parameters.AddWithValue("rlid", RuleToSave.RuleListID);
                cmd.Parameters.AddWithValue("rid", RuleToSave.RuleID);
                cmd.Parameters.AddWithValue("act", RuleToSave.ActionInformation.Action);

                // The question ID parameter gets a real value only when the ID is positive, which
                // after the save above holds when AddSimpleRuleQuestion returned true.
                if (RuleToSave.ActionInformation.TargetQuestion != null && RuleToSave.ActionInformation.TargetQuestion.ID > 0)
                {
                    cmd.Parameters.AddWithValue("tqid", RuleToSave.ActionInformation.TargetQuestion.ID);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tqid", System.DBNull.Value);
                }

                if (RuleToSave.ActionInformation.TargetProductType != ProductTypes.NotSpecified)
                {
                    cmd.Parameters.AddWithValue("tptid", RuleToSave.ActionInformation.TargetProductType);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tptid", System.DBNull.Value);
                }

                if (RuleToSave.ActionInformation.TargetShape != WindowTypes.NotSet)
                {
                    cmd.Parameters.AddWithValue("tsid", RuleToSave.ActionInformation.TargetShape);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tsid", System.DBNull.Value);
                }

                if (RuleToSave.ActionInformation.CustomActionFunctionID != 0)
                {
                    cmd.Parameters.AddWithValue("cafid", RuleToSave.ActionInformation.CustomActionFunctionID);
                }
                else
                {
                    cmd.Parameters.AddWithValue("cafid", System.DBNull.Value);
                }

                if (RuleToSave.ActionInformation.RuleLookupTableID != 0)
                {
                    cmd.Parameters.AddWithValue("rtlid", RuleToSave.ActionInformation.RuleLookupTableID);
                }
                else
                {
                    cmd.Parameters.AddWithValue("rtlid", System.DBNull.Value);
                }

                // Series 0 is stored as a real value here; only negative TargetSeries values
                // become NULL.
                if (RuleToSave.ActionInformation.TargetSeries >= 0)
                {
                    cmd.Parameters.AddWithValue("tseriesid", RuleToSave.ActionInformation.TargetSeries);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tseriesid", System.DBNull.Value);
                }

                if (RuleToSave.ActionInformation.TargetBaseProductType != ProductTypes.NotSpecified)
                {
                    cmd.Parameters.AddWithValue("tbaseproductid", RuleToSave.ActionInformation.TargetBaseProductType);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tbaseproductid", System.DBNull.Value);
                }

                // Product configuration is stored as its integer when non-negative, and negatives
                // become NULL.
                if ((int)RuleToSave.ActionInformation.TargetProductConfiguration >= 0)
                {
                    cmd.Parameters.AddWithValue("tproductcofigid", (int)RuleToSave.ActionInformation.TargetProductConfiguration);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tproductcofigid", System.DBNull.Value);
                }

                // Only null becomes NULL; an empty property name or value is stored as an empty
                // string.
                if (RuleToSave.ActionInformation.TargetPropertyName != null)
                {
                    cmd.Parameters.AddWithValue("tpn", RuleToSave.ActionInformation.TargetPropertyName);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tpn", System.DBNull.Value);

                }

                if (RuleToSave.ActionInformation.TargetPropertyValue != null)
                {
                    cmd.Parameters.AddWithValue("tpv", RuleToSave.ActionInformation.TargetPropertyValue);
                }
                else
                {
                    cmd.Parameters.AddWithValue("tpv", System.DBNull.Value);
                }

                cmd.Parameters.AddWithValue("stepsetid", RuleToSave.ActionInformation.StepSetID.HasValue ? RuleToSave.ActionInformation.StepSetID.Value : (object)DBNull.Value);//conversion from null to DBNull.Value


                // The insert returns the new RuleActionID through ExecuteScalar; the update
                // returns nothing to read.
                if (IsInsert)
                {
                    object execOutput = cmd.ExecuteScalar();
                    int NewID = Convert.ToInt32(execOutput);
                    RuleToSave.ActionInformation.RuleActionID = NewID;
                }
                else
                {
                    cmd.ExecuteNonQuery();
                }
            }
        }
        #endregion

    }
}
