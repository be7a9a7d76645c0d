/*
 * Identifies a window template by series, product type, base product type, shape, product
 * configuration, sub-unit type and an unordered list of split sub-unit types, and carries data
 * looked up for it afterwards. The key members are fixed at construction. The copy constructors
 * derive a new combination from an existing one by swapping one or two key members, and all of
 * them funnel into the seven-argument constructor. Looked-up members such as window IDs and
 * backend names sit behind the Loaded flag and throw until a caller sets Loaded to true. Equals
 * and GetHashCode use only the key members, treating split lists as equal when they hold the same
 * values in any order.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// Provides definition and equality and hashing operators for a region, series number,
    /// product type and shape combination
    /// </summary>
    public class WindowTemplateCombo
	{
		#region - Private Member Variables


		// Key Members
		private int m_iSeriesID;
		private ProductTypes m_iBasePType;
		private ProductTypes m_iPType;		
		private WindowTypes m_iShape;
		private ProductConfigurations m_iPConf;
		private SubUnitTypes m_iSubUnitType;
		private bool m_IsSubUnit;

		// Output Only Members
		private string m_sShortDesc;
		private string m_sSeriesBackendName;



		/// <summary>
		/// The window ID and window-set ID lists start with room for six entries. Like the other
		/// looked-up values, they can be read through their properties only once Loaded is true.
		/// </summary>
		private List<Int32> m_lWIDs;
        private List<Int32> m_lWSIDs;
		private bool m_Loaded;
		private List<SubUnitTypes> m_lSplitList;
		private List<Int32> m_lRemoveWIDs;
		private Int32 m_iSubUnitWID;
		private string m_sProfileSeriesBackendName;
		private string m_sSeriesImagePath;
		#endregion

		#region - Public Member Variables

		public const Int32 SERIESID_NOTSPECIFIED = 0;
		/// <summary>
		/// Starting value of SubUnitTypeWindowID, before any load assigns a real ID.
		/// </summary>
		public const Int32 SUBUNITWID_NOTSPECIFIED = -1;
	
		#endregion
		#region - Constructors

		// Products
		public WindowTemplateCombo(
			int SeriesID,
			ProductTypes PType,
			WindowTypes Shape,
			ProductTypes BasePType,
			ProductConfigurations PConfig
			) : this(SeriesID, PType, Shape, BasePType, PConfig, SubUnitTypes.NotSpecified, null)
		{
		}

		// Products
		public WindowTemplateCombo(
			int SeriesID,
			ProductTypes PType,
			WindowTypes Shape,
			ProductTypes BasePType,
			ProductConfigurations PConfig,
			List<SubUnitTypes> SplitList
			) : this(SeriesID, PType, Shape, BasePType, PConfig, SubUnitTypes.NotSpecified, SplitList)
		{
		}

		// SubUnits
		public WindowTemplateCombo(
			int SeriesID,
			ProductTypes PType,
			WindowTypes Shape,
			ProductTypes BasePType,
			ProductConfigurations PConfig,
			SubUnitTypes SUType
			) : this(SeriesID, PType, Shape, BasePType, PConfig, SUType, null)
		{
		}

		// SubUnits
		public WindowTemplateCombo(
			int SeriesID,
			ProductTypes PType,
			WindowTypes Shape,
			ProductTypes BasePType,
			ProductConfigurations PConfig,
			SubUnitTypes SUType,
			List<SubUnitTypes> SplitList
			)
		{
			// Every other constructor chains to this one, so it is the single place where all
			// fields receive their starting values.
			m_iSeriesID = SeriesID;
			m_iPType = PType;
			m_iShape = Shape;
			m_iBasePType = BasePType;
			m_iPConf = PConfig;

			m_iSubUnitType = SUType;

			m_lWIDs = new List<int>(6);
			m_lWSIDs = new List<int>(6);
			m_lRemoveWIDs = new List<int>();



			m_iSubUnitWID = SUBUNITWID_NOTSPECIFIED;
			// Starts unloaded, so the guarded getters throw until a caller fills the values and
			// sets Loaded.
			m_Loaded = false;

			// Derived once from SUType; SubUnitType has no setter, so the two stay consistent.
			m_IsSubUnit = (SUType != SubUnitTypes.NotSpecified);

			m_sSeriesBackendName = null;
			m_sShortDesc = null;

			// The caller's list is kept by reference, not copied, and a null list becomes an empty
			// one so Equals and GetHashCode can use it without null checks. Copy constructors pass
			// the source's list along, so a derived combo shares that list object with its source.
			m_lSplitList = SplitList;
			if (SplitList == null)
			{
				m_lSplitList = new List<SubUnitTypes>(0);
			}
			m_sProfileSeriesBackendName = string.Empty;
			m_sSeriesImagePath = string.Empty;
		}

		// from another Template, but modifying the product types
		public WindowTemplateCombo(WindowTemplateCombo from, ProductTypes BasePType, ProductTypes PType)
			: this(from.SeriesID, PType, from.Shape, BasePType, from.ProductConfiguration, from.SubUnitType, from.m_lSplitList)
		{
		}

		// from another Template, but modifying the Shape
		public WindowTemplateCombo(WindowTemplateCombo from, WindowTypes Shape) : this(from.SeriesID, from.ProductType, Shape, from.BaseProductType, from.ProductConfiguration, from.SubUnitType, from.m_lSplitList)
		{
		}

		// from another Template, but modifying the SeriesID
		public WindowTemplateCombo(WindowTemplateCombo from, Int32 SeriesID) : this(SeriesID, from.ProductType, from.Shape, from.BaseProductType, from.ProductConfiguration, from.SubUnitType, from.m_lSplitList)
		{
		}


		// from another Template, but modifying the ProductConfiguration
		public WindowTemplateCombo(WindowTemplateCombo from, ProductConfigurations PConf) : this(from.SeriesID, from.ProductType, from.Shape, from.BaseProductType, PConf, from.SubUnitType, from.m_lSplitList)
		{
		}

		// from another template, but modifying the split list
		public WindowTemplateCombo(WindowTemplateCombo from, List<SubUnitTypes> SplitList)
			: this(from, from.SubUnitType, SplitList)
		{
		}

        // from another template, but modifying the SubUnitType
        public WindowTemplateCombo(WindowTemplateCombo from, SubUnitTypes SUType)
            : this(from, SUType, from.m_lSplitList)
        {
        }

		// from another template, but modifying the SubUnitType and the split list
		public WindowTemplateCombo(WindowTemplateCombo from, SubUnitTypes SUType, List<SubUnitTypes> SplitList)
			: this(from.SeriesID, from.ProductType, from.Shape, from.BaseProductType, from.ProductConfiguration, SUType, SplitList)
		{
		}

		/// <summary>
		/// Setting true only opens the guarded getters; it does not check that the values were
		/// filled.
		/// </summary>
		public bool Loaded
		{
			get
			{
				return m_Loaded;
			}
			set
			{
				m_Loaded = value;
			}
		}

		#endregion

		#region - Exposed Loaded Properties

		public string SeriesBackendName
		{
			// The setters work while unloaded, so the loading code can fill values before setting
			// Loaded.
			get
			{
				if (!m_Loaded)
				{
					throw new System.InvalidOperationException("The SeriesBackendName property is not available until the template information has been loaded from the database.");
				}
				return m_sSeriesBackendName;
			}
			set
			{
				m_sSeriesBackendName = value;
			}
		}

		public List<Int32> WindowIDs
		{
			get
			{
				if (!m_Loaded)
				{
					throw new System.InvalidOperationException("The WindowIDs property is not available until the template information has been loaded from the database.");
				}
				return m_lWIDs;
			}
			set
			{
				m_lWIDs = value;
			}
		}

		public List<Int32> RemoveWindowIDs
		{
			get
			{
				if (!m_Loaded)
				{
					throw new System.InvalidOperationException("The RemoveWindowIDs property is not available until the template information has been loaded from the database.");
				}
				return m_lRemoveWIDs;
			}
			set
			{
				m_lRemoveWIDs = value;
			}
		}

		public Int32 SubUnitTypeWindowID
		{
			get
			{
				if (!m_Loaded)
				{
					throw new System.InvalidOperationException("The SubUnitWindowID property is not available until the template information has been loaded from the database.");
				}
				return m_iSubUnitWID;
			}
			set
			{
				m_iSubUnitWID = value;
			}
		}

        public List<Int32> WindowSetIDs
        {
            get
            {
                if (!m_Loaded)
                {
                    throw new System.InvalidOperationException("The WindowSetIDs property is not available until the template information has been loaded from the database.");
                }
                return m_lWSIDs;
            }
            set
            {
                m_lWSIDs = value;
            }
        }
	  
		/// <summary>
		/// Returns a new array on each call, so a caller that sorts or edits the array does not
		/// change the stored list.
		/// </summary>
		public SubUnitTypes[] SplitList
		{
			get
			{
				if (m_lSplitList != null)
				{
					return m_lSplitList.ToArray();
				}
				else
				{
					return null;
				}
			}
		}

		#endregion	
  
		#region - Exposed Read-Only Properties

		public int SeriesID
		{
			get
			{
				return m_iSeriesID;
			}
		}

		public SubUnitTypes SubUnitType
		
		{
			get
			{
				return m_iSubUnitType;
			}
		}
		public WindowTypes Shape
		{
			get
			{
				return m_iShape;
			}
		}

		public ProductTypes ProductType
		{
			get
			{
				return m_iPType;
			}
		}

		public ProductTypes BaseProductType
		{
			get
			{
				return m_iBasePType;
			}
		}

		

		public ProductConfigurations ProductConfiguration
		{
			get
			{
				return m_iPConf;
			}
		}
		
		public bool IsSubUnit
		{
			get
			{
				return m_IsSubUnit;
			}
		}

		/// <summary>
		/// Reads SeriesBackendName, so it throws InvalidOperationException if called before Loaded
		/// is true. When the base type equals the product type, the configuration is NotApplicable
		/// and the combo is not a sub-unit, only series, product type and shape appear.
		/// </summary>
		private void CreateShortDescription()
		{
			// Essentially, we are going to end up with the following.
			// {Series} {Product Type}
			// {Series} {Product Type} {Shape}
			// {Series} {Product Type} {Base Product Type} {Shape}
			// {Series} {Product Type} {Shape} {Product Configuration}
			// {Series} {Product Type} {Base Product Type} {Shape} {Product Configuration}
			// {Series} {Product Type} {Base Product Type} {Shape} {Product Configuration} {SubUnitType}

			m_sShortDesc = SeriesBackendName;
			m_sShortDesc += " " + m_iPType.ToString();

			if (m_iBasePType != m_iPType)
			{
				m_sShortDesc += " " + m_iBasePType.ToString();
			}

			m_sShortDesc += " " + m_iShape.ToString();

			if (m_iPConf != ProductConfigurations.NotApplicable)
			{
				m_sShortDesc += " " + m_iPConf.ToString();
			}

			if (m_IsSubUnit)
			{
				m_sShortDesc += " " + m_iSubUnitType.ToString();
			}

		}

		/// <summary>
		/// Built lazily on first read and then cached. A value assigned through the setter is
		/// returned as is and never rebuilt, and assigning null makes the next read rebuild it.
		/// </summary>
		public string ShortDescription
		{
			get
			{
				if (m_sShortDesc == null)
				{
					CreateShortDescription();
				}
				return m_sShortDesc;
			}
			set
			{
				m_sShortDesc = value;
			}
		}

		public string ProfileSeriesBackendName
		{
			get
			{
				if (!m_Loaded)
				{
					throw new ApplicationException("The ProfileSeriesBackendName property is not available until the template information has been loaded from the database.");
				}
				return m_sProfileSeriesBackendName;
			}
			set
			{
				m_sProfileSeriesBackendName = value;
			}
		}

		public string SeriesImagePath
		{
			get
			{
				if (!m_Loaded)
				{
					throw new ApplicationException("The SeriesImagePath property is not available until the template information has been loaded from the database.");
				}
				return m_sSeriesImagePath;
			}
			set 
			{ 
				m_sSeriesImagePath = value; 
			}
		} 
		#endregion

		#region - Public Member Functions
		/// <summary>
		/// Returns the cached field directly, so it is null until ShortDescription has been read or
		/// set.
		/// </summary>
		public override string ToString()
		{
			return m_sShortDesc;
		}
        /// <summary>
        /// Compares the looked-up window data rather than the key: window IDs and removed IDs by
        /// count and membership, plus the sub-unit window ID. Order is ignored, so [1,2] and [2,1]
        /// match. This object's lists are read through its fields, but wtc's guarded properties
        /// throw unless wtc is loaded.
        /// </summary>
        public bool SameWindows(WindowTemplateCombo wtc)
        {
            if (wtc == null)
            {
               return false;
            }
            if (wtc.WindowIDs.Count != m_lWIDs.Count)
            {
               return false;
            }
            foreach (int WID in wtc.WindowIDs)
            {
                if (!m_lWIDs.Contains(WID))
                {
                   return false;
                }
            }
            if (wtc.SubUnitTypeWindowID != m_iSubUnitWID)
            {
               return false;
            }
            if (wtc.RemoveWindowIDs.Count != m_lRemoveWIDs.Count)
            {
                return false;
            }
            foreach (int WID in wtc.RemoveWindowIDs)
            {
                if (!m_lRemoveWIDs.Contains(WID))
                {
                    return false;
                }
            }
            return true;
        }

        #endregion

        #region - - Overridden Hashing / Equality Operators
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
               return false;
            }

            // obj must be a WindowTemplateCombo; the direct cast throws InvalidCastException for
            // any other type.
            WindowTemplateCombo cObj = (WindowTemplateCombo)obj;
            bool AreEqual;
            AreEqual = m_iSubUnitType == cObj.SubUnitType &&
                       m_iPType == cObj.ProductType &&
                       m_iSeriesID == cObj.SeriesID &&
                       m_iShape == cObj.Shape &&
                       m_iBasePType == cObj.BaseProductType &&
                       m_iPConf == cObj.ProductConfiguration &&
                       m_lSplitList.Count == cObj.SplitList.Length;

            // Validate the splitlist
            if (AreEqual) 
		    {
                // Both split lists are copied to arrays and sorted so order does not matter, for
                // example [B, A] equals [A, B]. The length check above guarantees that the indexes
                // line up. SplitList returns a new array, so sorting theirs leaves cObj unchanged.
                SubUnitTypes[] mine = m_lSplitList.ToArray();
                SubUnitTypes[] theirs = cObj.SplitList;
                Array.Sort(mine);
                Array.Sort(theirs);
                for (int i = 0; i < mine.Length; i++)
                {
                    if (mine[i] != theirs[i])
                        AreEqual = false;
                }
            }
            return AreEqual;
        }
        public override int GetHashCode()
        {
            // Joins the key fields into one string so that combos equal under Equals produce equal
            // text.
            string hash = m_iSeriesID.ToString() + "|" + m_iPType.ToString() + "|" + m_iShape.ToString() + "|" + m_iSubUnitType.ToString() + "|" + m_iBasePType.ToString() + "|" + m_iPConf.ToString() + "|";
            // Sorting a copy makes split lists in different orders hash alike while leaving the
            // stored order alone. Because the list is shared by reference, changing it after the
            // combo is used as a dictionary key changes its hash.
            List<SubUnitTypes> sortedSplits = new List<SubUnitTypes>(m_lSplitList);
            sortedSplits.Sort();
            foreach (SubUnitTypes SUT in sortedSplits)
            {
                hash += ((int)SUT).ToString() + ",";
            }
            return hash.GetHashCode();
        }
        #endregion
    }
} // namespace
