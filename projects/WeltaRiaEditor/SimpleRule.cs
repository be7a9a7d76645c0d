/*
 * Holds one editable product rule: a set of condition fields plus action data, with optional ANDed
 * and OR subrules, a nested filter rule and a question source. Copy duplicates the fields and
 * gives this rule new subrule lists that hold the source's same subrule objects, while DeepCopy
 * rebuilds the subrules, the filter rule, the question source, the condition designations and the
 * client records as new objects. SameCondition compares the condition fields and, if asked, the
 * subrule lists by position. The two recursive checks, UsesCustomCondition and
 * ContainsQuestionCondition, walk the subrule tree. Lookup errors pile up in ErrorOnLookup and
 * LookupErrorMessage through OnLookupErrorOccured, which also raises LookupErrorOccured.
 */
namespace WeltaRiaEditor
{
    #region System Namespaces
    using System;
    using System.Reflection;
    #endregion
    #region Custom Project Namespaces
    using TormeVex;
    #endregion

    /// <summary>
    /// A rule is a tree: each SimpleRule can own ANDed and OR subrule lists whose members are
    /// SimpleRules, plus one filter rule, so copying, comparing and the custom-function and
    /// question checks all recurse through the same structure.
    /// </summary>
    public class SimpleRule
    {
        #region Constants
        /// <summary>
        /// The zero and -1 constants are the default values that the field initializers and the
        /// constructor put in the matching fields; UsesCustomCondition treats any
        /// CustomConditionFunctionID other than CUSTOM_FUNCTION_NOTSPECIFIED as a set custom
        /// condition.
        /// </summary>
        public const int SERIES_NOTSPECIFIED = 0;
        public const int GAI_NOTSPECIFIED = 0;
        public const int GPI_NOTSPECIFIED = 0;
        /// <summary>
        /// Casting -1 to an enum is legal in C# even when no member of that enum has the value, so
        /// PCONF_NULL and SUTYPE_NULL can differ from every named member.
        /// </summary>
        public const ProductConfigurations PCONF_NULL = (ProductConfigurations)(-1);
        public const SubUnitTypes SUTYPE_NULL = (SubUnitTypes)(-1);
        public const int CUSTOM_FUNCTION_NOTSPECIFIED = 0;
        public const int CUSTOM_CALCULATION_NOTSPECIFIED = 0;
        #endregion
        #region Class Members
        public string ActionCode { get; set; }
        public string DiscountForCondition { get; set; }
        public string PromotionDiscountForCondition { get; set; }
        public int DetailDrawingID { get; set; }


        #region Source
        /// <summary>
        /// Copy shares this reference with the source rule, while DeepCopy builds a new
        /// SimpleRuleQuestion. SameCondition compares it through the question's own SameCondition,
        /// and ContainsQuestionCondition reads its Type.
        /// </summary>
        public SimpleRuleQuestion Source;

        //Condition Types to indentify the inputs that affect result
        public SimpleRuleConditionDesignations ConditionTypes = new SimpleRuleConditionDesignations();
        #endregion

        /// <summary>
        /// A new rule has a null ANDed list but an empty OR list, because the constructor nulls
        /// this field and never touches m_lOrRules. Every reader below treats a null list like an
        /// empty one, so both count as zero subrules.
        /// </summary>
        private SimpleRuleList m_lAndedRules = null;
        private SimpleRuleList m_lOrRules = new SimpleRuleList();
        public ProductTypes ProductType = ProductTypes.NotSpecified;
        public ProductTypes BaseProductType = ProductTypes.NotSpecified;
        public WindowTypes Shape = WindowTypes.NotSet;
        public int SeriesID = SERIES_NOTSPECIFIED;
        public ProductConfigurations ProductConfiguration = PCONF_NULL;
        public StandardWindowLocations WindowLocation = StandardWindowLocations.NotSpecified;
        public ShapeGroups ShapeGroup = ShapeGroups.NotSpecified;
        public CustomSizings CustomSizing = CustomSizings.NotSpecified;
        public int CustomConditionFunctionID = CUSTOM_FUNCTION_NOTSPECIFIED;
        public int CustomActionFunctionID = CUSTOM_FUNCTION_NOTSPECIFIED;
        public CustomFunction CustomConditionFunction = null;
        public CustomFunction CustomActionFunction = null;
        public SubUnitTypes SubUnitType = SUTYPE_NULL;
        public string SubUnitName = null;
        /// <summary>
        /// Starts at int.MinValue rather than 0, and SameCondition compares it exactly, so two new
        /// rules match each other but not a rule whose LookRow was set to 0.
        /// </summary>
        public int LookRow = int.MinValue;
        public int ID = 0;
        public SimpleRuleTypes RuleType = SimpleRuleTypes.NotSet;
        public float RuleOrder = 0;
        public SRActions Action;
        public ClientInfoForRule Client = null;
        public ClientInfoForRule ClientGrouping = null;
        public int PKClientGroupingID = 0;
        public System.Nullable<WebConfiguratorContext> ConfiguratorContext = null;
        public string ParentCulture;
        #region Additional Rule Fields
        /// <summary>
        /// Holds the text that the Description property reads and writes; both copy methods carry
        /// it over, and SameCondition never compares it.
        /// </summary>
        private string m_sCompositeDescription = null;

