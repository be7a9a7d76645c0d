/*
 * Turns SQL Server rows into rule actions, rule conditions, condition designations, lookup
 * attribute records and price books. Per-row readers convert the reader's current row into one
 * object, and null columns leave the matching property untouched. The batch loaders run one query
 * whose filter is picked by RuleLoadParameters.Case, then attach the results to a
 * RuleDefinitionList whose actions and conditions must already be loaded.
 * ReadSingleConditionInformation leaves a designation stub holding only an ID and the three BOM
 * target fields, and LoadFromSimpleRuleConditions later swaps in a full copy of the designation.
 * GetRuleLookupAttributeRecordList opens its own connection and uses GetAttributeGroupTableFormat
 * to choose between the Standard and N attribute table shapes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using RaptorDB;
using System.Globalization;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Data access layer for remote Paradigm Plus database.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region enums...
        #endregion

        #region methods...

        #region non-generator

        #region rules...

        #region common...

        #region reads...

        /// <summary>
        /// Builds an EntryDoorRuleAction from the reader's current row and stores it as the rule's
        /// ActionInformation, replacing any action already there. The caller must already have
        /// advanced the reader to a row that has these columns. A null column leaves that property
        /// at whatever the EntryDoorRuleAction constructor set.
        /// </summary>
        private static void ReadEntryDoorActionInformation(SqlDataReader RuleDefReader, RuleDefinition RuleBeingLoaded)
        {
            EntryDoorRuleAction oAction = new EntryDoorRuleAction();
            if (RuleDefReader["RuleActionID"] != DBNull.Value)
                oAction.RuleActionID = (int)RuleDefReader["RuleActionID"];
            if (RuleDefReader["EntryDoorRuleActionID"] != DBNull.Value)
                oAction.EntryDoorRuleActionID = (int)RuleDefReader["EntryDoorRuleActionID"];

            // Unboxing to byte only works if the column comes back as a boxed byte, such as a
            // tinyint column. Any other numeric type throws InvalidCastException, unlike the
            // Convert.ToInt32 reads below, which accept any numeric type.
            if (RuleDefReader["Action"] != DBNull.Value)
                oAction.Action = (SRActions)(byte)RuleDefReader["Action"];

            // The extra null check covers a reader that returns a CLR null. Convert.ToInt32
            // accepts int, smallint, tinyint or bigint values, so the column's SQL type can vary
            // here without breaking the read.
            object val = RuleDefReader["TargetEntryDoorGroupID"];
            if (val != null && val != DBNull.Value)
                oAction.TargetEntryDoorGroupID = Convert.ToInt32(val);

            val = RuleDefReader["GlassImageLocation"];
            if (val != null && val != DBNull.Value)
                oAction.GlassLocation = (GlassImageLocation)Convert.ToInt32(val);

            RuleBeingLoaded.ActionInformation = oAction;
        }

        /// <summary>
        /// Gathers localized display messages for limitation actions into a map of RuleID to a map
        /// of LCID to text, then gives each loaded rule its own entry. A rule that has rows must
        /// already carry a LimitationRuleAction, because the cast further down throws
        /// InvalidCastException for any other action type.
        /// </summary>
        private static void LoadFromRuleActionsLimitationsTranslations(SqlConnection connection, RuleLoadParameters rlp, RuleDefinitionList rules)
        {
            Dictionary<int, Dictionary<int, string>> dictLMTs = new Dictionary<int, Dictionary<int, string>>();
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = connection;
                // The WHERE clause is completed by the switch. Every branch binds its value as a
                // typed parameter, and only the fixed SQL fragments are added to the text.
                string txt = "SELECT * FROM RuleActions_LimitationsTranslations WHERE ";
                switch (rlp.Case)
                {
                    case RuleLoadCases.SingleRule:
                        txt += "RuleID = @RuleID";
                        // Nullable.Value throws InvalidOperationException when the matching id is
                        // missing from the parameters, so each case needs its own field set.
                        cmd.Parameters.Add("@RuleID", SqlDbType.Int).Value = rlp.RuleID.Value;
                        break;
                    case RuleLoadCases.RuleList:
                        txt += "RuleID IN (SELECT RuleID FROM Rules WHERE RuleListID = @RuleListID)";
                        cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                        break;
                    case RuleLoadCases.RuleListsByType:
                        txt += "RuleID IN (SELECT R.RuleID FROM Rules R WHERE R.RuleListID IN (SELECT RL.RuleListID FROM RuleList RL WHERE RL.RuleType = @RuleListType))";
                        cmd.Parameters.Add("@RuleListType", SqlDbType.Int).Value = (int)rlp.RuleListType.Value;
                        break;
                    default:
                        // Any load case without a branch here fails before a query runs, and the
                        // rules are left without translations.
                        throw new NotSupportedException();
                }
                // Ordering by RuleID then LCID makes "first row wins" below predictable when the
                // table holds more than one row for the same rule and locale.
                txt += " ORDER BY RuleID, LCID";
                cmd.CommandText = txt;

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int ruleid = (int)reader["RuleID"];
                        int LCID = (int)reader["LCID"];
                        // A rule's inner map is created as soon as the rule shows up, even when
                        // all its messages are null. That rule then gets an empty map instead of
                        // keeping its old value.
                        if (!dictLMTs.ContainsKey(ruleid))
                        {
                            Dictionary<int, string> lmts = new Dictionary<int, string>();
                            dictLMTs.Add(ruleid, lmts);
                        }
                        // Skips null messages and any later duplicate. For example, two rows for
                        // rule 7 with LCID 1033 keep only the first row's text, so the Add call
                        // never throws on a duplicate key.
                        if (reader["DisplayMessage"] != DBNull.Value && !dictLMTs[ruleid].ContainsKey(LCID))
                        {
                            dictLMTs[ruleid].Add(LCID, reader["DisplayMessage"].ToString());
                        }
                    }
                }
            }

            // Rules with no rows keep whatever translation map they already had. The map assigned
            // below is the same instance held in dictLMTs, so rules that share a RuleID share that
            // map.
            foreach (RuleDefinition rule in rules)
            {
                if (dictLMTs.ContainsKey(rule.RuleID))
                {
                    ((LimitationRuleAction)(rule.ActionInformation)).oLimitationMessageTranslations = dictLMTs[rule.RuleID];
                }
            }
        }


        /// <summary>
        /// Reads one condition row into a SimpleRule and resolves its custom function, custom
        /// calculation and, for BOM rule types, its BOM target records from the lists passed in. It
        /// returns null when RuleConditionID is null, so callers must handle a missing condition.
        /// Columns that are null leave the property at the SimpleRule default.
        /// </summary>
        private static SimpleRule ReadSingleConditionInformation(SqlDataReader RuleDefReader, SimpleRuleTypes RuleType
            , CustomFunctionList CustomConditions, CustomCalculationList CustomCalculations, BOMSupportRecords BRecords // for BOM type rules
            )
        {
            SimpleRule oCondition = new SimpleRule();

            if (RuleDefReader["RuleConditionID"] != DBNull.Value)
                oCondition.ID = (int)RuleDefReader["RuleConditionID"];
            else
                return null;    // a rule must have an ID

            if (RuleDefReader["BoolConditionType"] != DBNull.Value)
                oCondition.Action = (SRActions)(byte)RuleDefReader["BoolConditionType"];
            if (RuleDefReader["BaseProductTypeID"] != DBNull.Value)
                oCondition.BaseProductType = (ProductTypes)RuleDefReader["BaseProductTypeID"];          // int
            if (RuleDefReader["CustomConditionFunctionID"] != DBNull.Value)
                oCondition.CustomConditionFunctionID = (int)RuleDefReader["CustomConditionFunctionID"];
            // Zero counts as "no custom function", whether the column was 0 or null, so no lookup
            // is tried. An id that isn't in CustomConditions leaves CustomConditionFunction unset
            // while the id is kept.
            if (oCondition.CustomConditionFunctionID != 0)
            {
                CustomFunction oFunk = null;
                if (CustomConditions.TryGetValue(oCondition.CustomConditionFunctionID, out oFunk))
                {
                    oCondition.CustomConditionFunction = oFunk;
                }
            }
            if (RuleDefReader["CustomSizing"] != DBNull.Value)
                oCondition.CustomSizing = (CustomSizings)(Int16)RuleDefReader["CustomSizing"];
            if (RuleDefReader["CustomCalculationValue"] != DBNull.Value)
                oCondition.CustomCalculationValue = (float)(double)RuleDefReader["CustomCalculationValue"];
            if (RuleDefReader["CustomCalculationID"] != DBNull.Value)
            {
                // A calculation id with no match in CustomCalculations leaves CustomCalculation
                // unset, and unlike the custom function id, the raw id is not kept on the
                // condition.
                CustomCalculation oCalc = CustomCalculations.FindByID((int)RuleDefReader["CustomCalculationID"]);
                if (oCalc != null)
                    oCondition.CustomCalculation = oCalc;
            }
            if (RuleDefReader["MullLength"] != DBNull.Value)
                oCondition.MullLength = (decimal)RuleDefReader["MullLength"];
            if (RuleDefReader["MullOption"] != DBNull.Value)
                oCondition.MullOption = (string)RuleDefReader["MullOption"];
            if (RuleDefReader["MullOrientation"] != DBNull.Value)
                oCondition.MullOrientation = (MullOrientations)Convert.ToInt32(RuleDefReader["MullOrientation"]);
            if (RuleDefReader["MullThickness"] != DBNull.Value)
                oCondition.MullThickness = (decimal)RuleDefReader["MullThickness"];
            if (RuleDefReader["MullType"] != DBNull.Value)
                oCondition.MullType = (MullTypes)Convert.ToInt32(RuleDefReader["MullType"]);
            if (RuleDefReader["ProductConfigurationID"] != DBNull.Value)
                oCondition.ProductConfiguration = (ProductConfigurations)RuleDefReader["ProductConfigurationID"];       // int
            if (RuleDefReader["ProductGroupID"] != DBNull.Value)
                oCondition.ProductGroupID = (int)RuleDefReader["ProductGroupID"];
            if (RuleDefReader["ProductTypeID"] != DBNull.Value)
                oCondition.ProductType = (ProductTypes)RuleDefReader["ProductTypeID"];                                  // int
            if (RuleDefReader["QuoteEffectiveDate"] != DBNull.Value)
                oCondition.QuoteEffectiveDate = (DateTime)RuleDefReader["QuoteEffectiveDate"];
            if (RuleDefReader["ConditionSearchString"] != DBNull.Value)
                oCondition.RuleConditionSearchString = (string)RuleDefReader["ConditionSearchString"];
            if (RuleDefReader["ConditionSearchType"] != DBNull.Value)
                oCondition.RuleConditionSearchType = (RuleConditionSearchType)RuleDefReader["ConditionSearchType"];
            if (RuleDefReader["ConditionOrder"] != DBNull.Value)
                oCondition.RuleOrder = Convert.ToSingle(RuleDefReader["ConditionOrder"]);
            if (RuleDefReader["ConditionTarget"] != DBNull.Value)
                oCondition.ConditionTarget = (ConditionTargetType)Convert.ToInt16(RuleDefReader["ConditionTarget"]);

            // RuleType is set from the argument and not from the row, before the BOM check further
            // down reads it back through oCondition.RuleType.
            oCondition.RuleType = RuleType;                                                                         // int
            if (RuleDefReader["SeriesID"] != DBNull.Value)
                oCondition.SeriesID = (int)RuleDefReader["SeriesID"];
            if (RuleDefReader["ShapeID"] != DBNull.Value)
                oCondition.Shape = (WindowTypes)RuleDefReader["ShapeID"];
            if (RuleDefReader["ShapeGroup"] != DBNull.Value)
                oCondition.ShapeGroup = (ShapeGroups)(byte)RuleDefReader["ShapeGroup"];
            // Only the question id is known here, so Source is a stub SimpleRuleQuestion whose
            // other fields keep their defaults.
            if (RuleDefReader["SourceQuestionID"] != DBNull.Value)
            {
                SimpleRuleQuestion o1 = new SimpleRuleQuestion();
                o1.ID = (int)RuleDefReader["SourceQuestionID"];
                oCondition.Source = o1;
            }
            if (RuleDefReader["SubUnitName"] != DBNull.Value)
                oCondition.SubUnitName = (string)RuleDefReader["SubUnitName"];
            if (RuleDefReader["SubUnitTypeID"] != DBNull.Value)
                oCondition.SubUnitType = (SubUnitTypes)RuleDefReader["SubUnitTypeID"];
            if (RuleDefReader["LookRow"] != DBNull.Value)
                oCondition.LookRow = (int)RuleDefReader["LookRow"];
            if (RuleDefReader["WindowLocation"] != DBNull.Value)
                oCondition.WindowLocation = (StandardWindowLocations)Convert.ToInt32(RuleDefReader["WindowLocation"]);
            // ConditionTypes starts as a stub holding only this id. The BOM block below writes the
            // three target conditions onto this stub, and LoadFromSimpleRuleConditions later
            // replaces it with a full designation and carries those three values over.
            if (RuleDefReader["ConditionTypesID"] != DBNull.Value)
            {
                int id = (int)RuleDefReader["ConditionTypesID"];
                SimpleRuleConditionDesignations o1 = new SimpleRuleConditionDesignations();
                o1.ID = id;
                oCondition.ConditionTypes = o1;
            }
            if (RuleDefReader["WrappingWidth"] != DBNull.Value)
                oCondition.WrappingWidth = (float)(double)RuleDefReader["WrappingWidth"];
            if (RuleDefReader["WrappingHeight"] != DBNull.Value)
                oCondition.WrappingHeight = (float)(double)RuleDefReader["WrappingHeight"];

            if (RuleDefReader["WindowGroupWidth"] != DBNull.Value)
                oCondition.WindowGroupWidth = (float)(double)RuleDefReader["WindowGroupWidth"];
            if (RuleDefReader["WindowGroupHeight"] != DBNull.Value)
                oCondition.WindowGroupHeight = (float)(double)RuleDefReader["WindowGroupHeight"];
            if (RuleDefReader["TemplateForWindowSet"] != DBNull.Value)
                oCondition.TemplateForWindowSet = (bool)RuleDefReader["TemplateForWindowSet"];

            if (RuleDefReader["CheckManufacturerUser"] != DBNull.Value)
                oCondition.CheckManufacturerUser = (bool)RuleDefReader["CheckManufacturerUser"];

            // Client is created only when ClientID is present. The two integration ids are read
            // only inside this branch, so they are ignored for rows that have no ClientID.
            if (RuleDefReader["ClientID"] != DBNull.Value)
            {
                oCondition.Client = new ClientInfoForRule();
                oCondition.Client.ID = (Guid)RuleDefReader["ClientID"];
                if (RuleDefReader["ClientIntegrationID"] != DBNull.Value)
                    oCondition.Client.IntegrationID = (string)RuleDefReader["ClientIntegrationID"];
                if (RuleDefReader["ClientIntegrationID2"] != DBNull.Value)
                    oCondition.Client.IntegrationID2 = (string)RuleDefReader["ClientIntegrationID2"];
            }
            // Built the same way as Client: a ClientGrouping object exists only when
            // ClientGroupingID is non-null, and its integration ids are read only then.
            if (RuleDefReader["ClientGroupingID"] != DBNull.Value)
            {
                oCondition.ClientGrouping = new ClientInfoForRule();
                oCondition.ClientGrouping.ID = (Guid)RuleDefReader["ClientGroupingID"];
                if (RuleDefReader["ClientGroupingIntegrationID"] != DBNull.Value)
                    oCondition.ClientGrouping.IntegrationID = (string)RuleDefReader["ClientGroupingIntegrationID"];
                if (RuleDefReader["ClientGroupingIntegrationID2"] != DBNull.Value)
                    oCondition.ClientGrouping.IntegrationID2 = (string)RuleDefReader["ClientGroupingIntegrationID2"];
            }
            // Convert.ToInt32 lets this column be any numeric type. The ConfiguratorContext,
            // DetailDrawingID and BOM target id reads below rely on the same thing.
            object oTmp = RuleDefReader["PKClientGroupingID"];
            if (oTmp != DBNull.Value)
            {
                oCondition.PKClientGroupingID = Convert.ToInt32(oTmp);
            }

            if (RuleDefReader["ConfiguratorContext"] != DBNull.Value)
            {
                int nConfiguratorContext = Convert.ToInt32(RuleDefReader["ConfiguratorContext"]);
                oCondition.ConfiguratorContext = (WebConfiguratorContext)nConfiguratorContext;
            }
            if (RuleDefReader["ParentCulture"] != DBNull.Value)
                oCondition.ParentCulture = RuleDefReader["ParentCulture"].ToString();

            oTmp = RuleDefReader["ActionCode"];
            if (oTmp != DBNull.Value)
            {
                oCondition.ActionCode = oTmp.ToString();
            }
            // Discount and PromotionDiscount are kept as text through ToString, whatever their
            // column type, so a numeric value takes the current culture's format.
            if (RuleDefReader["Discount"] != DBNull.Value)
            {
                oCondition.DiscountForCondition = RuleDefReader["Discount"].ToString();
            }
            if (RuleDefReader["PromotionDiscount"] != DBNull.Value)
            {
                oCondition.PromotionDiscountForCondition = RuleDefReader["PromotionDiscount"].ToString();
            }
            if(RuleDefReader["DetailDrawingID"] != DBNull.Value)
            {
                oCondition.DetailDrawingID = Convert.ToInt32(RuleDefReader["DetailDrawingID"]);
            }

            // The BOM columns are read only for rule types that IsBOMSimpleRuleType accepts. Each
            // target id is kept even when FindByID finds no matching record in BRecords, so the id
            // and its resolved object can differ.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(oCondition.RuleType))
            {
                if (RuleDefReader["BOMConditionTargetShortDescID"] != DBNull.Value)
                {
                    oCondition.TargetBaseUnitID = Convert.ToInt32(RuleDefReader["BOMConditionTargetShortDescID"]);
                    oCondition.TargetBaseUnit = BRecords.BaseUnits.FindByID(oCondition.TargetBaseUnitID);
                }
                if (RuleDefReader["BOMConditionTargetAssemblyID"] != DBNull.Value)
                {
                    oCondition.TargetAssemblyID = Convert.ToInt32(RuleDefReader["BOMConditionTargetAssemblyID"]);
                    oCondition.TargetAssembly = BRecords.Assemblies.FindByID(oCondition.TargetAssemblyID);
                }
                if (RuleDefReader["BOMConditionTargetPartID"] != DBNull.Value)
                {
                    oCondition.TargetPartID = Convert.ToInt32(RuleDefReader["BOMConditionTargetPartID"]);
                    oCondition.TargetPart = BRecords.Parts.FindByID(oCondition.TargetPartID);
                }
                // These three values go onto the ConditionTypes stub built above, because the
                // designation row read later in ReadSimpleRuleConditionDesignations has no columns
                // for them.
                if (RuleDefReader["TargetShortDescCondition"] != DBNull.Value)
                    oCondition.ConditionTypes.TargetBaseUnitCondition = (ConditionTypes)Convert.ToInt32(RuleDefReader["TargetShortDescCondition"]);
                if (RuleDefReader["TargetPartCondition"] != DBNull.Value)
                    oCondition.ConditionTypes.TargetPartCondition = (ConditionTypes)Convert.ToInt32(RuleDefReader["TargetPartCondition"]);
                if (RuleDefReader["TargetAssemblyCondition"] != DBNull.Value)
                    oCondition.ConditionTypes.TargetAssemblyCondition = (ConditionTypes)Convert.ToInt32(RuleDefReader["TargetAssemblyCondition"]);
            }

            return oCondition;
        }

        /// <summary>
        /// Loads every SimpleRuleConditions row used by the selected rules in one query, then gives
        /// each condition that has a designation id its own filled-in copy. This must run after the
        /// rules' conditions exist and after their ConditionTypes stubs have been filled in.
        /// </summary>
        private static void LoadFromSimpleRuleConditions(SqlConnection connection, RuleLoadParameters rlp, RuleDefinitionList rules)
        {
            Dictionary<int, SimpleRuleConditionDesignations> dictSRCD = new Dictionary<int, SimpleRuleConditionDesignations>();
            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = connection;
                // The IN subquery selects designation ids through RuleConditions, using the same
                // three load cases as the translation loader. Duplicate ids in the subquery still
                // return each designation row once.
                string txt = "SELECT * FROM SimpleRuleConditions WHERE ID IN (";
                switch (rlp.Case)
                {
                    case RuleLoadCases.SingleRule:
                        txt += "SELECT ConditionTypesID FROM RuleConditions WHERE RuleID = @RuleID";
                        cmd.Parameters.Add("@RuleID", SqlDbType.Int).Value = rlp.RuleID.Value;
                        break;
                    case RuleLoadCases.RuleList:
                        txt += "SELECT ConditionTypesID FROM RuleConditions WHERE RuleListID = @RuleListID";
                        cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                        break;
                    case RuleLoadCases.RuleListsByType:
                        txt += "SELECT ConditionTypesID FROM RuleConditions WHERE RuleListID IN (SELECT RL.RuleListID FROM RuleList RL WHERE RL.RuleType = @RuleListType)";
                        cmd.Parameters.Add("@RuleListType", SqlDbType.Int).Value = (int)rlp.RuleListType.Value;
                        break;
                    default:
                        // A load case without a branch throws before any query runs, and every
                        // condition keeps its stub designation.
                        throw new NotSupportedException();
                }
                txt += ")";
                cmd.CommandText = txt;

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        SimpleRuleConditionDesignations srcd = new SimpleRuleConditionDesignations();
                        ReadSimpleRuleConditionDesignations(srcd, reader);
                        // Dictionary.Add throws ArgumentException if two rows share an ID, so the
                        // query must return at most one row per designation id.
                        dictSRCD.Add(srcd.ID, srcd);
                    }
                }
            }

            foreach (RuleDefinition rule in rules)
            {
                // Goes through every condition in the rule's AllConditionsAsFlatList. A condition
                // whose id is 0 or below, or whose id has no loaded row, keeps its stub.
                foreach (SimpleRule cond in rule.AllConditionsAsFlatList)
                {
                    if (cond.ConditionTypes.ID > 0 && dictSRCD.ContainsKey(cond.ConditionTypes.ID))
                    {
                        SimpleRuleConditionDesignations srcd = new SimpleRuleConditionDesignations();
                        srcd.Copy(dictSRCD[cond.ConditionTypes.ID]);
                        // These three BOM fields were read from the condition row, and the
                        // designation row has no columns for them, so they are copied back from
                        // the stub.
                        srcd.TargetBaseUnitCondition = cond.ConditionTypes.TargetBaseUnitCondition;
                        srcd.TargetPartCondition = cond.ConditionTypes.TargetPartCondition;
                        srcd.TargetAssemblyCondition = cond.ConditionTypes.TargetAssemblyCondition;
                        // Each condition gets its own copy of the loaded designation row, so
                        // conditions that point to the same ConditionTypesID keep their own
                        // three BOM target fields.
                        cond.ConditionTypes = srcd;
                    }
                }
            }
        }

        /// <summary>
        /// Fills an existing designation record from the reader's current row. The caller creates
        /// the record and reads the id from it afterwards. The return value is always true.
        /// </summary>
        private static bool ReadSimpleRuleConditionDesignations(SimpleRuleConditionDesignations record, SqlDataReader reader)
        {
            // GetInt32 throws on a null value or a non-int column, so ID and these twelve
            // condition columns must be non-null int values in every row.
            record.ID = reader.GetInt32(reader.GetOrdinal("ID"));
            record.SeriesCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("SeriesCondition"));
            record.ProductTypeCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("ProductTypeCondition"));
            record.ShapeCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("ShapeCondition"));
            record.BaseProductTypeCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("BaseProductTypeCondition"));
            record.SubUnitTypeCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("SubUnitTypeCondition"));
            record.ProductConfigurationCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("ProductConfigurationCondition"));
            record.WindowLocationCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("WindowLocationCondition"));
            record.ShapeGroupCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("ShapeGroupCondition"));
            record.CustomSizingCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("CustomSizingCondition"));
            record.CustomConditionCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("CustomConditionCondition"));
            record.SubUnitNameCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("SubUnitNameCondition"));
            record.SourceQuestionCondition = (ConditionTypes)reader.GetInt32(reader.GetOrdinal("SourceQuestionCondition"));

            // A null value here leaves the property at whatever the record already held, unlike
            // the columns below, which fall back to Equal.
            object o = reader["CustomCalculationCondition"];
            if (o != null && o != DBNull.Value)
                record.CustomCalculationCondition = (ConditionTypes)(int)o;
            o = reader["QuoteEffectiveDateCondition"];
            if (o != null && o != DBNull.Value)
                record.QuoteEffectiveDateCondition = (ConditionTypes)(int)o;
            o = reader["MullLengthCondition"];
            // Columns read from here down fall back to ConditionTypes.Equal when null, so an older
            // row without these values compares by equality. Convert.ToInt32 accepts int, smallint
            // or tinyint values.
            record.MullLengthCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["MullThicknessCondition"];
            record.MullThicknessCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["MullOptionCondition"];
            record.MullOptionCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["MullOrientationCondition"];
            record.MullOrientationCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["MullTypeCondition"];
            record.MullTypeCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["ProductGroupCondition"];
            record.ProductGroupCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["WrappingWidthCondition"];
            record.WrappingWidthCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["WrappingHeightCondition"];
            record.WrappingHeightCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["WindowGroupWidthCondition"];
            record.WindowGroupWidthCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["WindowGroupHeightCondition"];
            record.WindowGroupHeightCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["CheckManufacturerUserCondition"];
            record.CheckManufacturerUserCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["ClientCondition"];
            record.ClientCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["ClientGroupingTypeCondition"];
            record.ClientGroupingTypeCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["PKClientGroupingCondition"];
            record.PKClientGroupingCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["ConfiguratorContextCondition"];
            record.ConfiguratorContextCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["LookRowCondition"];
            record.LookRowCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["ParentCultureCondition"];
            record.ParentCultureCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["ActionCodeCondition"];
            record.ActionCodeCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["DiscountCondition"];
            record.DiscountCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["PromotionCondition"];
            record.PromotionCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);
            o = reader["DetailDrawingCondition"];
            record.DetailDrawingCondition = (o == DBNull.Value) ? ConditionTypes.Equal : (ConditionTypes)Convert.ToInt32(o);

            // Nothing above returns false, so callers cannot use the result to tell whether a row
            // was read.
            return true;
        }

        #endregion

        #region writes...
        #endregion

        #endregion

        #region rules...
        #endregion

        #region attributes...

        #region attrib grp...
        /// <summary>
        /// Looks up the stored table format for an attribute group. It returns Standard for a group
        /// id of 0 or below, for a table type other than the two handled, for no matching group and
        /// for a null AttributesFormat.
        /// </summary>
        private AttributesTableFormat GetAttributeGroupTableFormat(SqlConnection pplusConn, int groupId, AttributesTableType tableType)
        {
            if (groupId > 0)
            {
                string commandText = string.Empty;
                if (tableType == AttributesTableType.PricingAttributes)
                    commandText = "SELECT AttributesFormat FROM AttrPricingGroup WHERE GroupID = @groupId";
                else if (tableType == AttributesTableType.StandardAttributes)
                    commandText = "SELECT AttributesFormat FROM AttributesGroup WHERE GroupID = @groupId";

                // Only PricingAttributes and StandardAttributes set the command text, so every
                // other table type skips the database call.
                if (!string.IsNullOrWhiteSpace(commandText))
                {
                    using (SqlCommand formatCmd = new SqlCommand(commandText, pplusConn))
                    {
                        formatCmd.Parameters.AddWithValue("@groupId", groupId);
                        // ExecuteScalar returns null when no group row matches and DBNull when the
                        // column is null. Both keep the Standard default.
                        object oFormat = formatCmd.ExecuteScalar();
                        AttributesTableFormat tableFormat = AttributesTableFormat.Standard;
                        if (oFormat != null && oFormat != DBNull.Value)
                        {
                            // The stored integer is cast to the enum without checking whether it
                            // is defined. A value with no matching member still becomes an
                            // AttributesTableFormat.
                            tableFormat = (AttributesTableFormat)Convert.ToInt32(oFormat);
                        }
                        return tableFormat;
                    }
                }
                else
                    return AttributesTableFormat.Standard;
            }
            else
                return AttributesTableFormat.Standard;
        }
        #endregion

        #region lookups...

        #region attr rec lst...

        /// <summary>
        /// Returns the attribute records of one lookup table together with its parent lookup, and
        /// opens and closes its own connection. The parent lookup and the table format decide which
        /// of four queries runs, and the reading loop below handles both the Standard and N row
        /// shapes.
        /// </summary>
        public RuleLookupAttrRecordList GetRuleLookupAttributeRecordList(int tableID, RuleLookupUseTypes useType)
        {
            RuleLookupAttrRecordList attributeList = new RuleLookupAttrRecordList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // GetRuleLookupTablesByType runs on the connection just opened. If it finds no
                // lookup, a placeholder is used and notes are not fetched. The rest of the method
                // reads GroupID, Name and PriceBookID from whichever lookup is used.
                attributeList.ParentLookup = GetRuleLookupTablesByType(conn, useType, tableID, 0).FirstOrDefault();
                if (attributeList.ParentLookup == null)
                {
                    attributeList.ParentLookup = new RuleLookup()
                    {
                        UseType = useType,
                        LookupType = RuleLookupTypes.LookupTable
                    };
                }
                else
                {
                    attributeList.ParentLookup.TableNotes = GetNotesForLookupTable(useType, tableID);
                }
                AttributesTableFormat tableFormat = AttributesTableFormat.Standard;
                
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    // For pricing grids a group id of 0 points to per-code rows in AttrPricing,
                    // keyed by the lookup name and price book. A non-zero group id points to the
                    // N-style AttrPricingN table, whose rows have no ID column.
                    if (useType == RuleLookupUseTypes.PricingGridRule)
                    {
                        if (attributeList.ParentLookup.GroupID == 0)
                        {
                            // Columns are aliased so that every branch yields the same names.
                            // Price becomes AttrValue, and Attr3 is a null value here but
                            // PriceCode in the N query.
                            cmd.CommandText = "SELECT ID, PriceCode, Price AS AttrValue, Attr1, Attr2, NULL AS Attr3 " +
                                "FROM AttrPricing WHERE PriceCode = @lookupName AND PriceBook = @priceBookId AND GroupID = @groupId";
                            cmd.Parameters.AddWithValue("@lookupName", attributeList.ParentLookup.Name);
                            cmd.Parameters.AddWithValue("@priceBookId", attributeList.ParentLookup.PriceBookID);
                        }
                        else
                        {
                            tableFormat = AttributesTableFormat.NTable;
                            cmd.CommandText = "SELECT Price AS AttrValue, Attr1, Attr2, Pricecode As Attr3 " +
                                "FROM AttrPricingN WHERE GroupID = @groupId";
                        }
                    }
                    else
                    {
                        // Non-pricing lookups get their table shape from the group's stored
                        // format. Standard reads Attributes with a row ID, and any other format
                        // reads AttributesN without one.
                        tableFormat = GetAttributeGroupTableFormat(conn, attributeList.ParentLookup.GroupID, AttributesTableType.StandardAttributes);
                        if (tableFormat == AttributesTableFormat.Standard)
                        {
                            cmd.CommandText = "SELECT ID, Attr1, Attr2, Attr3, AttrValue FROM Attributes WHERE GroupID = @groupId";
                        }
                        else
                        {
                            cmd.CommandText = "SELECT Attr1, Attr2, Attr3, AttrValue FROM AttributesN WHERE GroupID = @groupId";
                        }
                    }

                    // Every branch filters on the same @groupId, so it is added once here after
                    // the branch-specific parameters.
                    cmd.Parameters.AddWithValue("@groupId", attributeList.ParentLookup.GroupID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            RuleLookupAttrRecord record = new RuleLookupAttrRecord();

                            // The ID column is only read for the Standard format because the
                            // N-style queries don't select it, and reader["ID"] would throw
                            // IndexOutOfRangeException there. Standard rows must hold a Guid in
                            // ID.
                            if (tableFormat == AttributesTableFormat.Standard)
                            {
                                if (!Convert.IsDBNull(reader["ID"]))
                                {
                                    record.ID = (Guid)reader["ID"];
                                }
                            }

                            if (!Convert.IsDBNull(reader["Attr1"]))
                            {
                                record.Attr1 = reader["Attr1"].ToString();
                            }
                            if (!Convert.IsDBNull(reader["Attr2"]))
                            {
                                record.Attr2 = reader["Attr2"].ToString();
                            }
                            if (!Convert.IsDBNull(reader["Attr3"]))
                            {
                                record.Attr3 = reader["Attr3"].ToString();
                            }

                            record.GroupID = attributeList.ParentLookup.GroupID;

                            if (!Convert.IsDBNull(reader["AttrValue"]))
                            {
                                if (useType == RuleLookupUseTypes.PricingGridRule)
                                {
                                    // Pricing values are narrowed to float and written with the
                                    // round-trip format in the invariant culture. For example,
                                    // 19.95 stored as a float gives the text "19.95", with a
                                    // period even when the current culture uses a comma.
                                    record.AttrValue = ((float)Convert.ToDouble(reader["AttrValue"])).ToString("R", CultureInfo.InvariantCulture);
                                }
                                else
                                {
                                    record.AttrValue = reader["AttrValue"].ToString();
                                }
                            }

                            attributeList.Add(record);
                        }
                    }
                }
            }

            return attributeList;
        }
        #endregion

        #region pricing data/lookups...

        /// <summary>
        /// Loads every price book as an id and name pair, using its own connection, in the order
        /// the query returns them.
        /// </summary>
        public PriceBookList GetPriceBooks()
        {
            PriceBookList pricebooks = new PriceBookList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandText = "SELECT ID, Name FROM PricebooksIdentityID";

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The direct casts need ID to be a non-null int and Name a non-null
                            // string. A null name makes the string cast throw InvalidCastException
                            // and ends the load.
                            PriceBook pricebook = new PriceBook((int)reader["ID"], (string)reader["Name"]);

                            pricebooks.Add(pricebook);
                        }
                    }
                }
                
            }

            return pricebooks;
        }

        #endregion

        #endregion


        #endregion
        #endregion

        #endregion
        #endregion
    }
}
