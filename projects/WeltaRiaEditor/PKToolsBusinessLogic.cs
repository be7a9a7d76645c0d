using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using TormeVex;

namespace WeltaRiaEditor
{
	public class GrilleApp
	{
		public int gai;
		public string DisplayName;
		public override string ToString()
		{
			// A null DisplayName is concatenated as empty, giving for example "3 - ".
			return gai.ToString() + " - " + DisplayName;
		}
	}
	public class GrilleAppList : List<GrilleApp>
	{
		public GrilleAppList() : base() { }
		public GrilleAppList(int capacity) : base(capacity) { }
		public GrilleAppList(IEnumerable<GrilleApp> collection) : base(collection) { }
		public void RemoveByID(int ID) {
			// Walking backwards keeps the remaining indexes valid after RemoveAt, so every entry
			// with the ID is removed, not only the first.
			for (int j = this.Count - 1; j >= 0; j--) {
				if (this[j].gai == ID) this.RemoveAt(j);
			}
		}
	}
	public class GrillePatternStruct
	{
		public int gpi;
		public string DisplayName;
		public bool IsStandardPattern;
		public override string ToString()
		{
			return gpi.ToString() + " - " + DisplayName;
		}
	}
	public class GrillePatternStructList : List<GrillePatternStruct>
	{
		public GrillePatternStructList() : base() { }
		public GrillePatternStructList(int capacity) : base(capacity) { }
		public GrillePatternStructList(IEnumerable<GrillePatternStruct> collection) : base(collection) { }
		
		public void RemoveByID(int ID) {
			for (int j = this.Count - 1; j >= 0; j--) {
				if (this[j].gpi == ID) this.RemoveAt(j);
			}
		}
		public GrillePatternStruct FindByID(int ID) {
			// Searching from the end returns the last entry with the ID when there are duplicates.
			for (int j = this.Count - 1; j >= 0; j--) {
				if (this[j].gpi == ID) return this[j];
			}
			return null;
		}
	}

	/// <summary>
	/// Grille Questions are the grouped questions determining grille visibility.
	/// An example is horizontal divisions in a window.
	/// </summary>
	public class GrilleQuestionClass
	{
		/// <summary>
		/// To preserve backward compatiblity, GrilleQuestions are now to be "given" their IDs from
		/// the UI or other classes (this class formerly was required to look up the ID from the QuestionNumber field in
		/// the mullsdbname..LoadGrilles".
		/// </summary>
		public int ID { get; set; }
		public string DisplayName { get; set; }
		public string BackendName { get; set; }
		public bool DefaultVisible { get; set; }
		public string NoneSelectedName { get; set; }
		public GrilleQuestionType GrilleQuestionType { get; set; }
		/// <summary>
		/// The stop type used when the user has an answer selected.
		/// </summary>
		public StopTypeEnum StopType { get; set; }
		/// <summary>
		/// The stop type used when the user has NONE of the items answered.
		/// </summary>
		public StopTypeEnum UnansweredStopType { get; set; }
		public string MarketingText { get; set; }
	}

	public class GrilleQuestionGroup
	{
		private string m_sDisplayName;
		private string m_sBackendName;
		private ExpandedState m_eExpandedState;
		private int m_iGroupOrder;
		private int m_iGQGID;
		private bool m_bVisible;

		/// <summary>
		/// Zero means no order has been assigned, and every new group starts with it.
		/// </summary>
		public const int ORDER_NOT_SET = 0;

		/// <summary>
		/// New groups default to the "Grilles" names, ID 1, expanded and visible.
		/// </summary>
		public GrilleQuestionGroup() {
			m_sDisplayName = "Grilles"; // do not localize
			m_sBackendName = "Grilles"; // do not localize
			m_eExpandedState = ExpandedState.Expanded;
			m_iGroupOrder = GrilleQuestionGroup.ORDER_NOT_SET;
			// Every group starts with ID 1 until a caller assigns another, so two new groups share
			// that ID.
			m_iGQGID = 1;
			m_bVisible = true;
		}
		public override string ToString() {
			return m_sDisplayName;
		}

		public int ID {
			get { return m_iGQGID; }
			set { m_iGQGID = value; }
		}
		public bool Visible {
			get { return m_bVisible; }
			set { m_bVisible = value; }
		}
		public int GroupOrder {
			get { return m_iGroupOrder; }
			set { m_iGroupOrder = value; }
		}
		public string BackendName {
			get { return m_sBackendName; }
			set { m_sBackendName = value; }
		}
		public string Name {
			get { return m_sDisplayName; }
			set { m_sDisplayName = value; }
		}
		public ExpandedState CurrentState {
			get { return m_eExpandedState; }
			set { m_eExpandedState = value;}
		}
	}

