using System.Collections.Generic;

namespace WeltaRiaEditor
{
	/// <summary>
	/// The rule definition class is used by the new rule storage structure to hold whatever rule information the rule needs.  This serves as
	/// the base for more specific information that each rule type may need.  This class is intended to serve as the generic shuttle
	/// between the UI and the Business Logic.
	///
	/// Once the UI has finished editing the rule, it should place ALL of the required information into this object.  Once this has been filled,
	/// it will be returned to the Business Logic, where it will verify that all required information has been returned to it.  When this
	/// object is returned to the Business Logic, it should remain in a type-agnostic state.  All logic should be performed in the Business Logic layer.
	/// </summary>
	public class RuleDefinition
	{
		/// <summary>
		/// Base constructor for RuleDefinition.  IDs are initialized to -1, which signifies that this is a new rule, and not
		/// one that has been saved in the database yet.
		/// </summary>
		public RuleDefinition()
		{
			// A RuleID of -1 marks a rule not yet saved; code that decides between insert and
			// update depends on this value.
			this.RuleID = -1;
			this.RuleListID = -1;
			this.RuleOrder = -1;
			this.ParentID = -1;
			this.PriceBookID = -1;
			this.ParametricID = -1;
			this.Disabled = false;
			this.SplitPoint = -1;
			// SubRules always starts as an empty list so callers such as GetRuleCount and
			// AssociatePricingRecords can read SubRules.Count without a null check.
			this.SubRules = new RuleDefinitionList();
		}
		/// <summary>
		/// Unique ID to track this rule.
		/// </summary>
		public int RuleID
		{
			set;
			get;
		}
		/// <summary>
		/// ID of the Parametric that owns this rule.
		/// </summary>
		public int? RuleListID
		{
			set;
			get;
		}
		/// <summary>
		/// Type of rule
		/// </summary>
		public SimpleRuleTypes RuleType
		{
			set;
			get;
		}
		/// <summary>
		/// Indicates whether this rule is a group header.  Group headers are used in the UI.
		/// </summary>
		public bool IsGroup
		{
			set;
			get;
		}
		/// <summary>
		/// Order that this rule will processed, relative to other rules.
		/// </summary>
		public decimal RuleOrder
		{
			set;
			get;
		}
		/// <summary>
		/// The ID of the parent rule, if this is a subordinate rule.
		/// </summary>
		public int ParentID
		{
			set;
			get;
		}
		/// <summary>
		/// The description of the rule.
		/// </summary>
		public string Description
		{
			set;
			get;
		}
		/// <summary>
		/// The PriceBook that this rule belongs to (not set for Configuration, Drawing, or Limitation rules).
		/// </summary>
		public int PriceBookID
		{
			set;
			get;
		}
		/// <summary>
		/// ParametricID this Rule belongs to
		/// </summary>
		public int ParametricID
		{
			set;
			get;
		}
		/// <summary>
		/// Signifies whether rule is disabled (and should not be evaluated).
		/// </summary>
		public bool Disabled
		{
			set;
			get;
		}
		/// <summary>
		/// The action information.
		/// </summary>
		public ActionInformation ActionInformation
		{
			set;
			get;
		}
		/// <summary>
		/// The condition information (what questions/dimensions get tested when and how).
		/// </summary>
		public SimpleRule ConditionInformation
		{
			set;
			get;
		}
		/// <summary>
		/// Any subordinate rules attached to this one.
		/// </summary>
		public RuleDefinitionList SubRules
		{
			set;
			get;
		}
		/// <summary>
		/// Whether Full Part Number validation has to be performed when green button is clicked.
		/// </summary>          
		public int ValidateFullPartNumber
		{
			set;
			get;
		}
		/// <summary>
		/// Simple helper function to return the tree of individual conditions (represented as simple rules) on this rule.
		/// </summary>
		public List<SimpleRule> AllConditionsAsFlatList
		{
			get
			{
				// The order is innermost first: each ANDed condition under an OR branch, then that
				// OR branch, then top-level ANDed conditions, and the root condition last. A
				// condition's target filter always comes right before the condition itself.
				List<SimpleRule> lAllRules = new List<SimpleRule>();

				// When there is no condition the result is an empty list, never null.
				if (this.ConditionInformation != null)
				{
					foreach (SimpleRule oORRule in this.ConditionInformation.OrRules)
					{
						foreach (SimpleRule oANDedRule in oORRule.AndedRules)
						{
							if (oANDedRule.ConditionTargetFilterRule != null)
							{
								lAllRules.Add(oANDedRule.ConditionTargetFilterRule);
							}

							lAllRules.Add(oANDedRule);
						}

						if (oORRule.ConditionTargetFilterRule != null)
						{
							lAllRules.Add(oORRule.ConditionTargetFilterRule);
						}

						lAllRules.Add(oORRule);
					}

					foreach (SimpleRule oANDedRule in this.ConditionInformation.AndedRules)
					{
						if (oANDedRule.ConditionTargetFilterRule != null)
						{
							lAllRules.Add(oANDedRule.ConditionTargetFilterRule);
						}

						lAllRules.Add(oANDedRule);
					}

					if (this.ConditionInformation.ConditionTargetFilterRule != null)
					{
						lAllRules.Add(this.ConditionInformation.ConditionTargetFilterRule);
					}

					lAllRules.Add(this.ConditionInformation);
				}

				return lAllRules;
			}
		}