        #endregion
        #endregion
        #region Class Constructors.
        /// <summary>
        /// Sets every field to its not-set value again, including fields whose initializers already
        /// did so, and also sets the fields declared further down (mull, grille, discount, search
        /// and target fields), which have no initializers of their own.
        /// </summary>
        public SimpleRule()
        {
            ProductType = ProductTypes.NotSpecified;
            BaseProductType = ProductTypes.NotSpecified;
            Shape = WindowTypes.NotSet;
            SeriesID = SERIES_NOTSPECIFIED;
            ProductConfiguration = PCONF_NULL;
            ShapeGroup = ShapeGroups.NotSpecified;
            Source = null;
            Action = SRActions.None;
            WindowLocation = StandardWindowLocations.NotSpecified;
            CustomSizing = CustomSizings.NotSpecified;
            CustomConditionFunctionID = CUSTOM_FUNCTION_NOTSPECIFIED;
            CustomActionFunctionID = CUSTOM_FUNCTION_NOTSPECIFIED;
            CustomConditionFunction = null;
            CustomActionFunction = null;

            m_lAndedRules = null;

            SubUnitType = SUTYPE_NULL;
            SubUnitName = null;

            LookRow = int.MinValue;

            ID = 0;
            RuleType = SimpleRuleTypes.NotSet;
            RuleOrder = 0;

            m_sCompositeDescription = null;

            // DateTime.MinValue is the not-set value for the quote date, and SameCondition
            // compares the date exactly.
            QuoteEffectiveDate = DateTime.MinValue;
            MullThickness = null;
            MullLength = null;
            MullOption = null;
            MullType = null;
            MullOrientation = null;
            WrappingWidth = null;
            WrappingHeight = null;
            WindowGroupWidth = null;
            WindowGroupHeight = null;
            TemplateForWindowSet = null;
            CheckManufacturerUser = false;

            CustomCalculation = null;
            CustomCalculationValue = null;


            //Condition Types
            ConditionTypes = SimpleRuleConditionDesignations.GetDefault();

            // RuleConditionSearchString starts as an empty string rather than null, and
            // SameCondition compares it with ==, so a new rule does not match one whose search
            // string is null.
            RuleConditionSearchType = RuleConditionSearchType.None;
            RuleConditionSearchString = String.Empty;

            // ProductGroupID starts at -1, not 0, and SameCondition compares it; ProductGroupName
            // is never compared.
            ProductGroupID = -1;
            ProductGroupName = null;

            Client = null;
            ClientGrouping = null;
            PKClientGroupingID = 0;

            //Default values should cause condition to always apply
            ConditionTarget = ConditionTargetType.ThisUnitOrSubunit;
            ConditionTargetFilterRule = null;
            ConfiguratorContext = null;
            ParentCulture = null;
            ActionCode = null;
        }
        #endregion
        #region Copy methods
        /// <summary>
        /// Makes a shallow copy: value fields, strings and most object references are assigned
        /// directly, so the question source, ConditionTypes, Client, ClientGrouping, the custom
        /// functions and CustomCalculation end up shared with the source rule. The TargetBaseUnit,
        /// TargetAssembly and TargetPart objects are not copied, only their IDs.
        /// </summary>
        public virtual void Copy(SimpleRule SourceObject)
        {
            Source = SourceObject.Source;

            // A null source OR list leaves this rule's OR list as it was instead of clearing it, so
            // copying into an object that already has OR subrules keeps them when the source
            // has none; a null ANDed list is copied as null.
            if (SourceObject.m_lAndedRules != null)
            {
                // The list is new but it holds the source's own SimpleRule objects, so changing a
                // subrule through either rule changes it for both, while adding or removing list
                // entries affects only one.
                m_lAndedRules = new SimpleRuleList();
                foreach (SimpleRule R in SourceObject.m_lAndedRules)
                {
                    m_lAndedRules.Add(R);
                }
            }
            else
            {
                m_lAndedRules = null;
            }

            if (SourceObject.m_lOrRules != null)
            {
                // As with the ANDed list, only the list container is new and its entries are
                // shared with the source.
                m_lOrRules = new SimpleRuleList();
                foreach (SimpleRule R in SourceObject.m_lOrRules)
                {
                    m_lOrRules.Add(R);
                }
            }

            ProductType = SourceObject.ProductType;
            BaseProductType = SourceObject.BaseProductType;
            Shape = SourceObject.Shape;
            SeriesID = SourceObject.SeriesID;
            ProductConfiguration = SourceObject.ProductConfiguration;
            WindowLocation = SourceObject.WindowLocation;
            ShapeGroup = SourceObject.ShapeGroup;
            CustomSizing = SourceObject.CustomSizing;
            CustomConditionFunctionID = SourceObject.CustomConditionFunctionID;
            CustomActionFunctionID = SourceObject.CustomActionFunctionID;
            CustomConditionFunction = SourceObject.CustomConditionFunction;
            CustomActionFunction = SourceObject.CustomActionFunction;
            SubUnitType = SourceObject.SubUnitType;
            SubUnitName = SourceObject.SubUnitName;
            LookRow = SourceObject.LookRow;
            ID = SourceObject.ID;
            RuleType = SourceObject.RuleType;
            RuleOrder = SourceObject.RuleOrder;
            m_sCompositeDescription = SourceObject.m_sCompositeDescription;
            Action = SourceObject.Action;

            // This is a plain reference assignment, so changing a designation on either rule later
            // changes both; DeepCopy makes a separate instance instead.
            ConditionTypes = SourceObject.ConditionTypes;

            // These properties have protected setters, which this class can use on itself, so the
            // copy carries over the source's lookup error state along with its condition data.
            ErrorOnLookup = SourceObject.ErrorOnLookup;
            LookupErrorMessage = SourceObject.LookupErrorMessage;
            QuoteEffectiveDate = SourceObject.QuoteEffectiveDate;
            MullLength = SourceObject.MullLength;
            MullThickness = SourceObject.MullThickness;
            MullOption = SourceObject.MullOption;
            MullOrientation = SourceObject.MullOrientation;
            MullType = SourceObject.MullType;
            RuleConditionSearchType = SourceObject.RuleConditionSearchType;
            RuleConditionSearchString = SourceObject.RuleConditionSearchString;
            ProductGroupID = SourceObject.ProductGroupID;
            ProductGroupName = SourceObject.ProductGroupName;

            WrappingWidth = SourceObject.WrappingWidth;
            WrappingHeight = SourceObject.WrappingHeight;
            WindowGroupWidth = SourceObject.WindowGroupWidth;
            WindowGroupHeight = SourceObject.WindowGroupHeight;
            TemplateForWindowSet = SourceObject.TemplateForWindowSet;

            CheckManufacturerUser = SourceObject.CheckManufacturerUser;
            CustomCalculation = SourceObject.CustomCalculation;
            CustomCalculationValue = SourceObject.CustomCalculationValue;


            TargetAssemblyID = SourceObject.TargetAssemblyID;
            TargetBaseUnitID = SourceObject.TargetBaseUnitID;
            TargetPartID = SourceObject.TargetPartID;

            // Client and ClientGrouping are shared here; DeepCopy calls their Copy methods
            // instead.
            Client = SourceObject.Client;
            ClientGrouping = SourceObject.ClientGrouping;
            PKClientGroupingID = SourceObject.PKClientGroupingID;

            ConditionTarget = SourceObject.ConditionTarget;
            // The filter rule is always copied into a new object, even in this shallow copy. If
            // the source has no filter rule, this object's filter rule is cleared.
            if (SourceObject.ConditionTargetFilterRule != null)
            {
                this.ConditionTargetFilterRule = new SimpleRule();
                this.ConditionTargetFilterRule.Copy(SourceObject.ConditionTargetFilterRule);
            }
            else
            {
                this.ConditionTargetFilterRule = null;
            }
            ConfiguratorContext = SourceObject.ConfiguratorContext;
            ParentCulture = SourceObject.ParentCulture;
            ActionCode = SourceObject.ActionCode;
            DiscountForCondition = SourceObject.DiscountForCondition;
            PromotionDiscountForCondition = SourceObject.PromotionDiscountForCondition;
            DetailDrawingID = SourceObject.DetailDrawingID;
        }

