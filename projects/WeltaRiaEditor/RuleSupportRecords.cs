using ZALDETIA.Services.Data;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Stores cached information for a particular rule that is needed by the UI and/or utility class to properly load
	/// a particular rule from the database.  This information does not get modified or altered during editing, and
	/// is simply a shuttle of data to the rule-specific UI.
	/// </summary>
	public class RuleSupportRecords
	{
		/// <summary>
		/// Generic constructor to create defaults that will enable the UI to work.
		/// </summary>
		public RuleSupportRecords()
		{
		}

		/// <summary>
		/// Stores the rule type that this cached data is valid for.  Used by the UI to validate the cached data before use.
		/// </summary>
		public SimpleRuleTypes RuleType
		{
			set;
			get;
		}
		/// <summary>
		/// Stores the Pricebook ID that this cached data is valid for.  Used by the UI to validate the cached data before use.
		/// </summary>
		public int PriceBookID
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of custom functions used as conditions 
		/// </summary>
		public CustomFunctionList CustomConditions
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of custom functions used as actions 
		/// </summary>
		public CustomFunctionList CustomActions
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of custom functions used as values
		/// </summary>
		public CustomFunctionList CustomValues
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of custom calculations used in conditions
		/// </summary>
		public CustomCalculationList CustomCalculations
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of lookup tables 
		/// </summary>
		public RuleLookupList RuleLookupTables
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of BOM support records
		/// </summary>
		public BOMSupportRecords BOMSupportRecords
		{
			set;
			get;
		}
        /// <summary>
        /// Contains the cache of available step sets.
        /// </summary>
        public StepSetList StepSets
        {
            set;
            get;
        }
        /// <summary>
        /// Contains the cache of pricemod records 
        /// </summary>
        public PriceModList PriceMods
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of drawing parametrics
		/// </summary>
		public DrawingParametric[] DrawingParametrics
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of detail drawings 
		/// </summary>
		public List<DetailDrawing> DetailDrawings
		{
			set;
			get;
		}
		/// <summary>
		/// Contains the cache of EntryDoorGroups
		/// </summary>
		public EntryDoorGroupList EntryDoorGroups
		{
			set;
			get;
		}

		public bool IsCorrectCache(SimpleRuleTypes ruleType, int priceBookID)
		{
			// The PriceBookID must match only for pricing rule types. Other types share one cache
			// per rule type, whatever book they are in.
			return (ruleType == this.RuleType && (priceBookID == this.PriceBookID || !RuleDefinition.IsPricingRule(ruleType))); 
		}
	}
}
