/*
 * Builds the action part of a rule definition from the current row of a rule query. Depending on
 * the rule, it creates a drawing, pricing, BOM or limitation action, copies each non-null column
 * into it and assigns it to the rule as its ActionInformation. Each reader method takes a
 * SqlDataReader already positioned on a row. It resolves foreign-key IDs against preloaded support
 * collections or custom-function lists, usually keeping the raw ID as well. Companion loaders
 * query drawing parametrics, their parameters and detail drawings, filling each object from one
 * row through small Fill helpers. The static loaders use a connection the caller has opened, while
 * the public ones open and close their own connection from m_sPPlusConnectionString.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.RaptorDB;
using ZALDETIA.Services.Data;
using ZALDETIA.Services;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Class to read from database.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region RULES

        /// <summary>
        /// Reads the drawing-specific columns into one of three action types chosen by the rule's
        /// type, then fills the columns every action shares and assigns the result to the rule.
        /// Detail drawings and parametrics are resolved against SupportingRecords by ID. The lookup
        /// predicates re-read the target ID from the reader for each candidate, so the reader must
        /// stay on the same row during the search.
        /// </summary>
        static private void ReadDrawingActionInformation(SqlDataReader RuleDefReader, RuleDefinition RuleBeingLoaded, RuleSupportRecords SupportingRecords)
        {
            ActionInformation RuleAction = null;

            // DetailDrawing rules get a DetailDrawingDrawingRuleAction whose target drawing, model
            // name, image and 3D flags come from this row. Any column left NULL keeps the action's
            // default value.
            if (RuleBeingLoaded.RuleType == SimpleRuleTypes.DetailDrawing)
            {
                RuleAction = new DetailDrawingDrawingRuleAction();

                // The as-cast cannot yield null here because the object was just created with that
                // type; the typed variable gives access to the subclass members.
                DetailDrawingDrawingRuleAction RealAction = RuleAction as DetailDrawingDrawingRuleAction;

                if (RuleDefReader["DrawingRuleID"] != DBNull.Value)
                    RealAction.DrawingActionID = RuleDefReader.GetInt32(RuleDefReader.GetOrdinal("DrawingRuleID"));

                // The indexer returns DBNull.Value for a NULL column. The direct (int) unbox
                // requires a SQL int column, because unboxing a value of another numeric type
                // throws InvalidCastException.
                object oTempFunctionID = RuleDefReader["CustomValueFunctionID"];
                if (oTempFunctionID != null && oTempFunctionID != DBNull.Value)
                    RealAction.CustomValueFunctionID = (int)oTempFunctionID;

                if (RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("TargetDetailDrawingID")) == false)
                {
                    // FirstOrDefault leaves DetailDrawing null when no loaded drawing has the ID,
                    // and the ID itself is not stored on the action.
                    RealAction.DetailDrawing = SupportingRecords.DetailDrawings.FirstOrDefault(x => x.ID == RuleDefReader.GetInt32(RuleDefReader.GetOrdinal("TargetDetailDrawingID")));
                }

                if (RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("EDMLModelName")) == false)
                    RealAction.EDMLModelName = RuleDefReader.GetString(RuleDefReader.GetOrdinal("EDMLModelName"));

                if (RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("ImageName")) == false)
                    RealAction.ImageName = RuleDefReader.GetString(RuleDefReader.GetOrdinal("ImageName"));

                if (RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("Is3D")) == false)
                    RealAction.Is3D = RuleDefReader.GetBoolean(RuleDefReader.GetOrdinal("Is3D"));

                if (RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("RunParametric")) == false)
                    RealAction.RunParametric = RuleDefReader.GetBoolean(RuleDefReader.GetOrdinal("RunParametric"));

                if (RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("IsWeb3D")) == false)
                    RealAction.IsWeb3D = RuleDefReader.GetBoolean(RuleDefReader.GetOrdinal("IsWeb3D"));
            }
            else if (RuleBeingLoaded.RuleType == SimpleRuleTypes.SetDrawingParameterValue)
            {
                // Parameter-setting rules target one parameter of one parametric. The parameter is
                // searched for only inside its parent's Parameters list, so the parametrics in
                // SupportingRecords need their parameters loaded for this lookup to find anything.
                RuleAction = new SetParameterValueDrawingRuleAction();

                SetParameterValueDrawingRuleAction RealAction = RuleAction as SetParameterValueDrawingRuleAction;

                if (RuleDefReader["DrawingRuleID"] != DBNull.Value)
                    RealAction.DrawingActionID = RuleDefReader.GetInt32(RuleDefReader.GetOrdinal("DrawingRuleID"));

                object oTempFunctionID = RuleDefReader["CustomValueFunctionID"];
                if (oTempFunctionID != null && oTempFunctionID != DBNull.Value)
                    RealAction.CustomValueFunctionID = (int)oTempFunctionID;

                // Both IDs are required; with only one present, DrawingParameter stays null.
                // Example: TargetParametric 5 and TargetParametricParameter 12 first finds
                // parametric 5 in SupportingRecords, then parameter 12 among its Parameters. If
                // parametric 5 is absent, the parameter lookup is skipped.
                if (RuleDefReader["TargetParametricParameter"] != DBNull.Value && RuleDefReader["TargetParametric"] != DBNull.Value)
                {
                    DrawingParametric MyParametricParent = SupportingRecords.DrawingParametrics.FirstOrDefault(x => x.ID == RuleDefReader.GetInt32(RuleDefReader.GetOrdinal("TargetParametric")));
                    if (MyParametricParent != null)
                        RealAction.DrawingParameter = MyParametricParent.Parameters.FirstOrDefault(x => x.ID == RuleDefReader.GetInt32(RuleDefReader.GetOrdinal("TargetParametricParameter")));
                }

                // The string and float values are read independently, so a row may supply either,
                // both or neither. GetDouble requires a SQL float column.
                if (!RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("ParameterStringValue")))
                    RealAction.StringValue = RuleDefReader.GetString(RuleDefReader.GetOrdinal("ParameterStringValue"));

                if (!RuleDefReader.IsDBNull(RuleDefReader.GetOrdinal("ParameterFloatValue")))
                    RealAction.FloatValue = RuleDefReader.GetDouble(RuleDefReader.GetOrdinal("ParameterFloatValue"));

                // The lookup table ID is stored even when RuleLookupTables is null, so the ID
                // survives without the table object.
                object oTempLookupTableID = RuleDefReader["LookupTableID"];
                if (oTempLookupTableID != null && oTempLookupTableID != DBNull.Value)
                {
                    RealAction.ParameterLookupTableID = (int)oTempLookupTableID;
                    if (SupportingRecords.RuleLookupTables != null)
                        RealAction.ParameterLookupTable = SupportingRecords.RuleLookupTables.FindByID(RealAction.ParameterLookupTableID);
                }
            }
            else if (RuleBeingLoaded.RuleType == SimpleRuleTypes.SwitchDrawingParametric)
            {
                // Switch-parametric rules point at a whole parametric. Its ID is read once into a
                // local, so the FirstOrDefault predicate compares against a plain int instead of
                // querying the reader for each candidate.
                RuleAction = new SetParametricDrawingRuleAction();

                SetParametricDrawingRuleAction RealAction = RuleAction as SetParametricDrawingRuleAction;

                if (RuleDefReader["DrawingRuleID"] != DBNull.Value)
                    RealAction.DrawingActionID = RuleDefReader.GetInt32(RuleDefReader.GetOrdinal("DrawingRuleID"));

                object oTempFunctionID = RuleDefReader["CustomValueFunctionID"];
                if (oTempFunctionID != null && oTempFunctionID != DBNull.Value)
                    RealAction.CustomValueFunctionID = (int)oTempFunctionID;

                if (RuleDefReader["TargetParametric"] != DBNull.Value)
                {
                    int iParametricID = (int)RuleDefReader["TargetParametric"];
                    RealAction.DrawingParametric = SupportingRecords.DrawingParametrics.FirstOrDefault(x => x.ID == iParametricID);
                }
            }
            // From here on the columns are common to all three drawing action types. The cast to
            // ADrawingRuleAction reaches the shared CustomValueFunctionID, which was set in
            // whichever branch ran.
            CustomFunction Temp = null;
            ADrawingRuleAction DrawingAction = (ADrawingRuleAction)RuleAction;
            // An ID of 0 means the column was NULL, since the checks above then leave the default.
            // TryGetValue leaves CustomValueFunction unset when the ID has no entry in
            // SupportingRecords.CustomValues.
            if (DrawingAction.CustomValueFunctionID != 0 && SupportingRecords.CustomValues.TryGetValue(DrawingAction.CustomValueFunctionID, out Temp))
                DrawingAction.CustomValueFunction = Temp;

            if (RuleDefReader["RuleActionID"] != DBNull.Value)
                RuleAction.RuleActionID = (int)RuleDefReader["RuleActionID"];

            // Action is stored as a SQL tinyint, so it is unboxed as byte, widened to int and then
            // cast to SRActions; unboxing it directly to int would throw. Example: a stored 4
            // comes back as (byte)4, becomes 4 and then the SRActions member with value 4.
            if (RuleDefReader["Action"] != DBNull.Value)
                RuleAction.Action = (SRActions)(int)(byte)RuleDefReader["Action"];

            if (RuleDefReader["CustomActionFunctionID"] != DBNull.Value)
                RuleAction.CustomActionFunctionID = (int)RuleDefReader["CustomActionFunctionID"];

            // The boxed int is unboxed straight into the enum type. This works when the enum's
            // underlying type is int, since an enum can be unboxed from its underlying type.
            if (RuleDefReader["TargetProductTypeID"] != DBNull.Value)
                RuleAction.TargetProductType = (ProductTypes)RuleDefReader["TargetProductTypeID"];

            if (RuleDefReader["TargetShapeID"] != DBNull.Value)
                RuleAction.TargetShape = (WindowTypes)RuleDefReader["TargetShapeID"];

            if (RuleDefReader["TargetQuestionID"] != DBNull.Value)
            {
                // Only the question ID is known here, so a placeholder SimpleRuleQuestion holding
                // just that ID is attached; its other members stay at their defaults.
                SimpleRuleQuestion SRQ = new SimpleRuleQuestion();
                SRQ.ID = (int)RuleDefReader["TargetQuestionID"];
                RuleAction.TargetQuestion = SRQ;
            }

            // Replaces any action the rule already had with the one built here.
            RuleBeingLoaded.ActionInformation = RuleAction;
        }

        /// <summary>
        /// Loads every parametric ordered by name and, when loadParameters is set, each one's
        /// parameters, all over the caller's open connection. The caller owns the connection and
        /// closes it.
        /// </summary>
        static DrawingParametric[] GetAllDrawingParametrics(SqlConnection conn, bool loadParameters)
        {
            List<DrawingParametric> result = new List<DrawingParametric>();

            using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, BackendName FROM DrawingParametrics ORDER BY Name", conn))
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    DrawingParametric calc = new DrawingParametric();
                    FillParametric(reader, calc);
                    result.Add(calc);
                }
            }
            // Parameters are loaded only after the first reader is disposed. A SqlConnection
            // without multiple active result sets allows only one open reader at a time. This
            // issues one parameter query per parametric, so N parametrics cost N+1 round trips.
            if (loadParameters)
                foreach (DrawingParametric parametric in result)
                    foreach (DrawingParametricParameter parameter in GetAllDrawingParametericParameters(conn, parametric))
                        parametric.Parameters.Add(parameter);
            return result.ToArray();
        }

        /// <summary>
        /// Retrieves the corresponding drawing parametric from the project database based on the specified integer id.
        /// </summary>
        public DrawingParametric GetDrawingParametric(int targetID)
        {
            // A new object is returned even when no row matches. It then keeps its default fields,
            // and the parameter query below runs with that default ID.
            DrawingParametric result = new DrawingParametric();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, BackendName FROM DrawingParametrics WHERE ID = @id", conn))
                {
                    cmd.Parameters.AddWithValue("@id", targetID);
                    using (SqlDataReader reader = cmd.ExecuteReader(CommandBehavior.SingleRow))
                    {
                        if (reader.Read())
                            FillParametric(reader, result);
                    }
                }
                // This query runs on the same connection after the reader above is closed. Each
                // parameter gets result as its AssignedParametric.
                foreach (DrawingParametricParameter parameter in GetAllDrawingParametericParameters(conn, result))
                    result.Parameters.Add(parameter);
            }
            return result;
        }

        /// <summary>
        /// Maps ID, Name and BackendName from the current row. GetString throws
        /// SqlNullValueException on NULL, so both name columns must hold values.
        /// </summary>
        static void FillParametric(SqlDataReader reader, DrawingParametric parametric)
        {
            parametric.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            parametric.Name = reader.GetString(reader.GetOrdinal("Name"));
            parametric.BackendName = reader.GetString(reader.GetOrdinal("BackendName"));
        }

        /// <summary>
        /// Retrieves all drawing parametric parameters from the project database.
        /// </summary>
        public DrawingParametricParameter[] GetAllDrawingParametericParameters()
        {
            // Lists every parameter without an owning parametric, so AssignedParametric is null on
            // each one. The connection is opened and closed within this call.
            List<DrawingParametricParameter> result = new List<DrawingParametricParameter>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT * FROM DrawingParametricParameters ORDER BY Name", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        DrawingParametricParameter element = new DrawingParametricParameter();
                        FillParametricParameter(reader, element, null);
                        result.Add(element);
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Joins through the DrawingParametricToDrawingParametricParameter link table. A parameter
        /// linked to two parametrics is therefore built twice across two calls, as two separate
        /// objects, each pointing at the parametric passed in.
        /// </summary>
        static DrawingParametricParameter[] GetAllDrawingParametericParameters(SqlConnection pplusConn, DrawingParametric sourceParametric)
        {
            List<DrawingParametricParameter> result = new List<DrawingParametricParameter>();
            using (SqlCommand cmd = new SqlCommand("SELECT DrawingParametricParameters.* FROM DrawingParametricParameters INNER JOIN DrawingParametricToDrawingParametricParameter ON (DrawingParametricParameters.ID = DrawingParametricToDrawingParametricParameter.DrawingParametricParameterID) WHERE DrawingParametricToDrawingParametricParameter.DrawingParametricID = @id ORDER BY Name", pplusConn))
            {
                cmd.Parameters.AddWithValue("@id", sourceParametric.ID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        DrawingParametricParameter param = new DrawingParametricParameter();
                        FillParametricParameter(reader, param, sourceParametric);
                        result.Add(param);
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Loads the data from the datareader into the parameter.
        /// </summary>
        static void FillParametricParameter(SqlDataReader reader, DrawingParametricParameter parameter, DrawingParametric parametric)
        {
            // ValueType is stored as an int and cast straight to ParametricParameterValueTypes. An
            // integer with no matching member still casts without error.
            parameter.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            parameter.Name = reader.GetString(reader.GetOrdinal("Name"));
            parameter.BackendName = reader.GetString(reader.GetOrdinal("BackendName"));
            parameter.ValueType = (ParametricParameterValueTypes)reader.GetInt32(reader.GetOrdinal("ValueType"));
            // The parametric may be null, as in the all-parameters listing.
            parameter.AssignedParametric = parametric;
        }

        /// <summary>
        /// Retrieves all detail drawings from the project database.
        /// </summary>
        public List<DetailDrawing> GetAllDetailDrawings()
        {
            // The list is fully read before the using block disposes the connection, so the
            // returned data outlives the connection.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                return GetAllDetailDrawings(conn);
            }
        }

        static List<DetailDrawing> GetAllDetailDrawings(SqlConnection pplusConn)
        {

            List<DetailDrawing> result = new List<DetailDrawing>();
            // Rows come back ordered by Name, and that is the order of the returned list.
            // DisplayOrder is read but is not used for sorting here.
            using (SqlCommand cmd = new SqlCommand("SELECT * FROM DetailDrawingsIdentityID ORDER BY Name", pplusConn))
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    DetailDrawing detailDrawing = new DetailDrawing();
                    FillDetailDrawing(reader, detailDrawing);
                    result.Add(detailDrawing);
                }
            }
            return result;
        }

        static void FillDetailDrawing(SqlDataReader reader, DetailDrawing detailDrawing)
        {
            // ID, Name, SaveToLineItem and DesignPointDetail are read with typed getters, which
            // throw on NULL, so those columns must be filled.
            detailDrawing.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            detailDrawing.Name = reader.GetString(reader.GetOrdinal("Name"));
            detailDrawing.SaveToLineItem = reader.GetBoolean(reader.GetOrdinal("SaveToLineItem"));
            detailDrawing.DesignPointDetail = reader.GetBoolean(reader.GetOrdinal("DesignPointDetail"));
            // The optional columns fall back when NULL: Type becomes the DetailDrawingType with
            // value 0, DisplayOrder becomes 0 and PrimaryOnLineItem becomes false. Unlike the
            // typed getters above, Convert accepts any numeric column type.
            detailDrawing.Type = (DetailDrawingType)(reader["Type"] != DBNull.Value ? Convert.ToInt32(reader["Type"]) : 0);
            detailDrawing.DisplayOrder = reader["DisplayOrder"] != DBNull.Value ? Convert.ToInt32(reader["DisplayOrder"]) : 0;
            detailDrawing.PrimaryOnLineItem = reader["PrimaryOnLineItem"] != DBNull.Value ? Convert.ToBoolean(reader["PrimaryOnLineItem"]) : false;
        }


        /// <summary>
        /// Builds a PricingRuleAction from the current row. The common action columns are read
        /// first, then price-mod targets, value sources, arithmetic and rounding settings, and
        /// finally the promotion fields. Custom functions are resolved from the two lists passed in
        /// rather than from a support-record object.
        /// </summary>
        static private void ReadPricingActionInformation(SqlDataReader RuleDefReader, RuleDefinition RuleBeingLoaded, CustomFunctionList CustomActions, CustomFunctionList CustomValues)
        {
            PricingRuleAction RuleAction = new PricingRuleAction();

            if (RuleDefReader["RuleActionID"] != DBNull.Value)
                RuleAction.RuleActionID = (int)RuleDefReader["RuleActionID"];

            if (RuleDefReader["Action"] != DBNull.Value)
                RuleAction.Action = (SRActions)(int)(byte)RuleDefReader["Action"];

            if (RuleDefReader["CustomActionFunctionID"] != DBNull.Value)
                RuleAction.CustomActionFunctionID = (int)RuleDefReader["CustomActionFunctionID"];

            // A zero ID means the column was NULL. A non-zero ID with no entry in CustomActions
            // leaves CustomAction null while the ID is kept.
            if (RuleAction.CustomActionFunctionID != 0)
            {
                CustomFunction Temp = null;
                if (CustomActions.TryGetValue(RuleAction.CustomActionFunctionID, out Temp))
                    RuleAction.CustomAction = Temp;
            }

            if (RuleDefReader["TargetProductTypeID"] != DBNull.Value)
                RuleAction.TargetProductType = (ProductTypes)RuleDefReader["TargetProductTypeID"];

            if (RuleDefReader["TargetShapeID"] != DBNull.Value)
                RuleAction.TargetShape = (WindowTypes)RuleDefReader["TargetShapeID"];

            if (RuleDefReader["TargetQuestionID"] != DBNull.Value)
            {
                SimpleRuleQuestion SRQ = new SimpleRuleQuestion();
                SRQ.ID = (int)RuleDefReader["TargetQuestionID"];
                RuleAction.TargetQuestion = SRQ;
            }

            object oTemp;
            oTemp = RuleDefReader["PricingRuleActionID"];
            if (oTemp != DBNull.Value)
                RuleAction.PricingRuleActionID = (int)oTemp;

            // PriceBookID comes from the rule, not the row, so RuleBeingLoaded must have its price
            // book set before this runs. TargetPriceBookID below is read from a separate column.
            RuleAction.PriceBookID = RuleBeingLoaded.PriceBookID;

            oTemp = RuleDefReader["TargetPriceModID"];
            if (oTemp != DBNull.Value)
                RuleAction.TargetPriceModID = (int)oTemp;

            oTemp = RuleDefReader["TargetPriceModProperty"];
            // Property and enum columns go through Convert.ToInt32, which accepts any integer
            // column width. The ID columns, by contrast, are unboxed and must be SQL int.
            if (oTemp != DBNull.Value)
                RuleAction.TargetPriceModProperty = (PriceModProperties)Convert.ToInt32(oTemp);

            oTemp = RuleDefReader["TargetPriceBookID"];
            if (oTemp != DBNull.Value)
                RuleAction.TargetPriceBookID = (int)oTemp;

            oTemp = RuleDefReader["ValuePriceModID"];
            if (oTemp != DBNull.Value)
                RuleAction.ValuePriceModID = (int)oTemp;

            oTemp = RuleDefReader["ValuePriceModProperty"];
            if (oTemp != DBNull.Value)
                RuleAction.ValuePriceModProperty = (PriceModProperties)Convert.ToInt32(oTemp);

            oTemp = RuleDefReader["ValueStandardPricingVariable"];
            if (oTemp != DBNull.Value)
                RuleAction.ValueStandardPricingVariable = (StandardCalculations)Convert.ToInt32(oTemp);

            oTemp = RuleDefReader["ValuePricingVariableID"];
            if (oTemp != DBNull.Value)
                RuleAction.ValuePricingVariableID = (int)oTemp;

            oTemp = RuleDefReader["ValuePricingLookupID"];
            if (oTemp != DBNull.Value)
                RuleAction.ValuePricingLookupID = (int)oTemp;

            oTemp = RuleDefReader["Multiplier"];
            if (oTemp != DBNull.Value)
            {
                // MultiplierExists records that a multiplier was present, so a stored multiplier
                // can be told apart from a NULL column that leaves Multiplier at its default.
                // Adder has no such flag.
                RuleAction.Multiplier = (double)oTemp;
                RuleAction.MultiplierExists = true;
            }

            oTemp = RuleDefReader["Adder"];
            if (oTemp != DBNull.Value)
                RuleAction.Adder = (double)oTemp;

            oTemp = RuleDefReader["RoundingDirection"];
            if (oTemp != DBNull.Value)
                RuleAction.RoundingDirection = (RoundingDirectionsApplication)Convert.ToInt32(oTemp);

            oTemp = RuleDefReader["RoundingPrecision"];
            // Unboxing to double requires a SQL float column. A decimal or real column would throw
            // InvalidCastException.
            if (oTemp != DBNull.Value)
                RuleAction.RoundingPrecision = (double)oTemp;

            oTemp = RuleDefReader["CustomValueFunctionID"];
            // CustomValueFunctionID is nullable here, so .Value reads the int just stored. The
            // ContainsKey check means a missing ID leaves CustomValueFunction unset instead of
            // reaching the indexer.
            if (oTemp != null && oTemp != DBNull.Value)
            {
                RuleAction.CustomValueFunctionID = (int)oTemp;
                if (CustomValues.ContainsKey(RuleAction.CustomValueFunctionID.Value))
                    RuleAction.CustomValueFunction = CustomValues[RuleAction.CustomValueFunctionID.Value];
            }

            //PROMOTION STUFF

            oTemp = RuleDefReader["DiscountName"];
            if (oTemp != null && oTemp != DBNull.Value)
                RuleAction.DiscountName = oTemp.ToString();

            oTemp = RuleDefReader["DiscountDefaultValue"];
            // Converting through ToString accepts both numeric and text columns: a stored 12.5 or
            // "12.5" both yield 12.5, parsed with the current culture.
            if (oTemp != null && oTemp != DBNull.Value)
                RuleAction.DiscountDefaultValue = Convert.ToDouble(oTemp.ToString());

            oTemp = RuleDefReader["PromotionName"];
            // The PromotionName column fills PromotionDiscountName, a property whose name differs
            // from the column's.
            if (oTemp != null && oTemp != DBNull.Value)
                RuleAction.PromotionDiscountName = oTemp.ToString();

            oTemp = RuleDefReader["PromotionDefaultValue"];
            if (oTemp != null && oTemp != DBNull.Value)
                RuleAction.PromotionDefaultValue = Convert.ToDouble(oTemp.ToString());

            oTemp = RuleDefReader["PromotionMultipleDiscountOption"];
            // The multiple-discount option goes through Convert.ToInt32, so any integer column
            // width maps onto PromotionMultipleDiscountOptions.
            if (oTemp != null && oTemp != DBNull.Value)
                RuleAction.MultipleDiscountOption = (PromotionMultipleDiscountOptions)Convert.ToInt32(oTemp);

            RuleBeingLoaded.ActionInformation = RuleAction;
        }

        /// <summary>
        /// Builds a BOMRuleAction from the current row. It resolves assembly, instruction, part,
        /// routing-code, custom-value, virtual-function and lookup references against SupportRecs,
        /// when SupportRecs and the relevant collection are present. It then picks which of those
        /// targets is the rule's true target from its BOM category.
        /// </summary>
        static private void ReadBOMActionInformation(SqlDataReader RuleDefReader,RuleDefinition RuleBeingLoaded, BOMSupportRecords SupportRecs)
        {
            BOMRuleAction RuleAction = new BOMRuleAction();

            if(RuleDefReader["RuleActionID"] != DBNull.Value)
                RuleAction.RuleActionID = (int)RuleDefReader["RuleActionID"];

            if (RuleDefReader["Action"] != DBNull.Value)
                RuleAction.Action = (SRActions)(int)(byte)RuleDefReader["Action"];

            if (RuleDefReader["CustomActionFunctionID"] != DBNull.Value)
                RuleAction.CustomActionFunctionID = (int)RuleDefReader["CustomActionFunctionID"];


            if (RuleDefReader["TargetProductTypeID"] != DBNull.Value)
                RuleAction.TargetProductType = (ProductTypes)RuleDefReader["TargetProductTypeID"];

            if (RuleDefReader["TargetShapeID"] != DBNull.Value)
                RuleAction.TargetShape = (WindowTypes)RuleDefReader["TargetShapeID"];

            if (RuleDefReader["TargetQuestionID"] != DBNull.Value)
            {
                SimpleRuleQuestion SRQ = new SimpleRuleQuestion();
                SRQ.ID = (int)RuleDefReader["TargetQuestionID"];
                RuleAction.TargetQuestion = SRQ;
            }

            object oTemp;

            oTemp = RuleDefReader["BOMRuleActionID"];
            if (oTemp != DBNull.Value)
                RuleAction.BomRuleActionID = (int)oTemp;

            oTemp = RuleDefReader["TargetAssemblyID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.TargetAssemblyID = (int)oTemp;
                // Each reference keeps its raw ID whether or not it resolves. A null SupportRecs
                // skips every lookup but still lets all IDs be read.
                if (SupportRecs != null && SupportRecs.Assemblies!=null)
                    RuleAction.TargetAssembly = SupportRecs.Assemblies.FindByID(RuleAction.TargetAssemblyID);
            }

            oTemp = RuleDefReader["TargetAssmInstrID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.TargetAssmInstrID = (int)oTemp;
                // Assembly instructions and part instructions are both resolved from the same
                // Instructions collection.
                if (SupportRecs != null && SupportRecs.Instructions != null)
                    RuleAction.TargetAssmInstr = SupportRecs.Instructions.FindByID(RuleAction.TargetAssmInstrID);
            }

            oTemp = RuleDefReader["TargetPartID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.TargetPartID = (int)oTemp;
                if (SupportRecs != null && SupportRecs.Parts != null)
                    RuleAction.TargetPart = SupportRecs.Parts.FindByID(RuleAction.TargetPartID);
            }

            oTemp = RuleDefReader["TargetPartInstrID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.TargetPartInstrID = (int)oTemp;
                if (SupportRecs != null && SupportRecs.Instructions != null)
                    RuleAction.TargetPartInstr = SupportRecs.Instructions.FindByID(RuleAction.TargetPartInstrID);
            }

            oTemp = RuleDefReader["TargetRoutingCodeID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.TargetRoutingCodeID = (int)oTemp;
                if (SupportRecs != null && SupportRecs.RCodes != null)
                    RuleAction.TargetRoutingCode = SupportRecs.RCodes.FindByID(RuleAction.TargetRoutingCodeID);
            }

            oTemp = RuleDefReader["CustomValueFunctionID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.CustomValueFunctionID = (int)oTemp;
                if (SupportRecs != null && SupportRecs.CustomValues != null && SupportRecs.CustomValues.ContainsKey(RuleAction.CustomValueFunctionID))
                    RuleAction.CustomValueFunction = SupportRecs.CustomValues[RuleAction.CustomValueFunctionID];
            }

            oTemp = RuleDefReader["VirtualFunctionID"];
            if (oTemp != DBNull.Value)
            {
                // Arguments are read only when a virtual function is set, so a row with arguments
                // but no function ID leaves VirtualFunctionArgs unset.
                RuleAction.VirtualFunctionID = (int)oTemp;

                oTemp = RuleDefReader["VirtualFunctionArgs"];
                if (oTemp != DBNull.Value)
                    RuleAction.VirtualFunctionArgs = ((string)oTemp).Split(new[] { "::" }, StringSplitOptions.None);

                if (SupportRecs != null && SupportRecs.VirutalFunctions != null)
                    RuleAction.VirtualFunction = SupportRecs.VirutalFunctions.FindByID(RuleAction.VirtualFunctionID);
            }

            oTemp = RuleDefReader["Value"];
            // The Value column must be a character type, since the direct (string) cast throws for
            // any other boxed type.
            if (oTemp != DBNull.Value)
                RuleAction.StandardValue = (string)oTemp;

            oTemp = RuleDefReader["RoundingDirection"];
            if (oTemp != DBNull.Value)
                RuleAction.RoundingDirection = (RoundingDirectionsApplication)Convert.ToInt32(oTemp);

            oTemp = RuleDefReader["RoundingPrecision"];
            if (oTemp != DBNull.Value)
                RuleAction.RoundingPrecision = (double)oTemp;

            // The lookup table ID is kept even when SupportRecs has no LookupTables, in which case
            // LookupTable stays unset.
            oTemp = RuleDefReader["LookupTableID"];
            if (oTemp != DBNull.Value)
            {
                RuleAction.LookupTableID = (int)oTemp;
                if (SupportRecs != null && SupportRecs.LookupTables != null)
                    RuleAction.LookupTable = SupportRecs.LookupTables.FindByID(RuleAction.LookupTableID);
            }

            // For special and custom limitation actions, TrueTargetID and TrueTargetName are not
            // set by the switch below.
            if (RuleAction.Action != SRActions.SpecialLimitation
                && RuleAction.Action != SRActions.CustomLimitation)
            {
                // The category derived from the rule type decides which target column is the true
                // target. Example: a PartValue rule with TargetPartID 42 gets TrueTargetID 42,
                // plus the resolved part's name, or no name if the part was not found. Categories
                // not listed leave both values unset.
                switch (BOMHelperFunctions.GetBOMRuleCategory(RuleBeingLoaded.RuleType))
                {
                    case BOMRuleCategories.ASSEMBLY:
                    case BOMRuleCategories.AssemblyExclusion:
                        RuleAction.TrueTargetID = RuleAction.TargetAssemblyID;
                        if (RuleAction.TargetAssembly != null)
                            RuleAction.TrueTargetName = RuleAction.TargetAssembly.Name;
                        break;
                    case BOMRuleCategories.ASSEMBLY_INSTRUCTIONS:
                    case BOMRuleCategories.ASSEMBLY_SPECIAL_INSTRUCTIONS:
                    case BOMRuleCategories.AssemblyInstructionExclusion:
                    case BOMRuleCategories.AssemblyInstructionValue:
                        RuleAction.TrueTargetID = RuleAction.TargetAssmInstrID;
                        if (RuleAction.TargetAssmInstr != null)
                            RuleAction.TrueTargetName = RuleAction.TargetAssmInstr.Name;
                        break;
                    case BOMRuleCategories.PART:
                    case BOMRuleCategories.PART_OPERATION:
                    case BOMRuleCategories.SPECIAL_PART:
                    case BOMRuleCategories.SPECIAL_NOTES:
                    case BOMRuleCategories.PartExclusion:
                    case BOMRuleCategories.PartValue:
                    case BOMRuleCategories.PartCode:
                    case BOMRuleCategories.PartWarehouseLocation:
                        RuleAction.TrueTargetID = RuleAction.TargetPartID;
                        if (RuleAction.TargetPart != null)
                            RuleAction.TrueTargetName = RuleAction.TargetPart.Name;
                        break;                    
                    case BOMRuleCategories.PART_INSTRUCTIONS:
                    case BOMRuleCategories.SPECIAL_PART_INSTRUCTIONS:
                    case BOMRuleCategories.PartInstructionExclusion:
                    case BOMRuleCategories.PartInstructionValue:
                        RuleAction.TrueTargetID = RuleAction.TargetPartInstrID;
                        if (RuleAction.TargetPartInstr != null)
                            RuleAction.TrueTargetName = RuleAction.TargetPartInstr.Name;
                        break;
                    case BOMRuleCategories.ROUTING_CODE:
                    case BOMRuleCategories.RoutingCodeExclusion:
                        RuleAction.TrueTargetID = RuleAction.TargetRoutingCodeID;
                        if (RuleAction.TargetRoutingCode != null)
                            RuleAction.TrueTargetName = RuleAction.TargetRoutingCode.Name;
                        break;
                }
            }
            RuleBeingLoaded.ActionInformation = RuleAction;
        }


        
            
        /// <summary>
        /// Builds a LimitationRuleAction from the current row. It fills the shared action columns,
        /// the custom action from CustomActions, the limitation level and message, the preview flag
        /// and an optional rule lookup table from RuleLookups.
        /// </summary>
        static private void ReadLimitationActionInformation(SqlDataReader RuleDefReader,RuleDefinition RuleBeingLoaded, CustomFunctionList CustomActions, RuleLookupList RuleLookups)
        {
            LimitationRuleAction RuleAction = new LimitationRuleAction();

            if(RuleDefReader["RuleActionID"] != DBNull.Value)
                RuleAction.RuleActionID = (int)RuleDefReader["RuleActionID"];

            if(RuleDefReader["LimitationRuleActionID"] != DBNull.Value)
                RuleAction.LimitationRuleActionID = (int)RuleDefReader["LimitationRuleActionID"];

            if (RuleDefReader["Action"] != DBNull.Value)
                RuleAction.Action = (SRActions)(int)(byte)RuleDefReader["Action"];

            if (RuleDefReader["CustomActionFunctionID"] != DBNull.Value)
                RuleAction.CustomActionFunctionID = (int)RuleDefReader["CustomActionFunctionID"];

            // A zero ID means the column was NULL. An ID missing from CustomActions leaves
            // CustomAction null while the ID is kept.
            if (RuleAction.CustomActionFunctionID != 0)
            {
                CustomFunction Temp = null;
                if (CustomActions.TryGetValue(RuleAction.CustomActionFunctionID, out Temp))
                    RuleAction.CustomAction = Temp;
            }

            if (RuleDefReader["TargetProductTypeID"] != DBNull.Value)
                RuleAction.TargetProductType = (ProductTypes)RuleDefReader["TargetProductTypeID"];

            if (RuleDefReader["TargetShapeID"] != DBNull.Value)
                RuleAction.TargetShape = (WindowTypes)RuleDefReader["TargetShapeID"];
            
            if (RuleDefReader["TargetQuestionID"] != DBNull.Value)
            {
                SimpleRuleQuestion SRQ = new SimpleRuleQuestion();
                SRQ.ID = (int)RuleDefReader["TargetQuestionID"];
                RuleAction.TargetQuestion = SRQ;
            }

            object oTemp;

            oTemp = RuleDefReader["LimitationLevel"];
            // The level is converted with Convert.ToInt32, so any integer column width maps onto
            // WeltaRia.LimitationLevels.
            if (oTemp != DBNull.Value)
                RuleAction.LimitationLevel = (WeltaRia.LimitationLevels)Convert.ToInt32(oTemp);

            oTemp = RuleDefReader["DisplayMessage"];
            if (oTemp != DBNull.Value)
                RuleAction.DisplayMessage = oTemp.ToString();

            oTemp = RuleDefReader["IncludeInLimitationPredictions"];
            // A NULL IncludeInLimitationPredictions counts as true, so rows without a value are
            // shown in the limitation preview.
            RuleAction.DisplayInLimitationPreview = oTemp != DBNull.Value ? Convert.ToBoolean(oTemp) : true;

            oTemp = RuleDefReader["RuleLookupTableID"];
            if (oTemp != null && oTemp != DBNull.Value)
            {
                RuleAction.RuleLookupTableID = (int)oTemp;
                // The lookup is skipped for a null or empty list, which leaves RuleLookup null but
                // RuleLookupTableID set.
                if (RuleLookups != null && RuleLookups.Count > 0)
                    RuleAction.RuleLookup = RuleLookups.FindByID((int)oTemp);
            }

            // Replaces any action the rule already had with the limitation action built here.
            RuleBeingLoaded.ActionInformation = RuleAction;
        }
        #endregion
    }
}