        /// <summary>
        /// Rebuilds the rule tree: each ANDed and OR subrule, the filter rule and the question
        /// source are replaced by new objects filled by their own DeepCopy, so editing the copy at
        /// any depth leaves the source alone. Custom function, CustomCalculation and the Target
        /// objects are still treated as in Copy: the first two are shared, the last are not copied.
        /// </summary>
        public virtual void DeepCopy(SimpleRule SourceObject)
        {
            // A null Source, like a null OR list, leaves this object's current value in place, so
            // DeepCopy gives an exact copy only when called on a freshly built rule. A null ANDed
            // list or filter rule is copied as null.
            if (SourceObject.Source != null)
            {
                Source = new SimpleRuleQuestion();
                Source.DeepCopy(SourceObject.Source);
            }

            if (SourceObject.m_lOrRules != null)
            {
                m_lOrRules = new SimpleRuleList();
                foreach (SimpleRule R in SourceObject.m_lOrRules)
                {
                    // Each subrule gets its own new SimpleRule and its own recursive DeepCopy, so
                    // a subrule tree three levels deep is copied all three levels down.
                    SimpleRule NewR = new SimpleRule();
                    NewR.DeepCopy(R);

                    m_lOrRules.Add(NewR);
                }
            }

            if (SourceObject.m_lAndedRules != null)
            {
                m_lAndedRules = new SimpleRuleList();
                foreach (SimpleRule R in SourceObject.m_lAndedRules)
                {
                    SimpleRule NewR = new SimpleRule();
                    NewR.DeepCopy(R);

                    m_lAndedRules.Add(NewR);
                }
            }
            else
            {
                m_lAndedRules = null;
            }

            ProductType = SourceObject.ProductType;
            BaseProductType = SourceObject.BaseProductType;
            Shape = SourceObject.Shape;
            SeriesID = SourceObject.SeriesID;
            ProductConfiguration = SourceObject.ProductConfiguration;
            WindowLocation = SourceObject.WindowLocation;
            ShapeGroup = SourceObject.ShapeGroup;
            CustomSizing = SourceObject.CustomSizing;
            CustomConditionFunctionID = SourceObject.CustomConditionFunctionID;
            CustomActionFunctionID = SourceObject.CustomActionFunctionID;
            CustomConditionFunction = SourceObject.CustomConditionFunction;
            CustomActionFunction = SourceObject.CustomActionFunction;
            SubUnitType = SourceObject.SubUnitType;
            SubUnitName = SourceObject.SubUnitName;
            LookRow = SourceObject.LookRow;
            ID = SourceObject.ID;
            RuleType = SourceObject.RuleType;
            RuleOrder = SourceObject.RuleOrder;
            m_sCompositeDescription = SourceObject.m_sCompositeDescription;
            Action = SourceObject.Action;

            // A new designations object is made and filled, so the copy's condition types are
            // separate from the source's.
            ConditionTypes = new SimpleRuleConditionDesignations();
            ConditionTypes.DeepCopy(SourceObject.ConditionTypes);

            ErrorOnLookup = SourceObject.ErrorOnLookup;
            LookupErrorMessage = SourceObject.LookupErrorMessage;
            QuoteEffectiveDate = SourceObject.QuoteEffectiveDate;
            MullLength = SourceObject.MullLength;
            MullThickness = SourceObject.MullThickness;
            MullOption = SourceObject.MullOption;
            MullOrientation = SourceObject.MullOrientation;
            MullType = SourceObject.MullType;
            RuleConditionSearchType = SourceObject.RuleConditionSearchType;
            RuleConditionSearchString = SourceObject.RuleConditionSearchString;
            ProductGroupID = SourceObject.ProductGroupID;
            ProductGroupName = SourceObject.ProductGroupName;

            WrappingWidth = SourceObject.WrappingWidth;
            WrappingHeight = SourceObject.WrappingHeight;
            WindowGroupWidth = SourceObject.WindowGroupWidth;
            WindowGroupHeight = SourceObject.WindowGroupHeight;
            TemplateForWindowSet = SourceObject.TemplateForWindowSet;

            CheckManufacturerUser = SourceObject.CheckManufacturerUser;
            CustomCalculation = SourceObject.CustomCalculation;
            CustomCalculationValue = SourceObject.CustomCalculationValue;


            TargetAssemblyID = SourceObject.TargetAssemblyID;
            TargetBaseUnitID = SourceObject.TargetBaseUnitID;
            TargetPartID = SourceObject.TargetPartID;

            // A null client copies as null; otherwise ClientInfoForRule.Copy supplies the new
            // instance, and the same holds for ClientGrouping below.
            if (SourceObject.Client == null)
            {
                Client = null;
            }
            else
            {
                Client = SourceObject.Client.Copy();
            }
            if (SourceObject.ClientGrouping == null)
            {
                ClientGrouping = null;
            }
            else
            {
                ClientGrouping = SourceObject.ClientGrouping.Copy();
            }
            PKClientGroupingID = SourceObject.PKClientGroupingID;

            ConditionTarget = SourceObject.ConditionTarget;
            if (SourceObject.ConditionTargetFilterRule != null)
            {
                this.ConditionTargetFilterRule = new SimpleRule();
                this.ConditionTargetFilterRule.DeepCopy(SourceObject.ConditionTargetFilterRule);
            }
            else
            {
                this.ConditionTargetFilterRule = null;
            }

            ConfiguratorContext = SourceObject.ConfiguratorContext;
            ParentCulture = SourceObject.ParentCulture;
            ActionCode = SourceObject.ActionCode;
            DiscountForCondition = SourceObject.DiscountForCondition;
            PromotionDiscountForCondition = SourceObject.PromotionDiscountForCondition;
            DetailDrawingID = SourceObject.DetailDrawingID;
        }
        #endregion

