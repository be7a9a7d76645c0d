/*
 * Defines the condition settings of a simple rule, where each rule attribute carries a
 * ConditionTypes comparison operator, with a default preset, a default check, field-by-field
 * comparison and copying. It also reads per-value descriptor attributes from an enum, turns
 * numeric comparison operators into English phrases, and lists the value-modification labels
 * offered for pricing and BOM rules. SimpleRuleList is a list of rules that builds up lookup error
 * messages and raises an event for each one. CustomFunction maps each rule type to the custom
 * function kinds it accepts for actions, conditions and values, checking BOM types first, then
 * limitation types, then display property override types, then single rule types.
 * CustomFunctionList and StepSetList are int-keyed dictionaries of CustomFunction and StepSet
 * entries.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using WeltaRiaEditor.Logging;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Holds one ConditionTypes operator per rule attribute plus an int ID. Any new condition
    /// property has to be added by hand to the constructor, GetDefault, IsDefault, SameCondition,
    /// Copy and DeepCopy, because each of them names every property one by one.
    /// </summary>
    public class SimpleRuleConditionDesignations
    {
        /// <summary>
        /// Sentinel ID for an instance that has not been given one; iID starts with this value and
        /// nothing in this class checks it.
        /// </summary>
        public const int UNSET_ID = -1;

        /// <summary>
        /// The object initializer runs after the parameterless constructor, so the three Target
        /// conditions, which are not listed here, keep the Equal value the constructor gives them.
        /// The result therefore has every condition set to Equal, IsDefault returns true for it,
        /// and its ID is still UNSET_ID.
        /// </summary>
        public static SimpleRuleConditionDesignations GetDefault()
        {
            return new SimpleRuleConditionDesignations()
            {
                SeriesCondition = ConditionTypes.Equal,
                ProductTypeCondition = ConditionTypes.Equal,
                ShapeCondition = ConditionTypes.Equal,
                BaseProductTypeCondition = ConditionTypes.Equal,
                SubUnitTypeCondition = ConditionTypes.Equal,
                ProductConfigurationCondition = ConditionTypes.Equal,
                WindowLocationCondition = ConditionTypes.Equal,
                ShapeGroupCondition = ConditionTypes.Equal,
                CustomSizingCondition = ConditionTypes.Equal,
                CustomConditionCondition = ConditionTypes.Equal,
                SubUnitNameCondition = ConditionTypes.Equal,
                SourceQuestionCondition = ConditionTypes.Equal,
                QuoteEffectiveDateCondition = ConditionTypes.Equal,
                MullLengthCondition = ConditionTypes.Equal,
                MullThicknessCondition = ConditionTypes.Equal,
                MullOptionCondition = ConditionTypes.Equal,
                MullOrientationCondition = ConditionTypes.Equal,
                MullTypeCondition = ConditionTypes.Equal,
                ProductGroupCondition = ConditionTypes.Equal,
                WrappingWidthCondition = ConditionTypes.Equal,
                WrappingHeightCondition = ConditionTypes.Equal,
                WindowGroupWidthCondition = ConditionTypes.Equal,
                WindowGroupHeightCondition = ConditionTypes.Equal,
                CheckManufacturerUserCondition = ConditionTypes.Equal,
                CustomCalculationCondition = ConditionTypes.Equal,
                ClientCondition = ConditionTypes.Equal,
                ClientGroupingTypeCondition = ConditionTypes.Equal,
                PKClientGroupingCondition = ConditionTypes.Equal,
                ConfiguratorContextCondition = ConditionTypes.Equal,
                LookRowCondition = ConditionTypes.Equal,
                ParentCultureCondition = ConditionTypes.Equal,
                ActionCodeCondition = ConditionTypes.Equal,
                DiscountCondition= ConditionTypes.Equal,
                PromotionCondition = ConditionTypes.Equal,
                DetailDrawingCondition = ConditionTypes.Equal
            };
        }

        private int iID = UNSET_ID;
       
        /// <summary>
        /// Most attribute conditions start as NotSpecified, but QuoteEffectiveDateCondition, the
        /// Target, wrapping, window group, client and later conditions start as Equal. Because
        /// SeriesCondition starts as NotSpecified, a newly constructed instance reports IsDefault
        /// as false; use GetDefault to get the all-Equal preset.
        /// </summary>
        public SimpleRuleConditionDesignations()
        {
            this.SeriesCondition = ConditionTypes.NotSpecified;
            this.ProductTypeCondition = ConditionTypes.NotSpecified;
            this.ShapeCondition = ConditionTypes.NotSpecified;
            this.BaseProductTypeCondition = ConditionTypes.NotSpecified;
            this.SubUnitTypeCondition = ConditionTypes.NotSpecified;
            this.ProductConfigurationCondition = ConditionTypes.NotSpecified;
            this.WindowLocationCondition = ConditionTypes.NotSpecified;
            this.ShapeGroupCondition = ConditionTypes.NotSpecified;

            this.CustomSizingCondition = ConditionTypes.NotSpecified;
            this.CustomConditionCondition = ConditionTypes.NotSpecified;
            this.SubUnitNameCondition = ConditionTypes.NotSpecified;
            this.SourceQuestionCondition = ConditionTypes.NotSpecified;
            this.QuoteEffectiveDateCondition = ConditionTypes.Equal;
            this.MullThicknessCondition = ConditionTypes.NotSpecified;
            this.MullLengthCondition = ConditionTypes.NotSpecified;
            this.MullOptionCondition = ConditionTypes.NotSpecified;
            this.MullTypeCondition = ConditionTypes.NotSpecified;
            this.MullOrientationCondition = ConditionTypes.NotSpecified;
            this.ProductGroupCondition = ConditionTypes.NotSpecified;
            this.TargetPartCondition = ConditionTypes.Equal;
            this.TargetAssemblyCondition = ConditionTypes.Equal;
            this.TargetBaseUnitCondition = ConditionTypes.Equal;
            this.WrappingWidthCondition = ConditionTypes.Equal;
            this.WrappingHeightCondition = ConditionTypes.Equal;
            this.WindowGroupWidthCondition = ConditionTypes.Equal;
            this.WindowGroupHeightCondition = ConditionTypes.Equal;
            this.CheckManufacturerUserCondition = ConditionTypes.Equal;
            this.ClientCondition = ConditionTypes.Equal;
            this.ClientGroupingTypeCondition = ConditionTypes.Equal;
            this.PKClientGroupingCondition = ConditionTypes.Equal;
            this.CustomCalculationCondition = ConditionTypes.Equal;

            this.ConfiguratorContextCondition = ConditionTypes.Equal;
            this.LookRowCondition = ConditionTypes.Equal;
            this.ParentCultureCondition = ConditionTypes.Equal;
            this.ActionCodeCondition = ConditionTypes.Equal;
            this.DiscountCondition = ConditionTypes.Equal;
            this.PromotionCondition = ConditionTypes.Equal;
            this.DetailDrawingCondition = ConditionTypes.Equal;
        }
       
        /// <summary>
        /// This property reads and writes iID, so Copy and DeepCopy transfer it as well.
        /// </summary>
        public int ID { get { return iID; } set { iID = value; } }

        public ConditionTypes SeriesCondition { get; set; }
        public ConditionTypes ProductTypeCondition { get; set; }
        public ConditionTypes ShapeCondition { get; set; }
        public ConditionTypes BaseProductTypeCondition { get; set; }
        public ConditionTypes SubUnitTypeCondition { get; set; }
        public ConditionTypes ProductConfigurationCondition { get; set; }
        public ConditionTypes WindowLocationCondition { get; set; }
        public ConditionTypes ShapeGroupCondition { get; set; }

        public ConditionTypes CustomSizingCondition { get; set; }
        public ConditionTypes CustomConditionCondition { get; set; }
        public ConditionTypes SubUnitNameCondition { get; set; }
        public ConditionTypes SourceQuestionCondition { get; set; }
        public ConditionTypes QuoteEffectiveDateCondition { get; set; }
        public ConditionTypes MullLengthCondition { get; set; }
        public ConditionTypes MullThicknessCondition { get; set; }
        public ConditionTypes MullOptionCondition { get; set; }
        public ConditionTypes MullOrientationCondition { get; set; }
        public ConditionTypes MullTypeCondition { get; set; }
        public ConditionTypes ProductGroupCondition { get; set; }

        public ConditionTypes ClientCondition { get; set; }
        public ConditionTypes ClientGroupingTypeCondition { get; set; }
        public ConditionTypes DiscountCondition { get; set; }
        public ConditionTypes PromotionCondition { get; set; }
        public ConditionTypes DetailDrawingCondition { get; set; }
        public ConditionTypes PKClientGroupingCondition { get; set; }
        public ConditionTypes TargetPartCondition { get; set; }
        public ConditionTypes TargetAssemblyCondition { get; set; }
        public ConditionTypes TargetBaseUnitCondition { get; set; }
        public ConditionTypes WrappingWidthCondition { get; set; }
        public ConditionTypes WrappingHeightCondition { get; set; }
        public ConditionTypes WindowGroupWidthCondition { get; set; }
        public ConditionTypes WindowGroupHeightCondition { get; set; }
        public ConditionTypes CheckManufacturerUserCondition { get; set; }
        public ConditionTypes CustomCalculationCondition { get; set; }
        public ConditionTypes ConfiguratorContextCondition { get; set; }
        public ConditionTypes LookRowCondition { get; set; }
        public ConditionTypes ParentCultureCondition { get; set; }
        public ConditionTypes ActionCodeCondition { get; set; }

        /// <summary>
        /// True only when every condition property is Equal; ID plays no part. The chain stops at
        /// the first property that is not Equal, so for a freshly constructed instance it returns
        /// false at SeriesCondition.
        /// </summary>
        public bool IsDefault { get { return SeriesCondition == ConditionTypes.Equal
            && ProductTypeCondition == ConditionTypes.Equal
            && ShapeCondition == ConditionTypes.Equal
            && BaseProductTypeCondition == ConditionTypes.Equal
            && ProductConfigurationCondition == ConditionTypes.Equal
            && SubUnitTypeCondition == ConditionTypes.Equal
            && WindowLocationCondition == ConditionTypes.Equal
            && ShapeGroupCondition == ConditionTypes.Equal
            && CustomSizingCondition == ConditionTypes.Equal
            && CustomConditionCondition == ConditionTypes.Equal
            && SubUnitNameCondition == ConditionTypes.Equal
            && SourceQuestionCondition == ConditionTypes.Equal
            && QuoteEffectiveDateCondition == ConditionTypes.Equal
            && MullLengthCondition == ConditionTypes.Equal
            && MullThicknessCondition == ConditionTypes.Equal
            && MullOptionCondition == ConditionTypes.Equal
            && MullOrientationCondition == ConditionTypes.Equal
            && MullTypeCondition == ConditionTypes.Equal
            && TargetAssemblyCondition == ConditionTypes.Equal
            && TargetPartCondition == ConditionTypes.Equal
            && TargetBaseUnitCondition == ConditionTypes.Equal
            && ProductGroupCondition == ConditionTypes.Equal
            && WrappingWidthCondition == ConditionTypes.Equal
            && WrappingHeightCondition == ConditionTypes.Equal
            && WindowGroupWidthCondition == ConditionTypes.Equal
            && WindowGroupHeightCondition == ConditionTypes.Equal
            && CheckManufacturerUserCondition == ConditionTypes.Equal
            && ClientCondition == ConditionTypes.Equal
            && ClientGroupingTypeCondition == ConditionTypes.Equal
            && PKClientGroupingCondition == ConditionTypes.Equal
            && CustomCalculationCondition == ConditionTypes.Equal
            && ConfiguratorContextCondition == ConditionTypes.Equal
            && LookRowCondition == ConditionTypes.Equal 
            && ParentCultureCondition == ConditionTypes.Equal
            && ActionCodeCondition == ConditionTypes.Equal
            && DiscountCondition == ConditionTypes.Equal
            && PromotionCondition == ConditionTypes.Equal
            && DetailDrawingCondition == ConditionTypes.Equal
            ;
        }}

        /// <summary>
        /// Compares every condition property but not ID, so two instances with different IDs and
        /// the same operators count as the same condition. A null argument returns false instead of
        /// throwing, and the chain stops at the first property that differs.
        /// </summary>
        internal bool SameCondition(SimpleRuleConditionDesignations compare)
        {
            return compare != null
                && SeriesCondition == compare.SeriesCondition
                && ProductTypeCondition == compare.ProductTypeCondition
                && ShapeCondition == compare.ShapeCondition
                && BaseProductTypeCondition == compare.BaseProductTypeCondition
                && SubUnitTypeCondition == compare.SubUnitTypeCondition
                && ProductConfigurationCondition == compare.ProductConfigurationCondition
                && WindowLocationCondition == compare.WindowLocationCondition
                && ShapeGroupCondition == compare.ShapeGroupCondition
                && CustomSizingCondition == compare.CustomSizingCondition
                && CustomConditionCondition == compare.CustomConditionCondition
                && SubUnitNameCondition == compare.SubUnitNameCondition
                && SourceQuestionCondition == compare.SourceQuestionCondition
                && QuoteEffectiveDateCondition == compare.QuoteEffectiveDateCondition
                && MullLengthCondition == compare.MullLengthCondition
                && MullThicknessCondition == compare.MullThicknessCondition
                && MullOptionCondition == compare.MullOptionCondition
                && MullOrientationCondition == compare.MullOrientationCondition
                && MullTypeCondition == compare.MullTypeCondition
                && TargetAssemblyCondition == compare.TargetAssemblyCondition
                && TargetBaseUnitCondition == compare.TargetBaseUnitCondition
                && TargetPartCondition == compare.TargetPartCondition
                && ProductGroupCondition == compare.ProductGroupCondition
                && WrappingWidthCondition == compare.WrappingWidthCondition
                && WrappingHeightCondition == compare.WrappingHeightCondition
                && WindowGroupWidthCondition == compare.WindowGroupWidthCondition
                && WindowGroupHeightCondition == compare.WindowGroupHeightCondition
                && CheckManufacturerUserCondition == compare.CheckManufacturerUserCondition
                && ClientCondition == compare.ClientCondition
                && ClientGroupingTypeCondition == compare.ClientGroupingTypeCondition
                && PKClientGroupingCondition == compare.PKClientGroupingCondition
                && ConfiguratorContextCondition == compare.ConfiguratorContextCondition
                && CustomCalculationCondition == compare.CustomCalculationCondition
                && LookRowCondition == compare.LookRowCondition
                && ParentCultureCondition == compare.ParentCultureCondition
                && ActionCodeCondition == compare.ActionCodeCondition
                && DiscountCondition == compare.DiscountCondition
                && PromotionCondition == compare.PromotionCondition
                && DetailDrawingCondition == compare.DetailDrawingCondition
                ;
        }

        /// <summary>
        /// Overwrites every condition field and iID from SourceObject, which must not be null. The
        /// public ID property reads iID, so it is transferred too.
        /// </summary>
        internal void Copy(SimpleRuleConditionDesignations SourceObject)
        {
            this.iID = SourceObject.iID;
            this.SeriesCondition = SourceObject.SeriesCondition;
            this.ProductTypeCondition = SourceObject.ProductTypeCondition;
            this.ShapeCondition = SourceObject.ShapeCondition;
            this.BaseProductTypeCondition = SourceObject.BaseProductTypeCondition;
            this.SubUnitTypeCondition = SourceObject.SubUnitTypeCondition;
            this.ProductConfigurationCondition = SourceObject.ProductConfigurationCondition;
            this.WindowLocationCondition = SourceObject.WindowLocationCondition;
            this.ShapeGroupCondition = SourceObject.ShapeGroupCondition;
            this.CustomSizingCondition = SourceObject.CustomSizingCondition;
            this.CustomConditionCondition = SourceObject.CustomConditionCondition;
            this.SubUnitNameCondition = SourceObject.SubUnitNameCondition;
            this.SourceQuestionCondition = SourceObject.SourceQuestionCondition;
            this.QuoteEffectiveDateCondition = SourceObject.QuoteEffectiveDateCondition;
            this.MullLengthCondition = SourceObject.MullLengthCondition;
            this.MullThicknessCondition = SourceObject.MullThicknessCondition;
            this.MullOptionCondition = SourceObject.MullOptionCondition;
            this.MullOrientationCondition = SourceObject.MullOrientationCondition;
            this.MullTypeCondition = SourceObject.MullTypeCondition;
            this.TargetAssemblyCondition = SourceObject.TargetAssemblyCondition;
            this.TargetBaseUnitCondition = SourceObject.TargetBaseUnitCondition;
            this.TargetPartCondition = SourceObject.TargetPartCondition;
            this.ProductGroupCondition = SourceObject.ProductGroupCondition;
            this.WrappingWidthCondition = SourceObject.WrappingWidthCondition;
            this.WrappingHeightCondition = SourceObject.WrappingHeightCondition;
            this.WindowGroupWidthCondition = SourceObject.WindowGroupWidthCondition;
            this.WindowGroupHeightCondition = SourceObject.WindowGroupHeightCondition;
            this.CheckManufacturerUserCondition = SourceObject.CheckManufacturerUserCondition;
            this.ClientCondition = SourceObject.ClientCondition;
            this.ClientGroupingTypeCondition = SourceObject.ClientGroupingTypeCondition;
            this.PKClientGroupingCondition = SourceObject.PKClientGroupingCondition;
            this.ConfiguratorContextCondition = SourceObject.ConfiguratorContextCondition;
            this.CustomCalculationCondition = SourceObject.CustomCalculationCondition;
            this.LookRowCondition = SourceObject.LookRowCondition;
            this.ParentCultureCondition = SourceObject.ParentCultureCondition;
            this.ActionCodeCondition = SourceObject.ActionCodeCondition;
            this.DiscountCondition = SourceObject.DiscountCondition;
            this.PromotionCondition= SourceObject.PromotionCondition;
            this.DetailDrawingCondition = SourceObject.DetailDrawingCondition;
        }

        /// <summary>
        /// Makes the same assignments as Copy, in the same order. Every copied member is an int or
        /// a ConditionTypes enum value, so both methods give a target that shares nothing with
        /// SourceObject. A null SourceObject throws NullReferenceException on the first assignment,
        /// before any field changes.
        /// </summary>
        internal void DeepCopy(SimpleRuleConditionDesignations SourceObject)
        {
            this.iID = SourceObject.iID;
            this.SeriesCondition = SourceObject.SeriesCondition;
            this.ProductTypeCondition = SourceObject.ProductTypeCondition;
            this.ShapeCondition = SourceObject.ShapeCondition;
            this.BaseProductTypeCondition = SourceObject.BaseProductTypeCondition;
            this.SubUnitTypeCondition = SourceObject.SubUnitTypeCondition;
            this.ProductConfigurationCondition = SourceObject.ProductConfigurationCondition;
            this.WindowLocationCondition = SourceObject.WindowLocationCondition;
            this.ShapeGroupCondition = SourceObject.ShapeGroupCondition;
            this.CustomSizingCondition = SourceObject.CustomSizingCondition;
            this.CustomConditionCondition = SourceObject.CustomConditionCondition;
            this.SubUnitNameCondition = SourceObject.SubUnitNameCondition;
            this.SourceQuestionCondition = SourceObject.SourceQuestionCondition;
            this.QuoteEffectiveDateCondition = SourceObject.QuoteEffectiveDateCondition;
            this.MullLengthCondition = SourceObject.MullLengthCondition;
            this.MullThicknessCondition = SourceObject.MullThicknessCondition;
            this.MullOptionCondition = SourceObject.MullOptionCondition;
            this.MullOrientationCondition = SourceObject.MullOrientationCondition;
            this.MullTypeCondition = SourceObject.MullTypeCondition;
            this.TargetAssemblyCondition = SourceObject.TargetAssemblyCondition;
            this.TargetBaseUnitCondition = SourceObject.TargetBaseUnitCondition;
            this.TargetPartCondition = SourceObject.TargetPartCondition;
            this.ProductGroupCondition = SourceObject.ProductGroupCondition;
            this.WrappingWidthCondition = SourceObject.WrappingWidthCondition;
            this.WrappingHeightCondition = SourceObject.WrappingHeightCondition;
            this.WindowGroupWidthCondition = SourceObject.WindowGroupWidthCondition;
            this.WindowGroupHeightCondition = SourceObject.WindowGroupHeightCondition;
            this.CheckManufacturerUserCondition = SourceObject.CheckManufacturerUserCondition;
            this.ClientCondition = SourceObject.ClientCondition;
            this.ClientGroupingTypeCondition = SourceObject.ClientGroupingTypeCondition;
            this.PKClientGroupingCondition = SourceObject.PKClientGroupingCondition;
            this.ConfiguratorContextCondition = SourceObject.ConfiguratorContextCondition;
            this.CustomCalculationCondition = SourceObject.CustomCalculationCondition;
            this.LookRowCondition = SourceObject.LookRowCondition;
            this.ParentCultureCondition = SourceObject.ParentCultureCondition;
            this.ActionCodeCondition = SourceObject.ActionCodeCondition;
            this.DiscountCondition = SourceObject.DiscountCondition;
            this.PromotionCondition = SourceObject.PromotionCondition;
            this.DetailDrawingCondition = SourceObject.DetailDrawingCondition;
        }
    }

    /// <summary>
    /// Put on enum fields to hold two text forms of an operator. Only one instance is allowed per
    /// field, and the text is read back through reflection.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class ConditionTypeDescriptorAttribute : Attribute
    {
        /// <summary>
        /// Uses the value's ToString result as a field name on the value's own type, so it expects
        /// an enum value that names a single defined member. It returns null when that member has
        /// no ConditionTypeDescriptorAttribute.
        /// </summary>
        public static ConditionTypeDescriptorAttribute GetAttribute(object SourceObject)
        {
            return (ConditionTypeDescriptorAttribute)Attribute.GetCustomAttribute(SourceObject.GetType().GetField(SourceObject.ToString()), typeof(ConditionTypeDescriptorAttribute));
        }

        /// <summary>
        /// Gives one pair per value that Enum.GetValues returns for EnumType, in that order. Each
        /// value is cast to ConditionTypes, and members without the attribute get a null
        /// descriptor. Passing typeof(ConditionTypes) with three decorated members and one
        /// undecorated member gives four pairs, one of them with a null Value.
        /// </summary>
        public static KeyValuePair<ConditionTypes, ConditionTypeDescriptorAttribute>[] GetFieldDescriptors(Type EnumType)
        {
            List<KeyValuePair<ConditionTypes, ConditionTypeDescriptorAttribute>> lDescription = new List<KeyValuePair<ConditionTypes, ConditionTypeDescriptorAttribute>>();

            foreach (var v in Enum.GetValues(EnumType))
            {
                lDescription.Add(new KeyValuePair<ConditionTypes, ConditionTypeDescriptorAttribute>((ConditionTypes)v, ConditionTypeDescriptorAttribute.GetAttribute(v)));
            }
            
            return lDescription.ToArray();
        }
        
        private string sVBDescription = "";
        private string sCSharpDescription = "";

        /// <summary>
        /// Both texts are set once here. The setters are protected, so outside code can only read
        /// them afterwards.
        /// </summary>
        public ConditionTypeDescriptorAttribute(string NewVBDescription, string NewCSharpDescription)
        {
            this.VBDescription = NewVBDescription;
            this.CSharpDescription = NewCSharpDescription;
        }

        public string VBDescription
        {
            get { return sVBDescription; }
            // The guard only skips assigning a value that is already stored; nothing else happens
            // when the value changes.
            protected set
            {
                if (sVBDescription != value)
                {
                    sVBDescription = value;
                }
            }
        }
        public String CSharpDescription
        {
            get { return sCSharpDescription; }
            protected set
            {
                if (sCSharpDescription != value)
                {
                    sCSharpDescription = value;
                }
            }
        }
    }

    /// <summary>
    /// Static helpers that turn comparison operators into readable text.
    /// </summary>
    public static class ConditionTypesStatic
    {
        /// <summary>
        /// Maps eight numeric operators to English phrases and appends Value after one space; for
        /// example GreaterThan with "36" gives "is greater than 36". Any other ConditionTypes
        /// value, such as NotSpecified, gives an empty string, and Value is then not appended. A
        /// null Value with a matched operator leaves a trailing space, as in "equals ".
        /// </summary>
        public static string GetNumericComparisonDescriptionForConditionType(ConditionTypes ConditionType, string Value)
        {
            string sCondition = string.Empty;
            switch (ConditionType)
            {
                case ConditionTypes.Equal:
                    sCondition = "equals";
                    break;
                case ConditionTypes.NotEqual:
                    sCondition = "does not equal";
                    break;
                case ConditionTypes.LessThan:
                    sCondition = "is less than";
                    break;
                case ConditionTypes.LessThanOrEqual:
                    sCondition = "is less than or equal to";
                    break;
                case ConditionTypes.GreaterThan:
                    sCondition = "is greater than";
                    break;
                case ConditionTypes.GreaterThanOrEqual:
                    sCondition = "is greater than or equal to";
                    break;
                case ConditionTypes.Modulus:
                    sCondition = "is divisible by";
                    break;
                case ConditionTypes.NotModulus:
                    sCondition = "is not divisible by";
                    break;
            }
            // This check keeps an unmatched operator from returning just the space and Value.
            if (!string.IsNullOrEmpty(sCondition))
            {
                sCondition += " " + Value;
            }
            return sCondition;
        }
    }

    /// <summary>
    /// Supplies the labels shown as value-modification choices for each rule type. Callers compare
    /// against the public static fields, so a label's text and its meaning stay together.
    /// </summary>
    public class ValueModificationTypes
    {
        /// <summary>
        /// Matches the rule type name exactly and case-sensitively. "Pricing" gives twelve labels
        /// covering value, quantity, item number and custom action; "BOM" gives seven, including
        /// the two concatenation labels. Any other string, including null, gives null. Each call
        /// builds a new array, so a caller can change it without affecting later calls.
        /// </summary>
        public static string[] Values(string strRuleType)
        {
            string[] Values = null;
            switch (strRuleType)
            {
                case "Pricing":
                    // The order here (set, increase, decrease, multiply, divide) is the order
                    // callers receive, and it differs from the order the fields are declared in.
                    Values = new string[]{SetValue, PlusEquals, MinusEquals,
                        TimesEquals, DivideEquals, SetQuantity, PlusQuantity, MinusQuantity,
                        TimesQuantity, DivideQuantity, SetItemNumber, RunCustAction};
                    break;
                case "BOM":
                    Values = new string[]{SetValue, PlusEquals, MinusEquals,
                        TimesEquals, DivideEquals, ConcatenateA2B, ConcatenateB2A};
                    break;
            } return Values;
        }

        /// <summary>
        /// These fields are read from Strings once, when the type is first used, and then keep that
        /// text for the life of the process.
        /// </summary>
        public static readonly string SetValue = Strings.SetValueTo;
        public static readonly string PlusEquals = Strings.IncreaseValueBy;
        public static readonly string TimesEquals = Strings.MultiplyValueBy;
        public static readonly string MinusEquals = Strings.DecreaseValueBy;
        public static readonly string DivideEquals = Strings.DivideValueBy;
        /// <summary>
        /// A2B appends the new text after the existing value, and B2A puts it in front, as the
        /// label names say.
        /// </summary>
        public static readonly string ConcatenateA2B = Strings.SuffixTheValueWith;
        public static readonly string ConcatenateB2A = Strings.PrefixTheValueWith;
        public static readonly string SetQuantity = Strings.SetQuantityTo; 
        public static readonly string PlusQuantity = Strings.IncreaseQuantityBy;
        public static readonly string MinusQuantity = Strings.DecreaseQuantityBy; 
        public static readonly string TimesQuantity = Strings.MultiplyQuantityBy; 
        public static readonly string DivideQuantity = Strings.DivideQuantityBy; 
        public static readonly string SetItemNumber = Strings.SetItemNumberTo; 
        public static readonly string RunCustAction = Strings.RunCustomAction; 
    }

    /// <summary>
    /// A List of SimpleRule that also carries the custom condition and custom action lookups for
    /// its rules, plus the state of any lookup errors.
    /// </summary>
    public class SimpleRuleList : List<SimpleRule>
    {
        public SimpleRuleList() {}
        public SimpleRuleList(int Capacity) : base(Capacity) {}

        private CustomFunctionList m_lCustomConditions;
        /// <summary>
        /// Get-only from outside; the backing field is private and there is no setter.
        /// </summary>
        public CustomFunctionList CustomConditions { get { return m_lCustomConditions; }}

        private CustomFunctionList m_lCustomActions;
        public CustomFunctionList CustomActions { get { return m_lCustomActions; } }

        /// <summary>
        /// Becomes true on the first reported lookup error. Nothing in this class sets it back, and
        /// the protected setter lets subclasses do so.
        /// </summary>
        private bool bErrorOnLookup;
        public bool ErrorOnLookup
        {
            get { return bErrorOnLookup; }
            protected set
            {
                if (bErrorOnLookup != value)
                {
                    bErrorOnLookup = value;
                }
            }
        }
        /// <summary>
        /// Starts empty, and each reported error adds a line break followed by the message.
        /// </summary>
        private string sLookupErrorMessage = "";
        public string LookupErrorMessage
        {
            get { return sLookupErrorMessage; }
            protected set
            {
                if (sLookupErrorMessage != value)
                {
                    sLookupErrorMessage = value;
                }
            }
        }
        public event EventHandler<LookupErrorOccuredEventArgs> LookupErrorOccured;
        /// <summary>
        /// Records the error before raising the event, so handlers already see ErrorOnLookup as
        /// true and the message in LookupErrorMessage. Because the text starts empty and each call
        /// adds "\r\n" in front, two errors "A" and "B" give "\r\nA\r\nB". The event is raised only
        /// when at least one handler is subscribed.
        /// </summary>
        protected virtual void OnLookupErrorOccured(String ErrorMessage)
        {
            ErrorOnLookup = true;
            LookupErrorMessage = LookupErrorMessage + "\r\n" + ErrorMessage;
            if (LookupErrorOccured != null)
            {
                LookupErrorOccured(this, new LookupErrorOccuredEventArgs(ErrorMessage));
            }
        }
    }

    /// <summary>
    /// One custom function that rule conditions, actions or values can refer to, identified by ID
    /// and classified by Type.
    /// </summary>
    public class CustomFunction
    {
        public int ID;
        public string Name;
        public CustomFunctionTypes Type;
        /// <summary>
        /// The constructor does not set this, so it stays null until a caller assigns it.
        /// </summary>
        public string Description;

        public CustomFunction(int ID, string Name, CustomFunctionTypes Type)
        {
            this.ID = ID;
            this.Name = Name;
            this.Type = Type;
        }

        /// <summary>
        /// Defaults to 0 until it is assigned; the property only stores and returns the value.
        /// </summary>
        private int m_iPriceBookID;
        public int PriceBookID
        {
            get
            {
                return m_iPriceBookID;
            }
            set
            {
                m_iPriceBookID = value;
            }
        }

        /// <summary>
        /// Calls the full mapping and returns only its condition kind, dropping the action and
        /// value kinds.
        /// </summary>
        public static CustomFunctionTypes GetCustomFunctionConditionType(SimpleRuleTypes RuleType)
        {
            CustomFunctionTypes final, condition, dataType;
            GetCustomFunctionTypesForRuleType(RuleType, out final, out condition, out dataType);
            return condition;
        }

        /// <summary>
        /// True when the rule type maps to at least one kind that is not NotSet. For example, Steps
        /// maps only a StepsCondition, which is enough to return true, while a rule type that
        /// matches none of the branches gives false.
        /// </summary>
        public static bool RuleTypeSupportsAnyCustomFunctions(SimpleRuleTypes RuleType)
        {
            CustomFunctionTypes final, condition, dataType;
            GetCustomFunctionTypesForRuleType(RuleType, out final, out condition, out dataType);
            return final != CustomFunctionTypes.NotSet || condition != CustomFunctionTypes.NotSet || dataType != CustomFunctionTypes.NotSet;
        }

        /// <summary>
        /// All three outputs start as NotSet and stay that way unless a branch sets them. The
        /// checks run in order: BOM rule types, then limitation rules, then display property
        /// override rules, then a switch on single rule types. Each of the first three returns as
        /// soon as it matches, so a type that passes an earlier check never reaches the later ones.
        /// </summary>
        public static void GetCustomFunctionTypesForRuleType(SimpleRuleTypes RuleType, out CustomFunctionTypes ActionType, out CustomFunctionTypes ConditionType, out CustomFunctionTypes ValueType)
        {
            ActionType = CustomFunctionTypes.NotSet;
            ConditionType = CustomFunctionTypes.NotSet;
            ValueType = CustomFunctionTypes.NotSet;

            // Every BOM rule type returns from inside this block, even when its category is not
            // listed below. Such a type gets NotSet for all three kinds and never reaches the
            // later checks.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(RuleType))
            {
                BOMRuleCategories BOMRuleCategory = BOMHelperFunctions.GetBOMRuleCategory(RuleType);
                switch (BOMRuleCategory)
                {
                    // Base unit, assembly, sub unit, parts and cut list rules accept both custom
                    // conditions and custom values.
                    case BOMRuleCategories.BaseUnit:
                    case BOMRuleCategories.Assembly:
                    case BOMRuleCategories.SubUnit:
                    case BOMRuleCategories.Parts:
                    case BOMRuleCategories.CutList:
                        {
                            ConditionType = CustomFunctionTypes.BOMCondition;
                            ValueType = CustomFunctionTypes.BOMValue;
                            break;
                        }
                    // Unit accessory, rough opening, frame, sash and screen rules accept custom
                    // conditions only.
                    case BOMRuleCategories.UnitAccessory:
                    case BOMRuleCategories.RoughOpening:
                    case BOMRuleCategories.Frame:
                    case BOMRuleCategories.Sash:
                    case BOMRuleCategories.Screen:
                        {
                            ConditionType = CustomFunctionTypes.BOMCondition;
                            break;  
                        }
                }
                return;
            }

            // Limitation rules and display property override rules get action and condition kinds
            // but no value kind.
            if (LimitationRuleHelper.IsLimitationRule(RuleType))
            {
                ActionType = CustomFunctionTypes.LimitationAction;
                ConditionType = CustomFunctionTypes.LimitationCondition;
                return;
            }

            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(RuleType))
            {
                ActionType = CustomFunctionTypes.AnswerDisplayPropertyOverridesAction;
                ConditionType = CustomFunctionTypes.AnswerDisplayPropertyOverridesCondition;
                return;
            }

            switch (RuleType)
            {
                // Pricing is the only case in this switch that sets all three kinds.
                case SimpleRuleTypes.Pricing:
                    {
                        ConditionType = CustomFunctionTypes.PricingCondition;
                        ValueType = CustomFunctionTypes.PricingValue;
                        ActionType = CustomFunctionTypes.PricingAction;
                        break;
                    }
                // The four QA filter rule types share one condition kind and one action kind, with
                // no value kind.
                case SimpleRuleTypes.WindowQAFilter:
                case SimpleRuleTypes.WrappingQAFilter:
                case SimpleRuleTypes.GrilleAppQAFilter:
                case SimpleRuleTypes.GrilleAppAndPatternFilter:
                    {
                        ConditionType = CustomFunctionTypes.QACondition;
                        ActionType = CustomFunctionTypes.QAAction;
                        break;
                    }
                case SimpleRuleTypes.SwitchDrawingParametric:
                    {
                        ConditionType = CustomFunctionTypes.SwitchParametricCondition;
                        ValueType = CustomFunctionTypes.SwitchParametricValue;
                        break;
                    }
                case SimpleRuleTypes.SetDrawingParameterValue:
                    {
                        ConditionType = CustomFunctionTypes.SetDrawingParameterCondition;
                        ValueType = CustomFunctionTypes.SetDrawingParameterValue;
                        break;
                    }
                case SimpleRuleTypes.Steps:
                    {
                        ConditionType = CustomFunctionTypes.StepsCondition;
                        break;
                    }
                case SimpleRuleTypes.DetailDrawing:
                    {
                        ConditionType = CustomFunctionTypes.DetailDrawingCondition;
                        break;
                    }
                // The three QA setting rule types share their own condition and action kinds,
                // separate from the QA filter kinds.
                case SimpleRuleTypes.WindowQASetting:
                case SimpleRuleTypes.WrappingQASetting:
                case SimpleRuleTypes.GrilleAppQASetting:
                    {
                        ConditionType = CustomFunctionTypes.QASettingCondition;
                        ActionType = CustomFunctionTypes.QASettingAction;
                        break;
                    }
            }
        }
    }
    /// <summary>
    /// Maps an int key to a CustomFunction. Nothing here requires the key to equal the function's
    /// ID; keeping them the same is up to whoever adds the entries.
    /// </summary>
    public class CustomFunctionList : Dictionary<int, CustomFunction>
    {
        public CustomFunctionList() { }

        public CustomFunctionList(int capacity) : base(capacity) { }
        /// <summary>
        /// Copies the key and value pairs into a new dictionary, so both dictionaries then refer to
        /// the same CustomFunction objects.
        /// </summary>
        public CustomFunctionList(IDictionary<int, CustomFunction> collection) : base(collection) { }
    }

    /// <summary>
    /// A named set of steps, identified by an int ID; both properties can be changed after
    /// construction.
    /// </summary>
    public class StepSet
    {
        public int ID { get; set; }
        public string Name { get; set; }

        public StepSet (int ID, string Name)
        {
            this.ID = ID;
            this.Name = Name;
        }
    }

    /// <summary>
    /// Maps an int key to a StepSet with the standard Dictionary behavior; it adds no members of
    /// its own.
    /// </summary>
    public class StepSetList : Dictionary<int, StepSet>
    {
        
    }
}
