namespace WeltaRiaEditor
{
    /// <summary>
    /// Holds the target and value sources of one pricing rule action. The mod, lookup, variable and
    /// function references sit beside their IDs, and both are kept so the object can be used before
    /// or after the references are resolved.
    /// </summary>
    public class PricingRuleAction : ActionInformation
    {
        public int PriceBookID;
        public int TargetPriceModID;
        public PriceMod TargetPriceMod;
        public PriceModProperties TargetPriceModProperty;
        public int TargetPriceBookID;
        public int ValuePriceModID;
        public PriceMod ValuePriceMod;
        public PriceModProperties ValuePriceModProperty;
        public StandardCalculations ValueStandardPricingVariable;
        public int ValuePricingVariableID;
        public CustomCalculation ValuePricingVariable;
        public int ValuePricingLookupID;
        public RuleLookup ValuePricingLookup;
        public double Adder;
        public bool MultiplierExists;
        public double Multiplier;
        public RoundingDirectionsApplication RoundingDirection;
        public double RoundingPrecision;
        public int? CustomValueFunctionID { get; set; }
        public CustomFunction CustomValueFunction;
        public int PricingRuleActionID;
        /// <summary>
        /// The name of the discount that contains the discount percentage to apply.
        /// </summary>
        public string DiscountName { get; set; }

        /// <summary>
        /// The default discount value to use if none is specified.
        /// </summary>
        public double DiscountDefaultValue { get; set; } 

        #region Promotion Variables
        /// <summary>
        /// The name of the promotion discount that contains the discount percentage to apply.
        /// </summary>
        public string PromotionDiscountName { get; set; }

        /// <summary>
        /// The default discount value to use if none is specified.
        /// </summary>
        public double PromotionDefaultValue { get; set; } 

        /// <summary>
        /// Determines how multiple discounts of the same type that fit into a promotion
        /// will be applied.
        /// </summary>
        public PromotionMultipleDiscountOptions MultipleDiscountOption { get; set; } 
        #endregion

        public PricingRuleAction()
        {
        }

        /// <summary>
        /// Copy everything except pricing rule action ID which is the 
        /// unique id of record
        /// </summary>
        /// <param name="SourceObject">The source object.</param>
        public override void Copy(ActionInformation SourceObject)
        {
            // base.Copy runs DeepCopy, which takes the source's ID, so this action's ID is put back.
            int iPricingRuleActionID = this.PricingRuleActionID;
            base.Copy(SourceObject);
            this.PricingRuleActionID = iPricingRuleActionID;

            var pSource = SourceObject as PricingRuleAction;
            this.PriceBookID = pSource.PriceBookID;
            this.TargetPriceModID = pSource.TargetPriceModID;
            // Object fields such as this one are assigned by reference, so the copy shares the
            // source's PriceMod, lookup and function instances.
            this.TargetPriceMod = pSource.TargetPriceMod;
            this.TargetPriceBookID = pSource.TargetPriceBookID;
            this.ValuePriceModID = pSource.ValuePriceModID;
            this.ValuePriceMod = pSource.ValuePriceMod;
            this.ValueStandardPricingVariable = pSource.ValueStandardPricingVariable;
            this.ValuePricingVariableID = pSource.ValuePricingVariableID;
            this.ValuePricingVariable = pSource.ValuePricingVariable;
            this.ValuePricingLookupID = pSource.ValuePricingLookupID;
            this.ValuePricingLookup = pSource.ValuePricingLookup;
            this.Adder = pSource.Adder;
            this.MultiplierExists = pSource.MultiplierExists;
            this.Multiplier = pSource.Multiplier;
            this.RoundingDirection = pSource.RoundingDirection;
            this.RoundingPrecision = pSource.RoundingPrecision;
            this.CustomValueFunctionID = pSource.CustomValueFunctionID;
            this.CustomValueFunction = pSource.CustomValueFunction;
            this.TargetPriceModProperty = pSource.TargetPriceModProperty;
            this.ValuePriceModProperty = pSource.ValuePriceModProperty;
            this.DiscountName = pSource.DiscountName;
            this.DiscountDefaultValue = pSource.DiscountDefaultValue;
            this.PromotionDiscountName = pSource.PromotionDiscountName;
            this.PromotionDefaultValue = pSource.PromotionDefaultValue;
            this.MultipleDiscountOption = pSource.MultipleDiscountOption;
        }

        /// <summary>
        /// Copy all details of the pricing rule action into this rule action
        /// from the other source pricing rule action
        /// </summary>
        /// <param name="SourceObject">Source object</param>
        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);

            var pSource = SourceObject as PricingRuleAction; 
            this.PriceBookID = pSource.PriceBookID;
            this.TargetPriceModID = pSource.TargetPriceModID;
            this.TargetPriceMod = pSource.TargetPriceMod;
            this.TargetPriceBookID = pSource.TargetPriceBookID;
            this.ValuePriceModID = pSource.ValuePriceModID;
            this.ValuePriceMod = pSource.ValuePriceMod;
            this.ValueStandardPricingVariable = pSource.ValueStandardPricingVariable;
            this.ValuePricingVariableID = pSource.ValuePricingVariableID;
            this.ValuePricingVariable = pSource.ValuePricingVariable;
            this.ValuePricingLookupID = pSource.ValuePricingLookupID;
            this.ValuePricingLookup = pSource.ValuePricingLookup;
            this.Adder = pSource.Adder;
            this.MultiplierExists = pSource.MultiplierExists;
            this.Multiplier = pSource.Multiplier;
            this.RoundingDirection = pSource.RoundingDirection;
            this.RoundingPrecision = pSource.RoundingPrecision;
            this.CustomValueFunctionID = pSource.CustomValueFunctionID;
            this.CustomValueFunction = pSource.CustomValueFunction;
            this.TargetPriceModProperty = pSource.TargetPriceModProperty;
            this.ValuePriceModProperty = pSource.ValuePriceModProperty;
            this.DiscountName = pSource.DiscountName;
            this.DiscountDefaultValue = pSource.DiscountDefaultValue;
            this.PromotionDiscountName = pSource.PromotionDiscountName;
            this.PromotionDefaultValue = pSource.PromotionDefaultValue;
            this.MultipleDiscountOption = pSource.MultipleDiscountOption;
            this.PricingRuleActionID = pSource.PricingRuleActionID;
        }
    }
}