        #region Class Properties

        #region Description Data
        /// <summary>
        /// Set the composite description text of a rule
        /// </summary>
        public string Description
        {
            // Reads and writes m_sCompositeDescription directly, with no check on the value.
            get { return m_sCompositeDescription; }
            set { m_sCompositeDescription = value; }
        }
        #endregion

        #region Rule Stuff
        /// <summary>
        /// The ANDED subrules.  By definition, this is a SimpleRuleList
        /// </summary>
        public SimpleRuleList AndedRules
        {
            // The setter accepts null, which the other members read as an empty ANDed list.
            get { return m_lAndedRules; }
            set { m_lAndedRules = value; }
        }
        /// <summary>
        /// The "OR"s subrules.  By definition, this is a SimpleRuleList
        /// </summary>
        public SimpleRuleList OrRules
        {
            // The setter replaces the whole OR list, so assigning another rule's list makes the
            // two rules share one list object.
            get { return m_lOrRules; }
            set { m_lOrRules = value; }
        }

        /// <summary>
        /// Reload BOM Base Object on this request
        /// </summary>
        public BOMBaseUnit TargetBaseUnit { get; set; }
        /// <summary>
        /// ID reference for the BOMBaseUnit referenced above
        /// </summary>
        public int TargetBaseUnitID { get; set; }