		/// <summary>
		/// Temp name value.  If this rule is a group, then this will hold the name of the group.  We do not
		/// want to store group names in the database, so this is a temp holding place for the duration
		/// of the edit session.
		/// </summary>
		public string GroupName
		{
			set;
			get;
		}
		public int SplitPoint
		{
			set;
			get;
		}

		/// <summary>
		/// Returns the price mod type of this rule.
		/// </summary>
		public PriceModTypes PriceModType
		{
			set;
			get;
		}

		/// <summary>
		/// If this rule has an action and that action pertains to a price mod, this property will return the price mod type of that action.
		/// Otherwise, it will return the regular PriceModType for this rule.
		/// </summary>
		public PriceModTypes PriceModTypeForGroupOrAction
		{
			get
			{
				// The action's price mod type wins only when the action is a pricing action with a
				// resolved TargetPriceMod. Otherwise the rule's own PriceModType is returned.
				PricingRuleAction lAction = this.ActionInformation as PricingRuleAction;
				if (lAction != null && lAction.TargetPriceMod != null)
				{
					return lAction.TargetPriceMod.Type;
				}

				return this.PriceModType;
			}
		}

		/// <summary>
		/// Indicates whether this rule contains a true action for scripting purposes; group headers or empty actions will return false.
		/// </summary>
		public bool HasActionForScripting
		{
			// A RuleActionID of -1 is the constructor default for an action, so an unsaved or
			// blank action does not count for scripting.
			get { return !this.IsGroup && this.ActionInformation != null && this.ActionInformation.RuleActionID != -1; }
		}

		/// <summary>
		/// Determines whether this rule shares an equivalent condition with the passed
		/// in rule.
		/// </summary>
		/// <param name="RuleToCompare">Rule to compare our condition against</param>
		/// <returns>True if both rules have equivalent conditions</returns>
		public bool SameCondition(RuleDefinition RuleToCompare)
		{
			bool lCompareResult = false;

			// A null rule to compare always gives false. If only one side has a condition the
			// result is also false.
			if (RuleToCompare != null)
			{
				// Both have null conditions
				if ((RuleToCompare.ConditionInformation == null) && (this.ConditionInformation == null))
				{
					lCompareResult = true;
				}
				// Verify that the conditions match
				else if ((RuleToCompare.ConditionInformation != null) && (this.ConditionInformation != null))
				{
					SimpleRule lConditionInformation = this.ConditionInformation as SimpleRule;
					SimpleRule lConditionCompare = RuleToCompare.ConditionInformation as SimpleRule;

					lCompareResult = lConditionInformation.SameCondition(lConditionCompare);
				}
			}

			return lCompareResult;
		}

