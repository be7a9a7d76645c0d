/*
 * Turns the rows of the conditions grid into a tree of SimpleRule objects and stores it as
 * SourceRuleDefinition.ConditionInformation. UpdateRuleConditions walks the rows in order and
 * splits each row's Tag on carets. It writes the row's Value cell into one field of the current
 * SimpleRule, and starts a fresh rule whenever that field, or the rule's single Like search slot,
 * is already taken. Rules gather into an ANDed list. A data row followed by a non-data row closes
 * an OR branch, which takes the pending ANDed list with it. The rule left current after the last
 * row becomes the root holding both lists, and every rule in the definition's flat list then gets
 * the definition's RuleType.
 */
using System;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls
{
    /// <summary>
    /// This class allows users to create/edit a StandardConditionControl.
    /// </summary>
    public partial class StandardConditionControl : BaseControl
    {
        #region Private Methods
        /// <summary>
        /// Rebuilds the condition tree from scratch on each call and reuses nothing from the
        /// previous ConditionInformation. Each data row's Tag splits into fields: element 0 is a
        /// path, and element 1 is a RuleLookupColumnTypes number or empty. Later elements carry
        /// subtypes, IDs and names, at positions that depend on the lookup type. A Tag without a
        /// caret makes element 1 throw IndexOutOfRangeException, and malformed numbers or GUIDs
        /// throw FormatException. Either way ConditionInformation stays null, because it is cleared
        /// first.
        /// </summary>
        private void UpdateRuleConditions(bool ShowValidationMessage)
        {
            int checkValue;
            RuleLookupColumnTypes lookupColumnType;
            TemplateTypes templateType;
            string valueToUse;
            string nameToUse;
            string[] idAndAssignment;
            // Records whether the current rule already holds a question, material, color or
            // dimension condition. All four write into the rule's single Source object, so a
            // second one must go to a new rule. Most branches that start a new rule for other
            // reasons also clear this flag.
            bool useWithAndedRule = false;
            ConditionIdentifier id;
            bool likeOrNotLike;
            ConditionTargetType checkWhere;
            CustomCalculationList calcs;
            SimpleRuleQuestionTypes sourceType;
            QuestionConditionTypes conditionType;
            ConditionTypes conditionText;
            bool manufacturer;

            m_iNumOfAndOrRules = 0;

            // Cleared first so that a group definition with an empty grid ends with no condition
            // tree, and so that an exception part-way through leaves no tree from an earlier call.
            SourceRuleDefinition.ConditionInformation = null;
            // Casting to int drops the fractional part of the order, truncating toward zero, so
            // 7.25 becomes 7 and -2.5 becomes -2 before it is stored back as a decimal.
            SourceRuleDefinition.RuleOrder = Convert.ToDecimal((int)SourceRuleDefinition.RuleOrder);

            // andedList collects the rules of the AND chain still being built; orList collects
            // finished OR branches, each of which carries its own ANDed list.
            SimpleRuleList andedList = new SimpleRuleList();
            SimpleRuleList orList = new SimpleRuleList();

            // The rule that rows currently write into. It is replaced by a fresh rule whenever a
            // row needs a field this rule already has, so one SimpleRule never holds two values
            // for the same field. The checks below treat 0, null, NotSet, int.MinValue,
            // DateTime.MinValue and, for product groups, a negative ID as unset.
            SimpleRule standardCondition = SetupNewRuleToUse();

            //Step 4a: Loop through each condition and set its information in the standard condition. Add to the rule's andedList (collection of
            //          ANDed rules).
            foreach (iGRow condition in iGridConditions.Rows)
            {
                // Only data rows become conditions. Group and other non-data rows are skipped here
                // and matter only as OR separators in the check at the end of the loop body. Rows
                // tagged PlaceHolderRow are skipped too, and Tag must be non-null because ToString
                // is called on it.
                if (condition.Type == iGRowType.Data && condition.Tag.ToString() != "PlaceHolderRow")
                {
                    // A question row's Tag, for example, holds path, lookup type, question type,
                    // question ID, group name, question name and condition type, seven elements in
                    // all. A dimension row stops at six.
                    idAndAssignment = condition.Tag.ToString().Split("^".ToCharArray());

                    // valueToUse is the cell's underlying value as a string and nameToUse its
                    // displayed text. The two can differ when the cell shows something other than
                    // its raw value, so branches that keep a display name use nameToUse.
                    if (condition.Cells["Value"].Value != null)
                    {
                        //Directly compiled condition
                        valueToUse = condition.Cells["Value"].Value.ToString();
                        nameToUse = condition.Cells["Value"].Text;
                    }
                    else
                    {
                        // With no value both stay null. The Convert calls below turn a null string
                        // into 0 or false, so a blank numeric cell becomes 0 rather than an error,
                        // while Enum.Parse for the configurator context throws on null.
                        valueToUse = null;
                        nameToUse = null;
                    }

                    // Names the ConditionTypes slot that receives this row's relationship. It is
                    // reset on every row, so a row that matches no branch writes no relationship.
                    id = ConditionIdentifier.NotSet;

                    // Only consecutive Assembly-target rows can share a rule. A change of target,
                    // or any target other than Assembly, always starts a new rule; for example two
                    // Assembly rows can write into one rule, while two rows of another target
                    // produce two rules.
                    if (condition.Cells[COLKEY_CHECKWHERE].Value != null)
                    {
                        checkWhere = (ConditionTargetType)condition.Cells[COLKEY_CHECKWHERE].Value;

                        if (standardCondition.ConditionTarget != checkWhere || checkWhere != ConditionTargetType.Assembly)
                        {
                            standardCondition = SetupNewRuleToUse();
                            useWithAndedRule = false;
                        }

                        // Set after the possible restart so that the rule now current carries this
                        // row's target.
                        standardCondition.ConditionTarget = checkWhere;
                    }
                    else
                    {
                        // A row without a check-where value acts like an Assembly row: it keeps
                        // the current rule only if that rule targets Assembly. On a new rule it
                        // leaves the target as SetupNewRuleToUse set it.
                        if (standardCondition.ConditionTarget != ConditionTargetType.Assembly)
                        {
                            standardCondition = SetupNewRuleToUse();
                            useWithAndedRule = false;
                        }
                    }

                    // Computed once per row and read by every branch below that supports a Like
                    // pattern.
                    likeOrNotLike = UsesLikeOrNotLike(condition);

                    // A non-empty second Tag field selects a lookup-column branch; an empty one
                    // falls through to matching the row's Field text instead.
                    if (idAndAssignment[1] != string.Empty)
                    {
                        // Convert.ToInt32 throws FormatException if the field is not a whole
                        // number. A number that matches no case reaches the default case and sets
                        // nothing.
                        lookupColumnType = (RuleLookupColumnTypes)Convert.ToInt32(idAndAssignment[1]);

                        //Step 4bi: If the condition is a targeting condition, set the target properties in the standard condition
                        switch (lookupColumnType)
                        {
                            case RuleLookupColumnTypes.TargetPartsList:
                                // Tag element 2 selects the part kind, and any other kind sets
                                // nothing and leaves id NotSet. Each kind holds one ID per rule,
                                // so a second row of the same kind starts a new rule.
                                switch ((SimpleRuleQuestionTypes)Convert.ToInt32(idAndAssignment[2]))
                                {
                                    case SimpleRuleQuestionTypes.TargetAssemblyPart:
                                        if (standardCondition.TargetAssemblyID != 0)
                                        {
                                            standardCondition = SetupNewRuleToUse();
                                            useWithAndedRule = false;
                                        }

                                        // The rule keeps both the ID and a BOMAssembly built from
                                        // that ID and the displayed name. A blank value gives ID
                                        // 0, which the check above reads as unset.
                                        standardCondition.TargetAssemblyID = Convert.ToInt32(valueToUse);
                                        standardCondition.TargetAssembly = new BOMAssembly(Convert.ToInt32(valueToUse), nameToUse);
                                        id = ConditionIdentifier.TargetAssembly;
                                        break;
                                    case SimpleRuleQuestionTypes.TargetBaseUnitPart:
                                        if (standardCondition.TargetBaseUnitID != 0)
                                        {
                                            standardCondition = SetupNewRuleToUse();
                                            useWithAndedRule = false;
                                        }

                                        standardCondition.TargetBaseUnitID = Convert.ToInt32(valueToUse);
                                        standardCondition.TargetBaseUnit = new BOMBaseUnit(Convert.ToInt32(valueToUse), nameToUse);
                                        id = ConditionIdentifier.TargetBaseUnit;
                                        break;
                                    case SimpleRuleQuestionTypes.TargetPart:
                                        if (standardCondition.TargetPartID != 0)
                                        {
                                            standardCondition = SetupNewRuleToUse();
                                            useWithAndedRule = false;
                                        }

                                        standardCondition.TargetPartID = Convert.ToInt32(valueToUse);
                                        standardCondition.TargetPart = new BOMPart(Convert.ToInt32(valueToUse), nameToUse);
                                        id = ConditionIdentifier.TargetPart;
                                        break;
                                }

                                break;
                            case RuleLookupColumnTypes.SeriesTemplate:
                            case RuleLookupColumnTypes.SeriesTemplateForWindowSet:

                                // checkValue is 1 for the window-set variant and 0 otherwise, and
                                // becomes the rule's TemplateForWindowSet flag at the end of this
                                // case.
                                checkValue = (lookupColumnType == RuleLookupColumnTypes.SeriesTemplateForWindowSet) ? 1 : 0;

                                // A rule carries one TemplateForWindowSet flag, so a template row
                                // of the other variant than the one already on the rule needs a
                                // new rule. An unset flag accepts either variant.
                                if (standardCondition.TemplateForWindowSet.HasValue && standardCondition.TemplateForWindowSet.Value != Convert.ToBoolean(checkValue))
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                // Tag element 2 names the template field. All six cases follow the
                                // pattern explained for Series.
                                templateType = (TemplateTypes)Convert.ToInt32(idAndAssignment[2]);

                                switch (templateType)
                                {
                                    case TemplateTypes.Series:
                                        // A rule has a single RuleConditionSearchType and search
                                        // string, shared by every Like-capable field. A Like row
                                        // therefore needs a rule whose search type is still Equal
                                        // and whose exact Series is unset. For example, a second
                                        // Like row on any field, or a Like Series after an exact
                                        // Series, goes to a new rule.
                                        if (likeOrNotLike)
                                        {
                                            if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.SeriesID != 0)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            // The pattern text itself is stored as the search
                                            // string and is not converted to an ID.
                                            standardCondition.RuleConditionSearchType = RuleConditionSearchType.Like;
                                            standardCondition.RuleConditionSearchString = valueToUse;
                                        }
                                        else
                                        {
                                            // An exact Series needs a free Series ID and no Series
                                            // Like pattern on the rule, so the exact and pattern
                                            // forms of one field never share a rule. A Like
                                            // pattern on another field does not block it.
                                            if (standardCondition.SeriesID != 0
                                                || standardCondition.RuleConditionSearchType == RuleConditionSearchType.Like)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            // A blank value converts to 0, which the check above
                                            // reads as an unset Series.
                                            standardCondition.SeriesID = Convert.ToInt32(valueToUse);
                                        }

                                        id = ConditionIdentifier.SeriesTemplate;
                                        break;
                                    case TemplateTypes.ProductType:

                                        // Same pattern as Series, with ProductType as the search
                                        // type and ProductTypes.NotSet as the unset value. The
                                        // exact value is the enum number parsed from the value
                                        // cell.
                                        if (likeOrNotLike)
                                        {
                                            if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.ProductType != ProductTypes.NotSet)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.RuleConditionSearchType = RuleConditionSearchType.ProductType;
                                            standardCondition.RuleConditionSearchString = valueToUse;
                                        }
                                        else
                                        {
                                            if (standardCondition.ProductType != ProductTypes.NotSet
                                                || standardCondition.RuleConditionSearchType == RuleConditionSearchType.ProductType)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.ProductType = (ProductTypes)Convert.ToInt32(valueToUse);
                                        }

                                        id = ConditionIdentifier.ProductTypeTemplate;
                                        break;
                                    case TemplateTypes.Shape:
                                        // Same pattern for shapes, with the exact value cast to
                                        // WindowTypes.
                                        if (likeOrNotLike)
                                        {
                                            if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.Shape != WindowTypes.NotSet)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.RuleConditionSearchType = RuleConditionSearchType.Shape;
                                            standardCondition.RuleConditionSearchString = valueToUse;
                                        }
                                        else
                                        {
                                            if (standardCondition.Shape != WindowTypes.NotSet
                                                || standardCondition.RuleConditionSearchType == RuleConditionSearchType.Shape)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.Shape = (WindowTypes)Convert.ToInt32(valueToUse);
                                        }

                                        id = ConditionIdentifier.ShapeTemplate;
                                        break;
                                    case TemplateTypes.BaseProductType:
                                        // Same pattern for base product types, which use
                                        // ProductTypes like product types but keep their own field
                                        // and search type.
                                        if (likeOrNotLike)
                                        {
                                            if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.BaseProductType != ProductTypes.NotSet)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.RuleConditionSearchType = RuleConditionSearchType.BaseProductType;
                                            standardCondition.RuleConditionSearchString = valueToUse;
                                        }
                                        else
                                        {
                                            if (standardCondition.BaseProductType != ProductTypes.NotSet
                                                || standardCondition.RuleConditionSearchType == RuleConditionSearchType.BaseProductType)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.BaseProductType = (ProductTypes)Convert.ToInt32(valueToUse);
                                        }

                                        id = ConditionIdentifier.BaseProductTypeTemplate;
                                        break;
                                    case TemplateTypes.ProductConfiguration:
                                        // Same pattern for product configurations.
                                        if (likeOrNotLike)
                                        {
                                            if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.ProductConfiguration != ProductConfigurations.NotSet)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.RuleConditionSearchType = RuleConditionSearchType.ProductConfiguration;
                                            standardCondition.RuleConditionSearchString = valueToUse;
                                        }
                                        else
                                        {
                                            if (standardCondition.ProductConfiguration != ProductConfigurations.NotSet
                                                || standardCondition.RuleConditionSearchType == RuleConditionSearchType.ProductConfiguration)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(valueToUse);
                                        }

                                        id = ConditionIdentifier.ProductConfigurationTemplate;
                                        break;
                                    case TemplateTypes.SubUnitType:
                                        // Same pattern for sub-unit types.
                                        if (likeOrNotLike)
                                        {
                                            if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.SubUnitType != SubUnitTypes.NotSet)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.RuleConditionSearchType = RuleConditionSearchType.SubUnitType;
                                            standardCondition.RuleConditionSearchString = valueToUse;
                                        }
                                        else
                                        {
                                            if (standardCondition.SubUnitType != SubUnitTypes.NotSet
                                                || standardCondition.RuleConditionSearchType == RuleConditionSearchType.SubUnitType)
                                            {
                                                standardCondition = SetupNewRuleToUse();
                                                useWithAndedRule = false;
                                            }

                                            standardCondition.SubUnitType = (SubUnitTypes)Convert.ToInt32(valueToUse);
                                        }

                                        id = ConditionIdentifier.SubUnitTypeTemplate;
                                        break;
                                }

                                // Written for every template row, including one whose template
                                // type matches none of the cases, so such a row still fixes the
                                // flag on the rule.
                                standardCondition.TemplateForWindowSet = Convert.ToBoolean(checkValue);
                                break;
                            case RuleLookupColumnTypes.SimpleRuleSourceQuestion:
                            case RuleLookupColumnTypes.Material:
                            case RuleLookupColumnTypes.Color:
                            case RuleLookupColumnTypes.Dimension:
                                // Question, material, color and dimension conditions all write
                                // into the rule's Source, so only one of them fits per rule. A
                                // second one, or a rule whose search type is no longer Equal,
                                // moves this row to a new rule.
                                if (useWithAndedRule || standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                // Set before the type-specific parsing; dimension rows also file
                                // their relationship under the question slot.
                                id = ConditionIdentifier.SimpleRuleQuestion;

                                if (lookupColumnType == RuleLookupColumnTypes.SimpleRuleSourceQuestion)
                                {
                                    sourceType = (SimpleRuleQuestionTypes)Convert.ToInt32(idAndAssignment[2]);

                                    // Element 3 is an integer ID for an extensible mull length
                                    // question and a GUID for every other type except BomPart. For
                                    // BomPart it is not read at all.
                                    if (sourceType == SimpleRuleQuestionTypes.LengthToExtensibleMullQuestion)
                                    {
                                        standardCondition.Source.ExtensibleMullQuestionID = Int32.Parse(idAndAssignment[3]);
                                    }
                                    else if (sourceType == SimpleRuleQuestionTypes.WindowGroupProperty)
                                    {
                                        standardCondition.Source.QuestionID = new Guid(idAndAssignment[3]);
                                    }
                                    else if (sourceType != SimpleRuleQuestionTypes.BomPart)
                                    {
                                        standardCondition.Source.QuestionID = new Guid(idAndAssignment[3]);
                                    }

                                    // Elements 4 to 6 are read for every question type, so a
                                    // BomPart Tag still needs those positions filled.
                                    standardCondition.Source.GroupName = idAndAssignment[4];
                                    standardCondition.Source.QuestionName = idAndAssignment[5];

                                    // int.Parse throws on an empty or non-numeric element, unlike
                                    // the Convert calls used for the value cell.
                                    standardCondition.Source.QuestionConditionType = (QuestionConditionTypes)int.Parse(idAndAssignment[6]);

                                    standardCondition.Source.Type = sourceType;

                                    if (m_bSetVisibilityColumnData)
                                    {
                                        // Unboxing the visibility cell to bool throws if the cell
                                        // is empty or holds another type. It is read only when the
                                        // visibility column is in use.
                                        standardCondition.Source.CheckVisibility = (bool)condition.Cells[COLKEY_VISIBILITY].Value;
                                    }

                                    conditionType = standardCondition.Source.QuestionConditionType;

                                    // The value goes to AnswerName for a list question and to
                                    // AnswerValue for a free text or free numeric one (AnsweredType,
                                    // NotAnsweredType), a Like pattern included.
                                    switch (conditionType)
                                    {
                                        case QuestionConditionTypes.EqualToAnswerType:
                                            standardCondition.Source.AnswerName = valueToUse;

                                            break;
                                        case QuestionConditionTypes.AnsweredType:
                                        case QuestionConditionTypes.NotAnsweredType:
                                            standardCondition.Source.AnswerValue = valueToUse;

                                            break;
                                    }

                                    // For Like rows the question type picks a matching search
                                    // type. A type not listed leaves the search type unchanged but
                                    // still stores the value as the search string.
                                    if (likeOrNotLike)
                                    {
                                        switch (sourceType)
                                        {
                                            case SimpleRuleQuestionTypes.Manufacturer:
                                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleManufacturer;
                                                break;
                                            case SimpleRuleQuestionTypes.Factory:
                                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleFactory;
                                                break;
                                            case SimpleRuleQuestionTypes.Product:
                                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleProduct;
                                                break;
                                            case SimpleRuleQuestionTypes.QuestionProperty:
                                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleQuestionProperty;
                                                break;
                                            case SimpleRuleQuestionTypes.WindowGroupProperty:
                                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleWindowGroupProperty;
                                                break;
                                        }

                                        standardCondition.RuleConditionSearchString = valueToUse;
                                    }
                                }
                                else if (lookupColumnType == RuleLookupColumnTypes.Material)
                                {
                                    // Material and color rows keep both the raw value and the
                                    // displayed name in Source and set the Source type themselves,
                                    // as no question type is read from their Tags.
                                    standardCondition.Source.AnswerValue = valueToUse;
                                    standardCondition.Source.AnswerName = nameToUse;
                                    standardCondition.Source.Type = SimpleRuleQuestionTypes.Material;
                                    if (likeOrNotLike)
                                    {
                                        standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleMaterial;
                                        standardCondition.RuleConditionSearchString = valueToUse;
                                    }
                                }
                                else if (lookupColumnType == RuleLookupColumnTypes.Color)
                                {
                                    standardCondition.Source.AnswerValue = valueToUse;
                                    standardCondition.Source.AnswerName = nameToUse;
                                    standardCondition.Source.Type = SimpleRuleQuestionTypes.Color;
                                    if (likeOrNotLike)
                                    {
                                        standardCondition.RuleConditionSearchType = RuleConditionSearchType.SimpleRuleColor;
                                        standardCondition.RuleConditionSearchString = valueToUse;
                                    }
                                }
                                else if (lookupColumnType == RuleLookupColumnTypes.Dimension)
                                {
                                    // Dimension Tags put the GUID at 3, the name at 4 and the
                                    // condition type at 5, one position earlier than question
                                    // Tags, with the type still at 2.
                                    standardCondition.Source.DimensionID = new Guid(idAndAssignment[3]);
                                    standardCondition.Source.DimensionName = idAndAssignment[4];

                                    standardCondition.Source.QuestionConditionType = (QuestionConditionTypes)int.Parse(idAndAssignment[5]);

                                    standardCondition.Source.Type = (SimpleRuleQuestionTypes)Convert.ToInt32(idAndAssignment[2]);

                                    if (m_bSetVisibilityColumnData)
                                    {
                                        standardCondition.Source.CheckVisibility = (bool)condition.Cells[COLKEY_VISIBILITY].Value;
                                    }

                                    conditionType = standardCondition.Source.QuestionConditionType;

                                    // The value goes to AnswerName or AnswerValue by the same rule
                                    // as for questions; other condition types store no value.
                                    switch (conditionType)
                                    {
                                        case QuestionConditionTypes.EqualToAnswerType:
                                            standardCondition.Source.AnswerName = valueToUse;

                                            break;
                                        case QuestionConditionTypes.AnsweredType:
                                        case QuestionConditionTypes.NotAnsweredType:
                                            standardCondition.Source.AnswerValue = valueToUse;

                                            break;
                                    }
                                }
                                else
                                {
                                    id = ConditionIdentifier.NotSet;
                                }


                                // Whether it was true before or not, the flag ends true, marking
                                // Source as taken for the rest of this rule.
                                if (useWithAndedRule)
                                {
                                    break;
                                }

                                useWithAndedRule = true;
                                break;
                            case RuleLookupColumnTypes.MullLength:
                                // Each measurement field holds one value per rule, so a second row
                                // for the same field starts a new rule.
                                if (standardCondition.MullLength.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                // Math.Round on a decimal uses banker's rounding, so "12.34565"
                                // becomes 12.3456 and "12.34575" becomes 12.3458. The text is
                                // parsed with the current culture, and a blank value gives 0,
                                // which then counts as set.
                                standardCondition.MullLength = Math.Round(Convert.ToDecimal(valueToUse), 4);
                                id = ConditionIdentifier.MullLength;
                                break;
                            case RuleLookupColumnTypes.MullThickness:
                                if (standardCondition.MullThickness.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                standardCondition.MullThickness = Math.Round(Convert.ToDecimal(valueToUse), 4);
                                id = ConditionIdentifier.MullThickness;
                                break;
                            case RuleLookupColumnTypes.MullOption:
                                // MullOption is a string, so null means unset. A blank row stores
                                // null and leaves the slot free for the next row.
                                if (standardCondition.MullOption != null)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                standardCondition.MullOption = valueToUse;
                                id = ConditionIdentifier.MullOption;
                                break;
                            case RuleLookupColumnTypes.MullOrientation:
                                if (standardCondition.MullOrientation.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                // Casting an int to an enum does not check that it names a member,
                                // so any number is stored as given.
                                standardCondition.MullOrientation = (MullOrientations)Convert.ToInt32(valueToUse);
                                id = ConditionIdentifier.MullOrientation;
                                break;
                            case RuleLookupColumnTypes.MullType:
                                if (standardCondition.MullType.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                standardCondition.MullType = (MullTypes)Convert.ToInt32(valueToUse);
                                id = ConditionIdentifier.MullType;
                                break;
                            case RuleLookupColumnTypes.WrappingWidth:
                                if (standardCondition.WrappingWidth.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                // Parsed as float, rounded as double to four places and narrowed
                                // back to float, so the stored value is the nearest float to the
                                // rounded number; "36.00004", for example, is stored as 36.
                                standardCondition.WrappingWidth = (float)Math.Round(Convert.ToSingle(valueToUse), 4);
                                id = ConditionIdentifier.WrappingWidth;
                                break;
                            case RuleLookupColumnTypes.WrappingHeight:
                                if (standardCondition.WrappingHeight.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                standardCondition.WrappingHeight = (float)Math.Round(Convert.ToSingle(valueToUse), 4);
                                id = ConditionIdentifier.WrappingHeight;
                                break;
                            case RuleLookupColumnTypes.WindowGroupWidth:
                                if (standardCondition.WindowGroupWidth.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                standardCondition.WindowGroupWidth = (float)Math.Round(Convert.ToSingle(valueToUse), 4);
                                id = ConditionIdentifier.WindowGroupWidth;
                                break;
                            case RuleLookupColumnTypes.WindowGroupHeight:
                                if (standardCondition.WindowGroupHeight.HasValue)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                standardCondition.WindowGroupHeight = (float)Math.Round(Convert.ToSingle(valueToUse), 4);
                                id = ConditionIdentifier.WindowGroupHeight;
                                break;
                            case RuleLookupColumnTypes.CustomFunctionConditions:
                                // The function ID and name come from Tag elements 2 and 3, so the
                                // value cell plays no part in this condition.
                                if (standardCondition.CustomConditionFunctionID != 0)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                standardCondition.CustomConditionFunctionID = Convert.ToInt32(idAndAssignment[2]);
                                standardCondition.CustomConditionFunction = new CustomFunction(Convert.ToInt32(idAndAssignment[2]), idAndAssignment[3], CustomFunctionTypes.CustomCondition);
                                id = ConditionIdentifier.CustomFunction;
                                break;
                            case RuleLookupColumnTypes.CustomCalculation:
                                if (standardCondition.CustomCalculation != null)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                }

                                // The condition-type calculation list is fetched from data access
                                // again for every such row. FindByID picks the entry named by Tag
                                // element 2, while the comparison value comes from the value cell.
                                calcs = _appObject.DataAccess.GetCustomCalculationsForType(SimpleRuleTypes.Condition, 0);
                                standardCondition.CustomCalculation = calcs.FindByID(Convert.ToInt32(idAndAssignment[2]));
                                standardCondition.CustomCalculationValue = (float)Math.Round(Convert.ToSingle(valueToUse), 4);
                                id = ConditionIdentifier.CustomCalculation;
                                break;
                            // Any other lookup type sets no field and leaves id NotSet.
                            default:
                                break;
                        }
                    }
                    else
                    {
                        #region Sub-Unit Name Condition
                        // With no lookup type, the row is identified by comparing its Field text
                        // with display strings, so Field must hold a value. A Field that matches
                        // none of them, with a Tag path that matches neither grouping prefix,
                        // leaves id NotSet.
                        string conditionField = condition.Cells["Field"].Value.ToString();

                        if (conditionField == Strings.SubUnitName)
                        {
                            // Sub-unit names follow the same Like-or-exact pattern as the template
                            // fields, with SubUnitName as the search type and null as unset.
                            if (likeOrNotLike)
                            {
                                if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.SubUnitName != null)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.SubUnitName;
                                standardCondition.RuleConditionSearchString = valueToUse;
                            }
                            else
                            {
                                if (standardCondition.SubUnitName != null || standardCondition.RuleConditionSearchType == RuleConditionSearchType.SubUnitName)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                standardCondition.SubUnitName = valueToUse;
                            }

                            id = ConditionIdentifier.SubUnitName;
                        }
                        #endregion

                        else if (conditionField == Strings.LookRow)
                        {
                            // int.MinValue marks an unset row number, so 0 is a valid value; a
                            // blank cell converts to 0.
                            if (standardCondition.LookRow != int.MinValue)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.LookRow = Convert.ToInt32(valueToUse);
                            id = ConditionIdentifier.LookRow;
                        }

                        else if (conditionField == Strings.CustomSizing)
                        {
                            if (standardCondition.CustomSizing != CustomSizings.NotSet)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.CustomSizing = (CustomSizings)Convert.ToInt32(valueToUse);
                            id = ConditionIdentifier.CustomSizing;
                        }

                        else if (conditionField == Strings.WindowLocation)
                        {
                            if (standardCondition.WindowLocation != StandardWindowLocations.NotSet)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.WindowLocation = (StandardWindowLocations)Convert.ToInt32(valueToUse);
                            id = ConditionIdentifier.WindowLocation;
                        }

                        else if (conditionField == Strings.ShapeType)
                        {
                            // Element 2 holds true/false text and shares the TemplateForWindowSet
                            // flag with the template rows. A shape-type row and a template row
                            // with different flag values therefore never share a rule.
                            // Convert.ToBoolean accepts "True" or "False" in any case and throws
                            // on other text.
                            manufacturer = Convert.ToBoolean(idAndAssignment[2]);

                            if (standardCondition.TemplateForWindowSet.HasValue
                                && standardCondition.TemplateForWindowSet.Value != manufacturer)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.TemplateForWindowSet = manufacturer;

                            id = ConditionIdentifier.ShapeType;

                            if (likeOrNotLike)
                            {
                                // The shape group then follows the Like-or-exact pattern, with
                                // ShapeGroup as the search type.
                                if (standardCondition.RuleConditionSearchType != RuleConditionSearchType.Equal || standardCondition.ShapeGroup != ShapeGroups.NotSet)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                standardCondition.RuleConditionSearchType = RuleConditionSearchType.ShapeGroup;
                                standardCondition.RuleConditionSearchString = valueToUse;
                            }
                            else
                            {
                                if (standardCondition.ShapeGroup != ShapeGroups.NotSet
                                    || standardCondition.RuleConditionSearchType == RuleConditionSearchType.ShapeGroup)
                                {
                                    standardCondition = SetupNewRuleToUse();
                                    useWithAndedRule = false;
                                }

                                standardCondition.ShapeGroup = (ShapeGroups)Convert.ToInt32(valueToUse);
                            }
                        }

                        else if (conditionField == Strings.QuoteEffectiveDate)
                        {
                            if (standardCondition.QuoteEffectiveDate != DateTime.MinValue)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            // The date comes from the raw cell value rather than its string copy,
                            // with the time of day dropped. The cell must hold a DateTime or the
                            // cast throws, and DateTime.MinValue marks an unset date.
                            standardCondition.QuoteEffectiveDate = ((DateTime)condition.Cells["Value"].Value).Date;
                            id = ConditionIdentifier.QuoteEffectiveDate;
                        }

                        else if (conditionField == Strings.AvailableProductGroup)
                        {
                            // Unlike most ID fields, 0 counts as a set product group; only a
                            // negative ID is treated as unset.
                            if (standardCondition.ProductGroupID >= 0)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.ProductGroupID = Convert.ToInt32(valueToUse);
                            standardCondition.ProductGroupName = nameToUse;
                            id = ConditionIdentifier.ProductGroup;
                        }

                        else if (conditionField == NODETEXT_INTERNALUSER)
                        {
                            // This condition has no value of its own: the flag is simply set, and
                            // a second such row goes to a new rule.
                            if (standardCondition.CheckManufacturerUser)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.CheckManufacturerUser = true;
                            id = ConditionIdentifier.CheckManufacturerUser;
                        }

                        #region ConfiguratorContext
                        else if (conditionField == Strings.ConfiguratorContext)
                        {
                            if (standardCondition.ConfiguratorContext.HasValue)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            // Enum.Parse here is case-sensitive, accepts a member name or a
                            // number, and throws on null or an unknown name.
                            standardCondition.ConfiguratorContext = (CommonLibrary.WebConfiguratorContext)System.Enum.Parse(typeof(CommonLibrary.WebConfiguratorContext), valueToUse);
                            id = ConditionIdentifier.ConfiguratorContext;
                        }
                        #endregion ConfiguratorContext

                        #region ParentCulture
                        else if (conditionField == Strings.ParentCulture)
                        {
                            if (standardCondition.ParentCulture != null)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.ParentCulture = valueToUse;
                            id = ConditionIdentifier.ParentCulture;
                        }
                        #endregion ParentCulture

                        else if (conditionField == Strings.Client)
                        {
                            if (standardCondition.Client != null)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            // The client comes from the item selected in the cell's drop-down
                            // rather than from the cell value. If SelectedItem is null, reading
                            // its Value throws.
                            iGDropDownListItem clientItem =
                                                        (iGDropDownListItem)condition.Cells["Value"].DropDownControl.SelectedItem;

                            standardCondition.Client = (ClientInfoForRule)clientItem.Value;

                            id = ConditionIdentifier.Client;
                        }

                        else if (conditionField == NODETEXT_DISCOUNT)
                        {
                            // A discount code counts as set once it has any non-blank text, and
                            // the selected item's value is stored in its string form.
                            if (!string.IsNullOrWhiteSpace(standardCondition.DiscountForCondition))
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            iGDropDownListItem discountItem =
                                                        (iGDropDownListItem)condition.Cells["Value"].DropDownControl.SelectedItem;

                            standardCondition.DiscountForCondition = discountItem.Value.ToString();

                            id = ConditionIdentifier.Discount;
                        }

                        else if (conditionField == NODETEXT_PROMOTION)
                        {
                            // Promotions follow the same rule as discounts, in their own field.
                            if (!string.IsNullOrWhiteSpace(standardCondition.PromotionDiscountForCondition))
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            iGDropDownListItem promoItem =
                                                        (iGDropDownListItem)condition.Cells["Value"].DropDownControl.SelectedItem;

                            standardCondition.PromotionDiscountForCondition = promoItem.Value.ToString();

                            id = ConditionIdentifier.Promotion;
                        }

                        else if (conditionField == Strings.ActionCode)
                        {
                            if (standardCondition.ActionCode != null)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            standardCondition.ActionCode = valueToUse;

                            id = ConditionIdentifier.ActionCode;
                        }

                        else if (conditionField == Strings.DetailDrawingName)
                        {
                            // The drawing ID is the selected item's value converted to int, and 0
                            // marks it as unset.
                            if (standardCondition.DetailDrawingID != 0)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            iGDropDownListItem detailDrawing =
                                                        (iGDropDownListItem)condition.Cells["Value"].DropDownControl.SelectedItem;

                            standardCondition.DetailDrawingID = Convert.ToInt32(detailDrawing.Value);
                            id = ConditionIdentifier.DetailDrawing;
                        }

                        else if (idAndAssignment[0].StartsWith(string.Format(@"{0}\{1}\{2}\", Strings.QuoteHeader, Strings.QuoteClient, NODETEXT_CPCLIENTGROUPINGS)))
                        {
                            if (standardCondition.ClientGrouping != null)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            iGDropDownListItem item = (iGDropDownListItem)condition.Cells["Value"].DropDownControl.SelectedItem;
                            ClientInfoForRule client = (ClientInfoForRule)item.Value;

                            standardCondition.ClientGrouping = client;
                            id = ConditionIdentifier.ClientGroupingType;
                        }

                        else if (idAndAssignment[0].StartsWith(string.Format(@"{0}\{1}\{2}\", Strings.QuoteHeader, Strings.QuoteClient, NODETEXT_PKCLIENTGROUPINGS)))
                        {
                            // Only a positive ID counts as set, and the selected client's IntID is
                            // stored.
                            if (standardCondition.PKClientGroupingID > 0)
                            {
                                standardCondition = SetupNewRuleToUse();
                                useWithAndedRule = false;
                            }

                            iGDropDownListItem item = (iGDropDownListItem)condition.Cells["Value"].DropDownControl.SelectedItem;
                            ClientInfoForRule client = (ClientInfoForRule)item.Value;

                            standardCondition.PKClientGroupingID = client.IntID;
                            id = ConditionIdentifier.PKClientGrouping;
                        }
                    }

                    // The row's relationship is read once and filed under the slot that id names,
                    // on whichever rule received the value above. A move to a new rule therefore
                    // carries the relationship with it, and rows with id NotSet write nothing.
                    conditionText = GetSelectedRelationship(condition);

                    switch (id)
                    {
                        case ConditionIdentifier.SeriesTemplate:
                            standardCondition.ConditionTypes.SeriesCondition = conditionText;
                            break;
                        case ConditionIdentifier.ProductTypeTemplate:
                            standardCondition.ConditionTypes.ProductTypeCondition = conditionText;
                            break;
                        case ConditionIdentifier.ShapeTemplate:
                            standardCondition.ConditionTypes.ShapeCondition = conditionText;
                            break;
                        case ConditionIdentifier.BaseProductTypeTemplate:
                            standardCondition.ConditionTypes.BaseProductTypeCondition = conditionText;
                            break;
                        case ConditionIdentifier.ProductConfigurationTemplate:
                            standardCondition.ConditionTypes.ProductConfigurationCondition = conditionText;
                            break;
                        case ConditionIdentifier.SubUnitTypeTemplate:
                            standardCondition.ConditionTypes.SubUnitTypeCondition = conditionText;
                            break;
                        case ConditionIdentifier.SimpleRuleQuestion:
                            // Dimension rows land here too, since they share the
                            // SimpleRuleQuestion identifier.
                            standardCondition.ConditionTypes.SourceQuestionCondition = conditionText;
                            break;
                        case ConditionIdentifier.SubUnitName:
                            standardCondition.ConditionTypes.SubUnitNameCondition = conditionText;
                            break;
                        case ConditionIdentifier.CustomSizing:
                            standardCondition.ConditionTypes.CustomSizingCondition = conditionText;
                            break;
                        case ConditionIdentifier.CustomFunction:
                            standardCondition.ConditionTypes.CustomConditionCondition = conditionText;
                            break;
                        case ConditionIdentifier.WindowLocation:
                            standardCondition.ConditionTypes.WindowLocationCondition = conditionText;
                            break;
                        case ConditionIdentifier.TargetAssembly:
                            standardCondition.ConditionTypes.TargetAssemblyCondition = conditionText;
                            break;
                        case ConditionIdentifier.TargetBaseUnit:
                            standardCondition.ConditionTypes.TargetBaseUnitCondition = conditionText;
                            break;
                        case ConditionIdentifier.TargetPart:
                            standardCondition.ConditionTypes.TargetPartCondition = conditionText;
                            break;
                        case ConditionIdentifier.ShapeType:
                            // Shape-type rows file their relationship under the shape-group slot.
                            standardCondition.ConditionTypes.ShapeGroupCondition = conditionText;
                            break;
                        case ConditionIdentifier.QuoteEffectiveDate:
                            standardCondition.ConditionTypes.QuoteEffectiveDateCondition = conditionText;
                            break;
                        case ConditionIdentifier.MullLength:
                            standardCondition.ConditionTypes.MullLengthCondition = conditionText;
                            break;
                        case ConditionIdentifier.MullThickness:
                            standardCondition.ConditionTypes.MullThicknessCondition = conditionText;
                            break;
                        case ConditionIdentifier.MullOption:
                            standardCondition.ConditionTypes.MullOptionCondition = conditionText;
                            break;
                        case ConditionIdentifier.MullOrientation:
                            standardCondition.ConditionTypes.MullOrientationCondition = conditionText;
                            break;
                        case ConditionIdentifier.MullType:
                            standardCondition.ConditionTypes.MullTypeCondition = conditionText;
                            break;
                        case ConditionIdentifier.ProductGroup:
                            standardCondition.ConditionTypes.ProductGroupCondition = conditionText;
                            break;
                        case ConditionIdentifier.WrappingWidth:
                            standardCondition.ConditionTypes.WrappingWidthCondition = conditionText;
                            break;
                        case ConditionIdentifier.WrappingHeight:
                            standardCondition.ConditionTypes.WrappingHeightCondition = conditionText;
                            break;
                        case ConditionIdentifier.WindowGroupWidth:
                            standardCondition.ConditionTypes.WindowGroupWidthCondition = conditionText;
                            break;
                        case ConditionIdentifier.WindowGroupHeight:
                            standardCondition.ConditionTypes.WindowGroupHeightCondition = conditionText;
                            break;
                        case ConditionIdentifier.CheckManufacturerUser:
                            standardCondition.ConditionTypes.CheckManufacturerUserCondition = conditionText;
                            break;
                        case ConditionIdentifier.Client:
                            standardCondition.ConditionTypes.ClientCondition = conditionText;
                            break;
                        case ConditionIdentifier.ClientGroupingType:
                            standardCondition.ConditionTypes.ClientGroupingTypeCondition = conditionText;
                            break;
                        case ConditionIdentifier.PKClientGrouping:
                            standardCondition.ConditionTypes.PKClientGroupingCondition = conditionText;
                            break;
                        case ConditionIdentifier.CustomCalculation:
                            standardCondition.ConditionTypes.CustomCalculationCondition = conditionText;
                            break;
                        case ConditionIdentifier.ConfiguratorContext:
                            standardCondition.ConditionTypes.ConfiguratorContextCondition = conditionText;
                            break;
                        case ConditionIdentifier.LookRow:
                            standardCondition.ConditionTypes.LookRowCondition = conditionText;
                            break;
                        case ConditionIdentifier.ParentCulture:
                            standardCondition.ConditionTypes.ParentCultureCondition = conditionText;
                            break;
                        case ConditionIdentifier.ActionCode:
                            standardCondition.ConditionTypes.ActionCodeCondition = conditionText;
                            break;
                        case ConditionIdentifier.Discount:
                            standardCondition.ConditionTypes.DiscountCondition = conditionText;
                            break;
                        case ConditionIdentifier.Promotion:
                            standardCondition.ConditionTypes.PromotionCondition = conditionText;
                            break;
                        case ConditionIdentifier.DetailDrawing:
                            standardCondition.ConditionTypes.DetailDrawingCondition = conditionText;
                            break;
                    }

                    //Step 4bii: Check if the condition has a With Subunit Name or With Product Type filter set. If so, set the subunit name
                    //           and/or product type in a new rule called conditionTargetFilterRule. The orders of the new
                    //           conditionTargetFilterRule and the standard condition are swapped.
                    if (((condition.Cells[COLKEY_WITHSUBUNITNAME].Value != null && condition.Cells[COLKEY_WITHSUBUNITNAME].Value.ToString() != string.Empty) 
                        || (condition.Cells[COLKEY_WITHPRODUCTTYPE].Value != null && condition.Cells[COLKEY_WITHPRODUCTTYPE].Value.ToString() != string.Empty)))
                    {
                        // The filter is a separate rule attached to the condition. Each filter
                        // field is copied whenever its cell is non-null, whichever of the two
                        // cells triggered the block.
                        SimpleRule conditionTargetFilterRule = SetupNewRuleToUse();

                        if (condition.Cells[COLKEY_WITHSUBUNITNAME].Value != null)
                        {
                            conditionTargetFilterRule.SubUnitName = condition.Cells[COLKEY_WITHSUBUNITNAME].Value.ToString();
                        }

                        if (condition.Cells[COLKEY_WITHPRODUCTTYPE].Value != null)
                        {
                            // Convert.ToInt32 on the cell object expects a number or numeric text.
                            conditionTargetFilterRule.ProductType = (ProductTypes)Convert.ToInt32(condition.Cells[COLKEY_WITHPRODUCTTYPE].Value);
                        }

                        //This is to allow us to group the filters on the back-end
                        conditionTargetFilterRule.Action = SRActions.ConditionTargetFilter;

                        // The two orders are swapped, so the filter takes the condition's place in
                        // the order; if the condition had 5 and the new filter 6, the filter ends
                        // with 5 and the condition with 6.
                        float conditionTargetFilterRuleOrder = conditionTargetFilterRule.RuleOrder;

                        conditionTargetFilterRule.RuleOrder = standardCondition.RuleOrder;
                        standardCondition.RuleOrder = conditionTargetFilterRuleOrder;

                        // A later row that writes into the same rule and has its own filter
                        // replaces this filter rule and swaps the orders again.
                        standardCondition.ConditionTargetFilterRule = conditionTargetFilterRule;
                    }
                    
                    //Step 4biii: Check if we are on the last condition row, or if the next row is the start of an OR block. If either one of
                    //            these is true then add the standard condition to the list of ANDed conditions. Else add the standard condition
                    //            to the OR list *and then* add the standard condition to the ANDed condition list.

                    if (condition.Index < iGridConditions.Rows.Count - 1 && iGridConditions.Rows[condition.Index + 1].Type == iGRowType.Data)
                    {
                        // Reached when another data row follows, which adds the rule to the AND
                        // chain. Contains keeps a rule shared by several rows from being added
                        // twice, and the rule stays current so the next row can still write into
                        // it. A following placeholder row counts as a data row here. On the last
                        // row neither branch runs, and the rule stays current to become the root.
                        if (!andedList.Contains(standardCondition))
                        {
                            standardCondition.Action = SRActions.And;
                            andedList.Add(standardCondition);
                        }
                    }
                    else if (condition.Index < iGridConditions.Rows.Count - 1)
                    {
                        // Reached when a non-data row follows, which closes an OR branch headed by
                        // the current rule. The rule leaves the AND list it may have joined on an
                        // earlier row, and that list becomes its AndedRules. For example, rows A,
                        // B, separator, C, with A and B in different rules, leave B as an OR rule
                        // with AndedRules [A] and C as the root.
                        if (andedList.Contains(standardCondition))
                        {
                            andedList.Remove(standardCondition);
                        }

                        standardCondition.AndedRules = andedList;//this sets the ruleID list of the standard condition.
                        // A fresh list is needed because the old one now belongs to the OR rule;
                        // clearing it instead would empty that rule's AndedRules.
                        andedList = new SimpleRuleList();//create a new SimpleRuleList

                        standardCondition.Action = SRActions.Or;
                        orList.Add(standardCondition);

                        // The rows after the separator start on a new rule, with the Source flag
                        // cleared.
                        standardCondition = SetupNewRuleToUse();
                        useWithAndedRule = false;
                    }
                }
            }

            // The root may have joined andedList while earlier rows shared it, so it is removed
            // and does not become its own child.
            if (andedList.Contains(standardCondition))
            {
                andedList.Remove(standardCondition);
            }
            //Step 4bii: Add the andedList, orList, and standardCondition to the rule

            if (orList.Contains(standardCondition))
            {
                // Removed from orList as well, so the root never appears among its own OR
                // branches.
                orList.Remove(standardCondition);
            }

            // The root carries no And or Or action; only its children do.
            standardCondition.Action = SRActions.None;
            standardCondition.OrRules = orList;
            standardCondition.AndedRules = andedList;

            // A group definition with no grid rows keeps the null set at the start. Any other
            // definition always gets the root, even when no row produced a condition.
            if (!SourceRuleDefinition.IsGroup || iGridConditions.Rows.Count > 0)
            {
                SourceRuleDefinition.ConditionInformation = standardCondition;
            }

            // Runs last, after the new tree is attached to SourceRuleDefinition, and gives each
            // rule in the flat list the definition's RuleType.
            foreach (SimpleRule rule in SourceRuleDefinition.AllConditionsAsFlatList)
            {
                rule.RuleType = SourceRuleDefinition.RuleType;
            }
        }
        #endregion
    }
}