        /// <summary>
        /// Reload BOM Assembly Object on this request
        /// </summary>
        public BOMAssembly TargetAssembly { get; set; }
        /// <summary>
        /// ID reference for the BOMAssembly referenced above
        /// </summary>
        public int TargetAssemblyID { get; set; }

        /// <summary>
        /// Reload BOM Part Object on this request
        /// </summary>
        public BOMPart TargetPart { get; set; }
        /// <summary>
        /// ID reference for the BOMPart referenced above
        /// </summary>
        public int TargetPartID { get; set; }

        #region SameCondition methods
        /// <summary>
        /// Compares the full condition, including the ANDed and OR subrules.
        /// </summary>
        public virtual bool SameCondition(SimpleRule rule)
        {
            return SameCondition(rule, true);
        }

        /// <summary>
        /// checkRelatedConditions also compares the ANDed and OR subrules
        /// </summary>
        public virtual bool SameCondition(SimpleRule rule, bool checkRelatedConditions)
        {
            // Compares only condition data. ID, RuleType, RuleOrder, Action, the custom action
            // function and its ID, CustomConditionFunctionID, Description, ProductGroupName, the
            // lookup error state and the Target objects (apart from their IDs) are never looked
            // at, so two rules that differ only in those still match.
            bool bRetVal;

            // A null argument never matches, even when this rule has only default values.
            if (rule == null)
            {
                return false;
            }

            // Each step ANDs into bRetVal, so once one field differs, the later && terms do not
            // run their comparisons, and nested SameCondition and CompareTo calls are skipped.
            bRetVal = ProductType == rule.ProductType && BaseProductType == rule.BaseProductType;
            bRetVal = bRetVal && Shape == rule.Shape && SeriesID == rule.SeriesID;
            bRetVal = bRetVal && WindowLocation == rule.WindowLocation;
            bRetVal = bRetVal && ShapeGroup == rule.ShapeGroup;
            bRetVal = bRetVal && ProductConfiguration == rule.ProductConfiguration;
            bRetVal = bRetVal && CustomSizing == rule.CustomSizing;
            // CustomConditionFunction is compared with ==, not by its ID.
            bRetVal = bRetVal && CustomConditionFunction == rule.CustomConditionFunction;
            bRetVal = bRetVal && SubUnitType == rule.SubUnitType;
            bRetVal = bRetVal && SubUnitName == rule.SubUnitName;
            bRetVal = bRetVal && LookRow == rule.LookRow;
            // Needs ConditionTypes to be non-null on this rule; the constructor and both copy
            // methods always give it a value.
            bRetVal = bRetVal && ConditionTypes.SameCondition(rule.ConditionTypes);

            bRetVal = bRetVal && this.QuoteEffectiveDate == rule.QuoteEffectiveDate;
            // Nullable fields use C#'s lifted ==, so two nulls match and a null never matches a
            // value; for example, MullLength null against 0 gives false.
            bRetVal = bRetVal && this.MullLength == rule.MullLength;
            bRetVal = bRetVal && this.MullThickness == rule.MullThickness;
            bRetVal = bRetVal && this.MullOption == rule.MullOption;
            bRetVal = bRetVal && this.MullOrientation == rule.MullOrientation;
            bRetVal = bRetVal && this.MullType == rule.MullType;
            bRetVal = bRetVal && this.ProductGroupID == rule.ProductGroupID;

            bRetVal = bRetVal && this.WrappingWidth == rule.WrappingWidth;
            bRetVal = bRetVal && this.WrappingHeight == rule.WrappingHeight;
            bRetVal = bRetVal && this.WindowGroupWidth == rule.WindowGroupWidth;
            bRetVal = bRetVal && this.WindowGroupHeight == rule.WindowGroupHeight;
            bRetVal = bRetVal && this.TemplateForWindowSet == rule.TemplateForWindowSet;
                        
            bRetVal = bRetVal && this.CheckManufacturerUser == rule.CheckManufacturerUser;
            bRetVal = bRetVal && this.CustomCalculation == rule.CustomCalculation;
            bRetVal = bRetVal && this.CustomCalculationValue == rule.CustomCalculationValue;

            // Only the Target IDs take part; the loaded TargetAssembly, TargetBaseUnit and
            // TargetPart objects do not.
            bRetVal = bRetVal && this.TargetAssemblyID == rule.TargetAssemblyID;
            bRetVal = bRetVal && this.TargetBaseUnitID == rule.TargetBaseUnitID;
            bRetVal = bRetVal && this.TargetPartID == rule.TargetPartID;

            //Check Rule Search based conditions
            bRetVal = bRetVal && this.RuleConditionSearchType == rule.RuleConditionSearchType;
            bRetVal = bRetVal && this.RuleConditionSearchString == rule.RuleConditionSearchString;

            //Clients
            bRetVal = bRetVal && this.PKClientGroupingID == rule.PKClientGroupingID;

            // When this rule has no client, the other must have none as well; when it has one,
            // ClientInfoForRule.CompareTo must return 0 for the other's client, which may be null.
            if (this.Client == null)
            {
                bRetVal = bRetVal && (rule.Client == null);
            }
            else
            {
                bRetVal = bRetVal && ((bRetVal && this.Client.CompareTo(rule.Client) == 0) ? true : false);
            }

            if (this.ClientGrouping == null)
            {
                bRetVal = bRetVal && (rule.ClientGrouping == null);
            }
            else
            {
                bRetVal = bRetVal && ((bRetVal && this.ClientGrouping.CompareTo(rule.ClientGrouping) == 0) ? true : false);
            }

            //Condition Target DataItem, Filter
            bRetVal = bRetVal && this.ConditionTarget == rule.ConditionTarget;
            // A non-null filter rule is compared through the one-argument overload, so its own
            // subrules are always checked, whatever checkRelatedConditions is.
            if (this.ConditionTargetFilterRule == null)
            {
                bRetVal = bRetVal && (rule.ConditionTargetFilterRule == null);
            }
            else
            {
                bRetVal = bRetVal && this.ConditionTargetFilterRule.SameCondition(rule.ConditionTargetFilterRule);
            }


            // The Source comparison runs only while everything before it has matched; it replaces
            // bRetVal, and since bRetVal was true it cannot undo an earlier mismatch.
            if (bRetVal)
            {
                if (this.Source == null)
                {
                    bRetVal = (rule.Source == null);
                }
                else
                {
                    bRetVal = this.Source.SameCondition(rule.Source);
                }
            }

            bRetVal = bRetVal && ConfiguratorContext == rule.ConfiguratorContext;
            bRetVal = bRetVal && this.ParentCulture == rule.ParentCulture;
            bRetVal = bRetVal && this.ActionCode == rule.ActionCode;
            bRetVal = bRetVal && this.DiscountForCondition == rule.DiscountForCondition;
            bRetVal = bRetVal && this.PromotionDiscountForCondition == rule.PromotionDiscountForCondition;
            bRetVal = bRetVal && this.DetailDrawingID == rule.DetailDrawingID;
            // With checkRelatedConditions false, two rules with different subrules still match if
            // their own fields agree.
            if (checkRelatedConditions)
            {
                //sections
                int icnt1 = (this.m_lAndedRules == null) ? 0 : this.m_lAndedRules.Count;
                // A null list and an empty list both count as 0, so a rule with null AndedRules
                // matches one with an empty list.
                int icnt2 = (rule.AndedRules == null) ? 0 : rule.AndedRules.Count;
                bRetVal = bRetVal && icnt1 == icnt2;
                // Subrules are compared by position, so the same two ANDed subrules stored in
                // reverse order give false. The loop stops at the first pair that does not match.
                for (int i = 0; bRetVal && i < icnt1; i++)
                {
                    bRetVal = this.m_lAndedRules[i].SameCondition(rule.AndedRules[i]);
                }

                // The OR lists are checked the same way, and only if the ANDed lists matched.
                icnt1 = (this.m_lOrRules == null) ? 0 : this.m_lOrRules.Count;
                icnt2 = (rule.OrRules == null) ? 0 : rule.OrRules.Count;
                bRetVal = bRetVal && icnt1 == icnt2;
                for (int i = 0; bRetVal && i < icnt1; i++)
                {
                    bRetVal = this.m_lOrRules[i].SameCondition(rule.OrRules[i]);
                }
            }
            // True only if every compared field and, when asked, every subrule pair matched.
            return bRetVal;
        }
        #endregion
        /// <summary>
        /// Returns true if this rule, or any of its subrules, contains a reference to a custom function
        /// </summary>
        public bool UsesCustomCondition
        {
            // Looks only at CustomConditionFunctionID, not at the CustomConditionFunction object,
            // so a rule holding a function object with ID CUSTOM_FUNCTION_NOTSPECIFIED reports
            // false unless a subrule has an ID set.
            get
            {
                // This rule's own ID is checked first, and the first hit at any level returns at
                // once without walking the rest.
                if (this.CustomConditionFunctionID != SimpleRule.CUSTOM_FUNCTION_NOTSPECIFIED)
                {
                    return true;
                }
                // For example, a rule with ID 0 whose only OR subrule has an ANDed subrule with ID
                // 5 reports true through two levels of recursion.
                if (m_lAndedRules != null)
                {
                    foreach (SimpleRule R in m_lAndedRules)
                    {
                        // As in the OR branch, ANDed subrules are checked recursively, so a custom
                        // function nested below an ANDed subrule is found.
                        if (R.UsesCustomCondition)
                        {
                            return true;
                        }
                    }
                }
                if (m_lOrRules != null)
                {
                    foreach (SimpleRule R in m_lOrRules)
                    {
                        if (R.UsesCustomCondition)
                        {
                            return true;
                        }
                    }
                }
                // The filter rule is not searched, so a custom function used only there is not
                // counted.
                return false;
            }
        }
                