		/// <summary>
		/// This method estimates the lines of script that will be generated by this rule. In short, 
		/// the result is a count of the conditions(plus some lines per condition to handle the embedded
		/// calcs) plus the group/resource plus some set lines per rules.
		/// </summary>
		public int EstimateLinesOfScript()
		{
			int conditionLines = 0;

			if (this.ConditionInformation != null)
			{
				// Worked example: a root with 2 OR branches, each holding 1 ANDed condition, and
				// no filters, flattens to 5 conditions. One custom calculation adds 7, the OR
				// branches add 2 × 2, and a non-group rule adds 6 + 3, giving 5 + 7 + 4 + 9 = 25.
				List<SimpleRule> conditions = this.AllConditionsAsFlatList;

				conditionLines = conditions.Count;

				foreach (SimpleRule condition in conditions)
				{
					// A condition that uses both a custom function and a custom calculation adds
					// 14 lines.
					if (condition.CustomConditionFunctionID != 0)
					{
						conditionLines += 7;
					}
					if (condition.CustomCalculation != null)
					{
						conditionLines += 7;
					}
				}

				if (this.ConditionInformation.OrRules != null)
				{
					conditionLines += (this.ConditionInformation.OrRules.Count * 2);
				}
			}

			// A group header is estimated at 1 header line and a rule at 6. Both get 3 footer
			// lines.
			int ruleHeaderLines = this.IsGroup ? 1 : 6;
			int ruleFooterLines = 3;

			return conditionLines + ruleHeaderLines + ruleFooterLines;
		}

