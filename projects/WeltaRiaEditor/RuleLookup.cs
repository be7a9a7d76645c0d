/*
 * Defines a lookup table used by rules, whose use type (such as pricing, bill of materials or
 * question filtering) and lookup type (dimension, attribute or range) decide how it is classified.
 * GetChangeControlType maps that pair, plus the action for drawing parameters, to a change control
 * object type. GetAttributeGroupType maps the pair to the pricing type for the attribute list box.
 * Both throw NotImplementedException on combinations they do not cover. Setting BOMLookupType also
 * sets LookupType, and lookups order by name through CompareTo.
 */
using System;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
	#region RuleLookup

	/// <summary>
	/// A pricing lookup includes 2 variables and lets you look up a solution from
	/// a pricing grid
	/// </summary>
	public class RuleLookup : IComparable
	{
		public const string NoAttributeValue = "NoValueNV123";
		public const int NameMaxLength = 50;
		
		#region Backing Vars
		private int m_iID;
		private int m_iCustomCalculationID;
		private int m_iGroupID;
		private string m_sName;
		private RuleLookupUseTypes m_eUseType;
		private RuleLookupTypes m_eLookupType;
		private StandardCalculations m_eStandardCalculation;
		private RuleDimLookupRoundingOrders m_eLookupMethod;
		private CustomCalculation m_oCustomCalc;
		private CustomCalculationDimensions m_eCalcDimension;
		private Guid m_gMainDimID;
		private Guid m_gCompDimID;
		private RecordIdAndName m_oMainDim;
		private RecordIdAndName m_oCompDim;
		private RuleLookupColumnList m_oColumns;
		private BOMRuleLookupTypes _bomLookupType; 
		#endregion
		
		
		public int ID
		{
			get { return m_iID; }
			set { m_iID = value; }
		}

		public string Name
		{
			get { return m_sName; }
			set { m_sName = value; }
		}

		public int GroupID
		{
			get { return m_iGroupID; }
			set { m_iGroupID = value; }
		}

		public RuleLookupUseTypes UseType
		{
			get { return m_eUseType; }
			set { m_eUseType = value; }
		}

		public RuleLookupTypes LookupType
		{
			get { return m_eLookupType; }
			set { m_eLookupType = value; }
		}

        /// <summary>
        /// This keeps the LookupType in sync with what the UI has chosen as the
        /// lookup type.
        /// </summary>
        public BOMRuleLookupTypes BOMLookupType
        {
            get { return _bomLookupType; }
            set
            {
                // The BOM value is stored first, then LookupType is derived from it. Setting
                // LookupType directly does not update BOMLookupType, so the two agree only when
                // this setter is used last.
                _bomLookupType = value;
                switch (_bomLookupType)
                {
                    case BOMRuleLookupTypes.NotSet:
                        LookupType = RuleLookupTypes.NotSet;
                        break;
                    case BOMRuleLookupTypes.Attribute:
                        LookupType = RuleLookupTypes.Attribute;
                        break;
                    case BOMRuleLookupTypes.Dimension:
                        LookupType = RuleLookupTypes.Dimension;
                        break;
                    // The three range kinds all collapse into Range, so LookupType alone cannot
                    // tell them apart, while BOMLookupType keeps the detail; MullThicknessRange,
                    // for example, stores Range.
                    case BOMRuleLookupTypes.DimensionRange:
                    case BOMRuleLookupTypes.MullLengthRange:
                    case BOMRuleLookupTypes.MullThicknessRange:
                        LookupType = RuleLookupTypes.Range;
                        break;
                    default:
                        LookupType = RuleLookupTypes.NotSet;
                        break;
                }
            }
        }

		public StandardCalculations StandardCalculation
		{
			get { return m_eStandardCalculation; }
			set { m_eStandardCalculation = value; }
		}

		public RuleDimLookupRoundingOrders LookupMethod
		{
			get { return m_eLookupMethod; }
			set { m_eLookupMethod = value; }
		}

		//this is only to be used by queries, don't create custom calcs in here
		//directly, use the CustomCalculation property
		public int CustomCalculationID
		{
			get { return m_iCustomCalculationID; }
			set { m_iCustomCalculationID = value; }
		}

		public CustomCalculation CustomCalculation
		{
			get { return m_oCustomCalc; }
			set { m_oCustomCalc = value; }
		}

		public CustomCalculationDimensions CalcDimension
		{
			get { return m_eCalcDimension; }
			set { m_eCalcDimension = value; }
		}

		public Guid MainDimensionID
		{
			get { return m_gMainDimID; }
			set { m_gMainDimID = value; }
		}

		public Guid CompareDimensionID
		{
			get { return m_gCompDimID; }
			set { m_gCompDimID = value; }
		}

		public RecordIdAndName MainDimension
		{
			get { return m_oMainDim; }
			set { m_oMainDim = value; }
		}

		public RecordIdAndName CompareDimension
		{
			get { return m_oCompDim; }
			set { m_oCompDim = value; }
		}

		public RuleLookupColumnList Columns
		{
			get { return m_oColumns; }
			set { m_oColumns = value; }
		}

        public string TableNotes { get; set; }

        public int PriceBookID { get; set; }

        /// <summary>
        /// The price mod that this rule lookup table is mapped to
        /// </summary>
        public int PriceModID { get; set; }

        public PriceMod PriceMod { get; set; }

        public int ValidateFullPartNumber { get; set; }

		/// <summary>
		/// Referenced objects are created up front, so Columns, CustomCalculation, MainDimension
		/// and CompareDimension start non-null. The dimension IDs start as Guid.Empty and every
		/// enum starts as NotSet.
		/// </summary>
		public RuleLookup()
		{
			m_iID = 0;
			m_iCustomCalculationID = 0;
			m_iGroupID = 0;
			m_sName = string.Empty;
			m_eUseType = RuleLookupUseTypes.NotSet;
			m_eLookupType = RuleLookupTypes.NotSet;
			m_eStandardCalculation = StandardCalculations.NotSet;
			m_eLookupMethod = RuleDimLookupRoundingOrders.NotSet;
			m_oCustomCalc = new CustomCalculation();
			m_eCalcDimension = CustomCalculationDimensions.NotSet;
			m_gMainDimID = Guid.Empty;
			m_gCompDimID = Guid.Empty;
			m_oMainDim = new RecordIdAndName();
			m_oCompDim = new RecordIdAndName();
			m_oColumns = new RuleLookupColumnList();
		}

		#region IComparable Members
		
		public int CompareTo(object obj)
		{
			int RetVal = 0;
			// The cast throws InvalidCastException for any object that is not a RuleLookup; a null
			// argument gives 0, so it compares equal.
			RuleLookup pOther = (RuleLookup)obj;

			if (pOther != null)
			{
				// Uses string.CompareTo, which is culture-sensitive; a null Name on this instance
				// throws.
				RetVal = this.Name.CompareTo(pOther.Name);
			}

			return RetVal;
		}

		#endregion

		/// <summary>
		/// Returns the change control type of the lookup table based
		/// on its use type and lookup type
		/// </summary>
		/// <returns>the change control object type</returns>
		public ChangeControlObjectTypes GetChangeControlType(ChangeControlActions action)
		{
			// Reads the current UseType and LookupType, so set both, or BOMLookupType, before
			// calling.
			return GetChangeControlType(this.UseType, this.LookupType, action);
		}

		/// <summary>
		/// Returns the change control type of the lookup table based
		/// on its use type and lookup type
		/// </summary>
		/// <param name="useType">the use type</param>
		/// <param name="lookupType">the lookup type</param>
		/// <returns>the change control object type</returns>
		static private ChangeControlObjectTypes GetChangeControlType(RuleLookupUseTypes useType, RuleLookupTypes lookupType, ChangeControlActions action)
		{
			// Starts as InvalidType, and any use and lookup pair not matched below leaves it
			// there, which makes the method throw at the end.
			ChangeControlObjectTypes ccRetVal = ChangeControlObjectTypes.InvalidType;

            switch (useType)
            {
                case RuleLookupUseTypes.QuestionFiltering:
                case RuleLookupUseTypes.QuestionDefaultAnswerSetting:
                case RuleLookupUseTypes.QuestionAnswerSetting:
                case RuleLookupUseTypes.Limitations:
                case RuleLookupUseTypes.AnswerDisplayPropertyOverrides:
                    {
                        // The five question and limitation use types share one mapping and ignore
                        // the action.
                        switch (lookupType)
                        {
                            case RuleLookupTypes.Dimension:
                                ccRetVal = ChangeControlObjectTypes.RuleLookupDimension;
                                break;
                            case RuleLookupTypes.Attribute:
                                ccRetVal = ChangeControlObjectTypes.RuleLookupAttribute;
                                break;
                            case RuleLookupTypes.Range:
                                ccRetVal = ChangeControlObjectTypes.RuleLookupRange;
                                break;
                        }
                    }
                    break;
                case RuleLookupUseTypes.DrawingParameterValues:
                    // Drawing parameter tables are classified only as attribute lookups, and here
                    // the action picks the create, edit or delete type. A different lookup type,
                    // or an action other than Add, Edit or Delete, throws.
                    if (lookupType == RuleLookupTypes.Attribute)
                    {
                        switch (action)
                        {
                            case ChangeControlActions.Add:
                                ccRetVal = ChangeControlObjectTypes.DrawingParameterLookupTableCreate;
                                break;
                            case ChangeControlActions.Edit:
                                ccRetVal = ChangeControlObjectTypes.DrawingParameterLookupTableEdit;
                                break;
                            case ChangeControlActions.Delete:
                                ccRetVal = ChangeControlObjectTypes.DrawingParameterLookupTableDelete;
                                break;
                        }
                    }
                    break;

                case RuleLookupUseTypes.Pricing:
                    // Pricing gives each lookup type its own pricing type; Pricing with Range, for
                    // example, gives PricingRange.
                    switch (lookupType)
                    {
                        case RuleLookupTypes.Dimension:
                            ccRetVal = ChangeControlObjectTypes.PricingDim;
                            break;

                        case RuleLookupTypes.Attribute:
                            ccRetVal = ChangeControlObjectTypes.PricingNonDim;
                            break;

                        case RuleLookupTypes.Range:
                            ccRetVal = ChangeControlObjectTypes.PricingRange;
                            break;
                    }
                    break;

                case RuleLookupUseTypes.BillOfMaterials:
                    // Bill-of-materials tables are classified only as attribute or range lookups,
                    // so a BOM Dimension lookup throws.
                    switch (lookupType)
                    {
                        case RuleLookupTypes.Attribute:
                            ccRetVal = ChangeControlObjectTypes.BOMNonDimLookups;
                            break;

                        case RuleLookupTypes.Range:
                            ccRetVal = ChangeControlObjectTypes.BOMRangeLookups;
                            break;
                    }
                    break;
            }

			//validate we got one
			if (ccRetVal == ChangeControlObjectTypes.InvalidType)
				throw new NotImplementedException();

			return ccRetVal;
		}

		/// <summary>
		/// Gets the type of rule lookup so that you can pass it to
		/// the attribute list box for updating
		/// </summary>
		/// <returns></returns>
        public PricingType GetAttributeGroupType()
        {
            // Range lookups map to the same pricing type as dimension lookups in both branches.
            // Unlike GetChangeControlType, BillOfMaterials and DrawingParameterValues accept a
            // Dimension lookup here. NotSet or any unlisted use or lookup type throws
            // NotImplementedException.
            switch (this.UseType)
            {
                case RuleLookupUseTypes.QuestionFiltering:
                case RuleLookupUseTypes.QuestionDefaultAnswerSetting:
                case RuleLookupUseTypes.QuestionAnswerSetting:
                case RuleLookupUseTypes.Limitations:
                case RuleLookupUseTypes.AnswerDisplayPropertyOverrides:
                case RuleLookupUseTypes.DrawingParameterValues:
                case RuleLookupUseTypes.BillOfMaterials:
                    switch (this.LookupType)
                    {
                        case RuleLookupTypes.Dimension:
                            return PricingType.DimensionAttribute;
                        case RuleLookupTypes.Attribute:
                            return PricingType.AttributeNoPrice;
                        case RuleLookupTypes.Range:
                            return PricingType.DimensionAttribute;
                        default:
                            throw new NotImplementedException();
                    }
                case RuleLookupUseTypes.Pricing:
                    switch (this.LookupType)
                    {
                        case RuleLookupTypes.Dimension:
                            return PricingType.Dimension;
                        case RuleLookupTypes.Attribute:
                            return PricingType.Attribute;
                        case RuleLookupTypes.Range:
                            return PricingType.Dimension;
                        default:
                            throw new NotImplementedException();
                    }
                default:
                    throw new NotImplementedException();
            }
        }
	}
	#endregion
    
}
