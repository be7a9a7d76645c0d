using TormeVex;
using TormeVex.NameValue;
using WeltaRia;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKScriptGenerator;
using WeltaRiaEditor.PKToolsBusinessLogic;
using ZALDETIA.Versioning;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    /// <summary>
    /// Holds only static methods and nested types, so no state lives on CoreRoutines itself. The
    /// only data shared during a validation run is the RuleValidationDataAccessWrapper that callers
    /// create and pass from method to method.
    /// </summary>
    public class CoreRoutines
    {
        #region Simple Rule Descriptions
        /// <summary>
        /// Returns a phrase with a leading space so it can be appended straight after " that are"
        /// or after a comma. The result is empty when the rule is not a BOM type, has no loaded
        /// TargetAssembly, has a category outside the list below, or has a negative
        /// TargetAssemblyID. For an assembly named Frame with the condition set to DoesNotApply,
        /// the result is " not on the Frame assembly".
        /// </summary>
        private static string GenerateAssemblyConditionDescription(SimpleRule RuleCondition)
        {
            var retVal = "";

            if (BOMHelperFunctions.IsBOMSimpleRuleType(RuleCondition.RuleType)
                && RuleCondition.TargetAssembly != null)
            {
                var category = BOMHelperFunctions.GetBOMRuleCategory(RuleCondition.RuleType);

                // Only these categories produce assembly text. The Part and PartInstruction
                // categories produce part text in GeneratePartConditionDescription instead. An ID
                // of 0 passes the >= 0 test, so only a negative ID suppresses the text.
                if ((category == BOMRuleCategories.Assembly
                    || category == BOMRuleCategories.AssemblyAttribute
                    || category == BOMRuleCategories.AssemblyInstruction
                    || category == BOMRuleCategories.Routing
                    || category == BOMRuleCategories.AssemblyCost
                    || category == BOMRuleCategories.Integration
                    || category == BOMRuleCategories.AssemblyDescription
                    || category == BOMRuleCategories.Reporting
                    || category == BOMRuleCategories.BOMTemplateName)
                    && RuleCondition.TargetAssemblyID >= 0)
                {
                    // Any condition value other than DoesNotApply reads as a positive match, so
                    // the word " not" is the only difference between the two forms of the phrase.
                    if (RuleCondition.ConditionTypes.TargetAssemblyCondition == ConditionTypes.DoesNotApply)
                        retVal += " not";

                    retVal += " on the " + RuleCondition.TargetAssembly.Name + " assembly";
                }
            }

            return retVal;
        }

        /// <summary>
        /// Unlike the assembly and part builders, this one needs an ID strictly above 0 and does
        /// not look at the rule category at all. A base unit named Standard gives " on the Standard
        /// BOM template", or " not on the Standard BOM template" when the condition is
        /// DoesNotApply.
        /// </summary>
        private static string GenerateBaseUnitConditionDescription(SimpleRule RuleCondition)
        {
            var retVal = "";

            if (BOMHelperFunctions.IsBOMSimpleRuleType(RuleCondition.RuleType)
                && RuleCondition.TargetBaseUnit != null
                && RuleCondition.TargetBaseUnitID > 0)
            {
                if (RuleCondition.ConditionTypes.TargetBaseUnitCondition == ConditionTypes.DoesNotApply)
                    retVal += " not";

                retVal += " on the " + RuleCondition.TargetBaseUnit.Name + " BOM template";
            }

            return retVal;
        }

        /// <summary>
        /// Has the same shape as the assembly builder but is limited to the Part and
        /// PartInstruction categories. A part named Hinge gives " on the Hinge part". Every result
        /// starts with a space, so GenerateConditionDescription can join a list of them with bare
        /// commas.
        /// </summary>
        private static string GeneratePartConditionDescription(SimpleRule RuleCondition)
        {
            var retVal = "";

            if (BOMHelperFunctions.IsBOMSimpleRuleType(RuleCondition.RuleType)
                && RuleCondition.TargetPart != null)
            {
                var category = BOMHelperFunctions.GetBOMRuleCategory(RuleCondition.RuleType);

                if ((category == BOMRuleCategories.Part
                    || category == BOMRuleCategories.PartInstruction)
                    && RuleCondition.TargetPartID >= 0)
                {
                    if (RuleCondition.ConditionTypes.TargetPartCondition == ConditionTypes.DoesNotApply)
                        retVal += " not";

                    retVal += " on the " + RuleCondition.TargetPart.Name + " part";
                }
            }

            return retVal;
        }

        /// <summary>
        /// Builds the condition sentence for BOM rules and returns it without a trailing period;
        /// GenerateBOMRuleDescription adds that. It differs from GenerateRuleConditionDescription
        /// in three ways: it adds a " that are" list of part, assembly and base unit targets, it
        /// adds no Look Row text, and it does not put an extra " and" before mid-conditions that
        /// come from name searches.
        /// </summary>
        private static string GenerateConditionDescription(SimpleRule Rule, GenerateDescriptionsContextInformation ContextInformation)
        {
            var retVal = "";

            var preConditions = "";
            var midConditions = "";
            var partConditions = "";
            var assemblyConditions = "";
            var baseUnitConditions = "";

            // A QAMakeDefault rule skips the whole "for ... units" part, including the " that are"
            // target list. Its description then starts directly with the where-clauses built
            // further down.
            if (Rule.Action != SRActions.QAMakeDefault)
            {
                preConditions = "for";

                // Bring in any AND'ed rules' pre- and mid-conditions.
                if (Rule.AndedRules != null)
                {
                    // Only AND'ed sub-rules that target the current unit feed the unit lists here.
                    // Sub-rules with any other target are described later as subunit clauses
                    // through GenerateAnyUnitConditionDescription.
                    foreach (var subRule in Rule.AndedRules)
                    {
                        if (subRule.ConditionTarget == ConditionTargetType.Unit)
                        {
                            var newPreCondition = GenerateRulePreConditionDescription(subRule, ContextInformation);
                            // The length must be more than 3 because preConditions starts as
                            // "for". A comma is only needed once at least one real pre-condition
                            // has been added after that word.
                            if (newPreCondition.Length > 0 && preConditions.Length > 3)
                            {
                                preConditions += ",";
                            }
                            preConditions += newPreCondition;

                            // Every mid-condition begins with a word such as " where" or " with",
                            // so joining them with a bare comma gives text like " with base
                            // product type of casement, where sub unit name is Left".
                            var newMidCondition = GenerateRuleMidConditionDescription(subRule, ContextInformation);
                            if (newMidCondition.Length > 0 && midConditions.Length > 0)
                            {
                                midConditions += ",";
                            }
                            midConditions += newMidCondition;

                            // Part, assembly and base unit texts go into three separate lists.
                            // Each kind then stays grouped in the final " that are" clause,
                            // whichever sub-rule supplied it. Two part conditions give " on the A
                            // part, on the B part".
                            var newPartCondition = GeneratePartConditionDescription(subRule);
                            if (newPartCondition.Length > 0 && partConditions.Length > 0)
                            {
                                partConditions += ",";
                            }
                            partConditions += newPartCondition;

                            var newAsmCondition = GenerateAssemblyConditionDescription(subRule);
                            if (newAsmCondition.Length > 0 && assemblyConditions.Length > 0)
                            {
                                assemblyConditions += ",";
                            }
                            assemblyConditions += newAsmCondition;

                            var newBaseUnitCondition = GenerateBaseUnitConditionDescription(subRule);
                            if (newBaseUnitCondition.Length > 0 && baseUnitConditions.Length > 0)
                            {
                                baseUnitConditions += ",";
                            }
                            baseUnitConditions += newBaseUnitCondition;
                        }
                    }
                }

                // Bring in the this rule's pre- and mid-conditions
                var conditionPreDescription = string.Empty;
                // A rule that does not target the current unit contributes no pre-condition. "
                // units" is still appended below, so such a rule with no AND'ed unit conditions
                // produces "for units" at this stage.
                if (Rule.ConditionTarget == ConditionTargetType.Unit)
                {
                    conditionPreDescription = GenerateRulePreConditionDescription(Rule, ContextInformation);
                }

                if (conditionPreDescription.Length > 0 && preConditions.Length > 3)
                {
                    preConditions += ",";
                }
                // Worked example: an AND'ed sub-rule giving " casement" and this rule giving "
                // double hung". The first step gives "for casement", with no comma because only
                // "for" was there. The second gives "for casement, double hung", and appending "
                // units" gives "for casement, double hung units".
                preConditions += conditionPreDescription + " units";

                var conditionMidDescription = string.Empty;
                if (Rule.ConditionTarget == ConditionTargetType.Unit)
                {
                    conditionMidDescription = GenerateRuleMidConditionDescription(Rule, ContextInformation);
                }

                if (conditionMidDescription.Length > 0 && midConditions.Length > 0)
                {
                    midConditions += ",";
                }
                midConditions += conditionMidDescription;

                // This rule's own part, assembly and base unit texts come after those of its
                // AND'ed sub-rules, and use the same comma rule.
                var conditionPartDescription = GeneratePartConditionDescription(Rule);
                if (conditionPartDescription.Length > 0 && partConditions.Length > 0)
                {
                    partConditions += ",";
                }
                partConditions += conditionPartDescription;

                var conditionAsmDescription = GenerateAssemblyConditionDescription(Rule);
                if (conditionAsmDescription.Length > 0 && assemblyConditions.Length > 0)
                {
                    assemblyConditions += ",";
                }
                assemblyConditions += conditionAsmDescription;

                var conditionBaseUnitDescription = GenerateBaseUnitConditionDescription(Rule);
                if (conditionBaseUnitDescription.Length > 0 && baseUnitConditions.Length > 0)
                {
                    baseUnitConditions += ",";
                }
                baseUnitConditions += conditionBaseUnitDescription;

                // The comma goes in front of the assembly list only when a part list comes before
                // it. This keeps "that are on the X part, on the Y assembly" punctuated without a
                // leading comma.
                if (partConditions.Length > 0 && assemblyConditions.Length > 0)
                    assemblyConditions = "," + assemblyConditions;

                // The base unit list follows the part and assembly lists, so it needs a leading
                // comma only if either of them produced text.
                if (partConditions.Length > 0 || assemblyConditions.Length > 0)
                {
                    if (baseUnitConditions.Length > 0)
                        baseUnitConditions = "," + baseUnitConditions;
                }

                // At this point the text is "for", then the pre-conditions, then " units", then
                // the mid-conditions, for example "for casement units with base product type of
                // awning".
                retVal += preConditions + midConditions;
                // The " that are" clause appears only when at least one of the three target lists
                // has text, for example "for units that are on the Hinge part, on the Frame
                // assembly".
                if (partConditions.Length > 0 || assemblyConditions.Length > 0 || baseUnitConditions.Length > 0)
                {
                    retVal += " that are" + partConditions + assemblyConditions + baseUnitConditions;
                }
            }

            // Q&A clauses are gathered in this order: this rule's own clause when it targets the
            // current unit, then each unit-targeting AND'ed sub-rule's clause. Each new clause is
            // joined with " and". Q&A clauses usually start with " where", so two of them read "
            // where A and where B".
            var conditionQAOverallDescription = string.Empty;
            if (Rule.ConditionTarget == ConditionTargetType.Unit)
            {
                conditionQAOverallDescription = GenerateQARuleConditionDescription(Rule);
            }

            // Bring in AND'ed rules' Q&A conditions
            if (Rule.AndedRules != null)
            {
                foreach (var subRule in Rule.AndedRules)
                {
                    if (subRule.ConditionTarget == ConditionTargetType.Unit)
                    {
                        var newQAOverallDescription = GenerateQARuleConditionDescription(subRule);
                        if (conditionQAOverallDescription.Length > 0 && newQAOverallDescription.Length > 0)
                        {
                            conditionQAOverallDescription += " and";
                        }
                        conditionQAOverallDescription += newQAOverallDescription;
                    }
                }
            }

            // For a rule aimed at subunits or any unit, the whole condition becomes one subunit
            // clause, joined to the Q&A text with " and". The same is then done for each AND'ed
            // sub-rule that has a non-unit target.
            if (Rule.ConditionTarget != ConditionTargetType.Unit)
            {
                var anyUnitDescription = GenerateAnyUnitConditionDescription(Rule, ContextInformation);
                if (!string.IsNullOrEmpty(anyUnitDescription))
                {
                    if (conditionQAOverallDescription.Length > 0)
                    {
                        conditionQAOverallDescription += " and";
                    }
                    conditionQAOverallDescription += anyUnitDescription;
                }
            }

            // Bring in AND'ed rules' Any Unit conditions
            if (Rule.AndedRules != null)
            {
                foreach (var subRule in Rule.AndedRules)
                {
                    if (subRule.ConditionTarget != ConditionTargetType.Unit)
                    {
                        var anyUnitDescription = GenerateAnyUnitConditionDescription(subRule, ContextInformation);
                        if (!string.IsNullOrEmpty(anyUnitDescription))
                        {
                            if (conditionQAOverallDescription.Length > 0)
                            {
                                conditionQAOverallDescription += " and";
                            }
                            conditionQAOverallDescription += anyUnitDescription;
                        }
                    }
                }
            }

            if (!string.IsNullOrEmpty(conditionQAOverallDescription))
            {
                retVal += conditionQAOverallDescription;
            }

            // The date builder walks the AND'ed sub-rules itself, so this single call returns the
            // combined date text for this rule and all its AND'ed rules.
            var dateCondition = GenerateDateConditionDescription(Rule);

            if (!string.IsNullOrEmpty(dateCondition))
            {
                // " where" is needed only when nothing came before the date condition. Otherwise
                // the date text is joined with " and".
                if (string.IsNullOrEmpty(conditionQAOverallDescription))
                {
                    dateCondition = " where" + dateCondition;
                }
                else
                {
                    dateCondition = " and" + dateCondition;
                }
                retVal += dateCondition;
            }

            // Like the date text, the internal-user text already includes every AND'ed sub-rule's
            // clause, joined with " and", so the prefix is decided once for the whole block.
            var manufacturerUserCondition = GenerateCheckManufacturerUserConditionDescription(Rule);

            if (!string.IsNullOrEmpty(manufacturerUserCondition))
            {
                // Each later clause opens with " where" only when every clause before it was
                // empty. Otherwise it opens with " and", so the sentence reads "where A and B and
                // C". The checks must list all earlier clauses in order.
                if (string.IsNullOrEmpty(conditionQAOverallDescription) && string.IsNullOrEmpty(dateCondition))
                {
                    manufacturerUserCondition = " where" + manufacturerUserCondition;
                }
                else
                {
                    manufacturerUserCondition = " and" + manufacturerUserCondition;
                }

                retVal += manufacturerUserCondition;
            }

            // The client text follows the same pattern. It is one combined clause, prefixed with "
            // where" only when the Q&A, date and internal-user texts were all empty.
            var clientCondition = GenerateClientConditionDescription(Rule);

            if (!string.IsNullOrEmpty(clientCondition))
            {
                if (string.IsNullOrEmpty(conditionQAOverallDescription) && string.IsNullOrEmpty(dateCondition)
                    && string.IsNullOrEmpty(manufacturerUserCondition))
                {
                    clientCondition = " where" + clientCondition;
                }
                else
                {
                    clientCondition = " and" + clientCondition;
                }

                retVal += clientCondition;
            }

            // Client Grouping
            var clientGroupingCondition = GenerateClientGroupingConditionDescription(Rule, ContextInformation);

            // Client grouping takes ContextInformation because grouping names may first have to be
            // loaded through its DataAccess. Its prefix check lists all four earlier clauses.
            if (!string.IsNullOrEmpty(clientGroupingCondition))
            {
                if (string.IsNullOrEmpty(conditionQAOverallDescription) && string.IsNullOrEmpty(dateCondition)
                    && string.IsNullOrEmpty(manufacturerUserCondition) && string.IsNullOrEmpty(clientCondition))
                {
                    clientGroupingCondition = " where" + clientGroupingCondition;
                }
                else
                {
                    clientGroupingCondition = " and" + clientGroupingCondition;
                }

                retVal += clientGroupingCondition;
            }

            // Both literals are what the builder produces when no part adds anything: "for" plus "
            // units", with or without an empty " that are" clause. They are replaced by the
            // friendlier "for all units". Any change to the spacing or wording above breaks this
            // match.
            if (retVal == "for units that are" || retVal == "for units")
            {
                retVal = "for all units";
            }

            return retVal;
        }

        /// <summary>
        /// Returns " the &lt;name&gt; product group applies" when the condition is Applies, and "
        /// ... does not apply" for every other condition value. ProductGroupName is read as stored,
        /// which is the name AddProductGroupNames filled in during validation. An ID below 0 gives
        /// an empty string, and the caller supplies the leading " where" or " and".
        /// </summary>
        static string GenerateProductGroupConditionDescription(SimpleRule SourceRule)
        {
            var retVal = string.Empty;

            if (SourceRule.ProductGroupID >= 0)
            {
                retVal = $" the {SourceRule.ProductGroupName} product group {(SourceRule.ConditionTypes.ProductGroupCondition==ConditionTypes.Applies?"applies":"does not apply")}";
            }

            return retVal;
        }

        /// <summary>
        /// Builds a BOM rule's full description: an action template with a {TARGET} placeholder,
        /// the value source, the target name, then the condition text from
        /// GenerateConditionDescription. This method has no exception handling of its own, so it
        /// passes true as the validity flag to FinishRuleDescription. Any exception thrown here
        /// reaches the caller of GenerateRuleDescription.
        /// </summary>
        static string GenerateBOMRuleDescription(RuleDefinition RuleDef, out int SplitPoint, GenerateDescriptionsContextInformation ContextInformation)
        {
            var retVal = string.Empty;
            var conditionsPart = string.Empty;

            if (RuleDef.ConditionInformation.OrRules != null)
            {
                foreach (var SourceRule in RuleDef.ConditionInformation.OrRules)
                {
                    conditionsPart += GenerateConditionDescription(SourceRule, ContextInformation);
                    // Each OR branch is joined with " or ", and the main condition comes last.
                    // Example: "for A units or for B units".
                    conditionsPart += " or ";
                }
            }

            // The main condition is always appended last. With no OR branches, conditionsPart is
            // just this one description.
            conditionsPart += GenerateConditionDescription(RuleDef.ConditionInformation, ContextInformation);

            #region Generate Action Part of Description

            var firstPart = string.Empty;
            var secondPart = string.Empty;

            // Each action picks an English template. {TARGET} marks where the target name goes and
            // is filled in after all the target checks below. An action not listed leaves
            // firstPart empty, so the description starts with the condition text once
            // FinishRuleDescription trims the leading space.
            switch (RuleDef.ActionInformation.Action)
            {
                case SRActions.QABOMHide:
                    firstPart = "Remove the {TARGET} from the BOM";
                    break;
                case SRActions.QABOMEnable:
                    firstPart = "Add the {TARGET} back to the BOM";
                    break;
                case SRActions.QABOMNewValue:
                    firstPart = "Set the {TARGET} equal to";
                    break;
                case SRActions.QABOMAdd:
                    firstPart = "Increase the {TARGET} by";
                    break;
                case SRActions.QABOMSubtract:
                    firstPart = "Decrease the {TARGET} by";
                    break;
                case SRActions.QABOMMultiply:
                    firstPart = "Multiply the {TARGET} by";
                    break;
                case SRActions.QABOMDivide:
                    firstPart = "Divide the {TARGET} by";
                    break;
                case SRActions.QABOMAppend:
                    firstPart = "Suffix the {TARGET} with";
                    break;
                case SRActions.QABOMPreface:
                    firstPart = "Prefix the {TARGET} with";
                    break;
            }

            // The only caller in this class has already made this check, so for calls from
            // GenerateRuleDescription this block always runs.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(RuleDef.RuleType))
            {
                // ActionInformation is expected to be a BOMRuleAction for every BOM rule type,
                // because its members are read below without a null check.
                var action = RuleDef.ActionInformation as BOMRuleAction;

                // The value sources are independent checks, so when several are set they are all
                // appended in this order: custom function, lookup table, quoted standard value,
                // virtual function. A standard value of 12 with action QABOMNewValue gives Set the
                // {TARGET} equal to "12" before the target is filled in.
                if (action.CustomValueFunction != null)
                {
                    firstPart += " the return value of the " + action.CustomValueFunction.Name + " custom function";
                }

                if (action.LookupTable != null)
                {
                    firstPart += " the return value of the " + action.LookupTable.Name + " lookup table";
                }

                if (action.StandardValue != null && action.StandardValue.Length > 0)
                {
                    firstPart += " \"" + action.StandardValue + "\"";
                }

                // Arguments follow " with arguments of ". Each argument is preceded by a space,
                // and every argument after the first also by " and", so arguments A and B end the
                // phrase with " A and B".
                if (action.VirtualFunction != null)
                {
                    firstPart += " the return value of the " + action.VirtualFunction.FunctionName + " function";
                    if (action.VirtualFunctionArgs?.Length > 0)
                    {
                        firstPart += " with arguments of ";
                        for (int argNdx = 0; argNdx < action.VirtualFunctionArgs.Length; argNdx++)
                        {
                            if (argNdx > 0)
                                firstPart += " and";
                            firstPart += " " + action.VirtualFunctionArgs[argNdx];
                        }
                    }
                }

                if (action.TargetAssmInstr != null &&
                    action.TargetAssmInstrID >= 0)
                {
                    secondPart = action.TargetAssmInstr.Name + " assembly instruction";
                }

                if (action.TargetPartInstr != null &&
                    action.TargetPartInstrID >= 0)
                {
                    secondPart = action.TargetPartInstr.Name + " part instruction";
                }

                if (action.TargetRoutingCode != null &&
                    action.TargetRoutingCodeID >= 0)
                {
                    secondPart = action.TargetRoutingCode.Name + " routing code";
                }

                // For a part target, the suffix depends on the rule's category. PartDescription
                // gives "part value", PartAttribute gives "part ID", Part gives "part", and
                // PartWarehouseLocation gives "part warehouse location". Any other category leaves
                // secondPart as the earlier checks set it.
                if (action.TargetPart != null)
                {
                    var category = BOMHelperFunctions.GetBOMRuleCategory(RuleDef.RuleType);

                    switch (category)
                    {
                        case BOMRuleCategories.PartDescription:
                            if (action.TargetPartID >= 0)
                            {
                                secondPart = action.TargetPart.Name + " part value";
                            }
                            break;
                        case BOMRuleCategories.PartAttribute:
                            if (action.TargetPartID >= 0)
                            {
                                secondPart = action.TargetPart.Name + " part ID";
                            }
                            break;
                        case BOMRuleCategories.Part:
                            if (action.TargetPartID >= 0)
                            {
                                secondPart = action.TargetPart.Name + " part";
                            }
                            break;
                        case BOMRuleCategories.PartWarehouseLocation:
                            if (action.TargetPartID >= 0)
                            {
                                secondPart = action.TargetPart.Name + " part warehouse location";
                            }
                            break;
                    }
                }

                if (action.TargetAssembly != null)
                {
                    var category = BOMHelperFunctions.GetBOMRuleCategory(RuleDef.RuleType);

                    // This category list differs from the one in
                    // GenerateAssemblyConditionDescription. It adds UnitIntegrationID and leaves
                    // out AssemblyCost, AssemblyDescription and BOMTemplateName, so those three
                    // categories never reach the assembly naming branch in the action text.
                    if (category == BOMRuleCategories.Assembly ||
                        category == BOMRuleCategories.AssemblyAttribute ||
                        category == BOMRuleCategories.AssemblyInstruction ||
                        category == BOMRuleCategories.Routing ||
                        category == BOMRuleCategories.Reporting ||
                        category == BOMRuleCategories.UnitIntegrationID ||
                        category == BOMRuleCategories.Integration)
                    {
                        if (action.TargetAssemblyID >= 0)
                        {
                            secondPart = "the " + action.TargetAssembly.Name + " assembly";
                        }
                    }
                }
            }

            // {TARGET} is filled last because secondPart can be overwritten by several checks
            // above, and the last matching one wins. The order is: assembly instruction, part
            // instruction, routing code, part, then assembly.
            firstPart = firstPart.Replace("{TARGET}", secondPart);

            #endregion

            // For a QABOMHide rule on a part named Hinge, with no conditions, this gives "Remove
            // the Hinge part from the BOM for all units."
            retVal = firstPart + " " + conditionsPart + ".";

            // conditionsPart is passed so that FinishRuleDescription can find where it starts in
            // the final text and set the split point.
            FinishRuleDescription(ref retVal, out SplitPoint, RuleDef, conditionsPart, true);

            return retVal;
        }

        /// <summary>
        /// Chooses one of eight format strings from the Strings resources, using three tests:
        /// whether a rule lookup is present, whether a custom action is set, and whether the level
        /// is SoftWarning. Every other level uses the hard-stop string. Without a lookup, the
        /// display message is formatted in; with one, the lookup's name takes its place. An action
        /// that is not a LimitationRuleAction gives an empty string.
        /// </summary>
        static string GenerateLimitationRuleActionDescription(RuleDefinition RuleDef)
        {
            if (!(RuleDef.ActionInformation is LimitationRuleAction))
                return string.Empty;

            var castedAction = RuleDef.ActionInformation as LimitationRuleAction;
            string retVal = "";

            // A lookup counts as absent only when both the object is null and the ID is 0.
            // Otherwise the lookup's Name is read, which requires RuleLookup to be loaded.
            if ((RuleDef.ActionInformation.RuleLookup == null && RuleDef.ActionInformation.RuleLookupTableID == 0))
            {
                if (castedAction.CustomAction != null)
                {
                    if (castedAction.LimitationLevel == LimitationLevels.SoftWarning)
                    {
                        retVal = string.Format(Strings.GenerateSoftStopWithNoRuleLookupCustomAction, castedAction.DisplayMessage, castedAction.CustomAction.Name);
                    }
                    else
                    {
                        retVal = string.Format(Strings.GenerateHardStopWithNoRuleLookupCustomAction, castedAction.DisplayMessage, castedAction.CustomAction.Name);
                    }
                }
                else
                {
                    if (castedAction.LimitationLevel == LimitationLevels.SoftWarning)
                    {
                        retVal = string.Format(Strings.GenerateSoftStopWithNoRuleLookupNoCustomAction, castedAction.DisplayMessage);
                    }
                    else
                    {
                        retVal = string.Format(Strings.GenerateHardStopWithNoRuleLookupNoCustomAction, castedAction.DisplayMessage);
                    }
                }
            }
            else
            {
                if (castedAction.CustomAction != null)
                {
                    if (castedAction.LimitationLevel == LimitationLevels.SoftWarning)
                    {
                        retVal = string.Format(Strings.GenerateSoftStopWithRuleLookupCustomAction, RuleDef.ActionInformation.RuleLookup.Name, castedAction.CustomAction.Name);
                    }
                    else
                    {
                        retVal = string.Format(Strings.GenerateHardStopWithRuleLookupCustomAction, RuleDef.ActionInformation.RuleLookup.Name, castedAction.CustomAction.Name);
                    }
                }
                else
                {
                    if (castedAction.LimitationLevel == LimitationLevels.SoftWarning)
                    {
                        retVal = string.Format(Strings.GenerateSoftStopWithRuleLookupNoCustomAction, RuleDef.ActionInformation.RuleLookup.Name);
                    }
                    else
                    {
                        retVal = string.Format(Strings.GenerateHardStopWithRuleLookupNoCustomAction, RuleDef.ActionInformation.RuleLookup.Name);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Public entry point for every rule type. Groups without a condition, and BOM rules,
        /// return early. Every other rule builds an action target phrase and an action verb phrase
        /// by rule type, then the condition text, all inside one try block. The parts are then
        /// joined in an order that depends on the rule type, and SplitPoint is assigned on every
        /// return path.
        /// </summary>
        static public string GenerateRuleDescription(RuleDefinition SourceRuleDef, GenerateDescriptionsContextInformation ContextInformation, out int SplitPoint)
        {
            var retVal = "";

            // A group with no condition of its own has no sentence. Only the disabled marker, or
            // an empty string, is returned.
            if (SourceRuleDef.IsGroup && SourceRuleDef.ConditionInformation == null)
            {
                if (SourceRuleDef.Disabled)
                {
                    retVal = "DISABLED";
                }
                // The split point sits at the end of the text: 0 for an empty result and 8 for
                // "DISABLED".
                SplitPoint = retVal.Length;
                return retVal;
            }

            // BOM rules have their own builder and their own condition phrasing.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(SourceRuleDef.RuleType))
            {
                return GenerateBOMRuleDescription(SourceRuleDef, out SplitPoint, ContextInformation);
            }

            var conditionsPart = "";

            var actionPart = "";
            var actionTargetPart = "";
            // This flag starts as true and is cleared only by the catch block. It is passed to
            // FinishRuleDescription as the validity flag, so false means the error banner replaces
            // the text.
            var rollback = true;

            PricingRuleAction pricingAction;
            DetailDrawingDrawingRuleAction drawingAction;

            SimpleRuleTypes ruleTypeSwitch;
            try
            {
                // Groups skip the action text and only get condition text. Both action strings
                // stay empty, the joined text starts with spaces, and FinishRuleDescription trims
                // them and sets the split point to 0.
                if (!SourceRuleDef.IsGroup)
                {
                    // Limitation and display-property-override rules get their whole action phrase
                    // from a dedicated helper, and skip the two rule-type passes below.
                    if (LimitationRuleHelper.IsLimitationRule(SourceRuleDef.RuleType))
                    {
                        actionPart = GenerateLimitationRuleActionDescription(SourceRuleDef);
                    }
                    else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideAnswerRule(SourceRuleDef.RuleType))
                    {
                        actionPart = GenerateDynamicPropertyAnswerRuleActionDescription(SourceRuleDef);
                    }
                    else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
                    {
                        actionPart = GenerateDynamicPropertyGrilleRuleActionDescription(SourceRuleDef, ContextInformation);
                    }
                    else
                    {
                        // First pass: builds actionTargetPart, the text that names what the rule
                        // acts on. A second pass further down builds actionPart, the verb and
                        // value. How the two are combined is decided after the try block.
                        ruleTypeSwitch = SourceRuleDef.RuleType;
                        if (ruleTypeSwitch == SimpleRuleTypes.Pricing)
                        {
                            pricingAction = SourceRuleDef.ActionInformation as PricingRuleAction;
                            // Only a positive ID counts as a target price mod. Its Name is read
                            // from TargetPriceMod, which ValidateRule loads from the cache when
                            // only the ID is present. If the object is still null, the exception
                            // is caught and the whole description becomes the error banner.
                            if (pricingAction.TargetPriceModID > 0)
                            {
                                actionTargetPart += "for the \"" + pricingAction.TargetPriceMod.Name + "\" pricing modifier,";
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.WindowQuestionVisibility || ruleTypeSwitch == SimpleRuleTypes.WrappingQuestionVisibility
                            || ruleTypeSwitch == SimpleRuleTypes.GrilleQuestionVisibility)
                        {
                            // For visibility rules, the target text names the answer, question and
                            // group, using whichever of them are non-empty. The group name is
                            // added only after a question name, and a rule that has only a group
                            // name gets the plural form "questions under ...".
                            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                            {
                                // Worked example: answer White, question Color and group Exterior
                                // give "White" answer assigned to the "Color" question under the
                                // "Exterior" group. With QAMakeDefaultQuestion the text starts
                                // Make "White" the default answer instead.
                                if (SourceRuleDef.ActionInformation.TargetQuestion.AnswerName.Length > 0)
                                {
                                    if(SourceRuleDef.ActionInformation.Action== SRActions.QAMakeDefaultQuestion)
                                    {
                                        actionTargetPart += "Make \"" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerName + "\" the default answer";
                                    }
                                    else
                                    {
                                        actionTargetPart += "\"" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerName + "\" answer";
                                    }
                                    if (SourceRuleDef.ActionInformation.TargetQuestion.QuestionName.Length > 0)
                                    {
                                        actionTargetPart += " assigned to the \"" + SourceRuleDef.ActionInformation.TargetQuestion.QuestionName + "\" question";
                                        if (SourceRuleDef.ActionInformation.TargetQuestion.GroupName.Length > 0)
                                        {
                                            actionTargetPart += " under the \"" + SourceRuleDef.ActionInformation.TargetQuestion.GroupName + "\" group";
                                        }
                                    }
                                }
                                else if (SourceRuleDef.ActionInformation.TargetQuestion.QuestionName.Length > 0)
                                {
                                    actionTargetPart += "\"" + SourceRuleDef.ActionInformation.TargetQuestion.QuestionName + "\" question";
                                    if (SourceRuleDef.ActionInformation.TargetQuestion.GroupName.Length > 0)
                                    {
                                        actionTargetPart += " under the \"" + SourceRuleDef.ActionInformation.TargetQuestion.GroupName + "\" group";
                                    }
                                }
                                else if (SourceRuleDef.ActionInformation.TargetQuestion.GroupName.Length > 0)
                                {
                                    actionTargetPart += "questions under the \"" + SourceRuleDef.ActionInformation.TargetQuestion.GroupName + "\" group";
                                }
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.WindowQuestionDefault ||
                            ruleTypeSwitch == SimpleRuleTypes.WrappingQuestionDefault ||
                            ruleTypeSwitch == SimpleRuleTypes.GrilleQuestionDefault ||
                            ruleTypeSwitch == SimpleRuleTypes.WindowQuestionDefaultGrilleApplication ||
                            ruleTypeSwitch == SimpleRuleTypes.GrilleQuestionDefaultGrilleApplication)
                        {
                            // Default rules branch on the target question's type. Grille app and
                            // grille pattern defaults turn a stored ID into a name, and every
                            // other type names the question and the default answer.
                            switch (SourceRuleDef.ActionInformation.TargetQuestion.Type)
                            {
                                case SimpleRuleQuestionTypes.GrilleApp:
                                    var default1 = "";
                                    // The loop has no break, so if two entries share an ID, the
                                    // last one's name is used. IDs are compared as text against
                                    // AnswerValue.
                                    foreach (var grilleApp in ContextInformation.GetGrilleAppNames())
                                    {
                                        var id = grilleApp.ID;
                                        // The answer value holds the grille app ID as text. When
                                        // no name matches, the raw ID is shown with a "GAI" prefix
                                        // so the rule can still be recognised.
                                        if (id.ToString() == SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue)
                                        {
                                            default1 = grilleApp.Name;
                                        }
                                    }
                                    if (default1.Length > 0)
                                    {
                                        actionTargetPart += "set the default grille app to \"" + default1 + "\"";
                                    }
                                    else
                                    {
                                        actionTargetPart += "set the default grille app to GAI" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                    }
                                    break;
                                case SimpleRuleQuestionTypes.GrillePattern:
                                    // Grille patterns follow the same steps as grille apps, with
                                    // "GPI" as the prefix for an ID that matches no name.
                                    var default2 = "";
                                    foreach (var grillePattern in ContextInformation.GetGrillePatternNames())
                                    {
                                        var id = grillePattern.ID;
                                        if (id.ToString() == SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue)
                                        {
                                            default2 = grillePattern.Name;
                                        }
                                    }
                                    if (default2.Length > 0)
                                    {
                                        actionTargetPart += "set the default grille pattern to \"" + default2 + "\"";
                                    }
                                    else
                                    {
                                        actionTargetPart += "set the default grille pattern to GPI" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                    }
                                    break;
                                default:
                                    // Example for a plain question: question Color, group Exterior
                                    // and answer White give for the "Color" question under the
                                    // "Exterior" group set the default answer to "White". A
                                    // question with no name but a group name reads "for all
                                    // questions under the ... group".
                                    if (SourceRuleDef.ActionInformation.TargetQuestion.QuestionName.Length > 0)
                                    {
                                        actionTargetPart += "for the \"" + SourceRuleDef.ActionInformation.TargetQuestion.QuestionName + "\" question";

                                        if (SourceRuleDef.ActionInformation.TargetQuestion.GroupName != null &&
                                            SourceRuleDef.ActionInformation.TargetQuestion.GroupName.Length > 0)
                                        {
                                            actionTargetPart += " under the \"" + SourceRuleDef.ActionInformation.TargetQuestion.GroupName + "\" group";
                                        }
                                    }
                                    else if (SourceRuleDef.ActionInformation.TargetQuestion.GroupName.Length > 0)
                                    {
                                        actionTargetPart += "for all questions under the \"" + SourceRuleDef.ActionInformation.TargetQuestion.GroupName + "\" group";
                                    }

                                    if (SourceRuleDef.ActionInformation.TargetQuestion.AnswerName.Length > 0)
                                    {
                                        actionTargetPart += " set the default answer to \"" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerName + "\"";
                                    }
                                    break;
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.GrilleVisibility)
                        {
                            // When a custom action function ID is set, no target text is added for
                            // grille visibility rules.
                            if (SourceRuleDef.ActionInformation.CustomActionFunctionID == 0)
                            {
                                // Only grille app and grille pattern targets add text here. Any
                                // other question type leaves actionTargetPart empty.
                                switch (SourceRuleDef.ActionInformation.TargetQuestion.Type)
                                {
                                    case SimpleRuleQuestionTypes.GrilleApp:
                                        var default1 = "";
                                        foreach (var grilleApp in ContextInformation.GetGrilleAppNames())
                                        {
                                            var id = grilleApp.ID;
                                            if (id.ToString() == SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue)
                                            {
                                                default1 = grilleApp.Name;
                                            }
                                        }
                                        if (default1.Length > 0)
                                        {
                                            actionTargetPart += "grille app \"" + default1 + "\"";
                                        }
                                        else
                                        {
                                            // An answer value of "-1" stands for every grille app
                                            // rather than one ID.
                                            if (SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue == "-1")
                                            {
                                                actionTargetPart += "all grille apps";
                                            }
                                            else
                                            {
                                                actionTargetPart += "grille app GAI" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                            }
                                        }
                                        break;
                                    case SimpleRuleQuestionTypes.GrillePattern:
                                        var default2 = "";
                                        foreach (var grillePattern in ContextInformation.GetGrillePatternNames())
                                        {
                                            var id = grillePattern.ID;
                                            if (id.ToString() == SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue)
                                            {
                                                default2 = grillePattern.Name;
                                            }
                                        }
                                        if (default2.Length > 0)
                                        {
                                            actionTargetPart += "grille pattern \"" + default2 + "\"";
                                        }
                                        else
                                        {
                                            // "-1" stands for every grille pattern.
                                            if (SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue == "-1")
                                            {
                                                actionTargetPart += "all grille patterns";
                                            }
                                            else
                                            {
                                                actionTargetPart += "grille pattern GPI" + SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                            }
                                        }
                                        break;
                                }
                            }
                        }
                        else
                        {
                            // Among the remaining rule types, only drawing parameter and detail
                            // drawing rules have target text. All others leave actionTargetPart
                            // empty.
                            if (ruleTypeSwitch == SimpleRuleTypes.DrawingParameter)
                            {
                                // ActionInformation must be a SetParameterValueDrawingRuleAction
                                // here. With no parameter lookup table, the single parameter is
                                // named. With a table, the target is the table's outputs, and the
                                // value text in the second pass names the table.
                                if ((SourceRuleDef.ActionInformation as SetParameterValueDrawingRuleAction).ParameterLookupTableID == 0)
                                {
                                    actionTargetPart += "for the " + ((SetParameterValueDrawingRuleAction)SourceRuleDef.ActionInformation).DrawingParameter.Name + " parameter";
                                }
                                else
                                {
                                    actionTargetPart += "for the table's output parameter(s)";
                                }

                            }
                            else if (ruleTypeSwitch == SimpleRuleTypes.DetailDrawingAssignment)
                            {
                                drawingAction = SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction;
                                // Parametric, 3D and web 3D drawings are phrased as "Display
                                // detail drawing X". Any other drawing reads "For detail drawing
                                // X".
                                if (drawingAction.RunParametric || drawingAction.Is3D || drawingAction.IsWeb3D)
                                {
                                    actionTargetPart += "Display detail drawing " + drawingAction.DetailDrawing.Name;
                                }
                                else
                                {
                                    actionTargetPart += "For detail drawing " + drawingAction.DetailDrawing.Name;
                                }
                            }
                        }

                        #region Generate Second Part of Action Description

                        // Second pass: builds actionPart, the verb and value text, again chosen by
                        // rule type. actionPart is still empty when this pass starts, because the
                        // limitation and display-property helpers sit on a different branch.
                        ruleTypeSwitch = SourceRuleDef.RuleType;
                        if (ruleTypeSwitch == SimpleRuleTypes.Pricing)
                        {
                            pricingAction = SourceRuleDef.ActionInformation as PricingRuleAction;
                            // Value actions read "... its value ...", quantity actions read "...
                            // its quantity ...", and the custom code action names its function. An
                            // action not listed leaves actionPart empty, but the value text below
                            // is still appended.
                            switch (pricingAction.Action)
                            {
                                case SRActions.PricingSet:
                                    actionPart += "set its value to"; break;
                                case SRActions.PricingSumIncrease:
                                    actionPart += "increase its value by"; break;
                                case SRActions.PricingSumDecrease:
                                    actionPart += "decrease its value by"; break;
                                case SRActions.PricingMultiply:
                                    actionPart += "multiply its value by"; break;
                                case SRActions.PricingDivide:
                                    actionPart += "divide its value by"; break;
                                case SRActions.PricingQuantitySet:
                                    // Quantity, item number and custom code actions replace the
                                    // text instead of appending. They are the only phrasing for
                                    // those actions.
                                    actionPart = "set its quantity to"; break;
                                case SRActions.PricingQuantityIncrease:
                                    actionPart = "increase its quantity by"; break;
                                case SRActions.PricingQuantityDecrease:
                                    actionPart = "decrease its quantity by"; break;
                                case SRActions.PricingQuantityMultiply:
                                    actionPart = "multiply its quantity by"; break;
                                case SRActions.PricingQuantityDivide:
                                    actionPart = "divide its quantity by"; break;
                                case SRActions.PricingItemNumberSet:
                                    actionPart = "set its item number to"; break;
                                case SRActions.PricingExecuteCustomCode:
                                    actionPart = "run the custom logic found in the \"" + pricingAction.CustomAction.Name + "\" function"; break;
                            }
                            // The custom code action has no value source, so nothing follows its
                            // text.
                            if (pricingAction.Action != SRActions.PricingExecuteCustomCode)
                            {
                                // A value source is described only when one is set. Otherwise the
                                // rule is a plain constant, and only the adder is printed, such as
                                // "set its value to 5".
                                if (pricingAction.MultiplierExists ||
                                    pricingAction.ValuePriceModID > 0 ||
                                    pricingAction.ValuePricingLookupID > 0 ||
                                    pricingAction.ValuePricingVariableID > 0 ||
                                    pricingAction.ValueStandardPricingVariable != StandardCalculations.PriceMod ||
                                    (pricingAction.CustomValueFunction != null && pricingAction.CustomValueFunction.ID > 0) ||
                                    !string.IsNullOrWhiteSpace(pricingAction.DiscountName) || !string.IsNullOrWhiteSpace(pricingAction.PromotionDiscountName))
                                {
                                    // This chain describes only the first source present, in this
                                    // order: value price mod, pricing lookup, pricing variable,
                                    // standard variable, custom function, discount, promotion. The
                                    // multiplier and adder are appended afterwards on their own,
                                    // giving for example set its value to the value of the "Base"
                                    // price mod times 1.5 plus 10.
                                    if (pricingAction.ValuePriceModID > 0)
                                    {
                                        // A property outside the three listed adds no word, but "
                                        // of the ... price mod" is still appended.
                                        switch (pricingAction.ValuePriceModProperty)
                                        {
                                            case PriceModProperties.ItemNumber:
                                                actionPart += " the item number";
                                                break;
                                            case PriceModProperties.Quantity:
                                                actionPart += " the quantity";
                                                break;
                                            case PriceModProperties.Value:
                                                actionPart += " the value";
                                                break;
                                        }
                                        actionPart += " of the \"" + pricingAction.ValuePriceMod.Name + "\" price mod";
                                    }
                                    else if (pricingAction.ValuePricingLookupID > 0)
                                    {
                                        actionPart += " the value returned from the \"" + pricingAction.ValuePricingLookup.Name + "\" table lookup";
                                    }
                                    else if (pricingAction.ValuePricingVariableID > 0)
                                    {
                                        actionPart += " the value of the \"" + pricingAction.ValuePricingVariable.Name + "\" custom variable";
                                    }
                                    else if (pricingAction.ValueStandardPricingVariable != StandardCalculations.PriceMod)
                                    {
                                        actionPart += " the value of the \"" + pricingAction.ValueStandardPricingVariable.ToString() + "\" variable";
                                    }
                                    else if (pricingAction.CustomValueFunction != null && pricingAction.CustomValueFunction.ID > 0)
                                    {
                                        actionPart += " the value returned from the \"" + pricingAction.CustomValueFunction.Name + "\" custom function";
                                    }
                                    else if (!string.IsNullOrWhiteSpace(pricingAction.DiscountName))
                                    {
                                        // Discounts and promotions also print their default value,
                                        // for example the value returned from the "Summer"
                                        // discount (default 0).
                                        actionPart += " the value returned from the \"" + pricingAction.DiscountName
                                            + "\" discount (default " + pricingAction.DiscountDefaultValue.ToString() + ")";
                                    }
                                    else if (!string.IsNullOrWhiteSpace(pricingAction.PromotionDiscountName))
                                    {
                                        actionPart += " the value returned from the \"" + pricingAction.PromotionDiscountName
                                            + "\" promotion (default " + pricingAction.PromotionDefaultValue.ToString() + ")";
                                    }

                                    if (pricingAction.MultiplierExists)
                                    {
                                        actionPart += " times " + pricingAction.Multiplier.ToString();
                                    }

                                    if (pricingAction.Adder != 0 && pricingAction.Adder != 0.00)
                                    {
                                        actionPart += " plus " + pricingAction.Adder.ToString();
                                    }
                                }
                                else
                                {
                                    actionPart += " " + pricingAction.Adder.ToString();
                                }
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.DynamicPricingLookupValue)
                        {
                            // Looks up the target price book's name in the list from DataAccess,
                            // and stops at the first match. When no book has that ID, the raw ID
                            // is printed, for example "switch the price book to price book ID 42".
                            var toReturn = "";
                            foreach (var priceBook in ContextInformation.DataAccess.GetPriceBookNames())
                            {
                                if (priceBook.ID == (SourceRuleDef.ActionInformation as PricingRuleAction).TargetPriceBookID)
                                {
                                    toReturn = priceBook.Name;
                                    break;
                                }
                            }
                            if (toReturn.Length > 0)
                            {
                                actionPart += "switch the price book to \"" + toReturn + "\"";
                            }
                            else
                            {
                                actionPart += "switch the price book to price book ID " + (SourceRuleDef.ActionInformation as PricingRuleAction).TargetPriceBookID.ToString();
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.WindowQuestionVisibility || ruleTypeSwitch == SimpleRuleTypes.WrappingQuestionVisibility || ruleTypeSwitch == SimpleRuleTypes.GrilleQuestionVisibility)
                        {
                            // The visibility verbs end in "the" because the target text follows
                            // them when the parts are joined after the try block. The actions
                            // listed first add no verb.
                            switch (SourceRuleDef.ActionInformation.Action)
                            {
                                case SRActions.QAMakeDefault:
                                case SRActions.QACompute:
                                case SRActions.QAConvert:
                                case SRActions.QABOMSet:
                                case SRActions.QAMakeDefaultAndShowLock:
                                    break;
                                case SRActions.QAShow:
                                    actionPart += "show the";
                                    break;
                                case SRActions.QAHide:
                                    actionPart += "hide the";
                                    break;
                                case SRActions.QAUnlock:
                                    actionPart += "unlock the";
                                    break;
                                case SRActions.QALock:
                                    actionPart += "lock the";
                                    break;
                                case SRActions.QAShowAndUnlock:
                                    actionPart += "show and unlock the";
                                    break;
                                case SRActions.QAShowAndLock:
                                    actionPart += "show and lock the";
                                    break;
                                case SRActions.QAExecuteCutomCode:
                                    // "*DELETED*" is printed when the custom action object is not
                                    // loaded. The description still renders and shows that the
                                    // function is gone.
                                    actionPart += "Run the custom logic found in the \"";
                                    if (SourceRuleDef.ActionInformation.CustomAction == null)
                                    {
                                        actionPart += "*DELETED*";
                                    }
                                    else
                                    {
                                        actionPart += SourceRuleDef.ActionInformation.CustomAction.Name;
                                    }
                                    actionPart += "\" function";
                                    break;
                                case SRActions.QAMakeDefaultQuestion:
                                    // The default-answer lead-in is used only when the answer
                                    // comes from a lookup table and no fixed answer is stored.
                                    if ((SourceRuleDef.ActionInformation.TargetQuestion.AnswerName.Length == 0) &&
                                        (SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue.Length == 0) &&
                                        SourceRuleDef.ActionInformation.RuleLookup != null &&
                                        SourceRuleDef.ActionInformation.RuleLookupTableID != 0)
                                    {
                                        actionPart += "Set the default answer of the ";
                                    }
                                    break;
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.GrilleVisibility)
                        {
                            // The grille visibility verbs have no "the", because their target text
                            // already reads "grille app X" or "all grille patterns". An example is
                            // show grille app "Colonial".
                            switch (SourceRuleDef.ActionInformation.Action)
                            {
                                case SRActions.QAShow:
                                    actionPart += "show"; break;
                                case SRActions.QAHide:
                                    actionPart += "hide"; break;
                                case SRActions.QAUnlock:
                                    actionPart += "unlock"; break;
                                case SRActions.QALock:
                                    actionPart += "lock"; break;
                                case SRActions.QAShowAndUnlock:
                                    actionPart += "show and unlock"; break;
                                case SRActions.QAShowAndLock:
                                    actionPart += "show and lock"; break;
                                case SRActions.QAExecuteCutomCode:
                                    actionPart += "Run the custom logic found in the \"";
                                    if (SourceRuleDef.ActionInformation.CustomAction == null)
                                    {
                                        actionPart += "*DELETED*";
                                    }
                                    else
                                    {
                                        actionPart += SourceRuleDef.ActionInformation.CustomAction.Name;
                                    }
                                    actionPart += "\" function";
                                    break;
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.ProductFamily)
                        {
                            // Only the first target that is set is described, in this order:
                            // product type, shape, base product type, configuration, series. The
                            // first three count as set when non-zero. Configuration and series use
                            // >= 0, so a value of 0 for either is described.
                            if (SourceRuleDef.ActionInformation.TargetProductType != 0)
                            {
                                // GetTemplateDisplayName turns the stored numeric target into the
                                // display name for the given template type. The name is printed
                                // with its case unchanged.
                                string Name = ContextInformation.GetTemplateDisplayName((int)SourceRuleDef.ActionInformation.TargetProductType, TemplateTypes.ProductType);
                                actionPart += "change the product type to " + Name;
                            }
                            else if (SourceRuleDef.ActionInformation.TargetShape != 0)
                            {
                                string Name = ContextInformation.GetTemplateDisplayName((int)SourceRuleDef.ActionInformation.TargetShape, TemplateTypes.Shape);
                                actionPart += "change the shape to " + Name;
                            }
                            else if (SourceRuleDef.ActionInformation.TargetBaseProductType != 0)
                            {
                                string Name = ContextInformation.GetTemplateDisplayName((int)SourceRuleDef.ActionInformation.TargetBaseProductType, TemplateTypes.ProductType);
                                actionPart += "change the base product type to " + Name;
                            }
                            else if (SourceRuleDef.ActionInformation.TargetProductConfiguration >= 0)
                            {
                                string Name = ContextInformation.GetTemplateDisplayName((int)SourceRuleDef.ActionInformation.TargetProductConfiguration, TemplateTypes.ProductConfiguration);
                                actionPart += "change the product configuration to " + Name;
                            }
                            else if (SourceRuleDef.ActionInformation.TargetSeries >= 0)
                            {
                                string Name = ContextInformation.GetTemplateDisplayName(SourceRuleDef.ActionInformation.TargetSeries, TemplateTypes.Series);
                                actionPart += "change Series to " + Name;
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.DrawingParametric)
                        {
                            // ActionInformation must be a SetParametricDrawingRuleAction. A
                            // non-zero custom function ID takes priority. If the function object
                            // is not loaded, its numeric ID is printed in place of the name.
                            var cast = SourceRuleDef.ActionInformation as SetParametricDrawingRuleAction;
                            if (cast.CustomValueFunctionID != 0)
                            {
                                string customFunctionLabel;
                                if (cast.CustomValueFunction != null)
                                {
                                    customFunctionLabel = cast.CustomValueFunction.Name;
                                }
                                else
                                {
                                    customFunctionLabel = cast.CustomValueFunctionID.ToString();
                                }
                                actionPart += "use the parametric returned from the \"" + customFunctionLabel + "\" custom function";
                            }
                            else
                            {
                                actionPart += "use the \"" + cast.DrawingParametric.Name + "\" drawing parametric";
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.DrawingParameter)
                        {
                            var castedAction = SourceRuleDef.ActionInformation as SetParameterValueDrawingRuleAction;
                            if (castedAction.ParameterLookupTableID == 0)
                            {
                                // Verbs are added only when no parameter lookup table is set. With
                                // a table, the lookup branch below supplies the whole phrase.
                                switch (SourceRuleDef.ActionInformation.Action)
                                {
                                    case SRActions.DrawingParameterSet:
                                        actionPart += "set its value to"; break;
                                    case SRActions.DrawingParameterIncrease:
                                        actionPart += "increase its value by"; break;
                                    case SRActions.DrawingParameterMultiply:
                                        actionPart += "multiply its value by"; break;
                                    case SRActions.DrawingParameterDecrease:
                                        actionPart += "decrease its value by"; break;
                                    case SRActions.DrawingParameterDivide:
                                        actionPart += "divide its value by"; break;
                                }
                            }

                            string customFunctionLabel;
                            // The value source is picked in this order: custom function, parameter
                            // lookup table, then the literal value typed by the parameter.
                            // Example: a Number parameter with FloatValue 2.5 and action
                            // DrawingParameterSet gives "set its value to 2.5".
                            if (castedAction.CustomValueFunctionID != 0)
                            {
                                if (castedAction.CustomValueFunction != null)
                                {
                                    customFunctionLabel = castedAction.CustomValueFunction.Name;
                                }
                                else
                                {
                                    customFunctionLabel = castedAction.CustomValueFunctionID.ToString();
                                }

                                actionPart += " the value returned from the \"" + customFunctionLabel + "\" custom function";
                            }
                            else if (castedAction.ParameterLookupTableID != 0)
                            {
                                string lookupTableLabel;
                                if (castedAction.ParameterLookupTable != null)
                                {
                                    lookupTableLabel = castedAction.ParameterLookupTable.Name;
                                }
                                else
                                {
                                    lookupTableLabel = castedAction.ParameterLookupTableID.ToString();
                                }

                                // Joined with the target text, this reads "for the table's output
                                // parameter(s) set the value(s) using the T look up table".
                                actionPart += "set the value(s) using the " + lookupTableLabel + " look up table";
                            }
                            else
                            {
                                // DrawingParameter must be loaded here. A value type other than
                                // String or Number adds no value text.
                                var val = castedAction.DrawingParameter.ValueType;
                                switch (val)
                                {
                                    case ParametricParameterValueTypes.String:
                                        actionPart += " " + castedAction.StringValue;
                                        break;
                                    case ParametricParameterValueTypes.Number:
                                        // The value is cast to float before printing so the number
                                        // appears in float precision in the text.
                                        actionPart += " " + (float)castedAction.FloatValue;
                                        break;
                                }
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.DetailDrawingAssignment)
                        {
                            // An image name is preferred. The EDML model name is used only when
                            // there is no image name, and with neither, actionPart stays empty.
                            if (!string.IsNullOrEmpty((SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction).ImageName))
                            {
                                actionPart += "assign Image " + (SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction).ImageName;
                            }
                            else if (!string.IsNullOrEmpty((SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction).EDMLModelName))
                            {
                                actionPart += "assign EDML model " + (SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction).EDMLModelName;
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.EntryDoorPricing)
                        {
                            var toReturn = "";
                            // The group list holds name/ID pairs: Key is the name and Value is the
                            // ID. The first pair whose ID matches supplies the name; otherwise the
                            // ID is printed.
                            foreach (var price in ContextInformation.DataAccess.GetEntryDoorGroupNames())
                            {
                                if (price.Value == (SourceRuleDef.ActionInformation as EntryDoorRuleAction).TargetEntryDoorGroupID)
                                {
                                    toReturn = price.Key;
                                    break;
                                }
                            }
                            if (toReturn.Length > 0)
                            {
                                actionPart += "set the entry door group to \"" + toReturn + "\"";
                            }
                            else
                            {
                                actionPart += "set the entry door group ID to " + (SourceRuleDef.ActionInformation as EntryDoorRuleAction).TargetEntryDoorGroupID.ToString();
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.EntryDoorGlassLocation)
                        {
                            // Only Back and Front produce text. Any other location leaves
                            // actionPart empty.
                            var glassLocation = (SourceRuleDef.ActionInformation as EntryDoorRuleAction).GlassLocation;
                            switch (glassLocation)
                            {
                                case GlassImageLocation.Back:
                                    actionPart += "set the entry door glass image to be behind the slab";
                                    break;
                                case GlassImageLocation.Front:
                                    actionPart += "set the entry door glass image to be in front of the slab";
                                    break;
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.NFRC)
                        {
                            // NFRC text is built only when a target question exists. Its
                            // GenericIntID holds the NFRCFields column as an integer. The action
                            // chooses between "Append NFRC lookup" and "Set NFRC lookup".
                            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                            {
                                if (SourceRuleDef.ActionInformation.Action == SRActions.QANFRCAppendLookup)
                                    actionPart += "Append NFRC lookup ";
                                else
                                    actionPart += "Set NFRC lookup ";
                                var targetColumn = (TormeVex.NFRCFields)SourceRuleDef.ActionInformation.TargetQuestion.GenericIntID;
                                string colName = targetColumn.ToString();
                                if (colName.StartsWith("ExtraCode"))
                                {
                                    // The number after "ExtraCode" in the enum name is used as the
                                    // index into the configured display names. When no name is
                                    // configured, the enum name is shown. Example: ExtraCode3 with
                                    // the name "Tint" gives "Tint (Extra Code 3)".
                                    int extraCodeNumber = Int32.Parse(colName.Substring("ExtraCode".Length));
                                    // ExtraCodeDisplayNames must have an entry at this index. If
                                    // it does not, the exception is caught below and the
                                    // description becomes the error banner.
                                    string extraCodeName = ContextInformation.NFRCConfiguration.ExtraCodeDisplayNames[extraCodeNumber];
                                    if (!string.IsNullOrEmpty(extraCodeName))
                                    {
                                        colName = extraCodeName + " (Extra Code " + extraCodeNumber.ToString() + ")";
                                    }
                                }

                                actionPart += colName;

                                // A positive lookup table ID makes the value come from the table.
                                // The table name is read from RuleLookup, which must then be
                                // loaded.
                                if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0)
                                {
                                    if (SourceRuleDef.ActionInformation.Action == SRActions.QANFRCAppendLookup)
                                        actionPart += " with ";
                                    else
                                        actionPart += " to ";
                                    actionPart += " a value returned from the \"" + SourceRuleDef.ActionInformation.RuleLookup.Name + "\" table lookup";
                                }
                                else if (SourceRuleDef.ActionInformation.Action == SRActions.QALock)
                                {
                                    actionPart += " to not apply ";
                                }
                                else
                                {
                                    if (SourceRuleDef.ActionInformation.Action == SRActions.QANFRCAppendLookup)
                                        actionPart += " with ";
                                    else
                                        actionPart += " to ";
                                    string valueLabel;
                                    if (ContextInformation.UsesDynamicNFRCRatingsTable)
                                    {
                                        // The dynamic ratings table stores the sentinel values
                                        // "###Unanswered###" and "###NULL###". They are shown as
                                        // plain words. Otherwise the answer's display name is
                                        // used.
                                        if (SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue.Equals("###Unanswered###"))
                                            valueLabel = "Unanswered";
                                        else if (SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue.Equals("###NULL###"))
                                            valueLabel = "NULL";
                                        else
                                            valueLabel = SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                    }
                                    else
                                        valueLabel = SourceRuleDef.ActionInformation.TargetQuestion.AnswerName;
                                    
                                    actionPart += valueLabel;
                                }
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.WindowQuestionValue ||
                            ruleTypeSwitch == SimpleRuleTypes.WrappingQuestionValue ||
                            ruleTypeSwitch == SimpleRuleTypes.GrilleQuestionValue)
                        {
                            // Custom code takes priority over the question target. Otherwise the
                            // text names the question and then the value source: a positive lookup
                            // table ID wins, and if there is none, the condition type picks a
                            // float, string or answer phrase.
                            if (SourceRuleDef.ActionInformation.Action == SRActions.QAExecuteCutomCode)
                            {
                                actionPart += "Run the custom logic found in the \"";
                                if (SourceRuleDef.ActionInformation.CustomAction == null)
                                {
                                    actionPart += "*DELETED*";
                                }
                                else
                                {
                                    actionPart += SourceRuleDef.ActionInformation.CustomAction.Name;
                                }
                                actionPart += "\" function";
                            }
                            else if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                            {
                                actionPart += "Set the " + SourceRuleDef.ActionInformation.TargetQuestion.QuestionName + " question's current ";
                                if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0)
                                {
                                    actionPart += " answer to the value returned from the \"" + SourceRuleDef.ActionInformation.RuleLookup.Name + "\" table lookup";
                                }
                                else
                                {
                                    // Float and String show the raw AnswerValue, while AnswerID
                                    // shows the AnswerName. Example: question Width with Float and
                                    // value 36 gives "Set the Width question's current float value
                                    // to 36".
                                    switch (SourceRuleDef.ActionInformation.TargetQuestion.QuestionConditionType)
                                    {
                                        case QuestionConditionTypes.Float:
                                            actionPart += "float value to " + SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                            break;
                                        case QuestionConditionTypes.String:
                                            actionPart += "string value to " + SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                            break;
                                        case QuestionConditionTypes.AnswerID:
                                            actionPart += "answer to " + SourceRuleDef.ActionInformation.TargetQuestion.AnswerName;
                                            break;
                                    }
                                }
                            }
                        }
                        else if (ruleTypeSwitch == SimpleRuleTypes.QuestionSetStep)
                        {
                            // Step sets are name/ID pairs with the ID in Value. The matching
                            // pair's name is used, or its ID when the name is blank, for example
                            // "Use steps Standard".
                            if (SourceRuleDef.ActionInformation.StepSetID != null)
                            {
                                foreach (var row in ContextInformation.DataAccess.GetStepSetNames())
                                {
                                    if (SourceRuleDef.ActionInformation.StepSetID.Value == row.Value)
                                    {
                                        actionPart = "Use steps " + (string.IsNullOrEmpty(row.Key) ? row.Value.ToString() : row.Key);
                                        break;
                                    }
                                }
                            }
                        }

                        #endregion
                    }
                }

                #region Generate Conditions Part of Description

                // OR branches come first, then the rule's own condition. Each is joined with " or
                // ".
                if (SourceRuleDef.ConditionInformation.OrRules != null)
                {
                    foreach (var SourceRule in SourceRuleDef.ConditionInformation.OrRules)
                    {
                        // Non-BOM rules use GenerateRuleConditionDescription. It also adds Look
                        // Row text and puts an " and" before search-type conditions.
                        conditionsPart += GenerateRuleConditionDescription(SourceRule, ContextInformation);
                        conditionsPart += " or ";
                    }
                }

                // ConditionInformation is read without a null check. For a non-group rule with no
                // condition, the exception is caught and the error banner is shown; IsRuleValid
                // reports the same rule with its null-condition message.
                conditionsPart += GenerateRuleConditionDescription(SourceRuleDef.ConditionInformation, ContextInformation);

                #endregion
            }
            catch
            {
                // Any exception while building either part makes the whole description invalid.
                // FinishRuleDescription then replaces the text with the error banner. Lookups such
                // as a null TargetQuestion or a missing cast therefore never reach the caller as
                // an exception.
                rollback = false;
            }

            if (rollback)
            {
                // Limitation rules use only actionPart, because the first pass never sets
                // actionTargetPart for them.
                if (LimitationRuleHelper.IsLimitationRule(SourceRuleDef))
                {
                    retVal = actionPart + " " + conditionsPart + ".";
                }
                else
                {
                    ruleTypeSwitch = SourceRuleDef.RuleType;
                    // The question and grille visibility types put the verb before the target: the
                    // verb, the target, then the conditions. With a lookup table, the wording
                    // depends on whether the action is a default-question action.
                    if (ruleTypeSwitch == SimpleRuleTypes.WindowQuestionVisibility || ruleTypeSwitch == SimpleRuleTypes.WrappingQuestionVisibility
                        || ruleTypeSwitch == SimpleRuleTypes.GrilleQuestionVisibility || ruleTypeSwitch == SimpleRuleTypes.GrilleVisibility)
                    {
                        if (SourceRuleDef.ActionInformation.RuleLookupTableID != 0 && SourceRuleDef.ActionInformation.RuleLookup != null)
                        {
                            if (SourceRuleDef.ActionInformation.Action != SRActions.QAMakeDefaultQuestion)
                            {
                                // With a lookup table that is not a default-question action, only
                                // the filter sentence is built here. The action text is not used,
                                // and the conditions are appended below.
                                retVal += " Filter the Q&A based on the \"" + SourceRuleDef.ActionInformation.RuleLookup.Name + "\" lookup table ";
                            }
                            else
                            {
                                // A make-default action driven by a lookup table is phrased as
                                // setting the default to the table's result.
                                retVal = actionPart + " ";
                                if (!string.IsNullOrEmpty(actionTargetPart))
                                {
                                    retVal = retVal + actionTargetPart + " ";
                                }
                                retVal = retVal + " to the return of the " + SourceRuleDef.ActionInformation.RuleLookup.Name + " lookup table ";
                            }
                        }
                        else
                        {
                            // Without a usable lookup table, the verb is followed by the target
                            // when there is one, then the conditions, giving for example show the
                            // "White" answer assigned to the "Color" question for all units.
                            retVal = actionPart + " ";
                            if (!string.IsNullOrEmpty(actionTargetPart))
                            {
                                retVal = retVal + actionTargetPart + " ";
                            }
                        }
                        retVal = retVal + conditionsPart + ".";
                    }
                    else
                    {
                        // For the other rule types, the target text comes before the action verb.
                        // Example: for pricing, "for the "X" pricing modifier, set its value to 5
                        // ...".
                        retVal = actionTargetPart + " " + actionPart + " " + conditionsPart + ".";
                    }
                }
            }

            // Called on both the success and the failure path. On failure, the text built so far
            // is discarded.
            FinishRuleDescription(ref retVal, out SplitPoint, SourceRuleDef, conditionsPart, rollback);

            return retVal;
        }

        /// <summary>
        /// Shared last step for both description builders. It trims and capitalises valid text and
        /// sets the split point where the condition text begins, or replaces invalid text with the
        /// error banner. Finally it adds the disabled marker and moves the split point to match.
        /// </summary>
        private static void FinishRuleDescription(ref string fullDescription, out int splitPoint, RuleDefinition rule, string conditionDescription, bool descriptionValid)
        {
            if (descriptionValid)
            {
                // Leading spaces come from empty action parts. For example, "  for all units."
                // becomes "for all units.".
                fullDescription = fullDescription.TrimStart();

                if (fullDescription.Length > 0)
                    fullDescription = char.ToUpper(fullDescription[0]) + fullDescription.Substring(1);

                // When there is no condition text, the split point is the end of the text, so the
                // whole text counts as action.
                if (!string.IsNullOrWhiteSpace(conditionDescription))
                {
                    if (rule.IsGroup)
                    {
                        splitPoint = 0;
                    }
                    else
                    {
                        // The split point marks where the condition text starts, so callers can
                        // show the action and condition parts apart. A group gets 0 because its
                        // whole description is treated as condition. IndexOf returns -1 if the
                        // condition text no longer matches after the first letter was upper-cased,
                        // for example a description that begins with the condition.
                        splitPoint = fullDescription.IndexOf(conditionDescription);
                    }
                }
                else
                {
                    splitPoint = fullDescription.Length;
                }
            }
            else
            {
                // The error text replaces the description completely, and the split point is
                // placed at its end.
                fullDescription = "**ERROR OCCURRED WHILE GENERATING DESCRIPTION**";
                splitPoint = fullDescription.Length;
            }

            if (rule.Disabled)
            {
                // A blank description that is disabled becomes just "DISABLED". Other disabled
                // descriptions get the "DISABLED: " prefix.
                if (string.IsNullOrWhiteSpace(fullDescription))
                {
                    fullDescription = "DISABLED";
                    splitPoint = fullDescription.Length;
                }
                else
                {
                    var prefix = "DISABLED: ";
                    fullDescription = prefix + fullDescription;

                    // A split point of -1 means the condition was not found, so it must stay -1
                    // rather than be shifted by the prefix length. Shifting it would point into
                    // the middle of the text.
                    if (splitPoint >= 0)
                    {
                        splitPoint = splitPoint + prefix.Length;
                    }
                }
            }
        }

        /// <summary>
        /// This stores the description and split point together so they always match.
        /// </summary>
        static public void SetRuleDescription(RuleDefinition rule, GenerateDescriptionsContextInformation conext)
        {
            int splitPoint;
            rule.Description = GenerateRuleDescription(rule, conext, out splitPoint);
            rule.SplitPoint = splitPoint;
        }

        /// <summary>
        /// Handles only QABOMSet and QAExecuteCutomCode. A missing ActionInformation or
        /// TargetQuestion, or any other action, returns a fixed error sentence rather than
        /// throwing. The error then stands in for the action text while the conditions are still
        /// built.
        /// </summary>
        static string GenerateDynamicPropertyAnswerRuleActionDescription(RuleDefinition SourceRuleDef)
        {
            if (SourceRuleDef.ActionInformation == null)
                return "Error while generating dynamic property action description";

            var propertyName = SourceRuleDef.ActionInformation.TargetPropertyName;
            var propertyValue = SourceRuleDef.ActionInformation.TargetPropertyValue;
            var action = SourceRuleDef.ActionInformation.Action;
            // A missing custom action is shown as *DELETED* so the description still renders.
            var customActionFunctionName = SourceRuleDef.ActionInformation.CustomAction != null ? SourceRuleDef.ActionInformation.CustomAction.Name : "*DELETED*";

            switch (action)
            {
                case SRActions.QABOMSet:
                    if (SourceRuleDef.ActionInformation.TargetQuestion == null)
                        return "Error while generating dynamic property action description";
                    var targetedItem = SourceRuleDef.ActionInformation.TargetQuestion.AnswerName;
                    // With a lookup table, the property is set for every answer of the question:
                    // For question 'Color' set each answer's P to the value returned from the 'T'
                    // table lookup. Without one, the single answer is named: Set the 'White'
                    // answer's P to 'V'.
                    if (SourceRuleDef.ActionInformation.RuleLookup != null)
                        return string.Format("For question '{0}' set each answer's {1} to the value returned from the '{2}' table lookup", SourceRuleDef.ActionInformation.TargetQuestion.QuestionName, propertyName, SourceRuleDef.ActionInformation.RuleLookup.Name);
                    else
                        return string.Format("Set the '{0}' answer's {1} to '{2}'", targetedItem, propertyName, propertyValue);
                case SRActions.QAExecuteCutomCode:
                    return string.Format("Run the custom logic found in the {0} function", customActionFunctionName);
            }

            return "Error while generating dynamic property action description";
        }

        /// <summary>
        /// Grille counterpart of the answer version. The item label is "Grille App", "Grille
        /// Pattern" or "answer", chosen by the target question type, and grille IDs stored in
        /// AnswerValue are turned into names.
        /// </summary>
        static string GenerateDynamicPropertyGrilleRuleActionDescription(RuleDefinition SourceRuleDef, GenerateDescriptionsContextInformation ContextInformation)
        {
            if (SourceRuleDef.ActionInformation == null)
                return "Error while generating dynamic property action description";

            var propertyName = SourceRuleDef.ActionInformation.TargetPropertyName;
            var propertyValue = SourceRuleDef.ActionInformation.TargetPropertyValue;
            var action = SourceRuleDef.ActionInformation.Action;
            var customActionFunctionName = SourceRuleDef.ActionInformation.CustomAction != null ? SourceRuleDef.ActionInformation.CustomAction.Name : "*DELETED*";

            switch (action)
            {
                case SRActions.QABOMSet:
                    if (SourceRuleDef.ActionInformation.TargetQuestion == null)
                        return "Error while generating dynamic property action description";

                    var targetedItemType = "answer";
                    if (SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
                        targetedItemType = "Grille App";
                    else if (SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrillePattern)
                        targetedItemType = "Grille Pattern";

                    if (SourceRuleDef.ActionInformation.RuleLookup != null)
                        return string.Format("Set each {2}'s {0} to the value returned from the '{1}' table lookup", propertyName, SourceRuleDef.ActionInformation.RuleLookup.Name, targetedItemType);

                    var targetedItemName = SourceRuleDef.ActionInformation.TargetQuestion.AnswerName;
                    // First throws when no grille app matches the stored ID.
                    // GenerateRuleDescription catches that exception and shows the error banner.
                    if (SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
                        targetedItemName = ContextInformation.GetGrilleAppNames().First(kv => kv.ID.ToString() == SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue).Name;
                    else if (SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrillePattern)
                        targetedItemName = ContextInformation.GetGrillePatternNames().First(kv => kv.ID.ToString() == SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue).Name;

                    // Example: grille app Colonial, property P and value V give Set the 'Colonial'
                    // Grille App's P to 'V'.
                    return string.Format("Set the '{0}' {3}'s {1} to '{2}'", targetedItemName, propertyName, propertyValue, targetedItemType);
                case SRActions.QAExecuteCutomCode:
                    return string.Format("Run the custom logic found in the {0} function", customActionFunctionName);
            }

            return "Error while generating dynamic property action description";
        }

        /// <summary>
        /// Builds the words that go between "for" and "units": series, product type, shape and
        /// shape group. Each one that is set adds " name, ", or " non-name, " when its condition is
        /// DoesNotApply. A rule with none of them set returns an empty string.
        /// </summary>
        static string GenerateRulePreConditionDescription(SimpleRule SourceRule, GenerateDescriptionsContextInformation ContextInformation)
        {
            var retVal = "";

            string displayName;

            if (SourceRule.SeriesID != 0)
            {
                // Series names keep their case, unlike the other pre-conditions below, which are
                // lower-cased.
                displayName = ContextInformation.GetTemplateDisplayName(SourceRule.SeriesID, TemplateTypes.Series);
                if (SourceRule.ConditionTypes.SeriesCondition == ConditionTypes.DoesNotApply)
                    retVal += " non-" + displayName + ", ";
                else
                    retVal += " " + displayName + ", ";
            }

            if (SourceRule.ProductType != 0)
            {
                // Product type and shape values go through Convert.ToInt32 before the display-name
                // lookup. Their names are lower-cased, so Casement reads "casement" in the
                // sentence.
                displayName = ContextInformation.GetTemplateDisplayName(Convert.ToInt32(SourceRule.ProductType), TemplateTypes.ProductType);
                if (SourceRule.ConditionTypes.ProductTypeCondition == ConditionTypes.DoesNotApply)
                    retVal += " non-" + displayName.ToLower() + ", ";
                else
                    retVal += " " + displayName.ToLower() + ", ";
            }

            if (SourceRule.Shape != 0)
            {
                displayName = ContextInformation.GetTemplateDisplayName(Convert.ToInt32(SourceRule.Shape), TemplateTypes.Shape);
                if (SourceRule.ConditionTypes.ShapeCondition == ConditionTypes.DoesNotApply)
                    retVal += " non-" + displayName.ToLower() + ", ";
                else
                    retVal += " " + displayName.ToLower() + ", ";
            }

            if (SourceRule.ShapeGroup != ShapeGroups.None)
            {
                string name; 

                // ShapeGroups.None means no condition. Polygonal is worded as "non-rectangle
                // polygon"; any other group uses its lower-cased enum name.
                if (SourceRule.ShapeGroup == ShapeGroups.Polygonal)
                    name = "non-rectangle polygon";
                else
                    name = SourceRule.ShapeGroup.ToString().ToLower();

                if (SourceRule.ConditionTypes.ShapeGroupCondition == ConditionTypes.DoesNotApply)
                    retVal += " non-" + name + ", ";
                else
                    retVal += " " + name + ", ";
            }

            // Every entry adds a trailing ", ". Trimming to the last comma removes the final
            // separator. The guard of 4 skips strings too short to hold a real entry. For example,
            // " casement, " becomes " casement".
            if (retVal.Length > 4)
            {
                retVal = retVal.Substring(0, retVal.LastIndexOf(",")); //Remove the last comma
            }

            return retVal;
        }

        /// <summary>
        /// Builds the clauses that follow "units". Each condition that is set appends a clause
        /// starting with a space, and clauses are joined with no separator, for example " with base
        /// product type of awning where sub unit name is Left". A DoesNotApply or NotLike condition
        /// turns its clause negative.
        /// </summary>
        static string GenerateRuleMidConditionDescription(SimpleRule SourceRule, GenerateDescriptionsContextInformation ContextInformation)
        {
            var displayName = "";
            var retVal = "";

            // Process the simple and 'mid' rule conditions.

            if (SourceRule.BaseProductType != 0)
            {
                displayName = ContextInformation.GetTemplateDisplayName(Convert.ToInt32(SourceRule.BaseProductType), TemplateTypes.ProductType);
                if (SourceRule.ConditionTypes.BaseProductTypeCondition == ConditionTypes.DoesNotApply)
                    retVal += " where the base product type is not " + displayName.ToLower();
                else
                    retVal += " with base product type of " + displayName.ToLower();
            }

            // The -1 sentinel means "no configuration condition" for ProductConfiguration and
            // SubUnitType. Other conditions in this method use 0 or null.
            if ((int)SourceRule.ProductConfiguration != -1)
            {
                // Example: a configuration named Twin gives " in a twin configuration", or " not
                // in a twin configuration" under DoesNotApply.
                displayName = ContextInformation.GetTemplateDisplayName(Convert.ToInt32(SourceRule.ProductConfiguration), TemplateTypes.ProductConfiguration);
                if (SourceRule.ConditionTypes.ProductConfigurationCondition == ConditionTypes.DoesNotApply)
                    retVal += " not in a " + displayName.ToLower() + " configuration";
                else
                    retVal += " in a " + displayName.ToLower() + " configuration";
            }

            if ((int)SourceRule.SubUnitType != -1)
            {
                displayName = ContextInformation.GetTemplateDisplayName(Convert.ToInt32(SourceRule.SubUnitType), TemplateTypes.SubUnitType);
                if (SourceRule.ConditionTypes.SubUnitTypeCondition == ConditionTypes.DoesNotApply)
                    retVal += " where sub unit type is not " + displayName.ToLower();
                else
                    retVal += " where sub unit type is " + displayName.ToLower();
            }

            // The sub unit name is printed as stored. Any non-null value, even an empty one, adds
            // the clause.
            if (SourceRule.SubUnitName != null)
            {
                if (SourceRule.ConditionTypes.SubUnitNameCondition == ConditionTypes.DoesNotApply)
                    retVal += " where sub unit name is not " + SourceRule.SubUnitName;
                else
                    retVal += " where sub unit name is " + SourceRule.SubUnitName;
            }

            // The custom condition function must be loaded for its name to print. A rule with only
            // the function ID set adds nothing here.
            if (SourceRule.CustomConditionFunction != null)
            {
                if (SourceRule.ConditionTypes.CustomConditionCondition == ConditionTypes.DoesNotApply)
                    retVal += " where the custom condition " + SourceRule.CustomConditionFunction.Name + " is not met";
                else
                    retVal += " where the custom condition " + SourceRule.CustomConditionFunction.Name + " is met";
            }

            // A CustomSizing of 0 adds nothing. Each listed member adds its own clause, and any
            // other value adds nothing.
            if (SourceRule.CustomSizing != 0)
            {
                switch (SourceRule.CustomSizing)
                {
                    case CustomSizings.NoCustomSizing:
                        retVal += " where the size of the unit is not custom";
                        break;
                    case CustomSizings.Width:
                        retVal += " where the width of the unit is custom";
                        break;
                    case CustomSizings.Height:
                        retVal += " where the height of the unit is custom";
                        break;
                    case CustomSizings.WidthHeight:
                        retVal += " where both the width and height of the unit is custom";
                        break;
                }
            }

            // Window location works the same way: 0 adds nothing, and each listed location has its
            // own clause.
            if (SourceRule.WindowLocation != 0)
            {
                switch (SourceRule.WindowLocation)
                {
                    case StandardWindowLocations.OnlyWindow:
                        retVal += " where there is only one window in the configuration";
                        break;
                    case StandardWindowLocations.LeftFrame:
                        retVal += " where the unit is the left most";
                        break;
                    case StandardWindowLocations.RightFrame:
                        retVal += " where the unit is the right most";
                        break;
                    case StandardWindowLocations.Left:
                        retVal += " where the unit is left of the center but not left most";
                        break;
                    case StandardWindowLocations.Right:
                        retVal += " where the unit is right of the center but not right most";
                        break;
                    case StandardWindowLocations.Center:
                        retVal += " where the unit is the center unit";
                        break;
                }
            }

            if (SourceRule.MullLength != null)
            {
                // "G29" prints the decimal without trailing zeros. For example, 2.500m prints as
                // "2.5".
                retVal += " where the mull length " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.MullLengthCondition, SourceRule.MullLength.Value.ToString("G29"));
            }

            if (SourceRule.MullThickness != null)
            {
                retVal += " where the mull thickness " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.MullThicknessCondition, SourceRule.MullThickness.Value.ToString("G29"));
            }

            // The mull option is printed as stored. Orientation and type below are nullable enums
            // printed by member name.
            if (SourceRule.MullOption != null)
            {
                retVal += " where the mull option is ";
                if (SourceRule.ConditionTypes.MullOptionCondition == ConditionTypes.DoesNotApply)
                    retVal += "not ";

                retVal += SourceRule.MullOption;
            }

            if (SourceRule.MullOrientation != null)
            {
                retVal += " where the mull orientation is ";
                if (SourceRule.ConditionTypes.MullOrientationCondition == ConditionTypes.DoesNotApply)
                    retVal += "not ";

                retVal += SourceRule.MullOrientation.Value.ToString();
            }

            if (SourceRule.MullType != null)
            {
                retVal += " where the mull type is ";
                if (SourceRule.ConditionTypes.MullTypeCondition == ConditionTypes.DoesNotApply)
                    retVal += "not ";

                retVal += SourceRule.MullType.Value.ToString();
            }

            if (SourceRule.ConfiguratorContext != null)
            {
                retVal += " where the configurator context is ";
                if (SourceRule.ConditionTypes.ConfiguratorContextCondition == ConditionTypes.DoesNotApply)
                    retVal += "not ";

                // The context's display text comes from the localized names in the common
                // library's resource manager, not from the enum member name.
                var label = EnumUIStaticLibrary.GetLocalizedName(SourceRule.ConfiguratorContext.Value, CommonLibraryResources.Strings.ResourceManager);
                retVal += label;
            }

            if (SourceRule.ParentCulture != null)
            {
                retVal += " where the parent culture is ";
                if (SourceRule.ConditionTypes.ParentCultureCondition == ConditionTypes.DoesNotApply)
                    retVal += "not ";

                var cultureName = SourceRule.ParentCulture;
                // A culture name that the platform does not recognise makes the constructor throw.
                // The raw name is then shown instead.
                try
                {
                    cultureName = new System.Globalization.CultureInfo(SourceRule.ParentCulture).DisplayName;
                }
                catch
                { }

                retVal += cultureName;
            }

            if (SourceRule.WrappingWidth != null)
            {
                // Wrapping and window group sizes use the "R" round-trip format, so a width of
                // 36.5 prints as "36.5" without rounding.
                retVal += " where the wrapping width " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.WrappingWidthCondition, SourceRule.WrappingWidth.Value.ToString("R"));
            }

            if (SourceRule.WrappingHeight != null)
            {
                retVal += " where the wrapping height " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.WrappingHeightCondition, SourceRule.WrappingHeight.Value.ToString("R"));
            }

            if (SourceRule.WindowGroupWidth != null)
            {
                retVal += " where the window group width " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.WindowGroupWidthCondition, SourceRule.WindowGroupWidth.Value.ToString("R"));
            }

            if (SourceRule.WindowGroupHeight != null)
            {
                retVal += " where the window group height " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.WindowGroupHeightCondition, SourceRule.WindowGroupHeight.Value.ToString("R"));
            }

            // The value is what is tested, but the name is read from CustomCalculation, which must
            // then be loaded. The value is printed with its default ToString.
            if (SourceRule.CustomCalculationValue != null)
            {
                retVal += " where the custom calculation " + SourceRule.CustomCalculation.Name + " " + ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.CustomCalculationCondition, SourceRule.CustomCalculationValue.ToString());
            }

            if (SourceRule.ActionCode != null)
            {
                retVal += GenerateActionCodeConditionDescription(SourceRule);
            }

            // Applies reads "has a" and any other condition reads "does not have a", for example "
            // where the client has a discount of Summer".
            if (!string.IsNullOrWhiteSpace(SourceRule.DiscountForCondition))
            {
                retVal += " where the client ";
                if (SourceRule.ConditionTypes.DiscountCondition == ConditionTypes.Applies)
                    retVal += "has a ";
                else
                    retVal += "does not have a ";
                retVal += "discount of " + SourceRule.DiscountForCondition;
            }

            if (!string.IsNullOrWhiteSpace(SourceRule.PromotionDiscountForCondition))
            {
                retVal += " where the client ";
                if (SourceRule.ConditionTypes.PromotionCondition == ConditionTypes.Applies)
                    retVal += "has a ";
                else
                    retVal += "does not have a ";
                retVal += "promotion tied to the discount of " + SourceRule.PromotionDiscountForCondition;
            }

            // The drawing is looked up in the full list from DataAccess on every call. When it is
            // not found, the ID is printed in place of the name.
            if (SourceRule.DetailDrawingID > 0)
            {
                var detailDrawings = ContextInformation.DataAccess.GetAllDetailDrawings().FirstOrDefault(x => x.ID == SourceRule.DetailDrawingID);
                if (detailDrawings != null)
                {
                    retVal += " where the Detail Drawing Name is ";
                    if (SourceRule.ConditionTypes.DetailDrawingCondition == ConditionTypes.DoesNotApply)
                        retVal += "not ";

                    retVal += detailDrawings.Name;
                }
                else
                {
                    retVal += " where the Detail Drawing ID is ";
                    if (SourceRule.ConditionTypes.DetailDrawingCondition == ConditionTypes.DoesNotApply)
                        retVal += "not ";

                    retVal += SourceRule.DetailDrawingID.ToString();
                }
            }

            // Search conditions describe a name pattern: " where the X name is [not ]like S". The
            // "not" appears when the ConditionTypes member that goes with the search type is
            // NotLike; grille app and grille pattern both use SourceQuestionCondition. FileName,
            // WorkElement, QuestionLabel, GridGroup and Product add nothing.
            if (SourceRule.RuleConditionSearchType != RuleConditionSearchType.None)
            {
                switch (SourceRule.RuleConditionSearchType)
                {
                    case RuleConditionSearchType.FileName:
                        break;

                    case RuleConditionSearchType.Series:
                        retVal += " where the series name is ";
                        if (SourceRule.ConditionTypes.SeriesCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.ProductType:
                        retVal += " where the product type name is ";
                        if (SourceRule.ConditionTypes.ProductTypeCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.Shape:
                        retVal += " where the shape name is ";
                        if (SourceRule.ConditionTypes.ShapeCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.ShapeType:
                        retVal += " where the shape type name is ";
                        if (SourceRule.ConditionTypes.ShapeGroupCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.ProductConfiguraion:
                        retVal += " where the product configuration name is ";
                        if (SourceRule.ConditionTypes.ProductConfigurationCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.BaseProductType:
                        retVal += " where the base product type name is ";
                        if (SourceRule.ConditionTypes.BaseProductTypeCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.WorkElement:
                        break;

                    case RuleConditionSearchType.SubUnitType:
                        retVal += " where the sub unit type name is ";
                        if (SourceRule.ConditionTypes.SubUnitTypeCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.SubUnitTypeName:
                        retVal += " where the sub unit name is ";
                        if (SourceRule.ConditionTypes.SubUnitNameCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.QuestionLabel:
                        break;

                    case RuleConditionSearchType.GridGroup:
                        break;

                    case RuleConditionSearchType.Product:
                        break;

                    case RuleConditionSearchType.GrilleApp:
                        retVal += " where the grille app name is ";
                        if (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;

                        break;

                    case RuleConditionSearchType.GrillePattern:
                        retVal += " where the grille pattern name is ";
                        if (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.NotLike)
                        {
                            retVal += "not ";
                        }

                        retVal += "like ";
                        retVal += SourceRule.RuleConditionSearchString;
                        break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Non-BOM counterpart of GenerateConditionDescription, used by GenerateRuleDescription for
        /// the OR branches and the main condition. It has no " that are" target list. It puts "
        /// and" before mid-conditions that come from name searches, and ends with a Look Row
        /// clause.
        /// </summary>
        static string GenerateRuleConditionDescription(SimpleRule SourceRule, GenerateDescriptionsContextInformation ContextInformation)
        {
            var retVal = "";

            var preConditions = "";
            var midConditions = "";

            // As in the BOM variant, QAMakeDefault rules skip the "for ... units" text.
            if (SourceRule.Action != SRActions.QAMakeDefault)
            {
                preConditions = "for";

                // Bring in any AND'ed rules' pre- and mid-conditions.
                if (SourceRule.AndedRules != null)
                {
                    foreach (var subRule in SourceRule.AndedRules)
                    {
                        if (subRule.ConditionTarget == ConditionTargetType.Unit)
                        {
                            var newPreCondition = GenerateRulePreConditionDescription(subRule, ContextInformation);
                            if (newPreCondition.Length > 0 && preConditions.Length > 3)
                            {
                                preConditions += ",";
                            }
                            preConditions += newPreCondition;

                            // Worked example: a first sub-rule gives " with base product type of
                            // awning". A second sub-rule with a Series search gives " where the
                            // series name is like A", so a comma and then " and" are added. The
                            // result is " with base product type of awning, and where the series
                            // name is like A".
                            var newMidCondition = GenerateRuleMidConditionDescription(subRule, ContextInformation);
                            if (newMidCondition.Length > 0 && midConditions.Length > 0)
                            {
                                midConditions += ",";
                            }

                            // The extra " and" is added only for search types that emit text in
                            // the mid-condition builder. FileName, WorkElement, QuestionLabel,
                            // GridGroup and Product produce nothing there, so they must not add a
                            // joiner. Keep this list in step with the switch in
                            // GenerateRuleMidConditionDescription.
                            if (midConditions.Length > 0 && subRule.RuleConditionSearchType != RuleConditionSearchType.None
                                && subRule.RuleConditionSearchType != RuleConditionSearchType.FileName
                                && subRule.RuleConditionSearchType != RuleConditionSearchType.WorkElement
                                && subRule.RuleConditionSearchType != RuleConditionSearchType.QuestionLabel
                                && subRule.RuleConditionSearchType != RuleConditionSearchType.GridGroup
                                && subRule.RuleConditionSearchType != RuleConditionSearchType.Product)
                            {
                                midConditions += " and";
                            }

                            midConditions += newMidCondition;
                        }
                    }
                }

                // Bring in the this rule's pre- and mid-conditions
                var conditionPreDescription = string.Empty;
                if (SourceRule.ConditionTarget == ConditionTargetType.Unit)
                {
                    conditionPreDescription = GenerateRulePreConditionDescription(SourceRule, ContextInformation);
                }

                if (conditionPreDescription.Length > 0 && preConditions.Length > 3)
                {
                    preConditions += ",";
                }
                preConditions += conditionPreDescription + " units";

                var conditionMidDescription = string.Empty;
                if (SourceRule.ConditionTarget == ConditionTargetType.Unit)
                {
                    conditionMidDescription = GenerateRuleMidConditionDescription(SourceRule, ContextInformation);
                }

                if (conditionMidDescription.Length > 0 && midConditions.Length > 0)
                {
                    midConditions += ",";
                }

                // This applies the same search-type rule as the AND'ed loop, but to this rule's
                // own search condition.
                if (midConditions.Length > 0 && SourceRule.RuleConditionSearchType != RuleConditionSearchType.None
                    && SourceRule.RuleConditionSearchType != RuleConditionSearchType.FileName
                    && SourceRule.RuleConditionSearchType != RuleConditionSearchType.WorkElement
                    && SourceRule.RuleConditionSearchType != RuleConditionSearchType.QuestionLabel
                    && SourceRule.RuleConditionSearchType != RuleConditionSearchType.GridGroup
                    && SourceRule.RuleConditionSearchType != RuleConditionSearchType.Product)
                {
                    midConditions += " and";
                }
                midConditions += conditionMidDescription;
                retVal += preConditions + midConditions;
            }

            var conditionQAOverallDescription = string.Empty;
            if (SourceRule.ConditionTarget == ConditionTargetType.Unit)
            {
                conditionQAOverallDescription = GenerateQARuleConditionDescription(SourceRule);
            }

            // Bring in AND'ed rules' Q&A conditions
            if (SourceRule.AndedRules != null)
            {
                foreach (var subRule in SourceRule.AndedRules)
                {
                    if (subRule.ConditionTarget == ConditionTargetType.Unit)
                    {
                        var newQAOverallDescription = GenerateQARuleConditionDescription(subRule);
                        if (conditionQAOverallDescription.Length > 0 && newQAOverallDescription.Length > 0)
                        {
                            conditionQAOverallDescription += " and";
                        }
                        conditionQAOverallDescription += newQAOverallDescription;
                    }
                }
            }

            if (SourceRule.ConditionTarget != ConditionTargetType.Unit)
            {
                var anyUnitDescription = GenerateAnyUnitConditionDescription(SourceRule, ContextInformation);
                if (!string.IsNullOrEmpty(anyUnitDescription))
                {
                    if (conditionQAOverallDescription.Length > 0)
                    {
                        conditionQAOverallDescription += " and";
                    }
                    conditionQAOverallDescription += anyUnitDescription;
                }
            }

            // Bring in AND'ed rules' Any Unit conditions
            if (SourceRule.AndedRules != null)
            {
                foreach (var subRule in SourceRule.AndedRules)
                {
                    if (subRule.ConditionTarget != ConditionTargetType.Unit)
                    {
                        var anyUnitDescription = GenerateAnyUnitConditionDescription(subRule, ContextInformation);
                        if (!string.IsNullOrEmpty(anyUnitDescription))
                        {
                            if (conditionQAOverallDescription.Length > 0)
                            {
                                conditionQAOverallDescription += " and";
                            }
                            conditionQAOverallDescription += anyUnitDescription;
                        }
                    }
                }
            }

            // The Q&A text is appended without a joiner, because each clause already starts with
            // its own word such as " where" or " with".
            retVal += conditionQAOverallDescription;

            // The date, internal-user, client and client-grouping clauses follow the same " where"
            // / " and" rule as in GenerateConditionDescription.
            var dateCondition = GenerateDateConditionDescription(SourceRule);

            if (!string.IsNullOrEmpty(dateCondition))
            {
                if (string.IsNullOrEmpty(conditionQAOverallDescription))
                {
                    dateCondition = " where" + dateCondition;
                }
                else
                {
                    dateCondition = " and" + dateCondition;
                }
                retVal += dateCondition;
            }

            var manufacturerUserCondition = GenerateCheckManufacturerUserConditionDescription(SourceRule);

            if (!string.IsNullOrEmpty(manufacturerUserCondition))
            {
                if (string.IsNullOrEmpty(conditionQAOverallDescription) && string.IsNullOrEmpty(dateCondition))
                {
                    manufacturerUserCondition = " where" + manufacturerUserCondition;
                }
                else
                {
                    manufacturerUserCondition = " and" + manufacturerUserCondition;
                }

                retVal += manufacturerUserCondition;
            }

            var clientCondition = GenerateClientConditionDescription(SourceRule);

            if (!string.IsNullOrEmpty(clientCondition))
            {
                if (string.IsNullOrEmpty(conditionQAOverallDescription) && string.IsNullOrEmpty(dateCondition)
                    && string.IsNullOrEmpty(manufacturerUserCondition))
                {
                    clientCondition = " where" + clientCondition;
                }
                else
                {
                    clientCondition = " and" + clientCondition;
                }

                retVal += clientCondition;
            }

            // Client Grouping
            var clientGroupingCondition = GenerateClientGroupingConditionDescription(SourceRule, ContextInformation);

            if (!string.IsNullOrEmpty(clientGroupingCondition))
            {
                if (string.IsNullOrEmpty(conditionQAOverallDescription) && string.IsNullOrEmpty(dateCondition)
                    && string.IsNullOrEmpty(manufacturerUserCondition) && string.IsNullOrEmpty(clientCondition))
                {
                    clientGroupingCondition = " where" + clientGroupingCondition;
                }
                else
                {
                    clientGroupingCondition = " and" + clientGroupingCondition;
                }

                retVal += clientGroupingCondition;
            }

            // Look Row
            var lookRowCondition = GenerateLookRowConditionDescription(SourceRule);

            if (!string.IsNullOrEmpty(lookRowCondition))
            {
                // Look Row text already begins with " where". It is prefixed with " and" only when
                // some earlier clause exists, which gives "where X and where Look Row is N".
                if (!string.IsNullOrEmpty(conditionQAOverallDescription) || !string.IsNullOrEmpty(dateCondition) || !string.IsNullOrEmpty(manufacturerUserCondition)
                    || !string.IsNullOrEmpty(clientCondition) || !string.IsNullOrEmpty(clientGroupingCondition))
                {
                    lookRowCondition = " and" + lookRowCondition;
                }

                retVal += lookRowCondition;
            }

            // Only "for units" is checked here, because this variant never adds the " that are"
            // clause.
            if (retVal == "for units")
            {
                retVal = "for all units";
            }

            return retVal;
        }

        /// <summary>
        /// Describes a condition aimed at subunits or any unit as one " where there is ..." clause.
        /// It gathers the rule's pre-conditions, adds those of its target filter rule, and takes a
        /// sub unit name from the filter. The rule's own mid and Q&amp;A text go after the noun, so
        /// those clauses describe the subunit.
        /// </summary>
        static string GenerateAnyUnitConditionDescription(SimpleRule SourceRule, GenerateDescriptionsContextInformation ContextInformation)
        {
            if (SourceRule.ConditionTarget != ConditionTargetType.Unit)
            {
                string subunitConditionDescription = GenerateRulePreConditionDescription(SourceRule, ContextInformation);
                string subunitMidConditionDescription = GenerateRuleMidConditionDescription(SourceRule, ContextInformation);
                string subunitQaConditionDescription = GenerateQARuleConditionDescription(SourceRule);
                string filterName = string.Empty;

                if (SourceRule.ConditionTargetFilterRule != null)
                {
                    // Filter pre-conditions are merged after the rule's own, with a comma. For
                    // example, " casement" and " awning" give " casement, awning".
                    string filterDescription = GenerateRulePreConditionDescription(SourceRule.ConditionTargetFilterRule, ContextInformation);
                    if (!string.IsNullOrEmpty(filterDescription))
                    {
                        if (string.IsNullOrEmpty(subunitConditionDescription))
                        {
                            subunitConditionDescription = filterDescription;
                        }
                        else
                        {
                            subunitConditionDescription = subunitConditionDescription + "," + filterDescription;
                        }
                    }

                    if (SourceRule.ConditionTargetFilterRule.SubUnitName != null)
                    {
                        filterName = SourceRule.ConditionTargetFilterRule.SubUnitName;
                    }
                }

                // An empty string is still padded with a space so the templates below read "a
                // subunit" rather than "asubunit". Example: a pre-condition of " casement" gives "
                // where there is a casement subunit in this unit".
                if (subunitConditionDescription == null)
                {
                    subunitConditionDescription = string.Empty;
                }
                else
                {
                    subunitConditionDescription += " ";
                }

                string subunitDescription;
                // Examples with pre-condition " casement": Subunit gives " where there is a
                // casement subunit in this unit", or "... subunit named Left in this unit" with a
                // filter name. AnyUnitOrSubunit gives " where there is any casement unit or
                // subunit". Any gives " where there is any casement unit".
                switch (SourceRule.ConditionTarget)
                {
                    case ConditionTargetType.Subunit:
                        if (string.IsNullOrEmpty(filterName))
                        {
                            subunitDescription = " where there is a" + subunitConditionDescription + "subunit in this unit";
                        }
                        else
                        {
                            subunitDescription = " where there is a" + subunitConditionDescription + "subunit named " + filterName + " in this unit";
                        }
                        break;
                    case ConditionTargetType.AnyUnitOrSubunit:
                        if (string.IsNullOrEmpty(filterName))
                        {
                            subunitDescription = " where there is any" + subunitConditionDescription + "unit or subunit";
                        }
                        else
                        {
                            subunitDescription = " where there is any" + subunitConditionDescription + "subunit named " + filterName;
                        }
                        break;
                    case ConditionTargetType.Any:
                        subunitDescription = " where there is any" + subunitConditionDescription + "unit";
                        break;
                    default:
                        // Only Subunit, AnyUnitOrSubunit and Any are valid here. Callers only
                        // reach this point for targets other than Unit.
                        throw new ArgumentOutOfRangeException("SourceRule");
                }

                // The mid and Q&A clauses follow the noun, for example " where there is a casement
                // subunit in this unit where the Color window question in the Exterior group is
                // set to White".
                subunitDescription = subunitDescription + subunitMidConditionDescription + subunitQaConditionDescription;

                return subunitDescription;
            }

            // Null means the rule targets the current unit. Callers test for this with
            // IsNullOrEmpty.
            return null;
        }

        /// <summary>
        /// Builds one Q&amp;A clause in three steps: a comparison phrase from the condition and the
        /// question's value type, a wrapper chosen by question type, then the product group clause.
        /// A rule with no Source and a negative ProductGroupID returns an empty string.
        /// </summary>
        static string GenerateQARuleConditionDescription(SimpleRule SourceRule)
        {
            var retVal = "";

            if (SourceRule.Source != null)
            {
                var questionCondition = "";

                switch (SourceRule.Source.QuestionConditionType)
                {
                    case QuestionConditionTypes.AnswerID:
                        // For answer-ID questions, Is, IsNot, Like and NotLike each have a phrase.
                        // Any other condition leaves the phrase empty, so the clause ends after
                        // the question name.
                        switch (SourceRule.ConditionTypes.SourceQuestionCondition)
                        {
                            case ConditionTypes.Is:
                                questionCondition = "is set to " + SourceRule.Source.AnswerName;
                                break;
                            case ConditionTypes.IsNot:
                                questionCondition = "is not set to " + SourceRule.Source.AnswerName;
                                break;
                            case ConditionTypes.Like:
                                questionCondition = "has an answer name like " + SourceRule.Source.AnswerName;
                                break;
                            case ConditionTypes.NotLike:
                                questionCondition = "has an answer name not like " + SourceRule.Source.AnswerName;
                                break;
                        }
                        break;

                    // String questions quote the value for Is and IsNot, but not for Like and
                    // NotLike.
                    case QuestionConditionTypes.String:
                        switch (SourceRule.ConditionTypes.SourceQuestionCondition)
                        {
                            case ConditionTypes.Is:
                                questionCondition = "equals \"" + SourceRule.Source.AnswerValue + "\"";
                                break;
                            case ConditionTypes.IsNot:
                                questionCondition = "does not equal \"" + SourceRule.Source.AnswerValue + "\"";
                                break;
                            case ConditionTypes.Like:
                                questionCondition = "has an answer name like " + SourceRule.Source.AnswerValue;
                                break;
                            case ConditionTypes.NotLike:
                                questionCondition = "has an answer name not like " + SourceRule.Source.AnswerValue;
                                break;
                        }
                        break;

                    case QuestionConditionTypes.Float:
                        // Float questions use the shared numeric wording from ConditionTypesStatic
                        // with the raw AnswerValue.
                        questionCondition = ConditionTypesStatic.GetNumericComparisonDescriptionForConditionType(SourceRule.ConditionTypes.SourceQuestionCondition, SourceRule.Source.AnswerValue);
                        break;
                }

                // Example: window question Color in group Exterior, with Is and answer White,
                // gives " where the Color window question in the Exterior group is set to White".
                // Question types not listed add nothing.
                switch (SourceRule.Source.Type)
                {
                    case SimpleRuleQuestionTypes.WindowQuestion:
                        retVal = retVal + " where the " + SourceRule.Source.QuestionName + " window question in the " + SourceRule.Source.GroupName + " group " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.WrappingQuestion:
                        retVal = retVal + " where the " + SourceRule.Source.QuestionName + " wrapping question in the " + SourceRule.Source.GroupName + " group " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.GrilleQuestion:
                        retVal = retVal + " where the " + SourceRule.Source.QuestionName + " grille question " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.GrilleQuestionDefaultGrillePattern:
                        retVal = retVal + " where the " + SourceRule.Source.QuestionName + " grille pattern question " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.GrilleApp:
                        // A grille app condition that also has a GrilleApp name search is skipped
                        // here, because GenerateRuleMidConditionDescription already writes the
                        // name-pattern clause for it. Otherwise IsNot reads " without " and every
                        // other condition reads " with ", as in " with Colonial grilles".
                        if (SourceRule.RuleConditionSearchType != RuleConditionSearchType.GrilleApp)
                        {
                            retVal = retVal + (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.IsNot ? " without " : " with ") + SourceRule.Source.AnswerName + " grilles";
                        }
                        break;
                    case SimpleRuleQuestionTypes.GrillePattern:
                        if (SourceRule.RuleConditionSearchType != RuleConditionSearchType.GrillePattern)
                        {
                            retVal = retVal + (SourceRule.ConditionTypes.SourceQuestionCondition == ConditionTypes.IsNot ? " without a " : " with a ") + SourceRule.Source.AnswerName + " grille pattern";
                        }
                        break;
                    case SimpleRuleQuestionTypes.WindowDimension:
                        retVal = retVal + " where the " + SourceRule.Source.DimensionName + " window dimension " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.Mull:
                        retVal = retVal + " where the mull value " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.MullQuestion:
                        retVal = retVal + " where the " + SourceRule.Source.QuestionName + " mull question " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.WindowSetDimension:
                        retVal = retVal + " where the " + SourceRule.Source.DimensionName + " window set dimension " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.WindowGroupDimension:
                        retVal = retVal + " where the " + SourceRule.Source.DimensionName + " window group dimension " + questionCondition;
                        break;
                    case SimpleRuleQuestionTypes.Layout:
                        retVal = retVal + " where the " + SourceRule.Source.QuestionName + " Layout Question " + questionCondition;
                        break;
                }
            }

            // A product group ID of 0 is a real group, so the test is ">= 0". A negative value
            // means there is no product group condition.
            if (SourceRule.ProductGroupID >= 0)
            {
                // Product group text joins an existing Q&A clause with " and", or starts its own
                // with " where", giving for example " where the Doors product group applies".
                if (retVal.Length > 0)
                {
                    retVal += " and";
                }
                else
                {
                    retVal += " where";
                }

                retVal += GenerateProductGroupConditionDescription(SourceRule);
            }

            return retVal;
        }

        /// <summary>
        /// Builds the date text for this rule and its AND'ed sub-rules, each part starting with "
        /// the quote's effective date is" and joined with " and". A rule with no date and no dated
        /// sub-rules gives an empty string.
        /// </summary>
        static string GenerateDateConditionDescription(SimpleRule SourceRule)
        {
            var retVal = "";

            // DateTime.MinValue marks "no date condition". The date is written in ISO form so the
            // description is independent of the culture.
            if (SourceRule.QuoteEffectiveDate != DateTime.MinValue)
            {
                retVal = " the quote's effective date is ";
                // Each pair of equivalent condition types shares one word. A condition type not
                // listed adds no word, so the text ends with "is " followed directly by the date.
                switch (SourceRule.ConditionTypes.QuoteEffectiveDateCondition)
                {
                    case ConditionTypes.After:
                    case ConditionTypes.GreaterThan:
                        retVal += "after ";
                        break;
                    case ConditionTypes.AfterOrOn:
                    case ConditionTypes.GreaterThanOrEqual:
                        retVal += "on or after ";
                        break;
                    case ConditionTypes.Before:
                    case ConditionTypes.LessThan:
                        retVal += "before ";
                        break;
                    case ConditionTypes.BeforeOrOn:
                    case ConditionTypes.LessThanOrEqual:
                        retVal += "before or on ";
                        break;
                    case ConditionTypes.IsNot:
                    case ConditionTypes.NotEqual:
                        retVal += "not ";
                        break;
                }
                retVal += SourceRule.QuoteEffectiveDate.ToString("yyyy-MM-dd");
            }

            // Date, internal-user and client conditions from AND'ed rules are gathered
            // recursively. The caller therefore adds its single " where"/" and" prefix once for
            // the combined text.
            if (SourceRule.AndedRules != null)
            {
                foreach (var subRule in SourceRule.AndedRules)
                {
                    var subCondition = GenerateDateConditionDescription(subRule);
                    if (retVal.Length > 0 && subCondition.Length > 0)
                    {
                        retVal += " and";
                    }
                    retVal += subCondition;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns the internal-user clause for this rule and, recursively, for every AND'ed
        /// sub-rule, joined with " and". IsNot gives " the current user is not an internal user";
        /// any other condition value gives the positive form.
        /// </summary>
        static string GenerateCheckManufacturerUserConditionDescription(SimpleRule SourceRule)
        {
            string retVal = string.Empty;

            if (SourceRule.CheckManufacturerUser)
            {
                retVal = " the current user is ";
                if (SourceRule.ConditionTypes.CheckManufacturerUserCondition == ConditionTypes.IsNot)
                {
                    retVal += "not ";
                }
                retVal += "an internal user";
            }

            if (SourceRule.AndedRules != null)
            {
                foreach (var subRule in SourceRule.AndedRules)
                {
                    var subCondition = GenerateCheckManufacturerUserConditionDescription(subRule);
                    if (retVal.Length > 0 && subCondition.Length > 0)
                    {
                        retVal += " and";
                    }
                    retVal += subCondition;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Follows the same recursive pattern as the internal-user clause and prints the client
        /// with its ToString, for example " the quote's client is not X" under IsNot.
        /// </summary>
        static string GenerateClientConditionDescription(SimpleRule SourceRule)
        {
            string retVal = string.Empty;

            if (SourceRule.Client != null)
            {
                retVal = " the quote's client is ";
                if (SourceRule.ConditionTypes.ClientCondition == ConditionTypes.IsNot)
                {
                    retVal += "not ";
                }
                retVal += SourceRule.Client.ToString();
            }

            if (SourceRule.AndedRules != null)
            {
                foreach (var subRule in SourceRule.AndedRules)
                {
                    var subCondition = GenerateClientConditionDescription(subRule);
                    if (retVal.Length > 0 && subCondition.Length > 0)
                    {
                        retVal += " and";
                    }
                    retVal += subCondition;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Combines up to two grouping clauses per rule, one for ClientGrouping and one for the PK
        /// grouping ID, joined with " and". It then recurses into the AND'ed sub-rules. The result
        /// has no leading " where", because the caller adds it.
        /// </summary>
        static string GenerateClientGroupingConditionDescription(SimpleRule SourceRule, GenerateDescriptionsContextInformation ContextInformation)
        {
            string retVal = string.Empty;

            if (SourceRule.ClientGrouping != null)
            {
                retVal = GenerateClientGroupingConditionDescription(SourceRule.ClientGrouping, SourceRule.ConditionTypes.ClientGroupingTypeCondition, false, ContextInformation);
            }

            if (SourceRule.PKClientGroupingID > 0)
            {
                var group = ContextInformation.DataAccess.GetPKClientGroupingByID(SourceRule.PKClientGroupingID);
                if (group == null)
                {
                    // The grouping is kept in the text as a placeholder showing **DELETED** names
                    // instead of being dropped. The description then still shows that a condition
                    // exists.
                    group = new ClientInfoForRule { ClientGroupingType = "**DELETED**", Name = "**DELETED**", IntID = SourceRule.PKClientGroupingID };
                }

                if (!string.IsNullOrEmpty(retVal))
                {
                    retVal = retVal + " and";
                }

                // Passing true skips the name search in the helper. A PK grouping is therefore
                // printed with the names that came from DataAccess or from the placeholder.
                retVal += GenerateClientGroupingConditionDescription(group, SourceRule.ConditionTypes.PKClientGroupingCondition, true, ContextInformation);
            }

            if (SourceRule.AndedRules != null)
            {
                // AND'ed sub-rules are described recursively, so their own AND'ed rules are
                // included too.
                foreach (var subRule in SourceRule.AndedRules)
                {
                    var subCondition = GenerateClientGroupingConditionDescription(subRule, ContextInformation);
                    if (retVal.Length > 0 && subCondition.Length > 0)
                    {
                        retVal = retVal + " and";
                    }

                    retVal += subCondition;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Writes " the quote's client is [not ]a member of group &lt;name&gt; &lt;type&gt;". When
        /// the name or type text is blank, it tries to fill them in from DataAccess before
        /// printing. DoesNotApply gives the negative form and every other value the positive one.
        /// </summary>
        static string GenerateClientGroupingConditionDescription(ClientInfoForRule group, ConditionTypes relationship, bool isPKGrouping, GenerateDescriptionsContextInformation ContextInformation)
        {
            string retVal;
            if (relationship == ConditionTypes.DoesNotApply)
            {
                retVal = " the quote's client is not a member of group ";
            }
            else
            {
                retVal = " the quote's client is a member of group ";
            }

            // If we don't know the necessary info, the group object requires lookup
            if (string.IsNullOrWhiteSpace(group.ToString()) || string.IsNullOrWhiteSpace(group.ClientGroupingType))
            {
                // Find out the client grouping type name
                var groupingType = ContextInformation.DataAccess.GetClientGroupingTypeForID(group.ID, group.IntegrationID, group.IntegrationID2);

                // iterate through the groupings of that type
                if (!isPKGrouping)
                {
                    // Every grouping of that type that matches the IDs copies its name and type
                    // onto the passed-in object. The rule's own ClientGrouping is therefore
                    // updated, and later calls find the names already set. There is no break, so
                    // the last match wins.
                    foreach (ClientInfoForRule existing in ContextInformation.DataAccess.GetClientGroupingsForClientGroupingType(groupingType))
                    {
                        if (group.IsClientInfoForRule(existing.ID, existing.IntegrationID, existing.IntegrationID2))
                        {
                            group.Name = existing.Name;
                            group.ClientGroupingType = existing.ClientGroupingType;
                        }
                    }
                }
            }

            // Example: a group whose ToString is North, with type Region, gives " the quote's
            // client is a member of group North Region".
            retVal = retVal + group.ToString() + " " + group.ClientGroupingType;

            return retVal;
        }

        static string GenerateLookRowConditionDescription(SimpleRule SourceRule)
        {
            var retVal = string.Empty;

            // int.MinValue marks "no Look Row condition". Any other value, including 0 or a
            // negative number, is described.
            if (SourceRule.LookRow > int.MinValue)
            {
                retVal = " where Look Row is " + SourceRule.LookRow.ToString();
            }

            return retVal;
        }

        /// <summary>
        /// Returns an empty string for a null, empty or whitespace code. Otherwise the code is
        /// printed as stored, for example " where the Action Code X is active".
        /// </summary>
        static string GenerateActionCodeConditionDescription(SimpleRule sourceRule)
        {
            var retVal = string.Empty;

            if (!string.IsNullOrWhiteSpace(sourceRule.ActionCode))
            {
                retVal = $" where the Action Code {sourceRule.ActionCode} is active";
            }

            return retVal;
        }
        #endregion

        #region Validation

        /// <summary>
        /// This caches the data access results for one validation run. Each cache key is fetched
        /// once, including null or false results. Create a new wrapper to see changed data.
        /// </summary>
        public class RuleValidationDataAccessWrapper
        {
            /// <summary>
            /// Each cache field stays null until its getter is first called, so a run that never
            /// needs a kind of data never fetches it. The keyed caches hold one entry per ID, price
            /// book, rule type or NFRC column.
            /// </summary>
            private Dictionary<int, string> _productGroupNames;
            private NameIDList _grilleAppNames;
            private NameIDList _grillePatternNames;
            private Dictionary<int, NameIDList> _priceVariables;
            private Dictionary<int, NameIDList> _priceLookups;
            private Dictionary<int, PriceMod> _priceMods;
            /// <summary>
            /// The NFRC existence key combines column, ID and value text, so the same value checked
            /// under another ID is fetched separately.
            /// </summary>
            private Dictionary<Tuple<NFRCFields, int, string>, bool> _nfrcValueExists;
            private KeyValuePair<string, int>[] _stepSetNames;
            private HashSet<string> _availableDiscounts;
            private Dictionary<SimpleRuleTypes, KeyValuePair<string, string>[]> _bomVirtualFunctionNames;
            private Dictionary<int, ClientInfoForRule> _pkClientGroupings;
            private Dictionary<TormeVex.NFRCFields, List<NFRCConfigurationValue>> _uniqueNfrcValues;

            public RuleValidationDataAccessWrapper(IEditorDataAccess dataAccess)
            {
                // The constructor only stores the data access object. Nothing is fetched until a
                // getter is called.
                DataAccess = dataAccess;
            }

            public IEditorDataAccess DataAccess { get; private set; }

            /// <summary>
            /// All keyed getters follow this pattern: create the dictionary on first use, return a
            /// stored result when there is one, and otherwise fetch and store the result even when
            /// it is null or empty. Example: two calls for product group 7 make one DataAccess
            /// call.
            /// </summary>
            public string GetProductGroupNameFromID(int productGroupID)
            {
                if (_productGroupNames == null)
                {
                    _productGroupNames = new Dictionary<int, string>();
                }

                string retVal;
                if (!_productGroupNames.TryGetValue(productGroupID, out retVal))
                {
                    retVal = DataAccess.GetProductGroupNameFromID(productGroupID);
                    _productGroupNames[productGroupID] = retVal;
                }

                return retVal;
            }

            /// <summary>
            /// The whole-list getters test the field for null. A null list from DataAccess is
            /// therefore fetched again on the next call, while a non-null list, even an empty one,
            /// is fetched once.
            /// </summary>
            public NameIDList GetGrilleAppNames()
            {
                if (_grilleAppNames == null)
                {
                    _grilleAppNames = DataAccess.GetGrilleAppNames();
                }

                return _grilleAppNames;
            }

            public NameIDList GetGrillePatternNames()
            {
                if (_grillePatternNames == null)
                {
                    _grillePatternNames = DataAccess.GetGrillePatternNames();
                }

                return _grillePatternNames;
            }

            public NameIDList GetPricingVariables(int priceBookID)
            {
                if (_priceVariables == null)
                {
                    _priceVariables = new Dictionary<int, NameIDList>();
                }

                NameIDList retVal;
                if (!_priceVariables.TryGetValue(priceBookID, out retVal))
                {
                    retVal = DataAccess.GetPricingVariables(priceBookID);
                    _priceVariables[priceBookID] = retVal;
                }

                return retVal;
            }

            public NameIDList GetPricingLookups(int priceBookID)
            {
                if (_priceLookups == null)
                {
                    _priceLookups = new Dictionary<int, NameIDList>();
                }

                NameIDList retVal;
                if (!_priceLookups.TryGetValue(priceBookID, out retVal))
                {
                    retVal = DataAccess.GetPricingLookups(priceBookID);
                    _priceLookups[priceBookID] = retVal;
                }

                return retVal;
            }

            public PriceMod GetPricingModifier(int priceModID)
            {
                if (_priceMods == null)
                {
                    _priceMods = new Dictionary<int, PriceMod>();
                }

                PriceMod retVal;
                if (!_priceMods.TryGetValue(priceModID, out retVal))
                {
                    retVal = DataAccess.GetPricingModifier(priceModID);
                    _priceMods[priceModID] = retVal;
                }

                return retVal;
            }

            public bool ValidateThatNFRCValueExists(NFRCFields nfrcColumn, int nfrcID, string nfrcValue)
            {
                var key = new Tuple<NFRCFields, int, string>(nfrcColumn, nfrcID, nfrcValue);

                if (_nfrcValueExists == null)
                {
                    _nfrcValueExists = new Dictionary<Tuple<NFRCFields, int, string>, bool>();
                }

                bool retVal;
                if (!_nfrcValueExists.TryGetValue(key, out retVal))
                {
                    retVal = DataAccess.ValidateThatNFRCValueExists(nfrcColumn, nfrcID, nfrcValue);
                    _nfrcValueExists[key] = retVal;
                }

                return retVal;
            }

            public KeyValuePair<string, int>[] GetStepSetNames()
            {
                if (_stepSetNames == null)
                {
                    _stepSetNames = DataAccess.GetStepSetNames();
                }

                return _stepSetNames;
            }

            public HashSet<string> GetAvailableDiscounts()
            {
                if (_availableDiscounts == null)
                {
                    // The list is copied into a HashSet with the default string comparer, so
                    // discount names match only when exactly equal, case included.
                    _availableDiscounts = new HashSet<string>(DataAccess.GetAvailableDiscounts());
                }

                return _availableDiscounts;
            }

            public KeyValuePair<string, string>[] GetBOMVirtualFunctionNames(SimpleRuleTypes ruleType)
            {
                if (_bomVirtualFunctionNames == null)
                {
                    _bomVirtualFunctionNames = new Dictionary<SimpleRuleTypes, KeyValuePair<string, string>[]>();
                }

                KeyValuePair<string, string>[] retVal;
                if (!_bomVirtualFunctionNames.TryGetValue(ruleType, out retVal))
                {
                    retVal = DataAccess.GetBOMVirtualFunctionNames(ruleType);
                    _bomVirtualFunctionNames[ruleType] = retVal;
                }

                return retVal;
            }

            public ClientInfoForRule GetPKClientGroupingByID(int groupingID)
            {
                if (_pkClientGroupings == null)
                {
                    _pkClientGroupings = new Dictionary<int, ClientInfoForRule>();
                }

                ClientInfoForRule retVal;
                if (!_pkClientGroupings.TryGetValue(groupingID, out retVal))
                {
                    retVal = DataAccess.GetPKClientGroupingByID(groupingID);
                    _pkClientGroupings[groupingID] = retVal;
                }

                return retVal;
            }

            /// <summary>
            /// Unlike the static LoadUniqueNFRCValues further down, this getter does not check
            /// whether the column uses a dropdown before fetching.
            /// </summary>
            public List<NFRCConfigurationValue> LoadUniqueNFRCValues(TormeVex.NFRCFields nfrcColumn)
            {
                if (_uniqueNfrcValues == null)
                {
                    _uniqueNfrcValues = new Dictionary<TormeVex.NFRCFields, List<NFRCConfigurationValue>>();
                }

                List<NFRCConfigurationValue> retVal;
                if (!_uniqueNfrcValues.TryGetValue(nfrcColumn, out retVal))
                {
                    retVal = DataAccess.GetNFRCConfigurationValues(nfrcColumn);
                    _uniqueNfrcValues[nfrcColumn] = retVal;
                }

                return retVal;
            }
        }

        /// <summary>
        /// Errors and warnings are collected separately. The counters count rules, not individual
        /// messages.
        /// </summary>
        public class ErrorReport
        {
            /// <summary>
            /// The builders are exposed directly so GenerateErrorReport can append to them. The
            /// class adds no formatting of its own.
            /// </summary>
            private StringBuilder _errorMessage = new StringBuilder();
            private StringBuilder _warningMessage = new StringBuilder();

            private int _numberOfErrors;
            private int _numberOfWarnings;

            public StringBuilder ErrorMessage { get { return _errorMessage; } }

            public StringBuilder WarningMessage { get { return _warningMessage; } }

            /// <summary>
            /// The counters have public setters. GenerateErrorReport increments one of them once
            /// for each rule whose report is not empty.
            /// </summary>
            public int NumberOfErrors { get { return _numberOfErrors; } set { _numberOfErrors = value; } }

            public int NumberOfWarnings { get { return _numberOfWarnings; } set { _numberOfWarnings = value; } }
        }

        /// <summary>
        /// Prepares a rule, and for a group every rule below it, before IsRuleValid runs. It
        /// changes the rule objects: it loads missing pricing references, makes limitation messages
        /// non-null, creates and types question targets, and fills in grille condition names and
        /// product group names. Every recursive call shares the same wrapper, so cached lookups are
        /// reused across the tree.
        /// </summary>
        public static void ValidateRule(RuleDefinition SourceRuleDef, RuleValidationDataAccessWrapper dataAccess)
        {
            if (!SourceRuleDef.IsGroup)
            {
                if (SourceRuleDef.RuleType == SimpleRuleTypes.Pricing || SourceRuleDef.RuleType == SimpleRuleTypes.DynamicPricingLookupValue)
                {
                    // ActionInformation must be a PricingRuleAction for these two rule types,
                    // because its members are read without a null check.
                    var pricingAction = SourceRuleDef.ActionInformation as PricingRuleAction;

                    // Missing pricing references are filled in from cached data before IsRuleValid
                    // runs. Otherwise valid rules would be reported as missing their price mod,
                    // lookup or variable. Only the ID and name are copied into the new lookup and
                    // variable objects.
                    if (pricingAction.TargetPriceModID > 0 && pricingAction.TargetPriceMod == null)
                    {
                        pricingAction.TargetPriceMod = dataAccess.GetPricingModifier(pricingAction.TargetPriceModID);
                    }

                    if (pricingAction.ValuePriceModID > 0 && pricingAction.ValuePriceMod == null)
                    {
                        pricingAction.ValuePriceMod = dataAccess.GetPricingModifier(pricingAction.ValuePriceModID);
                    }

                    if (pricingAction.ValuePricingLookupID > 0 && pricingAction.ValuePricingLookup == null)
                    {
                        // Lookup lists are per price book, so the action's PriceBookID picks which
                        // list to search. If no entry has the ID, the reference stays null and
                        // IsRuleValid later reports it as missing.
                        foreach (var tup in dataAccess.GetPricingLookups(pricingAction.PriceBookID))
                        {
                            if (tup.ID == pricingAction.ValuePricingLookupID)
                            {
                                pricingAction.ValuePricingLookup = new RuleLookup();
                                pricingAction.ValuePricingLookup.ID = pricingAction.ValuePricingLookupID;
                                pricingAction.ValuePricingLookup.Name = tup.Name;
                                break;
                            }
                        }
                    }

                    if (pricingAction.ValuePricingVariableID > 0 && pricingAction.ValuePricingVariable == null)
                    {
                        foreach (var tup in dataAccess.GetPricingVariables(pricingAction.PriceBookID))
                        {
                            if (tup.ID == pricingAction.ValuePricingVariableID)
                            {
                                pricingAction.ValuePricingVariable = new CustomCalculation();
                                pricingAction.ValuePricingVariable.ID = pricingAction.ValuePricingVariableID;
                                pricingAction.ValuePricingVariable.Name = tup.Name;
                                break;
                            }
                        }
                    }
                }
                else if (LimitationRuleHelper.IsLimitationRule(SourceRuleDef.RuleType))
                {
                    var castedAction = SourceRuleDef.ActionInformation as LimitationRuleAction;

                    // A null message is turned into an empty string so the string checks and
                    // formatting later work with a non-null value.
                    if (castedAction.DisplayMessage == null)
                    {
                        castedAction.DisplayMessage = string.Empty;
                    }
                }
                else
                {
                    // These rule types all carry a target question that the description and
                    // validation code read.
                    switch (SourceRuleDef.RuleType)
                    {
                        case SimpleRuleTypes.WindowQuestionVisibility:
                        case SimpleRuleTypes.WrappingQuestionVisibility:
                        case SimpleRuleTypes.WindowQuestionDefault:
                        case SimpleRuleTypes.WrappingQuestionDefault:
                        case SimpleRuleTypes.GrilleQuestionVisibility:
                        case SimpleRuleTypes.GrilleQuestionDefault:
                        case SimpleRuleTypes.GrilleVisibility:
                        case SimpleRuleTypes.WindowQuestionDefaultGrilleApplication:
                        case SimpleRuleTypes.GrilleQuestionDefaultGrilleApplication:
                        case SimpleRuleTypes.WindowQuestionValue:
                        case SimpleRuleTypes.WrappingQuestionValue:
                        case SimpleRuleTypes.GrilleQuestionValue:
                        case SimpleRuleTypes.NFRC:

                            // An empty target question object is created for rule types whose
                            // descriptions and checks read its fields, such as AnswerName.Length.
                            // Missing targets then show as blank text instead of causing
                            // null-reference errors.
                            if (SourceRuleDef.ActionInformation.TargetQuestion == null)
                            {
                                SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
                                SourceRuleDef.ActionInformation.TargetQuestion.QuestionName = "";
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = "";
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = "";
                            }

                            // A type of None is set from the rule type so the description switch
                            // picks the right grille app, pattern or question branch.
                            if (SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.None)
                            {
                                switch (SourceRuleDef.RuleType)
                                {
                                    case SimpleRuleTypes.GrilleQuestionVisibility:
                                    case SimpleRuleTypes.GrilleQuestionDefault:
                                    case SimpleRuleTypes.GrilleQuestionValue:
                                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.GrilleQuestion;
                                        break;
                                    case SimpleRuleTypes.WindowQuestionVisibility:
                                    case SimpleRuleTypes.WindowQuestionDefault:
                                    case SimpleRuleTypes.WindowQuestionValue:
                                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.WindowQuestion;
                                        break;
                                    case SimpleRuleTypes.WrappingQuestionVisibility:
                                    case SimpleRuleTypes.WrappingQuestionDefault:
                                    case SimpleRuleTypes.WrappingQuestionValue:
                                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.WrappingQuestion;
                                        break;
                                    case SimpleRuleTypes.WindowQuestionDefaultGrilleApplication:
                                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.GrilleApp;
                                        break;
                                    case SimpleRuleTypes.GrilleQuestionDefaultGrilleApplication:
                                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.GrillePattern;
                                        break;
                                    case SimpleRuleTypes.NFRC:
                                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.NFRC;
                                        break;
                                }
                            }

                            break;

                        default:
                            break;
                    }
                }
            }

            // Validate Q&A rule conditions
            foreach (SimpleRule conditionRule in SourceRuleDef.AllConditionsAsFlatList)
            {
                // Grille conditions saved with only an ID get their display name here, so the
                // descriptions can show it.
                if (conditionRule.Source != null)
                {
                    // The name comes from the cached list entry whose ID, as text, equals
                    // AnswerValue. The first match wins, and no match leaves the name empty.
                    if (conditionRule.Source.Type == SimpleRuleQuestionTypes.GrilleApp)
                    {
                        if (conditionRule.Source.AnswerName == null || conditionRule.Source.AnswerName == String.Empty)
                        {
                            if (conditionRule.Source.AnswerValue != null || conditionRule.Source.AnswerValue != String.Empty)
                            {
                                foreach (var grilleApp in dataAccess.GetGrilleAppNames())
                                {
                                    if (grilleApp.ID.ToString() == conditionRule.Source.AnswerValue)
                                    {
                                        conditionRule.Source.AnswerName = grilleApp.Name;
                                        break;
                                    }
                                }
                            }
                        }
                    }

                    if (conditionRule.Source.Type == SimpleRuleQuestionTypes.GrillePattern)
                    {
                        if (conditionRule.Source.AnswerName == null || conditionRule.Source.AnswerName == String.Empty)
                        {
                            if (conditionRule.Source.AnswerValue != null || conditionRule.Source.AnswerValue != String.Empty)
                            {
                                foreach (var grilleApp in dataAccess.GetGrillePatternNames())
                                {
                                    if (grilleApp.ID.ToString() == conditionRule.Source.AnswerValue)
                                    {
                                        conditionRule.Source.AnswerName = grilleApp.Name;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // add product group names
            AddProductGroupNames(SourceRuleDef, dataAccess);

            // validate any subrules
            if (SourceRuleDef.IsGroup)
            {
                // Sub-rules are validated with the same wrapper, so lookups made for the parent
                // are reused. Each sub-rule's own conditions are handled by its own call.
                foreach (var subRule in SourceRuleDef.SubRules)
                {
                    ValidateRule(subRule, dataAccess);
                }
            }
        }

        /// <summary>
        /// Adds any available product group names in the product group condition
        /// </summary>
        /// <param name="SourceRuleDef">The source rule def.</param>
        /// <param name="dataAccess">The data access.</param>
        static void AddProductGroupNames(RuleDefinition SourceRuleDef, RuleValidationDataAccessWrapper dataAccess)
        {
            foreach (var condition in SourceRuleDef.AllConditionsAsFlatList)
            {
                // This stores the product group name, or the lookup's result for a deleted group.
                // IsRuleValid checks this name to report groups that no longer exist, so this must
                // run first.
                if (condition.ProductGroupID >= 0)
                {
                    // The name is stored even when the lookup returns null or empty, which is how
                    // a deleted group is marked for IsRuleValid.
                    condition.ProductGroupName = dataAccess.GetProductGroupNameFromID(condition.ProductGroupID);
                }
            }
        }

        /// <summary>
        /// Each failed check adds one message and clears the result, and checking continues. All
        /// problems in a rule are therefore reported together. ValidateRule must run first so that
        /// loaded references are not reported as missing.
        /// </summary>
        public static bool IsRuleValid(RuleDefinition SourceRuleDef, out string[] Errors, RuleValidationDataAccessWrapper dataAccess)
        {
            // retVal only ever moves from true to false. Errors is assigned just before the single
            // return, so callers always get an array, which is empty when the rule is valid.
            var retVal = true;
            var errors = new List<string>();

            // The discount set is loaded at most once per call, by the first check that needs it,
            // and then reused by both the action checks and the condition checks.
            HashSet<string> availableDiscounts = null;

            // Validate Q&A rule target
            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                // Problems found when the target question was loaded are reported with the stored
                // message on a new line after the general heading.
                if (SourceRuleDef.ActionInformation.TargetQuestion.ErrorOnLookup)
                {
                    retVal = false;
                    errors.Add(Strings.ErrorsDuringLoadingRulesTargetInformation + Environment.NewLine + SourceRuleDef.ActionInformation.TargetQuestion.LookupErrorMessage);
                }
            }

            // A non-group rule without a condition is an error, but a group may have none.
            if (!SourceRuleDef.IsGroup && SourceRuleDef.ConditionInformation == null)
            {
                retVal = false;
                errors.Add(Strings.RuleHasANullCondition);
            }

            // validate Q&A rule conditions
            foreach (SimpleRule conditionRule in SourceRuleDef.AllConditionsAsFlatList)
            {
                if (conditionRule.Source != null)
                {
                    if (conditionRule.Source.ErrorOnLookup)
                    {
                        retVal = false;
                        errors.Add(Strings.ErrorsDuringLoadingRulesSourceInformation + Environment.NewLine + conditionRule.Source.LookupErrorMessage);
                    }
                }

                // A name that is null or empty, including one never filled in, counts as a deleted
                // product group.
                if (conditionRule.ProductGroupID >= 0 && string.IsNullOrEmpty(conditionRule.ProductGroupName))
                {
                    retVal = false;
                    errors.Add(string.Format(Strings.ProductGroupNoLongerExists, conditionRule.ProductGroupID));
                }
            }

            if (!SourceRuleDef.IsGroup)
            {
                if (BOMHelperFunctions.IsBOMSimpleRuleType(SourceRuleDef.RuleType))
                {
                    // ActionInformation must be a BOMRuleAction. Each target whose ID is set but
                    // whose object is null gets its own message.
                    var bomAction = SourceRuleDef.ActionInformation as BOMRuleAction;

                    // Only IDs above 0 are checked. A zero or negative ID means nothing was
                    // chosen, so there is nothing that could be missing.
                    if (bomAction.TargetAssemblyID > 0 && bomAction.TargetAssembly == null)
                    {
                        retVal = false;
                        errors.Add(Strings.AssemblyForThisRuleNoLongerExists);
                    }

                    if (bomAction.TargetRoutingCodeID > 0 && bomAction.TargetRoutingCode == null)
                    {
                        retVal = false;
                        errors.Add(Strings.RoutingCodeForThisRuleNoLongerExists);
                    }

                    if (bomAction.TargetAssmInstrID > 0 && bomAction.TargetAssmInstr == null)
                    {
                        retVal = false;
                        errors.Add(Strings.AssemblyInstructionForThisRuleNoLongerExists);
                    }

                    if (bomAction.TargetPartID > 0 && bomAction.TargetPart == null)
                    {
                        retVal = false;
                        errors.Add(Strings.AssemblyPartForThisRuleNoLongerExists);
                    }

                    if (bomAction.TargetPartInstrID > 0 && bomAction.TargetPartInstr == null)
                    {
                        retVal = false;
                        errors.Add(Strings.PartInstructionForThisRuleNoLongerExists);
                    }

                    if (bomAction.VirtualFunctionID > 0)
                    {
                        bool found = false;
                        // The function list is cached per rule type in the wrapper, so many rules
                        // of one type cause a single fetch.
                        foreach (var kv in dataAccess.GetBOMVirtualFunctionNames(SourceRuleDef.RuleType))
                        {
                            // The virtual function list stores IDs as text in the pair's Value, so
                            // the ID is compared as a string.
                            if (kv.Value == bomAction.VirtualFunctionID.ToString())
                            {
                                found = true;
                                break;
                            }
                        }

                        if (!found)
                        {
                            retVal = false;
                            errors.Add(Strings.VirtualFunctionForThisRuleNoLongerAvailable);
                        }
                    }

                    if (bomAction.LookupTable != null && bomAction.LookupTable.Columns != null && bomAction.LookupTable.Columns.Count > 0)
                    {
                        bool containsMullColumns = false;

                        // The scan stops at the first mull-related column, because one such column
                        // is enough to require a Mull target type.
                        foreach(var col in bomAction.LookupTable.Columns)
                        {
                            if(col.ColumnType==RuleLookupColumnTypes.Mull || col.ColumnType==RuleLookupColumnTypes.MullPosition
                                || col.ColumnType == RuleLookupColumnTypes.MullOption || col.ColumnType == RuleLookupColumnTypes.MullOrientation
                                || col.ColumnType == RuleLookupColumnTypes.MullType || col.ColumnType == RuleLookupColumnTypes.MullTreatment)
                            {
                                containsMullColumns = true;
                                break;
                            }
                        }

                        // Mull-type lookup columns need a rule whose BOM target is Mull.
                        if(containsMullColumns && BOMHelperFunctions.GetBOMRuleTargetType(SourceRuleDef.RuleType) != BOMRuleTargetTypesFlags.Mull)
                        {
                            retVal = false;
                            errors.Add(Strings.LookupTableForThisRuleContainsMullColumnButThisRuleIsNotMullType);
                        }
                    }
                }
                else
                {
                    if (RuleDefinition.IsPricingRule(SourceRuleDef.RuleType))
                    {
                        // ActionInformation must be a PricingRuleAction for pricing rule types.
                        // Each reference whose ID is positive but whose object is still null,
                        // after ValidateRule tried to load it, gets its own message.
                        var pricingAction = SourceRuleDef.ActionInformation as PricingRuleAction;

                        if (pricingAction.TargetPriceModID > 0 && pricingAction.TargetPriceMod == null)
                        {
                            retVal = false;
                            errors.Add(Strings.PriceModUsedAsTargetForRuleNoLongerExists);
                        }

                        if (pricingAction.ValuePriceModID > 0 && pricingAction.ValuePriceMod == null)
                        {
                            retVal = false;
                            errors.Add(Strings.PriceModForRuleNoLongerExists);
                        }

                        if (pricingAction.ValuePricingVariableID > 0 && pricingAction.ValuePricingVariable == null)
                        {
                            retVal = false;
                            errors.Add(Strings.PricingVariableForRuleNoLongerExists);
                        }

                        if (pricingAction.ValuePricingLookupID > 0 && pricingAction.ValuePricingLookup == null)
                        {
                            retVal = false;
                            errors.Add(Strings.PricingTableForRuleNoLongerExists);
                        }

                        // A custom action is needed either because the action runs custom code or
                        // because an ID was set.
                        if (pricingAction.Action == SRActions.PricingExecuteCustomCode || pricingAction.CustomActionFunctionID > 0)
                        {
                            if (pricingAction.CustomAction == null)
                            {
                                retVal = false;
                                errors.Add(Strings.CustomActionFunctionForRuleNoLongerExists);
                            }
                        }

                        // CustomValueFunctionID is nullable. GetValueOrDefault turns null into 0,
                        // which counts as no function.
                        if (pricingAction.CustomValueFunction == null && pricingAction.CustomValueFunctionID.GetValueOrDefault() > 0)
                        {
                            retVal = false;
                            errors.Add(Strings.CustomValueFunctionForRuleNoLongerExists);
                        }

                        // Discount and promotion names must appear in the available-discount set,
                        // matched exactly. A whitespace-only name is not checked at all.
                        if (!string.IsNullOrWhiteSpace(pricingAction.DiscountName))
                        {
                            if (availableDiscounts == null)
                            {
                                availableDiscounts = dataAccess.GetAvailableDiscounts();
                            }

                            if (!availableDiscounts.Contains(pricingAction.DiscountName))
                            {
                                retVal = false;
                                errors.Add(Strings.DiscountLookupForRuleNoLongerExists);
                            }
                        }

                        if (!string.IsNullOrWhiteSpace(pricingAction.PromotionDiscountName))
                        {
                            if (availableDiscounts == null)
                            {
                                availableDiscounts = dataAccess.GetAvailableDiscounts();
                            }

                            if (!availableDiscounts.Contains(pricingAction.PromotionDiscountName))
                            {
                                retVal = false;
                                errors.Add(Strings.DiscountForPromotionLookupForRuleNoLongerExists);
                            }
                        }

                        // The SumCatalogList variable may only target a price mod outside the
                        // CalculationList category whose type is PerWrapping. The category test
                        // comes first, so only one of the two errors is reported.
                        if (pricingAction.ValueStandardPricingVariable == StandardCalculations.SumCatalogList
                            && pricingAction.TargetPriceMod != null)
                        {
                            if (pricingAction.TargetPriceMod.Category == PriceModCategory.CalculationList)
                            {
                                retVal = false;
                                errors.Add(Strings.SumCatalogListPriceVariableUsedOnPriceModNotDiscountOrPromoCategory);
                            }
                            else if (pricingAction.TargetPriceMod.Type != PriceModTypes.PerWrapping)
                            {
                                retVal = false;
                                errors.Add(Strings.SumCatalogListPriceVariableUsedOnPriceModNotTypePerWrapping);
                            }
                        }
                    }
                    else if (LimitationRuleHelper.IsLimitationRule(SourceRuleDef.RuleType))
                    {
                        var castedAction = SourceRuleDef.ActionInformation as LimitationRuleAction;

                        // Without a custom action function, a target question is required unless
                        // the rule is reentry validation or the action is Disable or Enable. With
                        // a function ID, the function object must be loaded.
                        if (SourceRuleDef.ActionInformation.CustomActionFunctionID == 0)
                        {
                            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                            {
                                // Grille targets, question-group-only targets and targets with a
                                // question or dimension ID are accepted. A target with both IDs
                                // empty fails.
                                if (SourceRuleDef.ActionInformation.TargetQuestion.Type != SimpleRuleQuestionTypes.GrillePattern
                                    && SourceRuleDef.ActionInformation.TargetQuestion.Type != SimpleRuleQuestionTypes.GrilleApp
                                    && SourceRuleDef.ActionInformation.TargetQuestion.QuestionID == Guid.Empty
                                    && SourceRuleDef.ActionInformation.TargetQuestion.DimensionID == Guid.Empty
                                    && !SourceRuleDef.ActionInformation.TargetQuestion.QuestionGroupOnly)
                                {
                                    retVal = false;
                                    errors.Add(Strings.QuestionForRuleNoLongerExists);
                                }
                            }
                            else
                            {
                                // Reentry validation and Disable/Enable actions are allowed to
                                // have no target question.
                                if (SourceRuleDef.RuleType != SimpleRuleTypes.ReentryValidation
                                    && SourceRuleDef.ActionInformation.Action != SRActions.Disable
                                    && SourceRuleDef.ActionInformation.Action != SRActions.Enable)
                                {
                                    retVal = false;
                                    errors.Add(Strings.NoTargetQuestionForLimitationRule);
                                }
                            }
                        }
                        else
                        {
                            if (SourceRuleDef.ActionInformation.CustomAction == null)
                            {
                                retVal = false;
                                errors.Add(Strings.CustomActionFunctionForLimitationRuleNoLongerExists);
                            }
                        }

                        // Only the main condition's custom condition function is checked here. The
                        // condition loop further down checks every condition in the flat list.
                        if (SourceRuleDef.ConditionInformation != null && SourceRuleDef.ConditionInformation.CustomConditionFunctionID != 0 &&
                            SourceRuleDef.ConditionInformation.CustomConditionFunction == null)
                        {
                            retVal = false;
                            errors.Add(Strings.CustomConditionFunctionForLimitationRuleNoLongerExists);
                        }

                        // A limitation rule needs either a display message or a lookup table that
                        // supplies one.
                        if (string.IsNullOrEmpty(castedAction.DisplayMessage) && castedAction.RuleLookupTableID == 0)
                        {
                            retVal = false;
                            errors.Add(Strings.MustSpecifyDisplayMessageForLimitationRule);
                        }
                    }
                    else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
                    {
                        // Display-property override rules check their target by kind. Answer
                        // overrides need a question group, except for grille application answers,
                        // and a question; grille overrides need the grille source to exist.
                        if (SourceRuleDef.ActionInformation.CustomActionFunctionID == 0)
                        {
                            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                            {
                                if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideAnswerRule(SourceRuleDef.RuleType))
                                {
                                    if (!(DisplayPropertyOverrideRuleHelper.IsGrilleApplicationAnswersDisplayPropertyOverride(SourceRuleDef.RuleType))
                                        && SourceRuleDef.ActionInformation.TargetQuestion.GroupID == Guid.Empty)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.QuestionGroupForRuleNoLongerExists);
                                    }

                                    if (SourceRuleDef.ActionInformation.TargetQuestion.QuestionID == Guid.Empty
                                        && !(SourceRuleDef.ActionInformation.TargetQuestion.QuestionGroupOnly))
                                    {
                                        retVal = false;
                                        errors.Add(Strings.QuestionForRuleNoLongerExists);
                                    }
                                }
                                else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
                                {
                                    if (SourceRuleDef.ActionInformation.TargetQuestion.SourceMissing)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.GrilleAppOrPatternForRuleNoLongerExists);
                                    }
                                }
                            }
                            else
                            {
                                if (SourceRuleDef.ActionInformation.Action != SRActions.Disable
                                    && SourceRuleDef.ActionInformation.Action != SRActions.Enable)
                                {
                                    retVal = false;
                                    errors.Add(Strings.NoTargetObjectInstantiatedOnSimpleRule);
                                }
                            }
                        }
                        else
                        {
                            // With a custom function ID set, only that function's presence is
                            // checked, not the target question.
                            if (SourceRuleDef.ActionInformation.CustomActionFunctionID > 0 && SourceRuleDef.ActionInformation.CustomAction == null)
                            {
                                retVal = false;
                                errors.Add(Strings.CustomActionFunctionForRuleNoLongerExists);
                            }
                        }

                        //Validate that the question or dimension exists in a selected lookup table
                        if (SourceRuleDef.ActionInformation.RuleLookup != null)
                        {
                            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
                            {
                                RuleLookupColumnTypes eTargetColumnType = RuleLookupColumnTypes.Unknown;
                                if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                                {
                                    switch (SourceRuleDef.ActionInformation.TargetQuestion.Type)
                                    {
                                        case SimpleRuleQuestionTypes.GrilleApp:
                                            eTargetColumnType = RuleLookupColumnTypes.GrilleApp;
                                            break;
                                        case SimpleRuleQuestionTypes.GrillePattern:
                                            eTargetColumnType = RuleLookupColumnTypes.GrillePattern;
                                            break;
                                    }
                                }

                                // A grille override with a lookup table needs a column of the
                                // matching grille type. A target that is neither grille app nor
                                // grille pattern always fails this check.
                                if (eTargetColumnType == RuleLookupColumnTypes.Unknown || !SourceRuleDef.ActionInformation.RuleLookup.Columns.Any(c => c.ColumnType == eTargetColumnType))
                                {
                                    retVal = false;
                                    errors.Add(Strings.GrilleAppOrGrillePatternColumnNotFoundInLookupTable);
                                }
                            }
                            else
                            {
                                // For answer overrides, the table must have a column whose
                                // question matches both the target's group name and its question
                                // name. TargetQuestion is read here without a null check.
                                string QuestionName = SourceRuleDef.ActionInformation.TargetQuestion.QuestionName;
                                string GroupName = SourceRuleDef.ActionInformation.TargetQuestion.GroupName;

                                if (SourceRuleDef.ActionInformation.RuleLookup.Columns.Where(c => c.SRQ.GroupName == GroupName && c.SRQ.QuestionName == QuestionName).Count() == 0)
                                {
                                    retVal = false;
                                    errors.Add(String.Format(Strings.ColumnNotFoundInLookupTable, QuestionName, SourceRuleDef.ActionInformation.RuleLookup.ID));
                                }

                            }

                        }
                    }
                    else
                    {
                        switch (SourceRuleDef.RuleType)
                        {
                            case SimpleRuleTypes.WindowQuestionVisibility:
                            case SimpleRuleTypes.WrappingQuestionVisibility:
                            case SimpleRuleTypes.GrilleQuestionVisibility:
                            case SimpleRuleTypes.WindowQuestionValue:
                            case SimpleRuleTypes.WrappingQuestionValue:
                            case SimpleRuleTypes.GrilleQuestionValue:
                                // For question visibility and value rules without a custom
                                // function, the target question needs a group ID (grille question
                                // types excepted) and a question ID unless it is group-only.
                                if (SourceRuleDef.ActionInformation.CustomActionFunctionID == 0)
                                {
                                    // A show action driven by a lookup table is allowed without a
                                    // target group or question.
                                    if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0 && SourceRuleDef.ActionInformation.Action == SRActions.QAShow)
                                    {
                                        // this is okay as the show action will apply to all objects in the answer group(s)
                                    }
                                    else
                                    {
                                        if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                                        {
                                            // Grille question rules are not checked for a question
                                            // group. Other question rules need a group ID.
                                            if (SourceRuleDef.ActionInformation.TargetQuestion.GroupID == Guid.Empty
                                                && SourceRuleDef.RuleType != SimpleRuleTypes.GrilleQuestionVisibility
                                                && SourceRuleDef.RuleType != SimpleRuleTypes.GrilleQuestionValue)
                                            {
                                                retVal = false;
                                                errors.Add(Strings.QuestionGroupForRuleNoLongerExists);
                                            }

                                            if (SourceRuleDef.ActionInformation.TargetQuestion.QuestionID == Guid.Empty
                                                && !(SourceRuleDef.ActionInformation.TargetQuestion.QuestionGroupOnly))
                                            {
                                                retVal = false;
                                                errors.Add(Strings.QuestionForRuleNoLongerExists);
                                            }
                                        }
                                        else
                                        {
                                            if (SourceRuleDef.ActionInformation.Action != SRActions.Disable
                                                && SourceRuleDef.ActionInformation.Action != SRActions.Enable)
                                            {
                                                retVal = false;
                                                errors.Add(Strings.NoTargetObjectInstantiatedOnSimpleRule);
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    if (SourceRuleDef.ActionInformation.CustomActionFunctionID > 0 && SourceRuleDef.ActionInformation.CustomAction == null)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.CustomActionFunctionForRuleNoLongerExists);
                                    }
                                }
                                break;
                            case SimpleRuleTypes.GrilleVisibility:
                                // Grille visibility relies on SourceMissing, which is set when the
                                // grille app or pattern was loaded, rather than on checking IDs.
                                if (SourceRuleDef.ActionInformation.CustomActionFunctionID == 0)
                                {
                                    if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                                    {
                                        if (SourceRuleDef.ActionInformation.TargetQuestion.SourceMissing)
                                        {
                                            retVal = false;
                                            errors.Add(Strings.GrilleAppOrPatternForRuleNoLongerExists);
                                        }
                                    }
                                    else
                                    {
                                        if (SourceRuleDef.ActionInformation.Action != SRActions.Disable
                                            && SourceRuleDef.ActionInformation.Action != SRActions.Enable)
                                        {
                                            retVal = false;
                                            errors.Add(Strings.NoTargetObjectInstantiatedOnSimpleRule);
                                        }
                                    }
                                }
                                else
                                {
                                    if (SourceRuleDef.ActionInformation.CustomActionFunctionID > 0 && SourceRuleDef.ActionInformation.CustomAction == null)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.CustomActionFunctionForRuleNoLongerExists);
                                    }
                                }
                                break;
                            // Both grille application default types report a missing target
                            // through SourceMissing with the same grille app message.
                            case SimpleRuleTypes.WindowQuestionDefaultGrilleApplication:
                                if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                                {
                                    if (SourceRuleDef.ActionInformation.TargetQuestion.SourceMissing)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.GrilleAppForRuleNoLongerExists);
                                    }
                                }
                                else
                                {
                                    if (SourceRuleDef.ActionInformation.Action != SRActions.Disable
                                        && SourceRuleDef.ActionInformation.Action != SRActions.Enable)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.NoTargetObjectInstantiatedOnSimpleRule);
                                    }
                                }
                                break;
                            case SimpleRuleTypes.GrilleQuestionDefaultGrilleApplication:
                                if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                                {
                                    if (SourceRuleDef.ActionInformation.TargetQuestion.SourceMissing)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.GrilleAppForRuleNoLongerExists);
                                    }
                                }
                                else
                                {
                                    if (SourceRuleDef.ActionInformation.Action != SRActions.Disable
                                        && SourceRuleDef.ActionInformation.Action != SRActions.Enable)
                                    {
                                        retVal = false;
                                        errors.Add(Strings.NoTargetObjectInstantiatedOnSimpleRule);
                                    }
                                }
                                break;
                            case SimpleRuleTypes.NFRC:
                                // Only a set action without a lookup table is checked, and only
                                // for Unknown columns or columns shown as a dropdown. ValidateRule
                                // has created TargetQuestion if it was missing.
                                if (SourceRuleDef.ActionInformation.Action == SRActions.QABOMSet)
                                {
                                    if (SourceRuleDef.ActionInformation.RuleLookup == null)
                                    {
                                        TormeVex.NFRCFields nfrcField = (TormeVex.NFRCFields)SourceRuleDef.ActionInformation.TargetQuestion.GenericIntID;
                                        if (nfrcField == NFRCFields.Unknown || NFRCConfigurationValue.NFRCFieldUsesDropdown(nfrcField))
                                        {
                                            int iID;
                                            string sValue;

                                            string idString = SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                                            string valueString = SourceRuleDef.ActionInformation.TargetQuestion.AnswerName;

                                            // When the ID and value text are equal, the value was
                                            // stored without a separate ID, so 0 is used as the
                                            // ID. Otherwise a numeric answer name is taken as the
                                            // ID.
                                            if (String.Equals(idString, valueString))
                                            {
                                                iID = 0;
                                                sValue = valueString;
                                            }
                                            else
                                            {
                                                sValue = idString;
                                                if (nfrcField == NFRCFields.Unknown || !Int32.TryParse(valueString, out iID))
                                                    iID = 0;
                                            }
                                            // Example: AnswerValue "Clear" with AnswerName "12"
                                            // checks ID 12 with value Clear. Equal texts "Clear"
                                            // and "Clear" check ID 0 with Clear. The result is
                                            // cached per column, ID and value.
                                            if (!dataAccess.ValidateThatNFRCValueExists(nfrcField, iID, sValue))
                                            {
                                                retVal = false;
                                                errors.Add(Strings.ValueAssignedForRuleNoLongerExists);
                                            }

                                            // With a positive ID, a known row that has this ID but
                                            // different text is also an error, because the stored
                                            // description no longer matches.
                                            if (iID > 0)
                                            {
                                                //Pull all of the unique values for this field from the database
                                                var possibleValues = dataAccess.LoadUniqueNFRCValues(nfrcField);
                                                if (possibleValues.Count > 0)
                                                {
                                                    //Check for a mismatch between the ID and the string
                                                    if (possibleValues.Where(x => x.ID == iID && x.Value != sValue).Any())
                                                    {
                                                        retVal = false;
                                                        errors.Add(Strings.ValueAssgiedByRuleDescriptionMismatch);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                break;
                            case SimpleRuleTypes.DrawingParametric:
                            case SimpleRuleTypes.DrawingParameter:
                                // Both drawing rule types share the custom value function check
                                // through the common ADrawingRuleAction base.
                                var cast = SourceRuleDef.ActionInformation as ADrawingRuleAction;
                                if (cast.CustomValueFunctionID != 0 && cast.CustomValueFunction == null)
                                {
                                    retVal = false;
                                    errors.Add(Strings.CustomValueFunctionForRuleNoLongerExists);
                                }

                                // The parameter target is checked only when the rule has an action
                                // for scripting. Either a drawing parameter or a lookup table is
                                // required, depending on ParameterLookupTableID.
                                if (SourceRuleDef.RuleType == SimpleRuleTypes.DrawingParameter && SourceRuleDef.HasActionForScripting)
                                {
                                    var castParameter = cast as SetParameterValueDrawingRuleAction;
                                    if (castParameter.ParameterLookupTableID == 0)
                                    {
                                        if (castParameter.DrawingParameter == null)
                                        {
                                            retVal = false;
                                            errors.Add(Strings.TargetDrawingParameterForRuleNoLongerExists);
                                        }
                                    }
                                    else
                                    {
                                        if (castParameter.ParameterLookupTable == null)
                                        {
                                            retVal = false;
                                            errors.Add(Strings.DrawingParameterLookupTableForRuleNoLongerExists);
                                        }
                                    }
                                }
                                break;
                            case SimpleRuleTypes.QuestionSetStep:
                                // A step rule needs a step set ID, and that ID must appear among
                                // the cached step set names. The missing ID is shown in the
                                // message.
                                if (!SourceRuleDef.ActionInformation.StepSetID.HasValue)
                                {
                                    retVal = false;
                                    errors.Add(Strings.NoStepsAssignedForRule);
                                }
                                else
                                {
                                    bool found = false;
                                    var stepSetID = SourceRuleDef.ActionInformation.StepSetID.Value;
                                    foreach (var kv in dataAccess.GetStepSetNames())
                                    {
                                        if (kv.Value == stepSetID)
                                        {
                                            found = true;
                                            break;
                                        }
                                    }

                                    if (!found)
                                    {
                                        retVal = false;
                                        errors.Add(string.Format(Strings.StepsAssignedForRuleDoNotExist, stepSetID));
                                    }
                                }
                                break;
                        }
                    }
                }

                // Validate lookup table
                if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0)
                {
                    // A lookup table ID needs a loaded table whose ID is positive.
                    if (SourceRuleDef.ActionInformation.RuleLookup == null || SourceRuleDef.ActionInformation.RuleLookup.ID <= 0)
                    {
                        retVal = false;
                        errors.Add(Strings.LookupTableForRuleNoLongerExists);
                    }
                }
            }

            // Validate Q&A rule conditions
            foreach (SimpleRule conditionRule in SourceRuleDef.AllConditionsAsFlatList)
            {
                if (conditionRule.Source != null)
                {
                    // Window and wrapping question conditions need a group ID and, unless
                    // group-only, a question ID. Grille app and pattern conditions rely on
                    // SourceMissing instead.
                    switch (conditionRule.Source.Type)
                    {
                        case SimpleRuleQuestionTypes.WindowQuestion:
                        case SimpleRuleQuestionTypes.WrappingQuestion:
                        case SimpleRuleQuestionTypes.GrilleQuestion:
                            // Grille questions do not need a question group, so only window and
                            // wrapping questions are checked for one.
                            if (conditionRule.Source.GroupID == Guid.Empty && conditionRule.Source.Type != SimpleRuleQuestionTypes.GrilleQuestion)
                            {
                                retVal = false;
                                errors.Add(Strings.QuestionGroupForQuestionUsedInConditionNoLongerExists);
                            }

                            if (conditionRule.Source.QuestionID == Guid.Empty
                                && !(conditionRule.Source.QuestionGroupOnly))
                            {
                                retVal = false;
                                errors.Add(Strings.QuestionUsedInConditionNoLongerExists);
                            }
                            break;
                        case SimpleRuleQuestionTypes.GrilleApp:
                            if (conditionRule.Source.SourceMissing)
                            {
                                retVal = false;
                                errors.Add(Strings.GrilleAppUsedInConditionNoLongerExists);
                            }
                            break;
                        case SimpleRuleQuestionTypes.GrillePattern:
                            if (conditionRule.Source.SourceMissing)
                            {
                                retVal = false;
                                errors.Add(Strings.GrillePatternUsedInConditionNoLongerExists);
                            }
                            break;
                    }
                }

                // A non-zero custom condition function ID with no loaded function is reported once
                // for every condition that has it.
                if (conditionRule.CustomConditionFunctionID != 0 &&
                    conditionRule.CustomConditionFunction == null)
                {
                    retVal = false;
                    errors.Add(Strings.CustomConditionFunctionForRuleNoLongerExists);
                }

                // The PK grouping lookup goes through the cache, so many conditions that name the
                // same group cause only one data access call.
                if (conditionRule.PKClientGroupingID > 0
                    && dataAccess.GetPKClientGroupingByID(conditionRule.PKClientGroupingID) == null)
                {
                    retVal = false;
                    errors.Add(Strings.PKClientGroupingUsedInRulesConditionNoLongerExists);
                }

                // Discount and promotion conditions share one message, and both use the discount
                // set loaded once per call.
                if (!string.IsNullOrWhiteSpace(conditionRule.DiscountForCondition))
                {
                    if (availableDiscounts == null)
                    {
                        availableDiscounts = dataAccess.GetAvailableDiscounts();
                    }

                    if (!availableDiscounts.Contains(conditionRule.DiscountForCondition))
                    {
                        retVal = false;
                        errors.Add(Strings.DiscountUsedInRulesConditionNoLongerExists);
                    }
                }

                if (!string.IsNullOrWhiteSpace(conditionRule.PromotionDiscountForCondition))
                {
                    if (availableDiscounts == null)
                    {
                        availableDiscounts = dataAccess.GetAvailableDiscounts();
                    }

                    if (!availableDiscounts.Contains(conditionRule.PromotionDiscountForCondition))
                    {
                        retVal = false;
                        errors.Add(Strings.DiscountUsedInRulesConditionNoLongerExists);
                    }
                }
            }

            // Pricing Groups validation (mostly on the groups, not individual rules)
            if (SourceRuleDef.IsGroup && SourceRuleDef.RuleType == SimpleRuleTypes.Pricing)
            {
                // A pricing group with its own condition must declare a price mod type. Every
                // sub-group must match that type, and every direct rule's target mod must match it
                // when a type is set. Each kind of mismatch is reported at most once, because the
                // loop stops at the first one.
                if (SourceRuleDef.ConditionInformation != null && SourceRuleDef.PriceModType == PriceModTypes.None)
                {
                    retVal = false;
                    errors.Add(Strings.PriceModeTypeRequiredForPricingGroups);
                }

                foreach (var subRule in SourceRuleDef.SubRules)
                {
                    // If it's a group, make sure it has the same pricing mod type as the parent
                    // only check subgroups
                    // do not check subrules
                    // subrules can apply to all discounts
                    if (subRule.IsGroup)
                    {
                        // A sub-group must have exactly the parent's type, including None.
                        if (subRule.PriceModType != SourceRuleDef.PriceModType)
                        {
                            retVal = false;
                            errors.Add(Strings.SubgroupDoesNotHaveSamePricingModifierType);
                            // The break leaves the loop at the first mismatch of either kind, so
                            // at most one of the two mismatch messages is added per group.
                            break;
                        }
                    }
                    else
                    {
                        // Direct rules in a pricing group are cast to PricingRuleAction. A rule
                        // whose target mod is not loaded passes this check, as does any rule when
                        // the group's type is None.
                        PricingRuleAction ruleAction = subRule.ActionInformation as PricingRuleAction;

                        if (ruleAction.TargetPriceMod != null &&
                            SourceRuleDef.PriceModType != PriceModTypes.None &&
                           ruleAction.TargetPriceMod.Type != SourceRuleDef.PriceModType)
                        {
                            retVal = false;
                            errors.Add(Strings.ChildRuleActsOnPricingModifierOfDifferentTypeFromGroup);
                            break;
                        }
                    }
                }
            }

            Errors = errors.ToArray();

            return retVal;
        }

        /// <summary>
        /// Convenience overload for callers that only need to know whether warnings exist.
        /// </summary>
        public static bool RuleHasWarnings(RuleDefinition SourceRuleDef)
        {
            string[] dummy;

            return RuleHasWarnings(SourceRuleDef, out dummy);
        }

        /// <summary>
        /// Warnings come only from flags set when the target question and the condition sources
        /// were loaded. No data access is made.
        /// </summary>
        public static bool RuleHasWarnings(RuleDefinition SourceRuleDef, out string[] warningMessage)
        {
            var retVal = false;
            var warning = new List<string>();

            // Check for warnings with Q&A rule target
            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                if (SourceRuleDef.ActionInformation.TargetQuestion.WarningOnLookup)
                {
                    retVal = true;
                    warning.Add(Strings.WarningsGeneratedDuringLoadingOfRulesTargetInformation + Environment.NewLine + SourceRuleDef.ActionInformation.TargetQuestion.LookupWarningMessage);
                }
            }

            foreach (SimpleRule conditionRule in SourceRuleDef.AllConditionsAsFlatList)
            {
                // Check for warnings with Q&A rule conditions
                if (conditionRule.Source != null)
                {
                    if (conditionRule.Source.WarningOnLookup)
                    {
                        retVal = true;
                        warning.Add(Strings.WarningsGeneratedDuringLoadingOfRulesSourceInformation + Environment.NewLine + conditionRule.Source.LookupWarningMessage);
                    }
                }
            }

            warningMessage = warning.ToArray();
            return retVal;
        }

        /// <summary>
        /// Builds one rule's message text: errors first, then warnings when includeWarnings is set,
        /// one message per line with no line break before the first. hasErrors is true only when
        /// IsRuleValid failed, so a report can be non-empty while hasErrors is false.
        /// </summary>
        public static string GenerateErrorReport(RuleDefinition sourceRuleDef, bool includeWarnings, RuleValidationDataAccessWrapper dataAccess, out bool hasErrors)
        {
            var errorReport = new StringBuilder();

            hasErrors = false;

            string[] ruleErrors;

            if (!IsRuleValid(sourceRuleDef, out ruleErrors, dataAccess))
            {
                foreach (string ruleError in ruleErrors)
                {
                    if (errorReport.Length != 0)
                        errorReport.AppendLine();

                    errorReport.Append(ruleError);
                }

                hasErrors = true;
            }

            // ruleErrors is reused for the warning array, since the error messages are already in
            // the report by this point.
            if (includeWarnings && RuleHasWarnings(sourceRuleDef, out ruleErrors))
            {
                foreach (string ruleWarning in ruleErrors)
                {
                    if (errorReport.Length != 0)
                        errorReport.AppendLine();

                    errorReport.Append(ruleWarning);
                }
            }

            return errorReport.ToString();
        }

        /// <summary>
        /// Walks a rule list and every sub-rule list recursively. Each rule's report is added to
        /// errorReport under a header built from the rule ID and the group name or description.
        /// Rules with an empty report add nothing and are not counted.
        /// </summary>
        public static void GenerateErrorReport(IEnumerable<RuleDefinition> sourceRuleDefs, ErrorReport errorReport, bool disabledParent, RuleValidationDataAccessWrapper dataAccess)
        {
            foreach (var sourceRuleDef in sourceRuleDefs)
            {
                bool hasErrors;

                string ruleReport = GenerateErrorReport(sourceRuleDef, true, dataAccess, out hasErrors);

                if (ruleReport.Length > 0)
                {
                    // A rule's report goes to warnings when the rule or a parent is disabled, or
                    // when it has only warnings. Errors in disabled rules are not counted as
                    // errors.
                    if (sourceRuleDef.Disabled || disabledParent || !hasErrors)
                    {
                        errorReport.NumberOfWarnings++;

                        StringBuilder warningMessage = errorReport.WarningMessage;
                        if (warningMessage.Length != 0)
                            warningMessage.AppendLine();

                        // Groups are identified by GroupName and rules by their stored
                        // Description. Disabled items get their own header format strings.
                        if (sourceRuleDef.IsGroup)
                        {
                            if (sourceRuleDef.Disabled || disabledParent)
                                warningMessage.AppendFormat(Strings.WarningReportHeaderForDisabledGroup, sourceRuleDef.RuleID, sourceRuleDef.GroupName);
                            else
                                warningMessage.AppendFormat(Strings.WarningReportHeaderForActiveGroup, sourceRuleDef.RuleID, sourceRuleDef.GroupName);
                        }
                        else
                        {
                            if (sourceRuleDef.Disabled || disabledParent)
                                warningMessage.AppendFormat(Strings.WarningReportHeaderForDisabledRule, sourceRuleDef.RuleID, sourceRuleDef.Description);
                            else
                                warningMessage.AppendFormat(Strings.WarningReportHeaderForActiveRule, sourceRuleDef.RuleID, sourceRuleDef.Description);
                        }

                        // The header and the report each end with a line break. The AppendLine at
                        // the start of the next entry therefore leaves a blank line between
                        // entries.
                        warningMessage.AppendLine();
                        warningMessage.AppendLine(ruleReport);
                    }
                    else
                    {
                        errorReport.NumberOfErrors++;

                        StringBuilder errorMessage = errorReport.ErrorMessage;
                        if (errorMessage.Length != 0)
                            errorMessage.AppendLine();

                        if (sourceRuleDef.IsGroup)
                            errorMessage.AppendFormat(Strings.ErrorReportHeaderForGroup, sourceRuleDef.RuleID, sourceRuleDef.GroupName);
                        else
                            errorMessage.AppendFormat(Strings.ErrorReportHeaderForRule, sourceRuleDef.RuleID, sourceRuleDef.Description);

                        errorMessage.AppendLine();
                        errorMessage.AppendLine(ruleReport);
                    }
                }

                // SubRules must be non-null even for plain rules, because Count is read on every
                // rule.
                if (sourceRuleDef.SubRules.Count > 0)
                {
                    // Sub-rules inherit the disabled state of their parents, so a whole disabled
                    // branch reports only warnings.
                    GenerateErrorReport(sourceRuleDef.SubRules, errorReport, sourceRuleDef.Disabled || disabledParent, dataAccess);
                }
            }
        }

        /// <summary>
        /// Writes the error section, then the warning section, each with a header and a blank line
        /// before its messages. A single item uses the singular header, and more than one uses the
        /// count format. An empty report gives an empty string.
        /// </summary>
        public static string FormatErrorReportMessage(ErrorReport report)
        {
            var writer = new StringBuilder();
            if (report.NumberOfErrors > 0)
            {
                // A single error or warning uses its own header instead of a count.
                if (report.NumberOfErrors > 1)
                    writer.AppendFormat(Strings.NumberOfErrorsHeader, report.NumberOfErrors);
                else
                    writer.Append(Strings.NumberOfErrorsHeaderSingle);

                writer.AppendLine().AppendLine();
                writer.Append(report.ErrorMessage);
            }

            if (report.NumberOfWarnings > 0)
            {
                // A line break separates the warning section from the error text when both exist.
                if (report.NumberOfErrors > 0)
                    writer.AppendLine();

                if (report.NumberOfWarnings > 1)
                    writer.AppendFormat(Strings.NumberOfWarningsHeader, report.NumberOfWarnings);
                else
                    writer.Append(Strings.NumberOfWarningsHeaderSingle);

                writer.AppendLine().AppendLine();
                writer.Append(report.WarningMessage);
            }

            return writer.ToString();
        }

        /// <summary>
        /// An empty list is returned for NFRC fields that do not use a dropdown.
        /// </summary>
        public static List<NFRCConfigurationValue> LoadUniqueNFRCValues(TormeVex.NFRCFields NFRCColumn, IEditorDataAccess dataAccess)
        {
            List<NFRCConfigurationValue> rv = new List<NFRCConfigurationValue>();
            // Only dropdown fields fetch values. Any other field returns the new empty list.
            if (NFRCConfigurationValue.NFRCFieldUsesDropdown(NFRCColumn))
            {
                rv = dataAccess.GetNFRCConfigurationValues(NFRCColumn);
            }
            return rv;
        }

        #endregion

        /// <summary>
        /// Validates every enabled rule type before scripts are generated. Progress and results are
        /// sent to addMessage as they happen. The return value is null when no rule type had
        /// errors, and otherwise the formatted text of the most recent failing type; with
        /// stopOnFirstError set, that text is returned at once.
        /// </summary>
        public static string RunErrorChecking(GenerateScriptOptions options, ScriptGenerationParameters scriptGenerationParameters, BOMSupportRecords bomSupportRecords, Action<string> addMessage, bool stopOnFirstError, IEditorDataAccess dataAccess)
        {
            string errorMessage = null;
            string testingErrorMessage = null;

            // One cache wrapper serves the whole run, so data fetched for one rule type or price
            // book is reused by all later ones.
            var ruleDataAccess = new RuleValidationDataAccessWrapper(dataAccess);

            {
                addMessage(Strings.RunningPreTestingOfGeneratedScripts);
                addMessage("");

                // Rule types are tested in the order they are added by the option checks below.
                var allRuleTypes = new List<SimpleRuleTypes>();

                if (options.GenerateWindowGrilleQAFilters)
                {
                    allRuleTypes.Add(SimpleRuleTypes.WindowQuestionVisibility);
                    allRuleTypes.Add(SimpleRuleTypes.WindowQuestionValue);
                    allRuleTypes.Add(SimpleRuleTypes.GrilleQuestionVisibility);
                    allRuleTypes.Add(SimpleRuleTypes.GrilleQuestionValue);
                }

                if (options.GenerateWindowGrilleQADefaults)
                {
                    allRuleTypes.Add(SimpleRuleTypes.WindowQuestionDefault);
                    allRuleTypes.Add(SimpleRuleTypes.GrilleQuestionDefault);
                }

                if (options.GeneratePKLibrary120Scripts)
                {
                    allRuleTypes.Add(SimpleRuleTypes.ProductFamily);
                    allRuleTypes.Add(SimpleRuleTypes.NFRC);

                    // Step rules join the list only when the parameters also allow steps rules, in
                    // addition to the library option.
                    if (scriptGenerationParameters.ValidVersionForStepsRules)
                    {
                        allRuleTypes.Add(SimpleRuleTypes.QuestionSetStep);
                    }
                }

                if (options.GenerateWrapQAFilters)
                {
                    allRuleTypes.Add(SimpleRuleTypes.WrappingQuestionVisibility);
                    allRuleTypes.Add(SimpleRuleTypes.WrappingQuestionValue);

                    // The answer drop-down override types are tested only with the wrap filter
                    // option, and only when the parameters allow answer display property
                    // overrides.
                    if (scriptGenerationParameters.ValidVersionForAnswerDisplayPropertyOverrides)
                    {
                        allRuleTypes.Add(SimpleRuleTypes.QuestionAnswerDropDown);
                        allRuleTypes.Add(SimpleRuleTypes.QuestionAnswerDropDownImages);
                        allRuleTypes.Add(SimpleRuleTypes.QuestionAnswerDropDownDescriptions);
                        allRuleTypes.Add(SimpleRuleTypes.QuestionAnswerDropDownFullDescriptions);
                    }
                }

                if (options.GenerateAllDrawing)
                {
                    allRuleTypes.Add(SimpleRuleTypes.DrawingParametric);
                    allRuleTypes.Add(SimpleRuleTypes.DrawingParameter);
                    allRuleTypes.Add(SimpleRuleTypes.DetailDrawingAssignment);
                }

                if (options.GenerateLimitations)
                {
                    allRuleTypes.Add(SimpleRuleTypes.LimitationRule);
                    allRuleTypes.Add(SimpleRuleTypes.LimitationRuleInt);
                    allRuleTypes.Add(SimpleRuleTypes.LimitationRuleDouble);
                    allRuleTypes.Add(SimpleRuleTypes.ReentryValidation);
                }

                if (options.GenerateAllBOM)
                {
                    // The BOM rule types available depend on the standard version in the
                    // parameters; GetAvailableBOMRuleTypes picks them.
                    allRuleTypes.AddRange(GetAvailableBOMRuleTypes(scriptGenerationParameters.StandardPKVersion));
                }

                foreach (var ruleType in allRuleTypes)
                {
                    // Each rule type gets its own heading, localized through the
                    // PKToolsBusinessLogic resources. All of its rules for bomSupportRecords are
                    // loaded and validated together.
                    addMessage(string.Format(Strings.TestingRuleType, EnumUIStaticLibrary.GetLocalizedName(ruleType, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager)));
                    // With stopOnFirstError, the first rule type that has errors ends the run.
                    // Otherwise the last error message found is returned. Null means no errors.
                    if (!ValidateRuleLists(dataAccess.GetFullRules(ruleType, bomSupportRecords), out testingErrorMessage, ruleDataAccess))
                    {
                        addMessage(testingErrorMessage);
                        errorMessage = testingErrorMessage;
                        if (stopOnFirstError)
                        {
                            return errorMessage;
                        }
                    }
                    else if (testingErrorMessage.Length > 0)
                    {
                        addMessage(testingErrorMessage);
                    }
                    else
                    {
                        addMessage(Strings.OK);
                    }
                    addMessage(string.Empty);
                }

                if (options.GenerateAllPricing)
                {
                    // The list is reused for the two pricing types, which are tested separately
                    // for each price book.
                    allRuleTypes.Clear();
                    allRuleTypes.Add(SimpleRuleTypes.Pricing);
                    allRuleTypes.Add(SimpleRuleTypes.DynamicPricingLookupValue);
                    // Pricing rules are per price book, so every book is validated separately.
                    foreach (var priceBookID in dataAccess.GetPriceBookNames())
                    {
                        // The heading shows the price book's ID rather than its name.
                        addMessage(string.Format(Strings.TestingPricingRulesForPriceBook, priceBookID.ID));
                        foreach (var ruleType in allRuleTypes)
                        {
                            addMessage(string.Format(Strings.TestingRuleType, EnumUIStaticLibrary.GetLocalizedName(ruleType, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager)));
                            var rules = dataAccess.GetFullRules(ruleType, priceBookID.ID, -1, null);
                            // The single list is wrapped in a one-item list because
                            // ValidateRuleLists takes a list of lists.
                            if (!ValidateRuleLists(new List<RuleDefinitionList> { rules }, out testingErrorMessage, ruleDataAccess))
                            {
                                addMessage(testingErrorMessage);
                                errorMessage = testingErrorMessage;
                                if (stopOnFirstError)
                                {
                                    return errorMessage;
                                }
                            }
                            else if (testingErrorMessage.Length > 0)
                            {
                                addMessage(testingErrorMessage);
                            }
                            else
                            {
                                addMessage(Strings.OK);
                            }
                            addMessage(string.Empty);
                        }
                    }
                }

                addMessage(Strings.PreTestingOfGeneratedScriptsComplete);
            }

            return errorMessage;
        }

        /// <summary>
        /// Runs ValidateRule on every rule, builds one ErrorReport over all the lists and formats
        /// it. errorMessage is always set, and is empty when there are neither errors nor warnings.
        /// </summary>
        static bool ValidateRuleLists(List<RuleDefinitionList> ruleLists, out string errorMessage, RuleValidationDataAccessWrapper dataAccess)
        {
            foreach (var ruleList in ruleLists)
            {
                foreach (var rule in ruleList)
                {
                    // All rules are filled in and normalised first, then all reports are
                    // generated. A rule's report can depend on data filled in for other rules in
                    // the list.
                    ValidateRule(rule, dataAccess);
                }
            }

            var errorReport = new ErrorReport();
            foreach (var ruleList in ruleLists)
            {
                // Top-level rules start with disabledParent set to false. The disabled state is
                // passed down from there.
                GenerateErrorReport(ruleList, errorReport, false, dataAccess);
            }

            errorMessage = FormatErrorReportMessage(errorReport);

            // Only errors decide the result. Warnings show up only in the message text.
            return errorReport.NumberOfErrors == 0;
        }

        /// <summary>
        /// Gets the available BOM rule types based on the passed in SPK version.
        /// </summary>
        /// <param name="standardPKVersion">The Standard PK version.</param>
        /// <returns></returns>
        public static List<SimpleRuleTypes> GetAvailableBOMRuleTypes(Version standardPKVersion)
        {
            List<SimpleRuleTypes> availableRuleTypes = new List<SimpleRuleTypes>();

            bool is35005OrNewer = false;

            if (standardPKVersion != null)
            {
                // VersionGreaterThanOrEqualTo compares the version against the first threshold
                // literal. Meeting it adds the Mull target below.
                is35005OrNewer = standardPKVersion.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText("3.5.1013.0"));
            }

            // The UnitIntegrationID category is included only when the given version is at least
            // the second threshold. A null version leaves out both it and the Mull target.
            bool is3510OrNewer = standardPKVersion != null && standardPKVersion.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText("3.5.1015.0"));

            // Assembly and Part targets are always included, whatever the version.
            BOMRuleTargetTypesFlags flags = BOMRuleTargetTypesFlags.Assembly | BOMRuleTargetTypesFlags.Part;

            if (is35005OrNewer)
            {
                flags = flags | BOMRuleTargetTypesFlags.Mull;
            }

            foreach (SimpleRuleTypes ruleType in BOMHelperFunctions.GetBOMSimpleRuleTypes(true, true, flags))
            {
                // Every rule type from the helper is kept, except UnitIntegrationID ones when the
                // second threshold is not met.
                if (is3510OrNewer || BOMHelperFunctions.GetBOMRuleCategory(ruleType) != BOMRuleCategories.UnitIntegrationID)
                {
                    availableRuleTypes.Add(ruleType);
                }
            }

            return availableRuleTypes;
        }

        /// <summary>
        /// Builds the NFRC target column choices as pairs of each field's integer value and its
        /// label, in the order GetNFRCFieldsForTargetDropdown returns them.
        /// </summary>
        public static IEnumerable<KeyValuePair<int, string>> GetNFRCColumns(NFRCFields? CurrentValue, NFRCConfiguration NFRCConfiguration, bool UsingDynamicNFRCRatingsTable)
        {
            var retVal = new List<KeyValuePair<int, string>>();
            var AvailableCols = NFRCConfigurationValue.GetNFRCFieldsForTargetDropdown();
            foreach (var Field in AvailableCols)
            {
                // A field that is not allowed in new rules is skipped. If it is allowed, it is
                // added to the list. When a current value is supplied and equals the field, the
                // field is still added so an existing rule keeps its column.
                if (!NFRCConfigurationValue.NFRCFieldAllowedInNewRules(Field, NFRCConfiguration, UsingDynamicNFRCRatingsTable))
                {
                    if (!CurrentValue.HasValue || CurrentValue.Value != Field)
                    {
                        continue;
                    }
                }
                {
                    var fieldValue = Field.ToString();
                    string displayName = fieldValue;
                    // The same ExtraCode naming rule is used here as in the NFRC action
                    // description, so the dropdown labels match the rule text.
                    if (fieldValue.StartsWith("ExtraCode"))
                    {
                        int extraCodeNumber = Int32.Parse(fieldValue.Substring("ExtraCode".Length));
                        // As in the NFRC action text, ExtraCodeDisplayNames must have an entry for
                        // the parsed number. An empty name keeps the enum name, so ExtraCode2 with
                        // no configured name stays "ExtraCode2".
                        string extraCodeName = NFRCConfiguration.ExtraCodeDisplayNames[extraCodeNumber];
                        if (!string.IsNullOrEmpty(extraCodeName))
                        {
                            displayName = extraCodeName + " (Extra Code " + extraCodeNumber.ToString() + ")";
                        }
                    }
                    // The key is the enum's integer value, which is how NFRC rules store the
                    // column in GenericIntID.
                    var newKV = new KeyValuePair<int, string>((int)Field, displayName);
                    retVal.Add(newKV);
                }
            }
            return retVal;
        }

        /// <summary>
        /// These are the configurator contexts that are hidden in the web UI.
        /// </summary>
        public static IEnumerable<WebConfiguratorContext> EnumerateHiddenWebConfiguratorContexts()
        {
            // This is an iterator: the two contexts are yielded again each time the sequence is
            // enumerated, and nothing is stored between enumerations.
            yield return WebConfiguratorContext.WebQuoting;
            yield return WebConfiguratorContext.ProductSelection;
        }
    }
}