	public class ExtensibleMull
	{
		public int MullID;
		public string DisplayName;
		public MullOrientations MullOrientation;
		public bool Visible;
		/// <summary>
		/// Initialised to empty so ToString and the image fields are never null on a new mull,
		/// though DisplayName can still be null.
		/// </summary>
		public string BackendName = string.Empty;
		public string ImageLocation = string.Empty;
		public string ImageDescription = string.Empty;

		public override string ToString() {
			return DisplayName ?? BackendName ?? string.Empty;
		}
	}


	/// <summary>
	/// Parametric Rules
	/// </summary>
	public struct Parametric
	{
		/// <summary>
		/// Building Parametric
		/// </summary>
		public int pID;
		/// <summary>
		/// Building Parametric Name
		/// </summary>
		public string dname;
		public override string ToString() {
			return pID.ToString() + " - " + dname;
		}
	}

	public struct PricingGroup
	{
		public string Name;
		public int ID;
		public override string ToString() {
			return ID.ToString() + " - " + Name;
		}
	}

	public struct GrillePatternStandard
	{
		public int GPI;
		public string Name;
		public override string ToString() {
			// PadRight pads only to two characters, so 5 becomes "5 " and lines up with 12;
			// three-digit IDs are left as they are.
			return GPI.ToString().PadRight(2,Convert.ToChar(" ")) + " - " + Name;
		}
	}
	public struct GrilleAppStandard
	{
		public int GAI;
		public string Name;
		public override string ToString() {
			// Same padding as for patterns: 7 becomes "7 - Name", while 100 keeps its full width.
			return GAI.ToString().PadRight(2, Convert.ToChar(" ")) + " - " + Name;
		}
	}

    /// <summary>
    /// Holds data on the WindowTreeNode has "Category", i.e. Standard, Patio Door, Trimline, etc.
    /// </summary>
    public class ProfileCategory {
        public int ID { get; set; }
        public string DisplayName { get; set; }
        public string BackendName { get; set; }

        /// <summary>
        /// Used to show this record in the UI.
        /// </summary>
        public override string ToString() {
            return this.DisplayName;
        }

        /// <summary>
        /// Returns a new instance on each call, so a change made through Empty never affects later
        /// uses; ID is left at zero.
        /// </summary>
        public static ProfileCategory Empty
        {
            get {
                return new ProfileCategory() {
                    BackendName = string.Empty,
                    DisplayName = string.Empty,
                };
            }
        }
    }

    public class ProfileCategoryList : List<ProfileCategory>
    {
        /// <summary>
        /// Returns the first matching entry in list order, or null when none match.
        /// </summary>
        public ProfileCategory FindByBackendName(string backendName) {
            foreach (ProfileCategory pc in this) {
                // Calling Equals on the argument means a null backendName throws, while a null
                // BackendName on an entry simply does not match. Matching ignores case, so "Patio"
                // finds "PATIO".
                if (backendName.Equals(pc.BackendName, StringComparison.OrdinalIgnoreCase)) {
                    return pc;
                }
            }

            return null;
        }

        public void RemoveByBackendName(string backendName)
        {
            // Stops after the first match, so only one entry is removed even when several share a
            // backend name; the break also prevents the enumerator from failing after the list has
            // changed.
            foreach (ProfileCategory pc in this)
            {
                if (backendName.Equals(pc.BackendName, StringComparison.OrdinalIgnoreCase))
                {
                    this.Remove(pc);
                    break;
                }
            }
        }
    }

    /// <summary>
    /// Holds data on the WindowTreeNode has "Series", i.e. Standard, Patio Door, Trimline, etc.
    /// </summary>
    public class ProfileSeries {
        public int ID { get; set; }
        public string DisplayName { get; set; }
        public string BackendName { get; set; }

        /// <summary>
        /// Used to show this record in the UI.
        /// </summary>
        public override string ToString() {
            return this.DisplayName;
        }

        /// <summary>
        /// Returns a new instance on each call, so a change made through Empty never affects later
        /// uses; ID is left at zero.
        /// </summary>
        public static ProfileSeries Empty {
            get {
                return new ProfileSeries() {
                    DisplayName = string.Empty,
                    BackendName = string.Empty,
                };
            }
        }
    }

