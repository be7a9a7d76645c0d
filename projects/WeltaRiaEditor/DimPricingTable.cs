/*
 * Holds a dimension pricing grid as a bindable list of records, each giving a price for one exact
 * width and height pair. It also defines a separate named list type built from the same record
 * type. GetUniqueWidths and GetUniqueHeights read the grid's two axes from the records, and
 * GetPrice finds the cell where both values match exactly. The table's ID, name, dimension and
 * lookup method are stored as metadata and take no part in these lookups.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
    public class DimPricingTable : BindingList<DimPricingRecord>
	{
		#region Backing Vars
		private int m_iPricingLookupID;
		private string m_sName;
		private CustomCalculationDimensions m_eDimension;
		private RuleDimLookupRoundingOrders m_eLookupMethod;
		#endregion


		public int PricingLookupID
		{
			get { return m_iPricingLookupID; }
			set { m_iPricingLookupID = value; }
		}

		public string Name
		{
			get { return m_sName; }
			set { m_sName = value; }
		}

		public CustomCalculationDimensions Dimensions
		{
			get { return m_eDimension; }
			set { m_eDimension = value; }
		}

		public RuleDimLookupRoundingOrders LookupMethod
		{
			get { return m_eLookupMethod; }
			set { m_eLookupMethod = value; }
		}


        public DimPricingTable(int PricingLookupID, string sName, CustomCalculationDimensions eDimension, RuleDimLookupRoundingOrders eLookupMethod)
        {
            m_iPricingLookupID = PricingLookupID;
            m_sName = sName;
            m_eDimension = eDimension;
            m_eLookupMethod = eLookupMethod;
        }

		/// <summary>
		/// Gets the unique heights in this pricing table
		/// </summary>
		/// <returns>the unique set of heights</returns>
		public List<float> GetUniqueHeights() 
		{ 
			List<float> pHeights = new List<float>();
			foreach(DimPricingRecord rec in this)
			{
				// Duplicates are dropped with List.Contains, which uses exact float equality, so
				// 36 and 36.0001 become two separate headings. The first occurrence is kept, and
				// the scan is quadratic in the record count.
				if (!pHeights.Contains(rec.Height))
					pHeights.Add(rec.Height);
			}

            // Sorted ascending so the headings come out in order whatever the record order is; an
            // empty table gives an empty list.
            pHeights.Sort();

			return pHeights;
		}
		
		/// <summary>
		/// Gets the unique widths in this pricing table
		/// </summary>
		/// <returns>the unique set of widths</returns>
		public List<float> GetUniqueWidths() 
		{ 
			List<float> pWidths = new List<float>();
			foreach(DimPricingRecord rec in this)
			{
				// Same rule as for heights: exact float match, first occurrence kept, then an
				// ascending sort.
				if (!pWidths.Contains(rec.Width))
					pWidths.Add(rec.Width);
			}

            pWidths.Sort();

			return pWidths;
		}
		
		/// <summary>
		/// Get the price associated with Width/Height dims
		/// </summary>
		/// <param name="Width">the width</param>
		/// <param name="Height">the height</param>
		/// <returns>the price</returns>
		public float GetPrice(float Width, float Height)
		{
			// Returns the price of the first record, in list order, whose width and height both
			// equal the arguments exactly. With duplicate pairs, the later records are never
			// reached.
			foreach(DimPricingRecord rec in this)
			{
				if ((rec.Width == Width) && (rec.Height == Height))
					return rec.Price;
			}
			// -999999f comes back when no record matches, including on an empty table, so callers
			// must test for it rather than treat it as a price.
			return -999999f;
		}

        public override string ToString()
        {
            return m_sName;
        }
	}

    /// <summary>
    /// Only a name and the inherited list, with no lookup logic of its own; ToString gives the
    /// name, so the table displays by name.
    /// </summary>
    public class RangeLookUpTable : BindingList<DimPricingRecord>
    {
        #region Backing Vars
        private string m_sName;
        #endregion

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        public RangeLookUpTable()
        { 
            m_sName = string.Empty;
        }

        public override string ToString()
        {
            return m_sName;
        }
    }

    /// <summary>
    /// This is a record for our pricing grid, we need an entry for every
    /// possible width/height combination
    /// </summary>
    public class DimPricingRecord
    {
        #region Backing Vars
        private string m_sPriceCode;
        private string m_sDesc;
        private string m_sDate;
        private float m_fWidth;
        private float m_fHeight;
        private float m_fPrice;
        private float m_fTotal;
        private int m_iGroupID;
        private int m_iPriceBook;
        private Guid m_oGuid;
        #endregion


        public string PriceCode
        {
            get { return m_sPriceCode; }
            set { m_sPriceCode = value; }
        }

        public string Description
        {
            get { return m_sDesc; }
            set { m_sDesc = value; }
        }

        public string EffectiveDate
        {
            get { return m_sDate; }
            set { m_sDate = value; }
        }

        public float Width
        {
            get { return m_fWidth; }
            set { m_fWidth = value; }
        }

        public float Height
        {
            get { return m_fHeight; }
            set { m_fHeight = value; }
        }

        public float Price
        {
            get { return m_fPrice; }
            set { m_fPrice = value; }
        }

        /// <summary>
        /// Stored as it is set; it is not computed from Width and Height here.
        /// </summary>
        public float TotalWidthAndHeight
        {
            get { return m_fTotal; }
            set { m_fTotal = value; }
        }

        public int GroupID
        {
            get { return m_iGroupID; }
            set { m_iGroupID = value; }
        }

        public int PriceBookID
        {
            get { return m_iPriceBook; }
            set { m_iPriceBook = value; }
        }

        public Guid GUID
        {
            get { return m_oGuid; }
            set { m_oGuid = value; }
        }
        
    }
}