		/// <summary>
		/// Copies all of the information from the passed in RuleDefinition.
		/// </summary>
		/// <param name="SourceObject">Source object to copy</param>
		public void DeepCopy(RuleDefinition SourceObject)
		{
			this.Description = SourceObject.Description;
			this.IsGroup = SourceObject.IsGroup;
			this.ParametricID = SourceObject.ParametricID;
			this.ParentID = SourceObject.ParentID;
			this.PriceBookID = SourceObject.PriceBookID;
			this.RuleListID = SourceObject.RuleListID;
			this.RuleType = SourceObject.RuleType;
			this.Disabled = SourceObject.Disabled;

			// GroupName is copied only when the source is a group; for a non-group target, any
			// existing GroupName stays as it was.
			if (this.IsGroup)
			{
				this.GroupName = SourceObject.GroupName;
			}
			this.ValidateFullPartNumber = SourceObject.ValidateFullPartNumber;
			this.PriceModType = SourceObject.PriceModType;
			// Each concrete action type is tested before the base type, so the copy keeps the
			// source's runtime type. A new subclass needs its own branch, or it falls through to a
			// plain ActionInformation.
			if (SourceObject.ActionInformation is PricingRuleAction)
			{
				PricingRuleAction action = new PricingRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else if (SourceObject.ActionInformation is SetParameterValueDrawingRuleAction)
			{
				SetParameterValueDrawingRuleAction action = new SetParameterValueDrawingRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else if (SourceObject.ActionInformation is SetParametricDrawingRuleAction)
			{
				SetParametricDrawingRuleAction action = new SetParametricDrawingRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else if (SourceObject.ActionInformation is DetailDrawingDrawingRuleAction)
			{
				DetailDrawingDrawingRuleAction action = new DetailDrawingDrawingRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else if (SourceObject.ActionInformation is BOMRuleAction)
			{
				BOMRuleAction action = new BOMRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else if (SourceObject.ActionInformation is LimitationRuleAction)
			{
				LimitationRuleAction action = new LimitationRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else if (SourceObject.ActionInformation is EntryDoorRuleAction)
			{
				EntryDoorRuleAction action = new EntryDoorRuleAction();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}
			else
			{
				ActionInformation action = new ActionInformation();
				action.DeepCopy(SourceObject.ActionInformation);
				this.ActionInformation = action;
			}

			// With a null source condition, the existing ConditionInformation is left in place
			// rather than cleared. SubRules, RuleID and RuleOrder are never copied.
			if (SourceObject.ConditionInformation != null)
			{
				this.ConditionInformation = new SimpleRule();
				this.ConditionInformation.DeepCopy(SourceObject.ConditionInformation);
			}
		}

		/// <summary>
		/// Returns any new, blank rule, of the type specified.
		/// </summary>
		/// <param name="ruleType">Type of rule to create.</param>
		/// <returns>New RuleDefinition</returns>
		public static RuleDefinition ReturnNewBlankRule(SimpleRuleTypes ruleType)
		{
			RuleDefinition newRule = new RuleDefinition();
			newRule.RuleType = ruleType;
			newRule.ActionInformation = RuleDefinition.ReturnNewBlankRuleAction(ruleType);
			return newRule;
		}

		/// <summary>
		/// Returns the a new blank action for the specified rule type.
		/// </summary>
		/// <param name="ruleType">Type of rule to create.</param>
		/// <returns>New Rule Action</returns>
		public static ActionInformation ReturnNewBlankRuleAction(SimpleRuleTypes ruleType)
		{
			// The order of these tests decides which action a type gets when it matches more than
			// one test. BOM types are checked first.
			if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType))
			{
				return new BOMRuleAction();
			}
			else if (IsPricingRule(ruleType))
			{
				return new PricingRuleAction();
			}
			else if (LimitationRuleHelper.IsLimitationRule(ruleType))
			{
				return new LimitationRuleAction();
			}
			else if (ruleType == SimpleRuleTypes.SwitchDrawingParametric)
			{
				return new SetParametricDrawingRuleAction();
			}
			else if (ruleType == SimpleRuleTypes.SetDrawingParameterValue)
			{
				return new SetParameterValueDrawingRuleAction();
			}
			else if (ruleType == SimpleRuleTypes.DetailDrawing)
			{
				return new DetailDrawingDrawingRuleAction();
			}
			else if (ruleType == SimpleRuleTypes.EntryDoorGlassImageLocation || ruleType == SimpleRuleTypes.SwitchEntryDoorGroup)
			{
				return new EntryDoorRuleAction();
			}
			else
			{
				return new ActionInformation();
			}
		}

		/// <summary>
		/// Returns a boolean representing whether the specified SimpleRuleType is for a pricing rule.
		/// </summary>
		/// <param name="ruleType">Rule type to test.</param>
		/// <returns>True if rule is a pricing rule type.</returns>
		public static bool IsPricingRule(SimpleRuleTypes ruleType)
		{
			switch (ruleType)
			{
				case SimpleRuleTypes.Pricing:
				case SimpleRuleTypes.NFRC:
				{
					return true;
				}
				default:
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Returns a boolean representing whether the specified SimpleRuleType is for a drawing rule.
		/// </summary>
		/// <param name="SourceType">Rule type to test.</param>
		/// <returns>True if Sourcetype is a drawing rule</returns>
		public static bool IsDrawingRule(SimpleRuleTypes SourceType)
		{
			if (SourceType == SimpleRuleTypes.SwitchDrawingParametric
				|| SourceType == SimpleRuleTypes.SetDrawingParameterValue
				|| SourceType == SimpleRuleTypes.DetailDrawing)
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Returns a boolean representing whether the specified SimpleRuleType is for a Q&amp;A Setting rule.
		/// </summary>
		public static bool IsQASettingRule(SimpleRuleTypes SourceType)
		{
			switch (SourceType)
			{
				case SimpleRuleTypes.WindowQASetting:
				case SimpleRuleTypes.WrappingQASetting:
				case SimpleRuleTypes.GrilleAppQASetting:
				{
					return true;
				}
				default:
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Returns a boolean representing whether the specified SimpleRuleType supports Custom Calculations as Conditions.
		/// </summary>
		public static bool RuleTypeSupportsCustomCalculationConditions(SimpleRuleTypes RuleType)
		{
			bool lReturnValue = false;

			// Limitation, drawing, BOM and display-property-override types are accepted by whole
			// family. The switch lists single types that belong to none of those families.
			if (LimitationRuleHelper.IsLimitationRule(RuleType)
				|| IsDrawingRule(RuleType)
				|| BOMHelperFunctions.IsBOMSimpleRuleType(RuleType)
				|| DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(RuleType))
			{
				lReturnValue = true;
			}
			else
			{
				switch (RuleType)
				{
					case SimpleRuleTypes.WindowQAFilter:
					case SimpleRuleTypes.WrappingQAFilter:
					case SimpleRuleTypes.WindowQADefault:
					case SimpleRuleTypes.WindowTransform:
					case SimpleRuleTypes.WrappingQADefault:
					case SimpleRuleTypes.GrilleAppQAFilter:
					case SimpleRuleTypes.GrilleAppQADefault:
					case SimpleRuleTypes.GrilleAppAndPatternFilter:
					case SimpleRuleTypes.WindowQASetting:
					case SimpleRuleTypes.WrappingQASetting:
					case SimpleRuleTypes.GrilleAppQASetting:
					case SimpleRuleTypes.Steps:
					{
						lReturnValue = true;
						break;
					}
				}
			}

			return lReturnValue;
		}

		public static bool RuleTypeSupportsCustomCalculationLookupTables(SimpleRuleTypes RuleType)
		{
			bool lReturnValue = false;

			switch (RuleType)
			{
				case SimpleRuleTypes.WindowQAFilter:
				case SimpleRuleTypes.WrappingQAFilter:
				case SimpleRuleTypes.GrilleAppQAFilter:
				case SimpleRuleTypes.Pricing:
				case SimpleRuleTypes.WindowLimitation:
				case SimpleRuleTypes.WindowSetLimitation:
				case SimpleRuleTypes.WrappingLimitation:
				case SimpleRuleTypes.ConfigurationLimitation:
				case SimpleRuleTypes.WindowQASetting:
				case SimpleRuleTypes.WrappingQASetting:
				case SimpleRuleTypes.GrilleAppQASetting:
				case SimpleRuleTypes.NFRC:
				{
					lReturnValue = true;
					break;
				}
			}

			return lReturnValue;
		}

		/// <summary>
		/// This function will match the actions and the SRPriceMod records up with the 
		/// correct user-entered information from the customer's database.
		/// </summary>
		/// <param name="RuleDefs">List of rule definitions to work with</param>
		/// <param name="lPriceMods">List of price mod definitions to work with</param>
		public static void AssociatePricingRecords(RuleDefinitionList RuleDefs, PriceModList lPriceMods, CustomCalculationList lVariables, RuleLookupList lLookups)
		{
			// Loop through all of the rules
			foreach (RuleDefinition oRule in RuleDefs)
			{
				if (oRule.ActionInformation as PricingRuleAction != null)
				{
					PricingRuleAction oAction = oRule.ActionInformation as PricingRuleAction;

					// An ID of 0 means no link, and the matching reference is left untouched. A
					// lookup that finds nothing assigns whatever FindByID returns for a missing
					// ID.
					if (oAction.TargetPriceModID != 0)
					{
						// Use the user's
						// information if it is available.
						oAction.TargetPriceMod = lPriceMods.FindByID(oAction.TargetPriceModID);
					}

					if (oAction.ValuePriceModID != 0)
					{
						// Use the user's
						// information if it is available.
						oAction.ValuePriceMod = lPriceMods.FindByID(oAction.ValuePriceModID);
					}

					if (oAction.ValuePricingVariableID != 0)
					{
						oAction.ValuePricingVariable = lVariables.FindByID(oAction.ValuePricingVariableID);
					}

					if (oAction.ValuePricingLookupID != 0)
					{
						oAction.ValuePricingLookup = lLookups.FindByID(oAction.ValuePricingLookupID);
					}
				}

				// Subordinate rules are resolved recursively, so every depth is linked against the
				// same lists.
				if (oRule.SubRules.Count > 0)
				{
					AssociatePricingRecords(oRule.SubRules, lPriceMods, lVariables, lLookups);
				}
			}
		}
	}
}