    public class ProfileSeriesList : List<ProfileSeries>
    {
        public ProfileSeries FindByBackendName(string backendName)
        {
            foreach (ProfileSeries ps in this)
            {
                if (backendName.Equals(ps.BackendName, StringComparison.OrdinalIgnoreCase))
                {
                    return ps;
                }
            }

            return null;
        }

        public void RemoveByBackendName(string backendName)
        {
            foreach (ProfileSeries ps in this)
            {
                if (backendName.Equals(ps.BackendName, StringComparison.OrdinalIgnoreCase))
                {
                    this.Remove(ps);
                    break;
                }
            }
        }
    }    
    /// <summary>
    /// Represents the WindowSet that is shared between many windows in QD
    /// </summary>
    public class WindowSet
	{
		/// <summary>
		/// Description
		/// </summary>
		public string stext;
		/// <summary>
		/// WindowSetID unique id
		/// </summary>
		public int WindowSetID;
		/// <summary>
		/// Variation of top/bottom setting defined here for window categories in the third gen product / jan 2006 versions
		/// </summary>
		public CustomLocation location;
		/// <summary>
		/// Indicates the type of Object such as Japanese Style, Architectural truss, etc.
		/// </summary>
		public WindowObjectTypes ObjectType;
		/// <summary>
		/// Shows the wsid - description
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// A null stext is concatenated as empty, giving for example "12 - ".
			return WindowSetID.ToString() + " - " + stext;
		}
	}
	/// <summary>
	/// A list containing WindowSet objects used in QD.
	/// </summary>
	public class WindowSetList : List<WindowSet>
	{
		public WindowSetList() : base() { }
		public WindowSetList(int capacity) : base(capacity) { }
		public WindowSetList(IEnumerable<WindowSet> collection) : base(collection) { }
		/// <summary>
		/// Removes item with the matching ID from windowset list.
		/// </summary>
		/// <param name="ID"></param>
		public void RemoveByID(int ID)
		{
			// Removes every entry with the ID; the backward loop keeps indexes valid as entries
			// are removed.
			for (int j = this.Count - 1;j >= 0;j--)
			{
				if (this[j].WindowSetID == ID) {
					this.RemoveAt(j);
				}
			}
			
		}
		/// <summary>
		/// Finds the window set wtih the Id.  (Or returns null if its missing from the list.)
		/// </summary>
		/// <param name="ID"></param>
		/// <returns></returns>
		public WindowSet FindByID(int ID)
		{
			// Returns the first window set with the ID in list order, or null when none match.
			foreach (WindowSet ws in this)
			{
				if (ws.WindowSetID == ID) {
					return ws;
				}
			}
			
			return null;
		}
	}
	/// <summary>
	/// A Structure containing the details of a window.  This was created before FullWindowSet.
	/// </summary>
	public class Window
	{
		/// <summary>
		/// Description of the window
		/// </summary>
		public string stext;
		/// <summary>
		/// WindowId
		/// </summary>
		public int WindowID;
		/// <summary>
		/// Indicates the window is of certain object type such as japanese style, architectural truss, etc.
		/// </summary>
		public WindowObjectTypes ObjectType;
		/// <summary>
		/// As of December 2004, this string is displayed in the UI.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return WindowID.ToString() + " - " + stext;
		}
	}
	/// <summary>
	/// A list containing window objects for quick dimensions.
	/// </summary>
	public class WindowList : List<Window>
	{
		public WindowList() : base() { }
		public WindowList(int capacity) : base(capacity) { }
		public WindowList(IEnumerable<Window> collection) : base(collection) { }
		/// <summary>
		/// Removes the window with the matching ID.
		/// </summary>
		/// <param name="ID"></param>
		public void RemoveByID(int ID)
		{
			// Removes every entry with the ID; the backward loop keeps indexes valid as entries
			// are removed.
			for (int j = this.Count - 1;j >= 0;j--)
			{
				if (this[j].WindowID == ID) {
					this.RemoveAt(j);
				}				
			}
			
		}
	}
	/// <summary>
	/// Wrapping identifier structure
	/// </summary>
	public struct Wrapping
	{
		public int ID;
		public override string ToString()
		{
			return ID.ToString();
		}
	}
	public class WrappingList : List<Wrapping>
	{
		public WrappingList() : base() { }
		public WrappingList(int capacity) : base(capacity) { }
		public WrappingList(IEnumerable<Wrapping> collection) : base(collection) { }
	}

	/// <summary>
	/// Global settings defining column widths, window location, etc.
	/// </summary>
	public struct gSystemSetting
	{
		/// <summary>
		/// Guid to identify the settings
		/// </summary>
		public Guid SettingID;
		/// <summary>
		/// Name of setting
		/// </summary>
		public string sname;
		/// <summary>
		/// Value of setting
		/// </summary>
		public string val;
		/// <summary>
		/// Indicates the sname
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return sname;
		}

	}

	/// <summary>
	/// Window system settings
	/// </summary>
	public struct wSystemSetting
	{
        /// <summary>
        /// Guid uniquely identifying WindowSet system-setting.
        /// </summary>
		public Guid SettingID;
        /// <summary>
        /// Name of WindowSet system-setting.
        /// </summary>
		public string name;
        /// <summary>
        /// Value of WindowSet system-setting.
        /// </summary>
		public string val;
		/// <summary>
		/// Indicates the name.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return name;
		}
	}

	/// <summary>
	/// WindowSet system settings
	/// </summary>
	public struct wsSystemSetting
	{
        /// <summary>
        /// Guid uniquely identifying WindowSet system-setting.
        /// </summary>
		public Guid SettingID;
        /// <summary>
        /// Name of WindowSet system-setting.
        /// </summary>
		public string name;
        /// <summary>
        /// Value of WindowSet system-setting.
        /// </summary>
		public string val;
		/// <summary>
		/// Indicates the name.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return name;
		}
	}
	#region FullWindowSet Class
	public class FullWindowSet
	{
		/// <summary>
		/// When loading a WindowSet from the curtom editor, we need to know if the WindowSet actually exists in the database.  
		/// If it doesn't exist, simple set this member to false, and as soon as it becomes "dirty" (some property is changed 
		/// from its initial value, it will go into an INSERT mode rather than an update mode).
		/// </summary>
		public bool RecordExists;

		/// <summary>
		/// True when no changes have ever been made to the record.  
		/// This means we dont have to save it (however, it may not exist at all, 
		/// in which case it still must be inserted into the DB).  
		/// Essentially, if this flag is false, it can be ignored during a global save.
		/// </summary>
		public bool IsDirty;
		/// <summary>
		/// When this flag is true, the record should be deleted from the database when 
		/// the SaveChanges method of the DataLayer is called.
		/// </summary>
		public bool DeleteRecord;
		private int m_iWSID;
		private string m_sFullName;
		private string m_sTreeName;
		private int m_iTreeID;
		private int m_iOrder;
		private FacingTypes m_eFacingType;
		private bool m_Stackable;
		private bool m_KeepGrowVisible;
		private bool m_CenterStack;
		private bool m_MullsDefineStandard;
		private float m_fMinHMull;
		private float m_fMaxHMull;
		private float m_fMinVMull;
		private float m_fMaxVMull;
		private MullQuestionTypes m_eVMullType;
		private MullQuestionTypes m_eHMullType;
		private WindowObjectTypes m_eObjectType;
		private int m_iSeriesID;
		private ProductTypes m_ePType;
		private ProductTypes m_eBasePType;
		private WindowTypes m_eShape;
		private ProductConfigurations m_ePConf;
	    /// <summary>
	    /// Starts as NotSpecified, and the constructor leaves this value as it is.
	    /// </summary>
	    private FlankerCallSizeAvailability m_eFlankerCallSizeAvailability = FlankerCallSizeAvailability.NotSpecified;
	    private string m_sInfoLinkURL;
	    private string m_sInfoLinkIconURL;
	    private string m_sInfoLinkToolTipMessage;

	    public FlankerCallSizeAvailability FlankerCallSizeAvailability
	    {
	        get { return m_eFlankerCallSizeAvailability; }
	        set
	        {
	            if (m_eFlankerCallSizeAvailability != value)
	            {
	                // Dirty tracking applies only to stored records; a new record stays clean and
	                // is saved through NeedsSave instead. Assigning the current value never marks
	                // the record dirty.
	                if (RecordExists) this.IsDirty = true;
	                m_eFlankerCallSizeAvailability = value;
	            }
	        }
	    }
		public ProductConfigurations ProductConfiguration
		{
			get {
				return m_ePConf;
			}
			set {
				if (m_ePConf != value) {
					if (RecordExists) this.IsDirty = true;
					m_ePConf = value;
				}
			}
		}
		public WindowTypes Shape
		{
			get { return m_eShape;}
			set {
				if (m_eShape != value) {
					if (RecordExists) this.IsDirty = true;
					m_eShape = value;
				}
			}
		}
		
		public ProductTypes BaseProductType
		{
			get { return m_eBasePType;}
			set {
				if (m_eBasePType != value) {
					if (RecordExists) this.IsDirty = true;
					m_eBasePType = value;
				}
			}
		}
		
		public ProductTypes ProductType
		{
			get {
				return m_ePType;
			}
			set {
				if (m_ePType != value) {
					if (RecordExists) this.IsDirty = true;
					m_ePType = value;
				}
			}
		}
		public int SeriesID
		{
			get { return m_iSeriesID; }
			set {
				if (m_iSeriesID != value) {
					if (RecordExists) this.IsDirty = true;
					m_iSeriesID = value;
				}
			}

		}
		public WindowObjectTypes ObjectType
		{
			get {
				return m_eObjectType;
			}
			set {
				if (m_eObjectType != value) {
					if (RecordExists) this.IsDirty = true;
					m_eObjectType = value;
				}
			}
		}

		public MullQuestionTypes HMullType
		{
			get {
				return m_eHMullType;
			}
			set {
				if (m_eHMullType != value) {
					if (RecordExists) this.IsDirty = true;
					m_eHMullType = value;
				}
			}


		}
		public MullQuestionTypes VMullType
		{
			get {
				return m_eVMullType;
			}
			set {
				if (m_eVMullType != value) {
					if (RecordExists) this.IsDirty = true;
					m_eVMullType = value;
				}
			}

		}
		public float MaxVMull
		{
			get { return m_fMaxVMull; }
			set {
				if (m_fMaxVMull != value) {
					if (RecordExists) this.IsDirty = true;
					m_fMaxVMull = value;
				}
			}
		}
		public float MinVMull
		{
			get {
				return m_fMinVMull;
			}
			set {
				if (m_fMinVMull != value) {
					if (RecordExists) this.IsDirty = true;
					m_fMinVMull = value;
				}
			}
		}
		public float MaxHMull
		{
			get { 
				return m_fMaxHMull;
			}
			set {
				if (m_fMaxHMull != value) {
					if (RecordExists) this.IsDirty = true;
					m_fMaxHMull = value;
				}
			}
		}
		public float MinHMull
		{
			get {
				return m_fMinHMull;
			}
			set {
				if (m_fMinHMull != value) {
					if (RecordExists) this.IsDirty = true;
					m_fMinHMull = value;
				}
			}
		}

		public bool MullsDefineStandard
		{
			get { return m_MullsDefineStandard; }
			set {
				if (m_MullsDefineStandard != value) {
					if (RecordExists) this.IsDirty = true;
					m_MullsDefineStandard = value;
				}
			}
		}
		public bool CenterStack
		{

			get { return m_CenterStack;	}
			set {
				if (m_CenterStack != value) {
					if (RecordExists) this.IsDirty = true;
					m_CenterStack = value;
				}
			}
		}
		public bool KeepGrowVisible
		{
			get {
				return m_KeepGrowVisible;
			}
			set {
				if (m_KeepGrowVisible != value) {
					if (RecordExists) this.IsDirty = true;
					m_KeepGrowVisible = value;
				}
			}
		}
		public bool Stackable
		{
			get { 
				return m_Stackable;
			}
			set {
				if (m_Stackable != value) {
					if (RecordExists) this.IsDirty = true;
					m_Stackable = value;
				}
			}
		}
		public FacingTypes Facing
		{
			get { return m_eFacingType; }
			set {
				if (m_eFacingType != value) {
					if (RecordExists) this.IsDirty = true;
					m_eFacingType = value;
				}
			}
		}
		public int TreeOrder
		{
			get { return m_iOrder; }
			set {
				if (m_iOrder != value) {
					if (RecordExists) this.IsDirty = true;
					m_iOrder = value;
				}
			}
		}
		public int TreeID
		{
			get { return m_iTreeID; }
			set {
				if (m_iTreeID != value) {
					if (RecordExists) this.IsDirty = true;
					m_iTreeID = value;
				}
			}
		}
		public string TreeName
		{
			get {
				return m_sTreeName;
			}
			set {
				if (m_sTreeName != value) {
					if (RecordExists) this.IsDirty = true;
					m_sTreeName = value;
				}
			}
		}
		public string FullName
		{
			get { 
				return m_sFullName;
			}
			set {
				if (m_sFullName != value) {
					if (RecordExists) this.IsDirty = true;
					m_sFullName = value;
				}
			}
		}
		public int ID
		{
			get {
				return m_iWSID;
			}
			set {
				if (m_iWSID != value) {
					if (RecordExists) this.IsDirty = true;
					m_iWSID = value;
				}
			}
		}
        public string InfoLinkURL {
            get {
                return m_sInfoLinkURL;
            }
            set {
                if (m_sInfoLinkURL != value) {
                    // Here the field is set before the flag, unlike the other setters; either
                    // order gives the same result because nothing between them reads the field.
                    m_sInfoLinkURL = value;
                    if (RecordExists) this.IsDirty = true;
                }
            }
        }
        public string InfoLinkIconURL {
            get {
                return m_sInfoLinkIconURL;
            }
            set {
                if (m_sInfoLinkIconURL != value) {
                    m_sInfoLinkIconURL = value;
                    if (RecordExists) this.IsDirty = true;
                }
            }
        }
        public string InfoLinkToolTipMessage {
            get {
                return m_sInfoLinkToolTipMessage;
            }
            set {
                if (m_sInfoLinkToolTipMessage != value) {
                    m_sInfoLinkToolTipMessage = value;
                    if (RecordExists) this.IsDirty = true;
                }
            }
        }

		
		public FullWindowSet()
		{
			// Minus one in the window set, tree and order fields marks a record that has not yet
			// been given those values.
			m_iWSID = -1;
			m_iTreeID = -1;
			m_iOrder = -1;
			m_eObjectType = WindowObjectTypes.Normal;
			m_KeepGrowVisible = true;
			m_MullsDefineStandard = false;
			m_sFullName = string.Empty;
			m_Stackable = true;
			m_sTreeName = string.Empty;
			// Mull limits all start at zero, so a new record carries no range until one is set.
			m_fMinVMull = 0.0f;
			m_fMinHMull = 0.0f;
			m_fMaxVMull = 0.0f;
			m_fMaxHMull = 0.0f;
			m_eVMullType = MullQuestionTypes.FreeNumeric;
			m_eHMullType = MullQuestionTypes.FreeNumeric;
			m_eFacingType = FacingTypes.NotSupported;
			m_CenterStack = false;
			// Series zero is the default for a new record, unlike the minus one used for the
			// identifier fields.
			m_iSeriesID = 0;
			m_eShape = WindowTypes.NotSet;
			m_ePType = ProductTypes.NotSpecified;
			m_eBasePType = ProductTypes.NotSpecified;
			m_ePConf = ProductConfigurations.Standard;
			// A new instance starts as unsaved, clean and not deleted, so NeedsSave is true until
			// SaveSucceeded runs.
			this.RecordExists = false;
			this.IsDirty = false;
			this.DeleteRecord = false;

            m_sInfoLinkURL = string.Empty;
            m_sInfoLinkIconURL = string.Empty;
            m_sInfoLinkToolTipMessage = string.Empty;
		}
		public override string ToString()
		{
			// Display falls back from full name to tree name to the numeric ID, so an unnamed new
			// record shows as "-1".
			if (!string.IsNullOrEmpty(m_sFullName)) {
				return m_sFullName;
			}
			else if (!string.IsNullOrEmpty(m_sTreeName))
			{
				return m_sTreeName;
			}

			return m_iWSID.ToString();
		}
		
		/// <summary>
		/// Updates this class to properly reflect the fact that the object was saved to persistent storage sucesfully.
		/// </summary>
		public void SaveSucceeded() {
			this.IsDirty = false;
			// After a successful save a deleted record no longer exists, so RecordExists becomes
			// false; anything else saved now exists, which makes later property changes mark it
			// dirty.
			this.RecordExists = !this.DeleteRecord;
		}
		/// <summary>
		/// Indicates whether or not this record actually needs to be saved.
		/// </summary>
		public bool NeedsSave
		{
			get {
				// if it was deleted, and it never existed, forget about it.
				if (this.DeleteRecord && !this.RecordExists) return false;
				// A record that was never stored needs saving even when clean, because setters
				// only raise IsDirty once RecordExists is true; a new record is never dirty and
				// relies on this term to be inserted.
				return (this.IsDirty || this.DeleteRecord || !this.RecordExists);
			}
		}

	}
	#endregion
}
