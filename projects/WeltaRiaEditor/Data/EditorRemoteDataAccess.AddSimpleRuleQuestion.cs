/*
 * Saves the questions and actions of an editor rule into SQL Server tables, reads the entry door
 * group list, and loads one full rule. Every method takes an already open SqlConnection, uses it
 * as given without opening or closing it, and creates and disposes its own SqlCommand. Each action
 * saver builds a single statement: an UPDATE when the action object already carries a positive row
 * ID, otherwise an INSERT followed by a query for the new identity. AddSimpleRuleQuestion works
 * the same way but always inserts, returning the new row's ID through OUTPUT INSERTED.ID.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using System.Data;
using System.Text;
using System.Globalization;
using System.Xml.XPath;
using System.Xml.Serialization;
using WeltaRia;
using WeltaRia.PKToolsServices;
using ZALDETIA.Services.Data;
using ZALDETIA.Services;
using Newtonsoft.Json;
using ZALDETIA.Services.WebServices;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region paradigm plus rule saving
        #region save methods for each rule action
        /// <summary>
        /// Inserts one row into SimpleRuleQuestions and returns true when the insert hands back a
        /// non-empty ID in NewID. It returns false without touching the database for an unsupported
        /// type, a window or wrapping question with neither a question ID nor a group ID, or a
        /// grille app or grille pattern whose AnswerValue is not an integer. The column list and
        /// value list are built in two parallel builders and joined only at the end.
        /// </summary>
        private static bool AddSimpleRuleQuestion(SqlConnection conn, SimpleRuleQuestion SourceRuleQuestion, out string NewID)
        {
            // One command serves both the optional group lookup and the final insert, so the
            // @AnswerData and @IDValue parameters added along the way stay attached to the insert.
            using (var sql = new SqlCommand())
            {
                sql.Connection = conn;
                // The out value is set before any early return, so every false result from the
                // checks below leaves NewID empty.
                NewID = string.Empty;

                //The source rule question must be the proper type to save to database.
                SimpleRuleQuestionTypes ruleQuestionType = SourceRuleQuestion.Type;
                // Thirteen types are accepted. Every other type is rejected here, before any query
                // runs.
                if (ruleQuestionType != SimpleRuleQuestionTypes.WindowQuestion && ruleQuestionType != SimpleRuleQuestionTypes.WrappingQuestion && ruleQuestionType != SimpleRuleQuestionTypes.GrilleAppQuestion
                    && ruleQuestionType != SimpleRuleQuestionTypes.GrilleApp && ruleQuestionType != SimpleRuleQuestionTypes.GrillePattern
                    && ruleQuestionType != SimpleRuleQuestionTypes.GrillePatternQuestion && ruleQuestionType != SimpleRuleQuestionTypes.WindowDimension && ruleQuestionType != SimpleRuleQuestionTypes.ExtensibleMullQuestion
                    && ruleQuestionType != SimpleRuleQuestionTypes.SpecialQuestions
                    && ruleQuestionType != SimpleRuleQuestionTypes.WindowSetDimension && ruleQuestionType != SimpleRuleQuestionTypes.WindowGroupDimension 
                    && ruleQuestionType != SimpleRuleQuestionTypes.LayoutQuestion
                    && ruleQuestionType != SimpleRuleQuestionTypes.KnowledgeTreeQuestions)
                    return false;

                // The two builders are filled in lockstep. Each column name appended to
                // queryBuilder must be matched by exactly one value, in the same position, in
                // valueBuilder.
                StringBuilder queryBuilder = new StringBuilder();
                queryBuilder.Append(@"INSERT INTO SimpleRuleQuestions (");
                StringBuilder valueBuilder = new StringBuilder();
                valueBuilder.Append("(");

                bool added = false;
                // Only window and wrapping questions belong to a question group. They get a group
                // column, and for them an empty QuestionID means the row stands for a whole group.
                bool isQuestionOrWrappingQuestion = (ruleQuestionType == SimpleRuleQuestionTypes.WindowQuestion ||
                                                    ruleQuestionType == SimpleRuleQuestionTypes.WrappingQuestion);
                bool isGroup = false;
                if (isQuestionOrWrappingQuestion)
                {
                    string questionFieldName = string.Empty;
                    string tableName = string.Empty;
                    // isGroup can become true only inside this branch, so every other type always
                    // goes on to the answer and ID columns below.
                    isGroup = (SourceRuleQuestion.QuestionID == Guid.Empty);
                    if (isGroup && SourceRuleQuestion.GroupID == Guid.Empty)
                        return false;

                    // Window questions store their group in QuestionGroupID and look it up in
                    // QuestionGroups or Questions. Wrapping questions use the matching Wrapping
                    // tables and column.
                    if (ruleQuestionType == SimpleRuleQuestionTypes.WindowQuestion)
                    {
                        questionFieldName = "QuestionGroupID";
                        tableName = isGroup ? "QuestionGroups" : "Questions";
                    }
                    else if (ruleQuestionType == SimpleRuleQuestionTypes.WrappingQuestion)
                    {
                        questionFieldName = "WrappingQuestionGroupID";
                        tableName = isGroup ? "WrappingQuestionGroups" : "WrappingQuestions";
                    }

                    // For a group this only re-reads the given GroupID from the group table. For a
                    // single question it fetches the question's parent group. Example: a window
                    // question with QuestionID q runs SELECT GroupID FROM Questions WHERE
                    // QuestionID = 'q', and the group found is stored in QuestionGroupID.
                    sql.CommandText = "SELECT GroupID FROM " + tableName + " WHERE " + (isGroup ? "GroupID" : "QuestionID") + " = '" +
                        (isGroup ? SourceRuleQuestion.GroupID : SourceRuleQuestion.QuestionID).ToString() + "'";
                    // When no row matches, ExecuteScalar gives null, which Convert.ToString turns
                    // into an empty string. The value then written is '' rather than a missing
                    // column.
                    string groupID = Convert.ToString(sql.ExecuteScalar());
                    queryBuilder.Append(questionFieldName);
                    valueBuilder.Append("'");
                    valueBuilder.Append(groupID);
                    valueBuilder.Append("'");
                    
                    // Marks that a column is already present, so the next column needs a leading
                    // comma.
                    added = true;

                }

                // A group row gets no answer, ID, condition or visibility columns. It holds only
                // the group column and RuleQuestionType.
                if (!isGroup)
                {
                    string dataFieldName;
                    string dataValue;

                    //Get the proper data field and value first.
                    int temp = 0;
                    // The parse result matters only for grille apps and grille patterns. Even for
                    // them, the original AnswerValue text is what gets stored, not the parsed
                    // number.
                    bool validParse = int.TryParse(SourceRuleQuestion.AnswerValue, out temp);
                    if (ruleQuestionType == SimpleRuleQuestionTypes.GrilleApp)
                    {
                        // A grille app answer must be an integer ID string. For example "abc"
                        // fails here and no row is written.
                        if (!validParse)
                            return false;

                        dataFieldName = "GrilleAppID";
                        dataValue = SourceRuleQuestion.AnswerValue;
                    }
                    else if (ruleQuestionType == SimpleRuleQuestionTypes.GrillePattern)
                    {
                        if (!validParse)
                            return false;

                        dataFieldName = "GrillePatternID";
                        dataValue = SourceRuleQuestion.AnswerValue;
                    }
                    else if ((SourceRuleQuestion.QuestionConditionType == QuestionConditionTypes.IsOptionCollection ||
                            SourceRuleQuestion.QuestionConditionType == QuestionConditionTypes.ValueNotInOptionCollection) &&
                            !(ruleQuestionType == SimpleRuleQuestionTypes.WindowDimension && SourceRuleQuestion.QuestionConditionType == QuestionConditionTypes.IsOptionCollection))
                    {
                        // Option-collection conditions store the raw AnswerValue. The one
                        // exception is a window dimension with IsOptionCollection, which falls
                        // through to AnswerBackendName like every other condition.
                        dataFieldName = "AnswerValue";
                        dataValue = SourceRuleQuestion.AnswerValue;
                    }
                    else
                    {
                        // This is the default for every remaining type and condition: the answer
                        // is saved by its backend name, taken from AnswerName rather than
                        // AnswerValue.
                        dataFieldName = "AnswerBackendName";
                        dataValue = SourceRuleQuestion.AnswerName;
                    }

                    // A comma is needed only when the group column came first. Otherwise the
                    // answer column opens the column list.
                    if (added)
                    {
                        queryBuilder.Append(",");
                        valueBuilder.Append(",");
                    }

                    queryBuilder.Append(dataFieldName);
                    valueBuilder.Append("@AnswerData");

                    // The answer text always travels as a parameter, whichever column receives it.
                    sql.Parameters.AddWithValue("@AnswerData", dataValue);


                    added = true;
                
                    //now determine what type of question it is and what ID field to save to
                    string id_fieldname = string.Empty;
                    string id_value = string.Empty;

                    // Numeric ID values are written straight into the SQL text. Non-numeric ones
                    // go through the @IDValue parameter.
                    bool isNumericType = false;

                    switch (ruleQuestionType)
                    {
                        // For knowledge-tree questions AnswerBackendName is chosen as the ID
                        // column unless the answer branch above already picked AnswerBackendName.
                        case SimpleRuleQuestionTypes.KnowledgeTreeQuestions:
                            {
                                id_fieldname = dataFieldName == "AnswerBackendName" ? string.Empty : "AnswerBackendName";
                                id_value = SourceRuleQuestion.AnswerName;
                                break;
                            }
                        // Question-style types store the QuestionID Guid as a string. Window,
                        // wrapping, grille app, grille pattern and layout questions each use their
                        // own column for it.
                        case SimpleRuleQuestionTypes.WindowQuestion:
                            {
                                id_fieldname = "QuestionID";
                                id_value = SourceRuleQuestion.QuestionID.ToString();
                                break;
                            }
                        case SimpleRuleQuestionTypes.WrappingQuestion:
                            {
                                id_fieldname = "WrappingQuestionID";
                                id_value = SourceRuleQuestion.QuestionID.ToString();
                                break;
                            }
                        case SimpleRuleQuestionTypes.GrilleAppQuestion:
                            {
                                id_fieldname = "GrilleAppQuestionID";
                                id_value = SourceRuleQuestion.QuestionID.ToString();
                                break;
                            }
                        case SimpleRuleQuestionTypes.GrillePatternQuestion:
                            {
                                id_fieldname = "GrillePatternQuestionID";
                                id_value = SourceRuleQuestion.QuestionID.ToString();
                                break;
                            }
                        // All three dimension types read DimensionID and differ only in the target
                        // column.
                        case SimpleRuleQuestionTypes.WindowDimension:
                            {
                                id_fieldname = "DimensionID";
                                id_value = SourceRuleQuestion.DimensionID.ToString();
                                break;
                            }
                        case SimpleRuleQuestionTypes.WindowSetDimension:
                            {
                                id_fieldname = "WindowSetDimensionID";
                                id_value = SourceRuleQuestion.DimensionID.ToString();
                                break;
                            }
                        case SimpleRuleQuestionTypes.WindowGroupDimension:
                            {
                                id_fieldname = "WindowGroupDimensionID";
                                id_value = SourceRuleQuestion.DimensionID.ToString();
                                break;
                            }
                        case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
                            {
                                id_fieldname = "ExtensibleMullQuestionID";
                                id_value = SourceRuleQuestion.ExtensibleMullQuestionID.ToString();
                                // ExtensibleMullQuestionID is written as a bare number, so the
                                // value text appears unquoted in the statement.
                                isNumericType = true;
                                break;
                            }
                        case SimpleRuleQuestionTypes.SpecialQuestions:
                            {
                                id_fieldname = "SpecialType";
                                // Special questions ignore the source's own IDs. They always store
                                // the integer value of IntermediatePage in SpecialType.
                                id_value = ((int)SpecialSimpleRuleQuestionTypes.IntermediatePage).ToString();
                                isNumericType = true;
                                break;
                            }
                        case SimpleRuleQuestionTypes.LayoutQuestion:
                            {
                                id_fieldname = "LayoutQuestionID";
                                id_value = SourceRuleQuestion.QuestionID.ToString();
                                break;
                            }
                    }
                    // The ID column is left out when no case set it: grille apps, grille patterns,
                    // and knowledge-tree questions whose answer already went to AnswerBackendName.
                    // This keeps any column from being named twice.
                    if (id_fieldname.Length > 0)
                    {
                        queryBuilder.Append(",");
                        valueBuilder.Append(",");
                        queryBuilder.Append(id_fieldname);
                        if (isNumericType)
                            valueBuilder.Append(id_value);
                        else
                        {
                            valueBuilder.Append("@IDValue");
                            // AddWithValue with a string sends the Guid text, and the server
                            // converts it for the target column.
                            sql.Parameters.AddWithValue("@IDValue", id_value);
                        }
                    }
                    // Grille apps and grille patterns carry no condition or visibility. Every
                    // other non-group type stores the condition enum as an integer and
                    // CheckVisibility as 1 or 0.
                    if ((ruleQuestionType != SimpleRuleQuestionTypes.GrilleApp) &&
                        (ruleQuestionType != SimpleRuleQuestionTypes.GrillePattern))
                    {
                        queryBuilder.Append(",QuestionConditionType");
                        valueBuilder.Append(",");
                        valueBuilder.Append(((int)SourceRuleQuestion.QuestionConditionType).ToString());
                        queryBuilder.Append(",VisibilityCondition");
                        valueBuilder.Append(",");
                        valueBuilder.Append(((SourceRuleQuestion.CheckVisibility) ? 1 : 0).ToString());
                        if (SourceRuleQuestion.Type == SimpleRuleQuestionTypes.KnowledgeTreeQuestions)
                        {
                            // Knowledge-tree questions also store GenericIntID, appended unquoted
                            // as its number.
                            queryBuilder.Append(",GenericIntID");
                            valueBuilder.Append(", ");
                            valueBuilder.Append(SourceRuleQuestion.GenericIntID);
                        }

                    }

                }

               
                // RuleQuestionType is always the last column. Its leading comma is always valid,
                // because by this point either the group column or the answer column has been
                // added.
                queryBuilder.Append(",RuleQuestionType");
                valueBuilder.Append(", ");
                valueBuilder.Append((int)SourceRuleQuestion.Type);
                valueBuilder.Append("");
                // OUTPUT INSERTED.ID makes the insert itself return the new row's ID, so the
                // ExecuteScalar below needs no second query.
                queryBuilder.Append(") OUTPUT INSERTED.ID VALUES ");
                valueBuilder.Append(")");

                queryBuilder.Append(valueBuilder.ToString());

                // Example: a window dimension with IsOptionCollection gives INSERT INTO
                // SimpleRuleQuestions
                // (AnswerBackendName,DimensionID,QuestionConditionType,VisibilityCondition,RuleQuestionType)
                // OUTPUT INSERTED.ID VALUES (@AnswerData,@IDValue,<condition int>,<0 or 1>, <type
                // int>).
                sql.CommandText = queryBuilder.ToString();
                NewID = Convert.ToString(sql.ExecuteScalar());
            }
            // Success means the insert returned a value that renders as a non-empty string.
            return NewID != null && NewID.Length > 0;
        }

        /// <summary>
        /// Writes a pricing rule action to RuleActions_Pricing. It updates the row whose ID is
        /// PricingRuleActionID when that ID is positive, and inserts a new row otherwise. Every
        /// optional value that is unset by its own rule is sent as DBNull, so the column is stored
        /// as NULL.
        /// </summary>
        private static void SavePricingRuleActionInformation(SqlConnection pplusConn, RuleDefinition RuleToSave)
        {
            RuleDefinition r = new RuleDefinition();
            using (SqlCommand conSQLCmd = new SqlCommand())
            {
                conSQLCmd.Connection = pplusConn;

                // ActionInformation must be a PricingRuleAction. With any other type the as-cast
                // yields null, and the first property read throws.
                PricingRuleAction priceAction = RuleToSave.ActionInformation as PricingRuleAction;

                // All twenty value parameters are added before choosing between update and insert,
                // so both statements can reference the same set.
                conSQLCmd.Parameters.AddWithValue("RuleListID", RuleToSave.RuleListID);
                conSQLCmd.Parameters.AddWithValue("RuleID", RuleToSave.RuleID);

                if (priceAction.TargetPriceModID > 0)
                    conSQLCmd.Parameters.AddWithValue("TargetPriceModID", priceAction.TargetPriceModID);
                else
                    conSQLCmd.Parameters.AddWithValue("TargetPriceModID", DBNull.Value);

                // The property is kept only when its price mod ID is positive. Without a target
                // mod, any leftover property value is stored as NULL.
                if (priceAction.TargetPriceModID > 0)
                    conSQLCmd.Parameters.AddWithValue("TargetPriceModProperty", priceAction.TargetPriceModProperty);
                else
                    conSQLCmd.Parameters.AddWithValue("TargetPriceModProperty", DBNull.Value);

                if (priceAction.TargetPriceBookID > 0)
                    conSQLCmd.Parameters.AddWithValue("TargetPriceBookID", priceAction.TargetPriceBookID);
                else
                    conSQLCmd.Parameters.AddWithValue("TargetPriceBookID", DBNull.Value);

                if (priceAction.ValuePriceModID > 0)
                    conSQLCmd.Parameters.AddWithValue("ValuePriceModID", priceAction.ValuePriceModID);
                else
                    conSQLCmd.Parameters.AddWithValue("ValuePriceModID", DBNull.Value);

                if (priceAction.ValuePriceModID > 0)
                    conSQLCmd.Parameters.AddWithValue("ValuePriceModProperty", priceAction.ValuePriceModProperty);
                else
                    conSQLCmd.Parameters.AddWithValue("ValuePriceModProperty", DBNull.Value);

                // NotSet is the "no standard variable" value and maps to NULL. Any other enum
                // value is passed through as the parameter.
                if (priceAction.ValueStandardPricingVariable != StandardCalculations.NotSet)
                    conSQLCmd.Parameters.AddWithValue("ValueStandardPricingVariable", priceAction.ValueStandardPricingVariable);
                else
                    conSQLCmd.Parameters.AddWithValue("ValueStandardPricingVariable", DBNull.Value);

                if (priceAction.ValuePricingVariableID > 0)
                    conSQLCmd.Parameters.AddWithValue("ValuePricingVariableID", priceAction.ValuePricingVariableID);
                else
                    conSQLCmd.Parameters.AddWithValue("ValuePricingVariableID", DBNull.Value);

                if (priceAction.ValuePricingLookupID > 0)
                    conSQLCmd.Parameters.AddWithValue("ValuePricingLookupID", priceAction.ValuePricingLookupID);
                else
                    conSQLCmd.Parameters.AddWithValue("ValuePricingLookupID", DBNull.Value);

                // Either a missing function object or a non-positive function ID stores NULL.
                if (priceAction.CustomValueFunction != null && priceAction.CustomValueFunction.ID > 0)
                    conSQLCmd.Parameters.AddWithValue("CustomValueFunctionID", priceAction.CustomValueFunction.ID);
                else
                    conSQLCmd.Parameters.AddWithValue("CustomValueFunctionID", DBNull.Value);

                // Multiplier depends on the MultiplierExists flag, not on its value. A multiplier
                // of 0 is therefore still saved when the flag is set.
                if (priceAction.MultiplierExists)
                    conSQLCmd.Parameters.AddWithValue("Multiplier", priceAction.Multiplier);
                else
                    conSQLCmd.Parameters.AddWithValue("Multiplier", DBNull.Value);

                // An adder of exactly 0 is stored as NULL, the same as having no adder.
                if (priceAction.Adder != 0)
                    conSQLCmd.Parameters.AddWithValue("Adder", priceAction.Adder);
                else
                    conSQLCmd.Parameters.AddWithValue("Adder", DBNull.Value);

                if (priceAction.RoundingDirection != RoundingDirectionsApplication.None)
                    conSQLCmd.Parameters.AddWithValue("RoundingDirection", priceAction.RoundingDirection);
                else
                    conSQLCmd.Parameters.AddWithValue("RoundingDirection", DBNull.Value);

                if (priceAction.RoundingPrecision > 0)
                    conSQLCmd.Parameters.AddWithValue("RoundingPrecision", priceAction.RoundingPrecision);
                else
                    conSQLCmd.Parameters.AddWithValue("RoundingPrecision", DBNull.Value);

                // The discount name and its default value are saved or cleared as a pair. A blank
                // or whitespace-only name clears both, even if a default value was set.
                if (!string.IsNullOrWhiteSpace(priceAction.DiscountName))
                {
                    conSQLCmd.Parameters.AddWithValue("DiscountName", priceAction.DiscountName);
                    conSQLCmd.Parameters.AddWithValue("DiscountDefaultValue", priceAction.DiscountDefaultValue);
                }
                else
                {
                    conSQLCmd.Parameters.AddWithValue("DiscountName", DBNull.Value);
                    conSQLCmd.Parameters.AddWithValue("DiscountDefaultValue", DBNull.Value);

                }

                // The promotion name, default value and multiple-discount option follow the same
                // rule. All three become NULL when the promotion name is blank.
                if (!string.IsNullOrWhiteSpace(priceAction.PromotionDiscountName))
                {
                    conSQLCmd.Parameters.AddWithValue("PromotionName", priceAction.PromotionDiscountName);
                    conSQLCmd.Parameters.AddWithValue("PromotionDefaultValue", priceAction.PromotionDefaultValue);
                    conSQLCmd.Parameters.AddWithValue("PromotionMultipleDiscountOption", priceAction.MultipleDiscountOption);

                }
                else
                {
                    conSQLCmd.Parameters.AddWithValue("PromotionName", DBNull.Value);
                    conSQLCmd.Parameters.AddWithValue("PromotionDefaultValue", DBNull.Value);
                    conSQLCmd.Parameters.AddWithValue("PromotionMultipleDiscountOption", DBNull.Value);
                }
                string strCmdText = "";
                // A positive PricingRuleActionID means the row already exists, so it is updated in
                // place.
                if (priceAction.PricingRuleActionID > 0)
                {
                    strCmdText += "UPDATE RuleActions_Pricing ";
                    strCmdText += "SET RuleListID = @RuleListID, RuleID = @RuleID, TargetPriceModID = @TargetPriceModID, TargetPriceModProperty = @TargetPriceModProperty, ";
                    strCmdText += "TargetPriceBookID = @TargetPriceBookID, ValuePriceModID = @ValuePriceModID, ValuePriceModProperty = @ValuePriceModProperty, ";
                    strCmdText += "ValueStandardPricingVariable = @ValueStandardPricingVariable, ValuePricingVariableID = @ValuePricingVariableID, ValuePricingLookupID = @ValuePricingLookupID, ";
                    strCmdText += "CustomValueFunctionID = @CustomValueFunctionID, Multiplier = @Multiplier, Adder = @Adder, RoundingDirection = @RoundingDirection, ";
                    strCmdText += "RoundingPrecision = @RoundingPrecision, DiscountName = @DiscountName, DiscountDefaultValue = @DiscountDefaultValue, PromotionName = @PromotionName, ";
                    strCmdText += "PromotionDefaultValue = @PromotionDefaultValue, PromotionMultipleDiscountOption = @PromotionMultipleDiscountOption WHERE ID = @ID";

                    conSQLCmd.CommandText = strCmdText;

                    // @ID is added only on this path, because only the UPDATE's WHERE clause uses
                    // it.
                    conSQLCmd.Parameters.AddWithValue("@ID", priceAction.PricingRuleActionID);
                    conSQLCmd.ExecuteNonQuery();

                }
                else
                {
                    // The insert names the same twenty columns as the update, in a different
                    // order. Each placeholder is matched to its parameter by name, so the order
                    // does not matter.
                    strCmdText += "INSERT INTO RuleActions_Pricing(RuleListID,RuleID,TargetPriceModID,TargetPriceBookID,ValuePriceModID,ValueStandardPricingVariable,ValuePricingVariableID,ValuePricingLookupID,CustomValueFunctionID,Multiplier,Adder,RoundingDirection,RoundingPrecision,TargetPriceModProperty,ValuePriceModProperty,DiscountName,DiscountDefaultValue,PromotionName,PromotionDefaultValue, PromotionMultipleDiscountOption) VALUES (@RuleListID,@RuleID,@TargetPriceModID,@TargetPriceBookID,@ValuePriceModID,@ValueStandardPricingVariable,@ValuePricingVariableID,@ValuePricingLookupID,@CustomValueFunctionID,@Multiplier,@Adder,@RoundingDirection,@RoundingPrecision,@TargetPriceModProperty,@ValuePriceModProperty,@DiscountName,@DiscountDefaultValue,@PromotionName,@PromotionDefaultValue, @PromotionMultipleDiscountOption)";
                    // IDENT_CURRENT returns the last identity value generated for
                    // RuleActions_Pricing, which the batch hands back as the scalar result.
                    strCmdText += " SELECT IDENT_CURRENT('RuleActions_Pricing')  ";

                    conSQLCmd.CommandText = strCmdText;

                    int OutID = Convert.ToInt32(conSQLCmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Writes a drawing rule action to RuleActions_Drawing. It builds paired column names and
        /// SQL value texts, where each value is a literal, a parameter name or NULL, then turns
        /// them into either an UPDATE by DrawingActionID or an INSERT. Which columns receive real
        /// values depends on DrawingRuleType and on whether a parameter lookup table is set.
        /// </summary>
        private static void SaveDrawingRuleActionInformation(SqlConnection pplusConn, RuleDefinition RuleToSave)
        {
            RuleDefinition r = new RuleDefinition();

            using (SqlCommand conSQLCmd = new SqlCommand())
            {
                conSQLCmd.Connection = pplusConn;

                // ActionInformation must derive from ADrawingRuleAction. The type-specific casts
                // below also assume the concrete subclass that matches DrawingRuleType.
                ADrawingRuleAction drawingAction = RuleToSave.ActionInformation as ADrawingRuleAction;

                // The two lists are matched by index. Every name added must be followed by exactly
                // one value, in the same order, or the columns and values shift against each
                // other.
                List<string> fieldNames = new List<string>();
                List<string> fieldValues = new List<string>();

                fieldNames.Add("RuleListID");
                fieldValues.Add(RuleToSave.RuleListID.ToString());
                
                fieldNames.Add("RuleID");
                fieldValues.Add(RuleToSave.RuleID.ToString());

                fieldNames.Add("DrawingRuleType");
                fieldValues.Add(Convert.ToInt32(drawingAction.DrawingRuleType).ToString());

                fieldNames.Add("StandardRule");
                // StandardRule is always written as 0, because Convert.ToInt32(false) is 0.
                fieldValues.Add(Convert.ToInt32(false).ToString());

                fieldNames.Add("CustomValueFunctionID");
                // Only an ID of exactly 0 becomes NULL. Any other number, including a negative
                // one, is written as is.
                fieldValues.Add(drawingAction.CustomValueFunctionID == 0 ? "NULL" : drawingAction.CustomValueFunctionID.ToString());

                fieldNames.Add("LookupTableID");
                fieldValues.Add(drawingAction.ParameterLookupTableID == 0 ? "NULL" : drawingAction.ParameterLookupTableID.ToString());

                fieldNames.Add("TargetParametric");

                // TargetParametric is chosen in order: a SetParametric action uses its own
                // parametric (or NULL), a SetParameterValue action without a lookup table uses its
                // parameter's assigned parametric, any other action with a lookup table uses the
                // rule's ParametricID, and everything else gets NULL. Because SetParametric is
                // tested first, it keeps its own parametric even when a lookup table is set.
                if (drawingAction.DrawingRuleType == DrawingRuleTypes.SetParametric)
                {
                    DrawingParametric Parametric = (drawingAction as SetParametricDrawingRuleAction).DrawingParametric;
                    if (Parametric == null)
                        fieldValues.Add("NULL");
                    else
                        fieldValues.Add(Parametric.ID.ToString());
                }
                else  if (drawingAction.DrawingRuleType == DrawingRuleTypes.SetParameterValue && drawingAction.ParameterLookupTableID == 0)
                {
                    fieldValues.Add((drawingAction as SetParameterValueDrawingRuleAction).DrawingParameter.AssignedParametric.ID.ToString());
                }
                else if (drawingAction.ParameterLookupTableID != 0)
                {
                    fieldValues.Add(RuleToSave.ParametricID.ToString());
                }
                else
                {
                    fieldValues.Add("NULL");
                }

                fieldNames.Add("TargetParametricParameter");

                if (drawingAction.DrawingRuleType == DrawingRuleTypes.SetParameterValue && drawingAction.ParameterLookupTableID == 0)
                {
                    // A specific parameter is targeted only for a direct SetParameterValue action.
                    // When a lookup table supplies the values, this column is NULL.
                    fieldValues.Add((drawingAction as SetParameterValueDrawingRuleAction).DrawingParameter.ID.ToString());
                }
                else
                {
                    fieldValues.Add("NULL");
                }
                
                fieldNames.Add("ParameterStringValue");
                // The string value must be non-null for SetParameterValue actions, since its
                // Length is read. An empty string is stored as NULL.
                if (drawingAction.DrawingRuleType == DrawingRuleTypes.SetParameterValue && 
                    (drawingAction as SetParameterValueDrawingRuleAction).StringValue.Length > 0)
                {
                    fieldValues.Add("@ParameterStringValue");
                    conSQLCmd.Parameters.Add("@ParameterStringValue", SqlDbType.VarChar).Value = (drawingAction as SetParameterValueDrawingRuleAction).StringValue;
                }
                else
                {
                    fieldValues.Add("NULL");
                }
                
                fieldNames.Add("ParameterFloatValue");
                if (drawingAction.DrawingRuleType == DrawingRuleTypes.SetParameterValue)
                {
                    // The "R" format with the invariant culture writes a round-trippable number
                    // with a '.' separator. For example 2.5 becomes 2.5 even under a culture that
                    // would print 2,5, which SQL would otherwise misread.
                    fieldValues.Add((drawingAction as SetParameterValueDrawingRuleAction).FloatValue.ToString("R", CultureInfo.InvariantCulture));
                }
                else
                {
                    fieldValues.Add("NULL");
                }

                fieldNames.Add("TargetDetailDrawingID");
                if (drawingAction.DrawingRuleType == DrawingRuleTypes.ShowDetailDrawing)
                {
                    // Detail drawing actions must have a DetailDrawing, whose ID is written
                    // unquoted.
                    fieldValues.Add((drawingAction as DetailDrawingDrawingRuleAction).DetailDrawing.ID.ToString());
                }
                else
                {
                    fieldValues.Add("NULL");
                }

                // Both names are added before either value. Each branch below must therefore add
                // the EDMLModelName value first and the ImageName value second.
                fieldNames.Add("EDMLModelName");
                fieldNames.Add("ImageName");
                if (drawingAction.DrawingRuleType == DrawingRuleTypes.ShowDetailDrawing)
                {
                    if (!string.IsNullOrEmpty((drawingAction as DetailDrawingDrawingRuleAction).EDMLModelName))
                    {
                        fieldValues.Add("@EDMLModelName");
                        conSQLCmd.Parameters.AddWithValue("@EDMLModelName", (drawingAction as DetailDrawingDrawingRuleAction).EDMLModelName);
                    }
                    else
                        fieldValues.Add("NULL");

                    if (!string.IsNullOrEmpty((drawingAction as DetailDrawingDrawingRuleAction).ImageName))
                    {
                        fieldValues.Add("@ImageName");
                        conSQLCmd.Parameters.Add("@ImageName", SqlDbType.NVarChar).Value = (drawingAction as DetailDrawingDrawingRuleAction).ImageName;
                    }
                    else
                        fieldValues.Add("NULL");
                    
                    // Is3D, RunParametric and IsWeb3D are added as columns only for detail
                    // drawings. For other action types they are absent from the statement, so an
                    // update leaves them unchanged.
                    fieldNames.Add("Is3D");
                    fieldValues.Add(((drawingAction as DetailDrawingDrawingRuleAction).Is3D ? "1" : "0"));
                    
                    fieldNames.Add("RunParametric");
                    fieldValues.Add(((drawingAction as DetailDrawingDrawingRuleAction).RunParametric ? "1" : "0"));

                    fieldNames.Add("IsWeb3D");
                    fieldValues.Add(((drawingAction as DetailDrawingDrawingRuleAction).IsWeb3D ? "1" : "0"));

                }
                else
                {
                    // These two NULLs pair with EDMLModelName and ImageName for every action type
                    // that is not a detail drawing.
                    fieldValues.Add("NULL");
                    fieldValues.Add("NULL");

                }
                
                string strCmdText = "";
                // Example update text: UPDATE RuleActions_Drawing SET  RuleListID = 5 , RuleID = 9
                // , ... WHERE ID = 12. The separator is added only between pairs, so there is no
                // comma before WHERE.
                if (drawingAction.DrawingActionID > 0)
                {
                    strCmdText += "UPDATE RuleActions_Drawing ";
                    strCmdText += "SET ";
                    strCmdText += " ";

                    for (int i = 0; i < fieldNames.Count; i++)
                    {
                        strCmdText += fieldNames[i] + " = " + fieldValues[i];
                        if (i + 1 != fieldNames.Count)
                        {
                            strCmdText += " , ";
                        }

                    }

                    strCmdText += " WHERE ID = " + drawingAction.DrawingActionID.ToString();

                    conSQLCmd.CommandText = strCmdText;
                    conSQLCmd.ExecuteNonQuery();
                }
                else
                {
                    strCmdText += "INSERT INTO RuleActions_Drawing ";
                    // The insert joins the same two lists with ", ". Their matching order is what
                    // puts each value in its column.
                    strCmdText += "(" + String.Join(", ", fieldNames.ToArray()) + ")";
                    strCmdText += " VALUES ";
                    strCmdText += "(" + String.Join(", ", fieldValues.ToArray()) + ")";
                    // The batch's scalar result is the table's current identity, read right after
                    // the insert.
                    strCmdText += " SELECT IDENT_CURRENT('RuleActions_Drawing') ";

                    conSQLCmd.CommandText = strCmdText;
                 
                    int OutID = Convert.ToInt32(conSQLCmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Writes a BOM rule action to RuleActions_BOM. Every column is always named, and each
        /// unset value is written as NULL, so an update clears any field that is now unset. It
        /// updates by BomRuleActionID when that ID is positive and inserts otherwise.
        /// </summary>
        private static void SaveBOMRuleActionInformation(SqlConnection pplusConn, RuleDefinition RuleToSave)
        {
            RuleDefinition r = new RuleDefinition();

            using (SqlCommand conSQLCmd = new SqlCommand())
            {
                conSQLCmd.Connection = pplusConn;

                // ActionInformation must be a BOMRuleAction. Otherwise bomAction is null and the
                // first property read throws.
                BOMRuleAction bomAction = RuleToSave.ActionInformation as BOMRuleAction;

                List<string> fieldNames = new List<string>();
                List<string> fieldValues = new List<string>();

                fieldNames.Add("RuleListID");
                fieldValues.Add(RuleToSave.RuleListID.ToString());

                fieldNames.Add("RuleID");
                fieldValues.Add(RuleToSave.RuleID.ToString());

                // Each ID column follows the same rule: a positive ID is written as a number, and
                // zero or a negative ID is written as NULL.
                if (bomAction.TargetAssemblyID > 0)
                {
                    fieldNames.Add("TargetAssemblyID");
                    fieldValues.Add(bomAction.TargetAssemblyID.ToString());
                }
                else
                {
                    fieldNames.Add("TargetAssemblyID");
                    fieldValues.Add("NULL");
                }

                if (bomAction.TargetAssmInstrID > 0)
                {
                    fieldNames.Add("TargetAssmInstrID");
                    fieldValues.Add(bomAction.TargetAssmInstrID.ToString());
                }
                else
                {
                    fieldNames.Add("TargetAssmInstrID");
                    fieldValues.Add("NULL");
                }

                if (bomAction.TargetPartID > 0)
                {
                    fieldNames.Add("TargetPartID");
                    fieldValues.Add(bomAction.TargetPartID.ToString());
                }
                else
                {
                    fieldNames.Add("TargetPartID");
                    fieldValues.Add("NULL");
                }

                if (bomAction.TargetPartInstrID > 0)
                {
                    fieldNames.Add("TargetPartInstrID");
                    fieldValues.Add(bomAction.TargetPartInstrID.ToString());
                }
                else
                {
                    fieldNames.Add("TargetPartInstrID");
                    fieldValues.Add("NULL");
                }

                if (bomAction.TargetRoutingCodeID > 0)
                {
                    fieldNames.Add("TargetRoutingCodeID");
                    fieldValues.Add(bomAction.TargetRoutingCodeID.ToString());
                }
                else
                {
                    fieldNames.Add("TargetRoutingCodeID");
                    fieldValues.Add("NULL");
                }

                if (bomAction.CustomValueFunctionID > 0)
                {
                    fieldNames.Add("CustomValueFunctionID");
                    fieldValues.Add(bomAction.CustomValueFunctionID.ToString());
                }
                else
                {
                    fieldNames.Add("CustomValueFunctionID");
                    fieldValues.Add("NULL");
                }


                // A null or empty standard value is stored as NULL. Any other text goes through an
                // NVarChar parameter.
                if (bomAction.StandardValue != null && bomAction.StandardValue.Length > 0)
                {
                    fieldNames.Add("Value");
                    fieldValues.Add("@Value");
                    conSQLCmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = bomAction.StandardValue;
                }
                else
                {
                    fieldNames.Add("Value");
                    fieldValues.Add("NULL");
                }

                if (bomAction.VirtualFunctionID > 0)
                {
                    fieldNames.Add("VirtualFunctionID");
                    fieldValues.Add(bomAction.VirtualFunctionID.ToString());
                }
                else
                {
                    fieldNames.Add("VirtualFunctionID");
                    fieldValues.Add("NULL");
                }

                if (bomAction.VirtualFunctionArgs != null && bomAction.VirtualFunctionArgs.Length > 0)
                {
                    fieldNames.Add("VirtualFunctionArgs");
                    fieldValues.Add("@VirtualFunctionArgs");
                    // The function arguments are joined with "::" into one text value. For example
                    // {"W","H"} is stored as W::H.
                    conSQLCmd.Parameters.Add("@VirtualFunctionArgs", SqlDbType.NVarChar).Value = string.Join("::", bomAction.VirtualFunctionArgs);
                }
                else
                {
                    fieldNames.Add("VirtualFunctionArgs");
                    fieldValues.Add("NULL");
                }

                if (bomAction.RoundingDirection != RoundingDirectionsApplication.None)
                {
                    fieldNames.Add("RoundingDirection");
                    // The rounding direction enum is stored as its integer value. None is stored
                    // as NULL.
                    fieldValues.Add(Convert.ToInt32(bomAction.RoundingDirection).ToString());
                }
                else
                {
                    fieldNames.Add("RoundingDirection");
                    fieldValues.Add("NULL");
                }

                if (bomAction.RoundingPrecision > 0)
                {
                    fieldNames.Add("RoundingPrecision");
                    // The invariant culture keeps '.' as the decimal separator, so a precision
                    // such as 0.5 stays valid SQL under any culture.
                    fieldValues.Add(bomAction.RoundingPrecision.ToString(CultureInfo.InvariantCulture));
                }
                else
                {
                    fieldNames.Add("RoundingPrecision");
                    fieldValues.Add("NULL");
                }

                if (bomAction.LookupTableID > 0)
                {
                    fieldNames.Add("LookupTableID");
                    fieldValues.Add(bomAction.LookupTableID.ToString());
                }
                else
                {
                    fieldNames.Add("LookupTableID");
                    fieldValues.Add("NULL");
                }

                string strCmdText = "";
                // A positive BomRuleActionID selects the UPDATE path. The row is matched by that
                // ID in the WHERE clause.
                if (bomAction.BomRuleActionID > 0)
                {

                    strCmdText += "UPDATE RuleActions_BOM ";
                    strCmdText += "SET ";
                    strCmdText += " ";

                    for (int i = 0; i < fieldNames.Count; i++)
                    {
                        strCmdText += fieldNames[i] + " = " + fieldValues[i];
                        if (i + 1 != fieldNames.Count)
                        {
                            strCmdText += " , ";
                        }

                    }

                    strCmdText += " WHERE ID = " + bomAction.BomRuleActionID.ToString();

                    conSQLCmd.CommandText = strCmdText;

                    conSQLCmd.ExecuteNonQuery();
                }
                else
                {
                    strCmdText += "INSERT INTO RuleActions_BOM ";
                    strCmdText += "(" + String.Join(", ", fieldNames.ToArray()) + ")";
                    strCmdText += " VALUES ";
                    strCmdText += "(" + String.Join(", ", fieldValues.ToArray()) + ")";
                    // The batch returns the table's current identity right after the insert.
                    strCmdText += " SELECT IDENT_CURRENT('RuleActions_BOM') ";

                    conSQLCmd.CommandText = strCmdText;

                    int OutID = Convert.ToInt32(conSQLCmd.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Writes a limitation rule action to RuleActions_Limitations, as an UPDATE by
        /// LimitationRuleActionID when that ID is positive or as an INSERT otherwise. Only the
        /// insert path stores the new identity back onto the action object.
        /// </summary>
        private static void SaveLimitationRuleActionInformation(SqlConnection pplusConn, RuleDefinition RuleToSave)
        {
            RuleDefinition r = new RuleDefinition();

            using (SqlCommand conSQLCmd = new SqlCommand())
            {
                conSQLCmd.Connection = pplusConn;

                // The local is called bomAction but holds a LimitationRuleAction.
                // ActionInformation must be that type, or the property reads throw.
                LimitationRuleAction bomAction = RuleToSave.ActionInformation as LimitationRuleAction;

                List<string> fieldNames = new List<string>();
                List<string> fieldValues = new List<string>();

                fieldNames.Add("RuleListID");
                fieldValues.Add(RuleToSave.RuleListID.ToString());

                fieldNames.Add("RuleID");
                fieldValues.Add(RuleToSave.RuleID.ToString());

                fieldNames.Add("LimitationLevel");

                // LimitationLevels.None is stored as NULL. Any other level is stored as its
                // integer value.
                if (bomAction.LimitationLevel != LimitationLevels.None)
                {
                    fieldValues.Add(Convert.ToInt32(bomAction.LimitationLevel).ToString());
                }
                else
                {
                    fieldValues.Add("NULL");
                }

                fieldNames.Add("DisplayMessage");
                // An empty or null message is stored as NULL. Any other message goes through an
                // NVarChar parameter.
                if (!string.IsNullOrEmpty(bomAction.DisplayMessage))
                {
                    fieldValues.Add("@DisplayMessage");
                    conSQLCmd.Parameters.Add("@DisplayMessage", SqlDbType.NVarChar).Value = bomAction.DisplayMessage;
                }
                else
                {
                    fieldValues.Add("NULL");
                }

                fieldNames.Add("IncludeInPredictions");
                // DisplayInLimitationPreview is written as the quoted literal '1' or '0', which
                // SQL Server converts for the IncludeInPredictions column.
                fieldValues.Add("'" + Convert.ToByte(bomAction.DisplayInLimitationPreview ? 1 : 0).ToString() + "'");



                string strCmdText = "";
                if (bomAction.LimitationRuleActionID > 0)
                {

                    strCmdText += "UPDATE RuleActions_Limitations ";
                    strCmdText += "SET ";
                    strCmdText += " ";

                    for (int i = 0; i < fieldNames.Count; i++)
                    {
                        strCmdText += fieldNames[i] + " = " + fieldValues[i];
                        if (i + 1 != fieldNames.Count)
                        {
                            strCmdText += " , ";
                        }

                    }

                    strCmdText += " WHERE ID = " + bomAction.LimitationRuleActionID.ToString();

                    conSQLCmd.CommandText = strCmdText;

                    conSQLCmd.ExecuteNonQuery();
                }
                else
                {
                    strCmdText += "INSERT INTO RuleActions_Limitations ";
                    strCmdText += "(" + String.Join(", ", fieldNames.ToArray()) + ")";
                    strCmdText += " VALUES ";
                    strCmdText += "(" + String.Join(", ", fieldValues.ToArray()) + ")";
                    // SCOPE_IDENTITY returns the identity created by this insert within the
                    // current scope.
                    strCmdText += " SELECT SCOPE_IDENTITY()  ";


                    conSQLCmd.CommandText = strCmdText;


                    object result = conSQLCmd.ExecuteScalar();
                    // The ID is written back so a later save of the same action updates the row
                    // instead of inserting it again. It comes from SCOPE_IDENTITY, the identity
                    // created by this insert.
                    bomAction.LimitationRuleActionID = Convert.ToInt32 (result);
                   

                }
            }
        }

        /// <summary>
        /// Writes an entry door rule action to RuleActions_EntryDoor. All four columns are always
        /// written, as an UPDATE by EntryDoorRuleActionID when that ID is positive or as an INSERT
        /// otherwise. After an insert, the new identity is stored back onto the action.
        /// </summary>
        private static void SaveEntryDoorRuleActionInformation(SqlConnection pplusConn, RuleDefinition RuleToSave)
        {
            RuleDefinition r = new RuleDefinition();

            using (SqlCommand conSQLCmd = new SqlCommand())
            {
                conSQLCmd.Connection = pplusConn;

                // ActionInformation must be an EntryDoorRuleAction. Otherwise the as-cast gives
                // null and the property reads below throw.
                EntryDoorRuleAction entryDoorAction = RuleToSave.ActionInformation as EntryDoorRuleAction;

                List<string> fieldNames = new List<string>();
                List<string> fieldValues = new List<string>();

                fieldNames.Add("RuleListID");
                fieldValues.Add(RuleToSave.RuleListID.ToString());

                fieldNames.Add("RuleID");
                fieldValues.Add(RuleToSave.RuleID.ToString());

                fieldNames.Add("TargetEntryDoorGroupID");
                // The target group ID is written unconditionally. A 0 is stored as 0 rather than
                // NULL, unlike the other savers.
                fieldValues.Add(entryDoorAction.TargetEntryDoorGroupID.ToString());

                fieldNames.Add("GlassImageLocation");
                // The glass location enum is stored as its integer value.
                fieldValues.Add(Convert.ToInt32(entryDoorAction.GlassLocation).ToString());

                string strCmdText = "";
                if (entryDoorAction.EntryDoorRuleActionID > 0)
                {

                    strCmdText += "UPDATE RuleActions_EntryDoor ";
                    strCmdText += "SET ";
                    strCmdText += " ";

                    for (int i = 0; i < fieldNames.Count; i++)
                    {
                        strCmdText += fieldNames[i] + " = " + fieldValues[i];
                        if (i + 1 != fieldNames.Count)
                        {
                            strCmdText += " , ";
                        }

                    }

                    strCmdText += " WHERE ID = " + entryDoorAction.EntryDoorRuleActionID.ToString();

                    conSQLCmd.CommandText = strCmdText;

                    conSQLCmd.ExecuteNonQuery();

                }
                else
                {
                    strCmdText += "INSERT INTO RuleActions_EntryDoor ";
                    strCmdText += "(" + String.Join(", ", fieldNames.ToArray()) + ")";
                    strCmdText += " VALUES ";
                    strCmdText += "(" + String.Join(", ", fieldValues.ToArray()) + ")";
                    strCmdText += " SELECT SCOPE_IDENTITY()  ";

                    conSQLCmd.CommandText = strCmdText;

                    object result = conSQLCmd.ExecuteScalar();
                    // Keeping the identity on the action makes a later save of the same object
                    // take the UPDATE path.
                    entryDoorAction.EntryDoorRuleActionID = Convert.ToInt32(result);
                }
            }
        }
        #endregion 

        /// <summary>
        /// Reads every row of EntryDoorGroupDefinitions and returns the groups sorted by Name. The
        /// reader and command are disposed before the list is built. ID must be a non-null int and
        /// Name a non-null string, because GetInt32 and GetString throw on NULL.
        /// </summary>
        private static EntryDoorGroupList GetAllEntryDoorGroups(SqlConnection pplusConn)
        {
            var edgList = new List<EntryDoorGroup>();
            using (var edgSQLCmd = new SqlCommand("SELECT ID, Name FROM EntryDoorGroupDefinitions", pplusConn))
            {
                using (SqlDataReader edgSQLmyReader = edgSQLCmd.ExecuteReader())
                {
                    while (edgSQLmyReader.Read())
                    {
                        edgList.Add(new EntryDoorGroup(edgSQLmyReader.GetInt32(0), edgSQLmyReader.GetString(1)));
                    }
                }
            }

            // OrderBy is a stable sort, so groups with equal names keep the order the reader
            // returned them in. The sorted copy is what EntryDoorGroupList receives.
            return new EntryDoorGroupList(edgList.OrderBy(x => x.Name).ToList());
        }

        #endregion

        #region general rule methods
        /// <summary>
        /// Loads a single rule through the shared rule-or-list loader, using the SingleRule case
        /// with the given ID. It returns the first rule of the first returned group, or null when
        /// there is no group or the first group is empty.
        /// </summary>
        public RuleDefinition GetFullRule(int ruleID, RuleSupportRecords supportingRecords)
        {
            return GetFullRulesForRuleOrRuleList(new RuleLoadParameters(RuleLoadCases.SingleRule, ruleID), supportingRecords).FirstOrDefault()?.FirstOrDefault();
        }
        #endregion
    }
}