        /// <summary>
        /// Outside code can only read this flag. Inside the class it is set by OnLookupErrorOccured
        /// and by the copy methods, and nothing shown here sets it back to false.
        /// </summary>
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
        /// Updates the error state before raising the event, so handlers already see ErrorOnLookup
        /// as true and the new message appended.
        /// </summary>
        protected virtual void OnLookupErrorOccured(string ErrorMessage)
        {
            ErrorOnLookup = true;
            // Each message is added after a CRLF, starting from the empty initial text, so one
            // error "A" gives "\r\nA" and a second error "B" gives "\r\nA\r\nB"; earlier messages
            // are never removed.
            LookupErrorMessage = LookupErrorMessage + "\r\n" + ErrorMessage;
            if (LookupErrorOccured != null)
            {
                // The event arguments carry only the newest message, not the whole accumulated
                // text.
                LookupErrorOccured(this, new LookupErrorOccuredEventArgs(ErrorMessage));
            }
        }
        /// <summary>
        /// Starts empty rather than null so that the first append in OnLookupErrorOccured yields
        /// plain text.
        /// </summary>
        private string sLookupErrorMessage = "";
        private bool bErrorOnLookup = false;

        /// <summary>
        /// Gets boolean set that indicates whether this rule contains any custom questions.
        /// Returns true if any of this object's subrules contain a custom question
        /// </summary>
        public bool ContainsQuestionCondition()
        {
            // Only the four question types listed count as a question condition; a null Source or
            // any other type falls through to the subrule checks.
            if (this.Source != null)
            {
                switch (this.Source.Type)
                {
                    case SimpleRuleQuestionTypes.CommonQuestion:
                    case SimpleRuleQuestionTypes.DataItemQuestion:
                    case SimpleRuleQuestionTypes.SystemValueQuestion:
                    case SimpleRuleQuestionTypes.GrillePatternQuestion:
                        {
                            return true;

                        }
                    default:
                        {
                            break;
                        }
                }
            }
            // A null ANDed list is skipped, and each ANDed subrule is searched recursively.
            if (m_lAndedRules != null)
            {
                foreach (SimpleRule SR in m_lAndedRules)
                {
                    if (SR.ContainsQuestionCondition())
                    {
                        return true;
                    }
                }
            }

            // The OR list is read through the OrRules property without a null check; a new rule
            // has an empty OR list, so this loop just runs zero times.
            foreach (SimpleRule R in this.OrRules)
            {
                // Both branches recurse, so question conditions at any depth below OR or ANDed
                // subrules are found.
                if (R.ContainsQuestionCondition())
                {
                    return true;
                }
            }

            // The filter rule is not searched, so a question used only there gives false.
            return false;
        }

