using System.ComponentModel;

namespace WeltaRiaEditor.RuleBuilder.UI
{
	/// <summary>
	/// Grid row for one rule or rule group: keeps the stored description and splits it into an
	/// action column and a condition column for display.
	/// </summary>
	public class RVPKRule: ARuleNode
	{
		/// <summary>
		/// Name for Named Rule Groups
		/// Action text for simple rules
		/// </summary>
		public override string Name { get; set; }


		/// <summary>
		/// Any associated integer identifier
		/// </summary>
		public override int ID { get; set; }

        /// <summary>
        /// For simple rules - nullable int value for the rule identifier
        /// For groups - null value
        /// </summary>
        public override int? RuleListID { get; set; }

		/// <summary>
		/// Order within its Parent Rule or Rule Group
		/// </summary>
		public override int Order { get; set; }


		/// <summary>
		/// Rule ID of the containing Rule Group, or -1 if this rule is not contained in a group
		/// </summary>
		public override int ParentGroupID { get; set; }

        /// <summary>
        /// RuleType - for simple rules
        /// </summary>
        public override SimpleRuleTypes RuleType { get; set; }

        /// <summary>
        /// Action used for Simple Rules
        /// </summary>
        public SRActions Action { get; set; }

		/// <summary>
		/// Child rules for rules of which all must be satisfied (AND)
		/// </summary>
		public System.Collections.Generic.List<ARuleNode> AndedRules { get; set; }

		/// <summary>
		/// Child rules for rules of which at least one must be satisfied (OR)
		/// </summary>
		public System.Collections.Generic.List<ARuleNode> OrRules { get; set; } 

        /// <summary>
        /// Sets the split point in the full description so that the description can be displayed appropriately
        /// </summary>
        public int SplitPoint { private get; set; }

		private string m_sFullDescription;

		public string FullDescription 
		{
			get
			{
				return m_sFullDescription;
			}

			set
			{
				// Setting the same text again returns early, so SplitPoint and the split columns
				// are left as they are.
				if (m_sFullDescription == value)
					return;

				m_sFullDescription = value;
				string sActionDescription = " ";
				string sConditionDescription = " ";

				if (!string.IsNullOrEmpty(m_sFullDescription)  )
				{
					sActionDescription = FullDescription;
					// A SplitPoint outside 0..Length, such as the -1 set by the constructor, is
					// replaced by GetSplitPoint before splitting.
					if (SplitPoint < 0 || SplitPoint > m_sFullDescription.Length)
						SplitPoint = GetSplitPoint(m_sFullDescription);

					// When SplitPoint equals Length, the whole text stays in the action column and
					// the condition column stays " ".
					if (SplitPoint >= 0 && SplitPoint < m_sFullDescription.Length)
					{
						sActionDescription = FullDescription.Substring(0, SplitPoint);
						// Example: with SplitPoint 10, "Set price  for all units" gives the action
						// "Set price " and the condition "for all units", with leading whitespace
						// trimmed.
						sConditionDescription = FullDescription.Substring(SplitPoint).TrimStart(null);
	                    sConditionDescription = "\t" + sConditionDescription;
						// This replacement must run before the " or For" one below, because that
						// pattern only matches once "for " has been capitalised.
						sConditionDescription = sConditionDescription.Replace("for ", "For ");
	                    sConditionDescription = sConditionDescription.Replace(" or For", "\n\nOR\tFor");
	                    sConditionDescription = sConditionDescription.Replace("units where ", "units\n\t\tWhere ");
	                    sConditionDescription = sConditionDescription.Replace("and where ", "\n\tAND\tWhere ");
	                    sConditionDescription = sConditionDescription.Replace(", on", ",\n\t  on"); 
					}
				}
				
				m_sActionDescription = sActionDescription;
				m_sConditionDescription = sConditionDescription;
			}
		}

        /// <summary>
		/// Constructor
		/// </summary>
		public RVPKRule()
		{
			ChildRules = new System.Collections.ObjectModel.ObservableCollection<ARuleNode>();
			// The field starts as null, so this "" still passes the equality check and sets both
			// display parts to " ".
			FullDescription = "";
			RuleListID = null; //No Rules lists are valid with a 0 id
			SplitPoint = -1;
		}


        public override int Height
        {
            get
            {
            	int nExtraLinesNeeded = 0;

                foreach(string sValue in Values)
                {
	                nExtraLinesNeeded = System.Math.Max(nExtraLinesNeeded, PKRuleViewUtility.GetNewLineCount(sValue));
                }

                // Each row line is 12 units high. Example: the most newlines in any one column is
                // 2, so the height is 12 * 3 = 36.
                return 12 * (nExtraLinesNeeded + 1);
            }
        }


        private string m_sActionDescription =  " ";
        private string m_sConditionDescription = " ";

		public override System.Collections.Generic.List<string> Values
		{
			get
			{
				string actionDescription = " ";
				string conditionDescription = " ";
				if (IsGroup)
				{
					if (IsEmptyGroup)
					{
						actionDescription = string.Format(Strings.ActionTextForEmptyGroup, Name);
					}
					else
					{
						actionDescription = string.Format(Strings.ActionTextForGroup, Name);
					}
					
					// A length of 0 or 1, including the " " placeholder, falls back to the split
					// condition text.
					if(FullDescription.Length > 1)
					{
						conditionDescription = FullDescription;
					}
					else
					{
						conditionDescription = m_sConditionDescription;
					}
				}
				else
				{
					actionDescription = m_sActionDescription;
					conditionDescription = m_sConditionDescription;
				}
				return new System.Collections.Generic.List<string>
					{
						ID.ToString(),
						Order.ToString(),
						actionDescription,
						conditionDescription
					};
			}
			// Values is derived from the other properties, so assigning it has no effect.
			set
			{
			}
		}


        /// <summary>
        /// Does this item match a filter string for the visible grid?
        /// </summary>
        /// <param name="FilterString"></param>
        /// <returns></returns>
        public override bool MatchesFilterString(string FilterString)
        {
            foreach(string strVal in Values)
            {
                // The ID and Order strings are searched too, so a filter of "12" also matches ID
                // 12 or any order containing 12.
                int nIndex = strVal.IndexOf(FilterString, System.StringComparison.OrdinalIgnoreCase);
                if(nIndex >= 0) 
                    return true;
            }           
            return false;
        }

        /// <summary>
        /// Implements the ARuleNode Description property, that stores the precomputed description for 
        /// the rule. Mainly used for Report Generation in Rule Sets
        /// </summary>
        public override string Description
        {
            get
            {
                return this.FullDescription;
            }
        }
    }
}
