using System;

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
	public class ActionInformation
	{
		/// <summary>
		/// Base constructor for ActionInformation.  IDs are initialized to -1, which signifies that this is a new rule
		/// Enum defaults are initialized to -1, which signifies that the action at save time was either not set prior to save, or not used.
		/// </summary>
		public ActionInformation()
		{
			// A RuleActionID of -1 marks an unsaved or blank action. HasActionForScripting treats
			// this value as no action.
			this.RuleActionID = -1;
			this.TargetSeries = -1;
			// -1 cast to the enum means "not set", and it may match no named member.
			this.TargetProductConfiguration = (ProductConfigurations)(-1);
            this.TargetBaseProductType = ProductTypes.NotSpecified;
        }

		/// <summary>
		/// This property represents the Action that will be applied.
		/// </summary>
		public SRActions Action
		{
			set;
			get;
		}
		/// <summary>
		/// If a target Question is used, this property will hold that question.
		/// </summary>
		public SimpleRuleQuestion TargetQuestion
		{
			set;
			get;
		}
		/// <summary>
		/// Remove a Product Type from the list of available options.
		/// </summary>
		public ProductTypes TargetProductType
		{
			set;
			get;
		}
		public WindowTypes TargetShape
		{
			set;
			get;
		}
		/// <summary>
		/// Reserved for future use.
		/// </summary>
		public int CustomActionFunctionID
		{
			set;
			get;
		}
		public CustomFunction CustomAction
		{
			get;
			set;
		}
		public int RuleActionID
		{
			set;
			get;
		}
		public int RuleLookupTableID
		{
			set;
			get;
		}
		public RuleLookup RuleLookup
		{
			set;
			get;
		}
		/// <summary>  
		/// This is an internal property that only Special Shapes limitation rules should use.
		/// </summary>
		public ProductTypes TargetBaseProductType
		{
			set;
			get;
		}
		/// <summary>  
		/// This is an internal property that only Special Shapes limitation rules should use.
		/// </summary>
		public ProductConfigurations TargetProductConfiguration
		{
			set;
			get;
		}
		/// <summary>  
		/// This is an internal property that only Special Shapes limitation rules should use.
		/// </summary>
		public int TargetSeries
		{
			set;
			get;
		}
		/// <summary>   
		/// Property name that this action needs to enable/disable/display (for alwaysdisable/alwaysenable rules)   
		/// </summary>
		public string TargetPropertyName
		{
			get;
			set;
		}

        /// <summary>
		/// Property value that this action needs to define  
		/// </summary>
		public string TargetPropertyValue
		{
			get;
			set;
		}

        /// <summary>
        /// The ID of the <see cref="StepSet" /> that the rule is using (<see langword="null"/> if <see cref="StepSet" /> is <see langword="null"/>).
        /// </summary>
        public int? StepSetID
        {
            get;
            set;
        }

        /// <summary>
        /// The <see cref="StepSet" /> that the rule is using (may be <see langword="null"/>).
        /// </summary>
        public StepSet StepSet
        {
            get;
            set;
        }

        virtual public void Copy(ActionInformation SourceObject)
		{
			this.DeepCopy(SourceObject);
		}

		virtual public void DeepCopy(ActionInformation SourceObject)
		{
			this.Action = SourceObject.Action;
			this.CustomActionFunctionID = SourceObject.CustomActionFunctionID;
			this.RuleLookupTableID = SourceObject.RuleLookupTableID;
			// RuleLookup is assigned by reference, so the copy and the source share the same
			// lookup object.
			this.RuleLookup = SourceObject.RuleLookup;
			this.TargetProductType = SourceObject.TargetProductType;
			this.TargetShape = SourceObject.TargetShape;
			this.TargetBaseProductType = SourceObject.TargetBaseProductType;
			this.TargetProductConfiguration = SourceObject.TargetProductConfiguration;
			this.TargetSeries = SourceObject.TargetSeries;

			if (SourceObject.TargetQuestion != null)
			{
				SimpleRuleQuestion targetQuestion = new SimpleRuleQuestion();
				targetQuestion.DeepCopy(SourceObject.TargetQuestion);
				this.TargetQuestion = targetQuestion;
			}
			else
			{
				this.TargetQuestion = null;
			}

			this.TargetPropertyName = SourceObject.TargetPropertyName;
			this.TargetPropertyValue = SourceObject.TargetPropertyValue;

			// A new CustomFunction is built from ID, Name, Type, Description and PriceBookID only;
			// any other members are not carried over.
			if (SourceObject.CustomAction != null)
			{
				this.CustomAction = new CustomFunction(SourceObject.CustomAction.ID, SourceObject.CustomAction.Name,
					SourceObject.CustomAction.Type);
				this.CustomAction.Description = SourceObject.CustomAction.Description;
				this.CustomAction.PriceBookID = SourceObject.CustomAction.PriceBookID;
			}
			else
			{
				this.CustomAction = null;
			}

            this.StepSetID = SourceObject.StepSetID;
            // If the source has no StepSet, this object's StepSet is cleared as well,
            // and StepSetID is always overwritten.
            if (SourceObject.StepSet != null)
            {
                this.StepSet = new StepSet(SourceObject.StepSet.ID, SourceObject.StepSet.Name);
            }
            else
            {
                this.StepSet = null;
            }
        }
	}
}