        #endregion Rule Stuff
        #region Discount Stuff
        /// <summary>
        /// Both copy methods share this object between rules, and SameCondition compares it with
        /// ==.
        /// </summary>
        public CustomCalculation CustomCalculation;
        public Nullable<float> CustomCalculationValue;
        #endregion Discount Stuff
        #region Date Stuff
        /// <summary>
        /// The constructor sets this to DateTime.MinValue, and SameCondition requires the dates to
        /// be equal.
        /// </summary>
        public System.DateTime QuoteEffectiveDate;
        #endregion
        #region Mull Stuff
        /// <summary>
        /// Each mull value is null until it is set; SameCondition compares all five, and two nulls
        /// count as a match.
        /// </summary>
        public System.Nullable<Decimal> MullThickness;
        public System.Nullable<Decimal> MullLength;
        public string MullOption;
        public System.Nullable<MullTypes> MullType;
        public System.Nullable<MullOrientations> MullOrientation;
        #endregion
        #region New Stuff for using Search on product lines
        /// <summary>
        /// Both search values and ProductGroupID are compared in SameCondition; ProductGroupName is
        /// copied but never compared.
        /// </summary>
        public RuleConditionSearchType RuleConditionSearchType { get; set; }
        public string RuleConditionSearchString { get; set; }
        public int ProductGroupID { get; set; }
        public string ProductGroupName { get; set; }
        #endregion
        #region Grille Stuff
        /// <summary>
        /// These fields are used for the Grille Pattern
        /// </summary>
        public Nullable<float> WrappingWidth;
        /// <summary>
        /// Like WrappingWidth, each of these is null until set, and a null matches only another
        /// null in SameCondition.
        /// </summary>
        public Nullable<float> WrappingHeight;
        public Nullable<float> WindowGroupWidth;
        public Nullable<float> WindowGroupHeight;
        public Nullable<bool> TemplateForWindowSet;

        #endregion Grille Stuff

        #region Manufacturer User Stuff
        /// <summary>
        /// Copied by both copy methods and compared in SameCondition.
        /// </summary>
        public bool CheckManufacturerUser = false;
        #endregion


        #region Inventory items 
        /// <summary>
        /// Enumerated type used to identify proper type of lookup required to be mapped with rules 
        /// </summary>
        public ConditionTargetType ConditionTarget
        {
            // The constructor sets this to ThisUnitOrSubunit; SameCondition compares it, and both
            // copies carry it over.
            get;
            set;
        }

        /// <summary>
        /// Simple Rule used to check suitablity of a Condition at runtime
        /// This Rule could be used to run in an indirect method if the Condition Target is not assembly type
        ///    */e.g. This rule will be like when condition target is ConditionTargetType.MullIntersection then this rule should be [Is This Unit or a SubUnit Mullable = true]
        /// </summary>
        public SimpleRule ConditionTargetFilterRule
        {
            // The constructor sets this to null. Both copy methods give the copy its own new
            // filter rule: Copy fills it with a shallow Copy and DeepCopy with a DeepCopy.
            // SameCondition compares it together with its subrules.
            get;
            set;
        }
        #endregion
        #endregion  Class Properties
    }
}
