namespace WeltaRiaEditor
{
	/// <summary>
	/// This class exists to store the basic details of a particular rule.  Specifically, the only information
	/// in this class is information that will never change, even between database upgrades or catalog changes.
	/// This information is stored here so that it can be used in conjunction with the SimpleRuleTypes enumeration
	/// to store the rules in the new, more flexible fashion.
	///
	/// These correspond to the records in the RuleLists table.  Note that there is no direct relationship between
	/// the SimpleRuleTypes enumeration and the contents of this enumeration.  New items can be added to the database
	/// ad hoc, and won't necessarily have a corresponding item in the enumeration.  This will allow the enumeration
	/// to be stable across versions, while allowing the database to store items relevant only to the client for which
	/// it was generated.  It can be generated at any time in the future, and will not necessarily have the same contents
	/// as previous versions.
	/// </summary>
	public class RuleListDetails
	{
		/// <summary>
		/// No argument constructor.  Without the proper sequence of calls to initialize the rule list, this class is
		/// useless.
		/// </summary>
		public RuleListDetails()
		{
		}
		/// <summary>
		/// RuleListID from the RuleLists table.  This is the unique ID of a particular rule list, and is used as a foreign
		/// key in the PricingRules table to tie a particular pricing rule into its proper rule list.
		/// </summary>
		public int RuleListID
		{
            // Per the class summary, this value is a foreign key in the PricingRules table, so it
            // must match an existing RuleLists record.
            get; set;
		}
		/// <summary>
		/// Reference to the SimpleRuleTypes enumeration.  This value is saved in the database (PricingRules.Type), and
		/// should never, ever, change, since it is saved in the database.  This ensures that the client can change any
		/// time that they desire, and we always maintain the ability to pull this information back up.
		/// </summary>
		public SimpleRuleTypes RuleType
		{
			// This value is persisted as PricingRules.Type, so its enum values must never be
			// renumbered.
			set;
			get;
		}
		/// <summary>
		/// ID from the PriceBooks table that is tied to this rule list.  Configuration, Limitation, and Drawing rules
		/// will typically have a value of -1 for this property.
		/// </summary>
		public int PriceBookID
		{
            get; set;
		}
		/// <summary>
		/// Name from the PriceBooks table that is tied to this rule list.
		/// </summary>
		public string PriceBookName
		{
            get; set;
		}
		/// <summary>
		/// Unique ID from the Parametrics table corresponding to this rule list.  This enables us to tie the rules
		/// to a particular parametric.  This is important for importing and exporting rules, and for performing a
		/// diff between rules.
		/// </summary>
		public int ParametericID
		{
            get; set;
		}
		/// <summary>
		/// Backend name from the Parametrics table.  Again, stored for reference.
		/// </summary>
		public string ParametericBackendName
		{
            get; set;
		}
		/// <summary>
		/// This will contain the ID of the BOM for the SimpleRuleType "BOM Rule"
		/// It is the most efficient to save this in RuleList.
		/// </summary>
		public int BomTargetID
		{
            get; set;
		}
		/// <summary>
		/// Cached display name for BOMTargetName inside the Parametric Drawing Rule UI.
		/// </summary>
		public string BomTargetName
		{
            get; set;
		}
	}
}
