/*
 * Holds one user's account, contact, company, markup and permission data, and converts lists of
 * such users to and from XML and single users to and from a binary stream. GetSerialization walks
 * a UserDataMgtList and writes, for each user, only the fields whose values differ from a freshly
 * constructed instance, plus any non-empty ID lists and a non-null password hash and salt.
 * LoadSerialization starts each user from a fresh instance and overwrites only the elements it
 * finds, so the constructor's values are the shared contract between writer and reader. The binary
 * pair overrides base-class hooks: it writes a version number and then every field in one fixed
 * order, which the reader must consume in exactly the same order. LoadSerializationArray wraps
 * LoadSerialization for callers that need a non-generic ArrayList.
 */
using System;
using System.Collections;
using System.Xml;
using System.Globalization;
using System.Collections.Generic;
using System.Text;

namespace WeltaRia.WebCommon
{
	/// <summary>
	/// Data holder whose constructor values double as the XML format's defaults. When a user
	/// element has no child for a field, that property keeps the value set in the constructor. The
	/// two binary methods override protected hooks declared by the base class, and the binary
	/// stream always carries every field, defaults included.
	/// </summary>
	public class UserDataMgt: AWTSWebServicesCommonBinarySerialization 
	{
        #region Members
		/// <summary>
		/// Written as the Version attribute on the XML root. LoadSerialization never reads this
		/// attribute, so changing the number has no effect on loading.
		/// </summary>
		const int  SerializationVersion = 5;
		/// <summary>
		/// Binary layout version, written first by GetBinarySerialization. LoadBinarySerialization
		/// throws unless the stored value equals this one. A change to the binary field list
		/// without a new number here would let an old stream be read with the new layout, shifting
		/// every value that follows.
		/// </summary>
		const short m_iBinarySerializeVersion = 1;

		private Guid m_UserID;
		private string m_sUserName;
		private string m_sPassword;
		private string m_sQuoteHeaderConfigXML;
		/// <summary>
		/// Set to the current time by the constructor. The XML writer keeps seconds; fractions of a
		/// second are dropped.
		/// </summary>
		private DateTime m_dtLastUpdate;
		/// <summary>
		/// Set to the current time by the constructor. The XML writer keeps only the date part, so
		/// the time of day does not survive a round trip.
		/// </summary>
		private DateTime m_dtLastServerLogin;
		private bool m_bSuperUser;
		private string m_sEmail;
		private bool m_bManufacturer;
		private string m_sSecurityXML;
		private Guid m_GroupID;
		private string m_sFullName;
		private string m_sFirstName;
		private string m_sLastName;
		private string m_sPhone;
		private string m_sFax;
		private string m_sAddress1;
		private string m_sAddress2;
		private string m_sCity;
		private string m_sState;
		private string m_sZipcode;
		private string m_sUserProjects;
		private string m_sGroupName;
		private float m_fMinMarkupPct;
		private float m_fMaxMarkupPct;
		private float m_fMinMarkupAmt;
		private float m_fMaxMarkupAmt;
		private float m_fTwoStepMarkupPct;
		private float m_fTwoStepMarkupAmt;
		private string m_sCompanyName;
		private string m_sCompanyAddress1;
		private string m_sCompanyAddress2;
		private string m_sCompanyAddress3;
		private string m_sCompanyCity;
		private string m_sCompanyState;
		private string m_sCompanyFax;
		private string m_sCompanyPhone;
		private string m_sCompanyZip;
		private string m_sCompanyEmail;
		private int m_MarkupDisplayType;
		private Guid m_gSalesRepID;
		private int m_iUserStatus;
		private int m_iWindowStoreDefaultID;
		private int m_iBusinessSegmentDefaultID;
		private Guid m_gClientDefaultID;
		private string m_sContactID;
		private string m_sContactName;
		private string m_sCustomField1;
		private string m_sCustomField2;
		private string m_sCustomField3;
		private string m_sCustomField4;
		private string m_sCustomField5;
		/// <summary>
		/// Starts as an empty list. GetSerialization reads Count with no null check, so assigning
		/// null through SalesRepIDs makes XML serialization throw. The XML loader keeps duplicate
		/// IDs in this list.
		/// </summary>
		private List<Guid> m_alSalesRepIDs;
		/// <summary>
		/// Unlike the other lists, the XML loader de-duplicates this one and silently drops entries
		/// that do not parse. The setter and the binary loader store whatever list they are given.
		/// </summary>
		private List<int> m_lBrandIDs;
		private int m_iDealerAdmin;
		private int m_iUserNamePrefix;
		private DateTime m_dtPasswordExpirationDate;
		private int m_iRemoteServerID;
		private int m_iUserContext;
		/// <summary>
		/// Null until assigned. The XML writer emits a Salt element only when this is non-null,
		/// encoding the bytes as Base64.
		/// </summary>
		private byte[] m_Salt;
		/// <summary>
		/// Handled like m_Salt in XML: written as Base64 only when non-null. It is independent of
		/// m_sPassword, and each has its own element and binary slot.
		/// </summary>
		private byte[] m_HashedPassword;

        /// <summary>
        /// Every value assigned here is also the baseline that GetSerialization compares against.
        /// Changing a default therefore changes which fields are omitted from XML. It also changes
        /// what a reloaded user gets for a missing element, so older XML written against the
        /// previous baseline would reload differently.
        /// </summary>
        public UserDataMgt()
		{
			// new Guid() equals Guid.Empty. A user whose ID was never assigned therefore produces
			// no userid element and reloads with Guid.Empty.
			m_UserID = new Guid();
			m_sUserName = "";
			m_sPassword = "";
            // This string and the security XML below have non-empty defaults. A user holding
            // exactly this text gets no element, while a user holding the empty string differs
            // from the default and is written with an empty Value.
            m_sQuoteHeaderConfigXML = "<QUOTEHEADERCONFIG />";
			// Both timestamps take the clock at construction time. GetSerialization builds its
			// baseline instance when it runs, so a user's timestamps almost never match it and are
			// written. A loaded user that lacks either element keeps the load-time clock value
			// instead.
			m_dtLastUpdate = System.DateTime.Now;
			m_dtLastServerLogin = System.DateTime.Now;
			m_bSuperUser = false;
			m_sEmail = "";
			// Set through the auto-property, not a field. The empty string is the XML baseline, so
			// null also counts as a difference and gets an element.
			IntegrationID = string.Empty;
			m_bManufacturer = false;
			m_sSecurityXML = "<ZALDETIASecurity />";
			m_gSalesRepID = new Guid();
			m_GroupID = new Guid();
			m_sFullName = "";
			m_sFirstName = "";
			m_sLastName = "";
			m_sPhone = "";
			m_sFax = "";
			m_sAddress1 = "";
			m_sAddress2 = "";
			m_sCity = "";
			m_sState = "";
			m_sZipcode = "";
			m_sUserProjects = "";
			m_sGroupName = "";
            m_fMinMarkupPct = 0;
            m_fMaxMarkupPct = 0;
            m_fMinMarkupAmt = 0;
            m_fMaxMarkupAmt = 0;
            m_fTwoStepMarkupPct = 0;
            m_fTwoStepMarkupAmt = 0;
			m_sCompanyName = "";
			m_sCompanyAddress1 = "";
			m_sCompanyAddress2 = "";
			m_sCompanyAddress3 = "";
			m_sCompanyCity = "";
			m_sCompanyState = "";
			m_sCompanyFax = "";
			m_sCompanyPhone = "";
			m_sCompanyZip = "";
			m_sCompanyEmail = "";
			m_MarkupDisplayType = 0;
			m_iUserStatus = 0;
			// -1 rather than 0 is the baseline for both default IDs. An ID of 0 therefore counts
			// as a change and is serialized, while -1 is omitted.
			m_iWindowStoreDefaultID = -1;
			m_iBusinessSegmentDefaultID = -1;
			m_gClientDefaultID = new Guid();
			m_sContactID		= "";
			m_sContactName		= "";

			m_sCustomField1 = "";
			m_sCustomField2 = "";
			m_sCustomField3 = "";
			m_sCustomField4 = "";
			m_sCustomField5 = "";

			m_alSalesRepIDs = new List<Guid>();
            m_lBrandIDs = new List<int>();
            
			m_iDealerAdmin  = 0;
			m_iUserNamePrefix = 0;

			// DateTime.MinValue is the baseline. Only a different date produces a
			// PasswordExpirationDate element, and that element keeps just the date part.
			m_dtPasswordExpirationDate = DateTime.MinValue;
			m_iRemoteServerID = 0;
			m_iUserContext = 0;
            TwoStep = false;
            CellPhoneNumber = string.Empty;
			// Starts empty, like the other two lists. GetSerialization reads its Count directly,
			// so it must not be null at that point.
			SupportedUsers = new List<Guid>();

			// AutoAddNewBrands is not assigned here. It starts as false, the bool default, and
			// that is also its XML baseline.
			ManufacturerRestrictedClients = false;
			}
        #endregion // end of members

		#region Methods
        /// <summary>
        /// Returns the user name, so list boxes and debug output show the name. It returns null if
        /// UserName was set to null.
        /// </summary>
        public override string ToString()
        {
            return m_sUserName;
        }

        public byte[] Salt { get { return m_Salt; } set { m_Salt = value; } }
		
		public byte[] HashedPassword { get { return m_HashedPassword; } set { m_HashedPassword = value; } }
		
		public Guid UserID
		{
			get{return m_UserID;}
			set{m_UserID = value;}
		}

		public Guid SalesRepID
		{
			get{return m_gSalesRepID;}
			set{m_gSalesRepID = value;}
		}

		public int RemoteServerID
		{
			get {return m_iRemoteServerID;}
			set {m_iRemoteServerID = value;}
		}

        /// <summary>
        /// The getter hands out the stored list itself. Code that calls Add on it changes this
        /// user's data directly, and a list passed to the setter stays shared with whoever supplied
        /// it.
        /// </summary>
        public List<Guid> SalesRepIDs
		{
			get{return m_alSalesRepIDs;}
			set{m_alSalesRepIDs = value;}
		}

        public List<int> BrandIDs
        {
			get{return m_lBrandIDs;}
			set{m_lBrandIDs = value;}
		}

		public int MarkupDisplayType
		{
			get{return m_MarkupDisplayType;}
			set{m_MarkupDisplayType = value;}
		}

		public string UserName
		{
			get{return m_sUserName;}
			set{m_sUserName = value;}
		}

		/// <summary>
		/// Stored as given. It is written as text both as the XML password element and as a binary
		/// string, separately from HashedPassword and Salt.
		/// </summary>
		public string Password
		{
			get{return m_sPassword;}
			set{m_sPassword = value;}
		}

		/// <summary>
		/// Holds XML as plain text. It is written as an attribute value, so XmlWriter escapes
		/// characters such as angle brackets and ampersands, and the reader returns the text
		/// unchanged.
		/// </summary>
		public string QuoteHeaderConfigXML
		{
			get{return m_sQuoteHeaderConfigXML;}
			set{m_sQuoteHeaderConfigXML = value;}
		}

		public DateTime LastUpdate
		{
			get{return m_dtLastUpdate;}
			set{m_dtLastUpdate = value;}
		}

		public DateTime LastServerLogin
		{
			get{return m_dtLastServerLogin;}
			set{m_dtLastServerLogin = value;}
		}

		public bool SuperUser
		{
			get{return m_bSuperUser;}
			set{m_bSuperUser = value;}
		}

		public string Email
		{
			get{return m_sEmail;}
			set{m_sEmail = value;}
		}

		public string IntegrationID { get; set; }

		public bool Manufacturer
		{
			get{return m_bManufacturer;}
			set{m_bManufacturer = value;}
		}

		public string SecurityXML
		{
			get{return m_sSecurityXML;}
			set{m_sSecurityXML = value;}
		}

		public Guid GroupID
		{
			get{return m_GroupID;}
			set{m_GroupID = value;}
		}

		public string FullName
		{
			get{return m_sFullName;}
			set{m_sFullName = value;}
		}

		public string FirstName
		{
			get{return m_sFirstName;}
			set{m_sFirstName = value;}
		}

		public string LastName
		{
			get{return m_sLastName;}
			set{m_sLastName = value;}
		}

		public string Phone
		{
			get{return m_sPhone;}
			set{m_sPhone = value;}
		}

		public string Fax
		{
			get{return m_sFax;}
			set{m_sFax = value;}
		}

		public string Address1
		{
			get{return m_sAddress1;}
			set{m_sAddress1 = value;}
		}

		public string Address2
		{
			get{return m_sAddress2;}
			set{m_sAddress2 = value;}
		}

		public string City
		{
			get{return m_sCity;}
			set{m_sCity = value;}
		}

		public string State
		{
			get{return m_sState;}
			set{m_sState = value;}
		}

		public string Zipcode
		{
			get{return m_sZipcode;}
			set{m_sZipcode = value;}
		}

		public string UserProjects
		{
			get{return m_sUserProjects;}
			set{m_sUserProjects = value;}
		}

		public string GroupName
		{
			get{return m_sGroupName;}
			set{m_sGroupName = value;}
		}

		public float MinMarkupPct
		{
			get{return m_fMinMarkupPct;}
			set{m_fMinMarkupPct = value;}
		}

		public float MaxMarkupPct
		{
			get{return m_fMaxMarkupPct;}
			set{m_fMaxMarkupPct = value;}
		}

		public float MinMarkupAmt
		{
			get{return m_fMinMarkupAmt;}
			set{m_fMinMarkupAmt = value;}
		}

		public float MaxMarkupAmt
		{
			get{return m_fMaxMarkupAmt;}
			set{m_fMaxMarkupAmt = value;}
		}
        
        public float TwoStepMarkupPct
        {
            get { return m_fTwoStepMarkupPct; }
            set { m_fTwoStepMarkupPct = value; }
        }

        public float TwoStepMarkupAmt
        {
            get { return m_fTwoStepMarkupAmt; }
            set { m_fTwoStepMarkupAmt = value; }
        }

		public string CompanyName
		{
			get{return m_sCompanyName;}
			set{m_sCompanyName = value;}
		}

		public string CompanyAddress1
		{
			get{return m_sCompanyAddress1;}
			set{m_sCompanyAddress1 = value;}
		}

		public string CompanyAddress2
		{
			get{return m_sCompanyAddress2;}
			set{m_sCompanyAddress2 = value;}
		}

		public string CompanyAddress3
		{
			get{return m_sCompanyAddress3;}
			set{m_sCompanyAddress3 = value;}
		}

		public string CompanyCity
		{
			get{return m_sCompanyCity;}
			set{m_sCompanyCity = value;}
		}

		public string CompanyState
		{
			get{return m_sCompanyState;}
			set{m_sCompanyState = value;}
		}

		public string CompanyFax
		{
			get{return m_sCompanyFax;}
			set{m_sCompanyFax = value;}
		}

		public string CompanyPhone
		{
			get{return m_sCompanyPhone;}
			set{m_sCompanyPhone = value;}
		}

		public string CompanyZip
		{
			get{return m_sCompanyZip;}
			set{m_sCompanyZip = value;}
		}

		public string CompanyEmail
		{
			get{return m_sCompanyEmail;}
			set{m_sCompanyEmail = value;}
		}

		public int UserStatus
		{
			get{return m_iUserStatus;}
			set{m_iUserStatus = value;}
		}

		public int WindowStoreDefaultID
		{
			get{return m_iWindowStoreDefaultID;}
			set{m_iWindowStoreDefaultID = value;}
		}

		public int BusinessSegmentDefaultID
		{
			get{return m_iBusinessSegmentDefaultID;}
			set{m_iBusinessSegmentDefaultID = value;}
		}

		public Guid ClientDefaultID
		{
			get {return m_gClientDefaultID;}
			set {m_gClientDefaultID = value;}
		}

		public string ContactID
		{
			get {return m_sContactID;}
			set {m_sContactID = value;}
		}

		public string ContactName
		{
			get {return m_sContactName;}
			set {m_sContactName = value;}
		}

		public string CustomField1
		{
			get {return m_sCustomField1;}
			set {m_sCustomField1 = value;}
		}

		public string CustomField2
		{
			get {return m_sCustomField2;}
			set {m_sCustomField2 = value;}
		}

		public string CustomField3
		{
			get {return m_sCustomField3;}
			set {m_sCustomField3 = value;}
		}

		public string CustomField4
		{
			get {return m_sCustomField4;}
			set {m_sCustomField4 = value;}
		}

		public string CustomField5
		{
			get {return m_sCustomField5;}
			set {m_sCustomField5 = value;}
		}

		public int DealerAdmin
		{
			get{return m_iDealerAdmin;}
			set{m_iDealerAdmin = value;}
		}

		public int UserNamePrefix
		{
			get{return m_iUserNamePrefix;}
			set{m_iUserNamePrefix = value;}
		}

		/// <summary>
		/// Binary serialization passes the full value to the writer. XML serialization keeps only
		/// the yyyy-MM-dd part, so a time of day is lost there.
		/// </summary>
		public DateTime PasswordExpirationDate
		{
			get{return m_dtPasswordExpirationDate;}
			set{m_dtPasswordExpirationDate = value;}

		}

		public int UserContext
		{
			get{return m_iUserContext;}
			set{m_iUserContext = value;}
		}

        /// <summary>
        ///  Identifies if the login requires two step security protocol
        ///  to be invoked
        /// </summary>
        public bool TwoStep { get; set; }

        /// <summary>
        /// Cell phone number to which a login code will be SMSed
        /// </summary>
        public  string CellPhoneNumber { get; set; }
        /// <summary>
        /// List of IDs corresponding to the staff members that the given user is supporting
        /// </summary>
        public List<Guid> SupportedUsers { get; set; }

        /// <summary>
        /// Has no backing field and is not initialized explicitly, so it starts as false. False is
        /// also the XML baseline.
        /// </summary>
        public bool ManufacturerRestrictedClients { get; set; }

        /// <summary>
        /// Not assigned in the constructor, so it keeps the bool default of false, which is also
        /// its XML baseline.
        /// </summary>
        public bool AutoAddNewBrands { get; set; }

        #region GetSerialization
		/// <summary>
		/// Builds an indented XML string with no declaration. The root UserManagement element
		/// carries Version and NewDateFormat attributes and contains one users element, with one
		/// user element for each entry of userDataList in enumeration order. The method reads none
		/// of this instance's fields, so any instance can serve as the entry point. An empty list
		/// yields an empty users element, and a null list throws when enumerated.
		/// </summary>
		public String GetSerialization(UserDataMgtList  userDataList)
		{
			StringBuilder sb = new StringBuilder();
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent=true;
			settings.OmitXmlDeclaration=true;
			// The writer buffers into sb. The text is complete only after Flush and Close below.
			XmlWriter writer = XmlWriter.Create(sb, settings); 

         
            writer.WriteStartElement("UserManagement");
            // Writes the constant 5. LoadSerialization never checks it.
            writer.WriteAttributeString("Version", UserDataMgt.SerializationVersion.ToString());
            
            // The invariant culture is used for every date and float written below, so the output
            // does not depend on the server's regional settings.
            IFormatProvider formatProvider = CultureInfo.InvariantCulture;
            // Always writes the text True. The reader only tests whether this attribute exists;
            // its presence makes the reader expect the exact date formats used below instead of
            // culture-based parsing.
            writer.WriteAttributeString("NewDateFormat", true.ToString());            

            writer.WriteStartElement("users");
            // One fresh instance is the baseline for every comparison in the loop, and a field is
            // written only when the user's value differs. For example, a user whose
            // WindowStoreDefaultID is -1 gets no windowstoredef element, while one holding 0 gets
            // a windowstoredef element with Value 0.
            UserDataMgt defaults = new UserDataMgt();
            foreach (UserDataMgt user in userDataList)
            {
                writer.WriteStartElement("user");

                // Every scalar element has a single attribute named Value. The reader fetches
                // attributes by position through GetAttrValue(a, 0), so Value must stay the first
                // and only attribute.
                if (defaults.UserID != user.UserID)
                {
                    writer.WriteStartElement("userid");
                    writer.WriteAttributeString("Value", user.UserID.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.SalesRepID != user.SalesRepID)
                {
                    writer.WriteStartElement("SalesRepID");
                    writer.WriteAttributeString("Value", user.SalesRepID.ToString());
                    writer.WriteEndElement();
                }
                // Null differs from the empty default, so a null string property reaches the
                // write. The ToString() calls on string properties then throw a
                // NullReferenceException; the properties written without ToString, such as
                // FullName and CompanyName, do not.
                if (defaults.UserName != user.UserName)
                {
                    writer.WriteStartElement("username");
                    writer.WriteAttributeString("Value", user.UserName.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Password != user.Password)
                {
                    writer.WriteStartElement("password");
                    writer.WriteAttributeString("Value", user.Password.ToString());
                    writer.WriteEndElement();
                }
                // Checked against null rather than against the baseline. An empty array is still
                // written, as an empty Base64 string.
                if (user.HashedPassword != null)
                {
                    writer.WriteStartElement("HashedPassword");
                    writer.WriteAttributeString("Value", Convert.ToBase64String(user.HashedPassword));
                    writer.WriteEndElement();
                }
                if (user.Salt != null)
                {
                    writer.WriteStartElement("Salt");
                    writer.WriteAttributeString("Value", Convert.ToBase64String(user.Salt));
                    writer.WriteEndElement();
                }
                if (defaults.QuoteHeaderConfigXML != user.QuoteHeaderConfigXML)
                {
                    writer.WriteStartElement("quoteheaderconfigxml");
                    writer.WriteAttributeString("Value", user.QuoteHeaderConfigXML.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.LastUpdate != user.LastUpdate)
                {
                    writer.WriteStartElement("lastupdate");
                    // Seconds precision in invariant format. The loader parses exactly this
                    // pattern when NewDateFormat is present; fractions of a second are lost.
                    writer.WriteAttributeString("Value", user.LastUpdate.ToString("yyyy-MM-dd HH:mm:ss", formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.LastServerLogin != user.LastServerLogin)
                {
                    writer.WriteStartElement("lastserverlogin");
                    // Date only. A round trip through XML sets the time of day to midnight.
                    writer.WriteAttributeString("Value", user.LastServerLogin.ToString("yyyy-MM-dd", formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.SuperUser != user.SuperUser)
                {
                    writer.WriteStartElement("superuser");
                    // bool.ToString() produces True or False, which Convert.ToBoolean accepts when
                    // loading.
                    writer.WriteAttributeString("Value", user.SuperUser.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Email != user.Email)
                {
                    writer.WriteStartElement("email");
                    writer.WriteAttributeString("Value", user.Email.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.IntegrationID != user.IntegrationID)
                {
                    writer.WriteStartElement("IntegrationID");
                    writer.WriteAttributeString("Value", user.IntegrationID);
                    writer.WriteEndElement();
                }
                if (defaults.Manufacturer != user.Manufacturer)
                {
                    writer.WriteStartElement("manufacturer");
                    writer.WriteAttributeString("Value", user.Manufacturer.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.SecurityXML != user.SecurityXML)
                {
                    writer.WriteStartElement("securityxml");
                    writer.WriteAttributeString("Value", user.SecurityXML.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.GroupID != user.GroupID)
                {
                    writer.WriteStartElement("groupid");
                    writer.WriteAttributeString("Value", user.GroupID.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.FullName != user.FullName)
                {
                    writer.WriteStartElement("fullname");
                    writer.WriteAttributeString("Value", user.FullName);
                    writer.WriteEndElement();
                }
                if (defaults.FirstName != user.FirstName)
                {
                    writer.WriteStartElement("firstname");
                    writer.WriteAttributeString("Value", user.FirstName.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.LastName != user.LastName)
                {
                    writer.WriteStartElement("lastname");
                    writer.WriteAttributeString("Value", user.LastName.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Phone != user.Phone)
                {
                    writer.WriteStartElement("phone");
                    writer.WriteAttributeString("Value", user.Phone.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Fax != user.Fax)
                {
                    writer.WriteStartElement("fax");
                    writer.WriteAttributeString("Value", user.Fax.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Address1 != user.Address1)
                {
                    writer.WriteStartElement("address1");
                    writer.WriteAttributeString("Value", user.Address1.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Address2 != user.Address2)
                {
                    writer.WriteStartElement("address2");
                    writer.WriteAttributeString("Value", user.Address2.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.City != user.City)
                {
                    writer.WriteStartElement("city");
                    writer.WriteAttributeString("Value", user.City.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.State != user.State)
                {
                    writer.WriteStartElement("state");
                    writer.WriteAttributeString("Value", user.State.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.Zipcode != user.Zipcode)
                {
                    writer.WriteStartElement("zipcode");
                    writer.WriteAttributeString("Value", user.Zipcode.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.UserProjects != user.UserProjects)
                {
                    writer.WriteStartElement("userprojects");
                    writer.WriteAttributeString("Value", user.UserProjects.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.GroupName != user.GroupName)
                {
                    writer.WriteStartElement("groupname");
                    writer.WriteAttributeString("Value", user.GroupName.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.MinMarkupPct != user.MinMarkupPct)
                {
                    writer.WriteStartElement("minmarkuppct");
                    // Invariant formatting always uses a dot as the decimal separator; for example
                    // 0.15 is written as 0.15, never 0,15. The loader uses the same culture unless
                    // the root names a different one.
                    writer.WriteAttributeString("Value", user.MinMarkupPct.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.MaxMarkupPct != user.MaxMarkupPct)
                {
                    writer.WriteStartElement("maxmarkuppct");
                    writer.WriteAttributeString("Value", user.MaxMarkupPct.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.MinMarkupAmt != user.MinMarkupAmt)
                {
                    writer.WriteStartElement("minmarkupamt");
                    writer.WriteAttributeString("Value", user.MinMarkupAmt.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.MaxMarkupAmt != user.MaxMarkupAmt)
                {
                    writer.WriteStartElement("maxmarkupamt");
                    writer.WriteAttributeString("Value", user.MaxMarkupAmt.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                // The order of elements inside a user does not matter to the loader, which looks
                // up each element by name.
                if (defaults.TwoStepMarkupAmt != user.TwoStepMarkupAmt)
                {
                    writer.WriteStartElement("twostepmarkupamt");
                    writer.WriteAttributeString("Value", user.TwoStepMarkupAmt.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.TwoStepMarkupPct != user.TwoStepMarkupPct)
                {
                    writer.WriteStartElement("twostepmarkuppct");
                    writer.WriteAttributeString("Value", user.TwoStepMarkupPct.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.CompanyName != user.CompanyName)
                {
                    writer.WriteStartElement("companyname");
                    writer.WriteAttributeString("Value", user.CompanyName);
                    writer.WriteEndElement();
                }
                if (defaults.CompanyAddress1 != user.CompanyAddress1)
                {
                    writer.WriteStartElement("companyaddress1");
                    writer.WriteAttributeString("Value", user.CompanyAddress1.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CompanyAddress2 != user.CompanyAddress2)
                {
                    writer.WriteStartElement("companyaddress2");
                    writer.WriteAttributeString("Value", user.CompanyAddress2.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CompanyAddress3 != user.CompanyAddress3)
                {
                    writer.WriteStartElement("companyaddress3");
                    writer.WriteAttributeString("Value", user.CompanyAddress3.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CompanyCity != user.CompanyCity)
                {
                    writer.WriteStartElement("companycity");
                    writer.WriteAttributeString("Value", user.CompanyCity);
                    writer.WriteEndElement();
                }
                if (defaults.CompanyEmail != user.CompanyEmail)
                {
                    writer.WriteStartElement("companyemail");
                    writer.WriteAttributeString("Value", user.CompanyEmail);
                    writer.WriteEndElement();
                }
                if (defaults.CompanyFax != user.CompanyFax)
                {
                    writer.WriteStartElement("companyfax");
                    writer.WriteAttributeString("Value", user.CompanyFax);
                    writer.WriteEndElement();
                }
                if (defaults.CompanyPhone != user.CompanyPhone)
                {
                    writer.WriteStartElement("companyphone");
                    writer.WriteAttributeString("Value", user.CompanyPhone);
                    writer.WriteEndElement();
                }
                if (defaults.CompanyState != user.CompanyState)
                {
                    writer.WriteStartElement("companystate");
                    writer.WriteAttributeString("Value", user.CompanyState);
                    writer.WriteEndElement();
                }
                if (defaults.CompanyZip != user.CompanyZip)
                {
                    writer.WriteStartElement("companyzip");
                    writer.WriteAttributeString("Value", user.CompanyZip);
                    writer.WriteEndElement();
                }
                if (defaults.MarkupDisplayType != user.MarkupDisplayType)
                {
                    writer.WriteStartElement("markupdisplaytype");
                    writer.WriteAttributeString("Value", user.MarkupDisplayType.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.UserStatus != user.UserStatus)
                {
                    writer.WriteStartElement("userstatus");
                    writer.WriteAttributeString("Value", user.UserStatus.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.WindowStoreDefaultID != user.WindowStoreDefaultID)
                {
                    writer.WriteStartElement("windowstoredef");
                    writer.WriteAttributeString("Value", user.WindowStoreDefaultID.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.BusinessSegmentDefaultID != user.BusinessSegmentDefaultID)
                {
                    writer.WriteStartElement("businesssegmentdef");
                    writer.WriteAttributeString("Value", user.BusinessSegmentDefaultID.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.ClientDefaultID != user.ClientDefaultID)
                {
                    writer.WriteStartElement("clientdef");
                    writer.WriteAttributeString("Value", user.ClientDefaultID.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.ContactID != user.ContactID)
                {
                    writer.WriteStartElement("contactid");
                    writer.WriteAttributeString("Value", user.ContactID.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.ContactName != user.ContactName)
                {
                    writer.WriteStartElement("contactname");
                    writer.WriteAttributeString("Value", user.ContactName.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CustomField1 != user.CustomField1)
                {
                    writer.WriteStartElement("custom1");
                    writer.WriteAttributeString("Value", user.CustomField1.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CustomField2 != user.CustomField2)
                {
                    writer.WriteStartElement("custom2");
                    writer.WriteAttributeString("Value", user.CustomField2.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CustomField3 != user.CustomField3)
                {
                    writer.WriteStartElement("custom3");
                    writer.WriteAttributeString("Value", user.CustomField3.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CustomField4 != user.CustomField4)
                {
                    writer.WriteStartElement("custom4");
                    writer.WriteAttributeString("Value", user.CustomField4.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CustomField5 != user.CustomField5)
                {
                    writer.WriteStartElement("custom5");
                    writer.WriteAttributeString("Value", user.CustomField5.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.RemoteServerID != user.RemoteServerID)
                {
                    writer.WriteStartElement("RemoteServerID");
                    writer.WriteAttributeString("Value", user.RemoteServerID.ToString());
                    writer.WriteEndElement();
                }
                // Written only when non-empty, and not compared with the baseline. An empty list
                // produces no element and reloads as the constructor's empty list, so both
                // directions agree. Duplicate IDs are written as they are.
                if (user.SalesRepIDs.Count > 0)
                {
                    writer.WriteStartElement("AssociatedSalesRepIDs");
                    foreach (Guid salesRepID in user.SalesRepIDs)
                    {
                        writer.WriteStartElement("AssociatedSalesRepID");
                        writer.WriteAttributeString("Value", salesRepID.ToString());
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }
                if (user.BrandIDs.Count > 0)
                {
                    writer.WriteStartElement("BrandIDs");
                    foreach (int brandID in user.BrandIDs)
                    {
                        writer.WriteStartElement("BrandID");
                        writer.WriteAttributeString("Value", brandID.ToString());
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }
                if (defaults.DealerAdmin != user.DealerAdmin)
                {
                    writer.WriteStartElement("DealerAdmin");
                    writer.WriteAttributeString("Value", user.DealerAdmin.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.UserNamePrefix != user.UserNamePrefix)
                {
                    writer.WriteStartElement("UserNamePrefix");
                    writer.WriteAttributeString("Value", user.UserNamePrefix.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.PasswordExpirationDate != user.PasswordExpirationDate)
                {
                    writer.WriteStartElement("PasswordExpirationDate");
                    // Date only, in invariant format. The loader always parses this element with
                    // the exact yyyy-MM-dd pattern, whether or not NewDateFormat is present.
                    writer.WriteAttributeString("Value", user.PasswordExpirationDate.ToString("yyyy-MM-dd", formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.UserContext != user.UserContext)
                {
                    writer.WriteStartElement("UserContext");
                    writer.WriteAttributeString("Value", user.UserContext.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.TwoStep != user.TwoStep)
                {
                    writer.WriteStartElement("TwoStep");
                    writer.WriteAttributeString("Value", user.TwoStep.ToString());
                    writer.WriteEndElement();
                }
                if (defaults.CellPhoneNumber != user.CellPhoneNumber)
                {
                    writer.WriteStartElement("CellPhoneNumber");
                    writer.WriteAttributeString("Value", user.CellPhoneNumber);
                    writer.WriteEndElement();
                }
                if (user.SupportedUsers.Count > 0)
                {
                    writer.WriteStartElement("SupportedUserIDs");
                    foreach (Guid supportedUserID in user.SupportedUsers)
                    {
                        writer.WriteStartElement("SupportedUserID");
                        writer.WriteAttributeString("Value", supportedUserID.ToString());
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }
                if (defaults.ManufacturerRestrictedClients != user.ManufacturerRestrictedClients)
                {
                    writer.WriteStartElement("ManufacturerRestrictedClients");
                    // bool.ToString(IFormatProvider) ignores the provider, so the output is True
                    // or False like the other flags.
                    writer.WriteAttributeString("Value", user.ManufacturerRestrictedClients.ToString(formatProvider));
                    writer.WriteEndElement();
                }
                if (defaults.AutoAddNewBrands != user.AutoAddNewBrands)
                {
                    writer.WriteStartElement("AutoAddNewBrands");
                    writer.WriteAttributeString("Value", user.AutoAddNewBrands.ToString());
                    writer.WriteEndElement();
                }

                // Closes the user element. Everything written since the matching start element
                // forms that user's record.
                writer.WriteEndElement(); // user
            }

            writer.WriteEndElement(); // users

            // Closes the UserManagement root.
            writer.WriteEndElement();

			// Flushing and closing before reading sb ensure that all buffered output has reached
			// the StringBuilder.
			writer.Flush();
			writer.Close();
			return sb.ToString();
		}
        /// <summary>
        /// Returns the value of the attribute at position Count, ignoring its name. Every caller
        /// passes 0, relying on Value being the only attribute GetSerialization writes. A node with
        /// no attributes throws: Attributes is null for non-element nodes, and Item returns null
        /// for an index out of range.
        /// </summary>
        private string GetAttrValue(XmlNode node, int Count)
        {
            return node.Attributes.Item(Count).Value;
        }
        /// <summary>
        /// Runs LoadSerialization, then copies each user in enumeration order into a new
        /// non-generic ArrayList. Any exception from loading propagates before the list is built.
        /// </summary>
        public ArrayList LoadSerializationArray(string serialized)
        {
            UserDataMgtList alFilter = LoadSerialization(serialized);
            ArrayList newList = new ArrayList();
            foreach (UserDataMgt filterSet in alFilter)
            {
                newList.Add(filterSet);
            }
            return newList;
        }
        /// <summary>
        /// Parses XML shaped like GetSerialization output into a new UserDataMgtList. Each user
        /// starts from constructor defaults, and only the elements present overwrite them. Most
        /// malformed values throw and abort the whole load, but the six markup numbers fall back to
        /// 0 when they fail to parse, and brand IDs that fail to parse are skipped. This instance's
        /// fields are not touched.
        /// </summary>
        public UserDataMgtList LoadSerialization(string serialized)
        {
            bool newDateFormat = false;
            UserDataMgtList result = new UserDataMgtList();
            IFormatProvider formatProvider = CultureInfo.InvariantCulture;

            XmlDocument doc = new XmlDocument();
            // With no resolver, the parser does not fetch external DTDs or entities referenced by
            // the input.
            doc.XmlResolver = null;

            // Malformed XML throws an XmlException here, and it is not caught.
            doc.LoadXml(serialized);

            XmlNode a;
            // The root's name is not checked. Only its attributes and its first child are used.
            XmlElement root = doc.DocumentElement;
            if (root.Attributes != null)
            {
                // GetSerialization never writes a CultureInfo attribute. When one is present, it
                // names the culture used for markup numbers, legacy dates and
                // PasswordExpirationDate, and an unknown culture name throws.
                a = root.Attributes.GetNamedItem("CultureInfo");
                if (a != null)
                {
                    formatProvider = new CultureInfo(a.Value, true);
                }
                // Only the attribute's presence counts. Even NewDateFormat="False" switches
                // lastupdate and lastserverlogin to exact-format parsing.
                a = root.Attributes.GetNamedItem("NewDateFormat");
                if (a != null) 
                {
                    newDateFormat = true;
                }
            }

            // The first child of the root is taken as the users container, and every child of it
            // becomes a user; neither name is checked. PreserveWhitespace is left false, so the
            // indentation GetSerialization adds does not create extra nodes. A root with no
            // children gives null here, and the foreach then throws.
            foreach (XmlNode userNode in root.ChildNodes[0])
            {
                // A fresh instance supplies the same defaults GetSerialization compared against.
                // Omitted elements therefore round-trip to their original values, except for the
                // two timestamps, which take the current time.
                UserDataMgt item = new UserDataMgt();

                // SelectSingleNode with a bare name finds the first direct child with that exact,
                // case-sensitive name. For example, userid and SalesRepID must match the writer's
                // spelling, and any repeated element after the first is ignored.
                a = userNode.SelectSingleNode("userid");
                if (a != null)
                    item.UserID = new Guid(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("SalesRepID");
                if (a != null)
                    item.SalesRepID = new Guid(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("username");
                if (a != null)
                    item.UserName = Convert.ToString(this.GetAttrValue(a, 0));

                a = userNode.SelectSingleNode("password");
                if (a != null)
                    item.Password = Convert.ToString(this.GetAttrValue(a, 0));

                // Convert.FromBase64String throws a FormatException on invalid Base64, which
                // aborts the whole load.
                a = userNode.SelectSingleNode("HashedPassword");
                if (a != null)
                    item.HashedPassword = Convert.FromBase64String(this.GetAttrValue(a, 0));

                a = userNode.SelectSingleNode("Salt");
                if (a != null)
                    item.Salt = Convert.FromBase64String(this.GetAttrValue(a, 0));
        
                a = userNode.SelectSingleNode("quoteheaderconfigxml");
                if (a != null)
                    item.QuoteHeaderConfigXML = Convert.ToString(this.GetAttrValue(a, 0));

                // The date handling depends on the NewDateFormat flag read from the root.
                a = userNode.SelectSingleNode("lastupdate");
                if (a != null)
                {
                    if (newDateFormat) 
                    {

                        // A failed exact parse is rethrown as a plain Exception whose message
                        // quotes the raw value and the expected pattern. The original exception is
                        // not attached.
                        try
                        {
                            item.LastUpdate = DateTime.ParseExact(this.GetAttrValue(a, 0), "yyyy-MM-dd HH:mm:ss", formatProvider);
                        }
                        catch
                        {
                            throw new Exception("unable to parse lastupdate date.  Value is : " + this.GetAttrValue(a, 0) + " expected format of yyyy-MM-dd HH:mm:ss");
                        }
                        
                    }
                    else 
                    {
                        // Legacy path for XML without NewDateFormat. DateTime.Parse accepts any
                        // layout the chosen culture understands.
                        item.LastUpdate = DateTime.Parse(this.GetAttrValue(a, 0), formatProvider);
                    }
                }
                a = userNode.SelectSingleNode("lastserverlogin");
                if (a != null)
                {
                    if (newDateFormat)
                    {
                        // No wrapping here. A value that does not match yyyy-MM-dd throws the
                        // framework's FormatException directly.
                        item.LastServerLogin = DateTime.ParseExact(this.GetAttrValue(a, 0), "yyyy-MM-dd", formatProvider);
                    }
                    else 
                    {
                        item.LastServerLogin = DateTime.Parse(this.GetAttrValue(a, 0), formatProvider);
                    }
                }
                a = userNode.SelectSingleNode("superuser");
                if (a != null)
                    item.SuperUser = Convert.ToBoolean(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("email");
                if (a != null)
                    item.Email = Convert.ToString(this.GetAttrValue(a, 0));
				a = userNode.SelectSingleNode("IntegrationID");
				if (a != null)
					item.IntegrationID = Convert.ToString(this.GetAttrValue(a, 0)); 
                a = userNode.SelectSingleNode("manufacturer");
                if (a != null)
                    item.Manufacturer = Convert.ToBoolean(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("securityxml");
                if (a != null)
                    item.SecurityXML = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("groupid");
                if (a != null)
                    item.GroupID = new Guid(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("fullname");
                if (a != null)
                    item.FullName = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("firstname");
                if (a != null)
                    item.FirstName = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("lastname");
                if (a != null)
                    item.LastName = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("phone");
                if (a != null)
                    item.Phone = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("fax");
                if (a != null)
                    item.Fax = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("address1");
                if (a != null)
                    item.Address1 = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("address2");
                if (a != null)
                    item.Address2 = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("city");
                if (a != null)
                    item.City = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("state");
                if (a != null)
                    item.State = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("zipcode");
                if (a != null)
                    item.Zipcode = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("userprojects");
                if (a != null)
                    item.UserProjects = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("groupname");
                if (a != null)
                    item.GroupName = Convert.ToString(this.GetAttrValue(a, 0));

                // int.Parse throws on empty or non-numeric text, unlike the markup values below,
                // which fall back to 0.
                a = userNode.SelectSingleNode("RemoteServerID");
                if (a != null)
                item.RemoteServerID = int.Parse(this.GetAttrValue(a, 0));

                a = userNode.SelectSingleNode("minmarkuppct");
                if (a != null)
                {
                    try
                    {
                        // Percentages are rounded to six decimals before being narrowed back to
                        // float. Any parse failure, for example an empty Value, leaves the field
                        // at 0 instead of aborting the load.
                        item.MinMarkupPct = (float)Math.Round(float.Parse(this.GetAttrValue(a, 0), formatProvider),6);
                    }
                    catch
                    {
                        // The bare catch swallows every exception type. A corrupt markup value is
                        // indistinguishable from a stored 0 after loading.
                        item.MinMarkupPct = 0;
                    }
                }
                a = userNode.SelectSingleNode("maxmarkuppct");
                if (a != null)
                {
                    try
                    {
                        item.MaxMarkupPct = (float)Math.Round(float.Parse(this.GetAttrValue(a, 0), formatProvider), 6);
                    }
                    catch
                    {
                        item.MaxMarkupPct = 0;
                    }
                }
                a = userNode.SelectSingleNode("minmarkupamt");
                if (a != null)
                {
                    try
                    {
                        // Amounts are rounded to two decimals. Tracing "12.3456": float.Parse
                        // gives about 12.3456, Math.Round(…, 2) gives 12.35, and the cast stores
                        // 12.35f.
                        item.MinMarkupAmt = (float)Math.Round(float.Parse(this.GetAttrValue(a, 0), formatProvider),2);
                    }
                    catch
                    {
                        item.MinMarkupAmt = 0;
                    }
                }
                a = userNode.SelectSingleNode("maxmarkupamt");
                if (a != null)
                {
                    try
                    {
                        item.MaxMarkupAmt = (float)Math.Round(float.Parse(this.GetAttrValue(a, 0), formatProvider), 2);
                    }
                    catch
                    {
                        item.MaxMarkupAmt = 0;
                    }
                }
                a = userNode.SelectSingleNode("twostepmarkupamt");
                if (a != null)
                {
                    try
                    {
                        item.TwoStepMarkupAmt = (float)Math.Round(float.Parse(this.GetAttrValue(a, 0), formatProvider), 2);
                    }
                    catch
                    {
                        item.TwoStepMarkupAmt = 0;
                    }
                }
                a = userNode.SelectSingleNode("twostepmarkuppct");
                if (a != null)
                {
                    try
                    {
                        item.TwoStepMarkupPct = (float)Math.Round(float.Parse(this.GetAttrValue(a, 0), formatProvider), 6);
                    }
                    catch
                    {
                        item.TwoStepMarkupPct = 0;
                    }
                }

                // Company elements are read in a different order from the one they are written in.
                // This is harmless because each is looked up by name.
                a = userNode.SelectSingleNode("companyaddress1");
                if (a != null)
                    item.CompanyAddress1 = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyaddress2");
                if (a != null)
                    item.CompanyAddress2 = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyaddress3");
                if (a != null)
                    item.CompanyAddress3 = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companycity");
                if (a != null)
                    item.CompanyCity = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyemail");
                if (a != null)
                    item.CompanyEmail = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyfax");
                if (a != null)
                    item.CompanyFax = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyname");
                if (a != null)
                    item.CompanyName = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyphone");
                if (a != null)
                    item.CompanyPhone = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companystate");
                if (a != null)
                    item.CompanyState = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("companyzip");
                if (a != null)
                    item.CompanyZip = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("markupdisplaytype");
				if (a != null)
                    item.MarkupDisplayType = int.Parse(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("userstatus");
                if (a != null)
                    item.UserStatus = int.Parse(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("windowstoredef");
                if (a != null)
                    item.WindowStoreDefaultID = int.Parse(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("businesssegmentdef");
                if (a != null)
                    item.BusinessSegmentDefaultID = int.Parse(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("clientdef");
                if (a != null)
                    item.ClientDefaultID = new Guid(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("contactid");
                if (a != null)
                    item.ContactID = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("contactname");
                if (a != null)
                    item.ContactName = Convert.ToString(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("custom1");
                // Assigned directly without Convert.ToString. For a string value the result is the
                // same as for the fields above.
                if (a != null)
                    item.CustomField1 = this.GetAttrValue(a, 0);
                a = userNode.SelectSingleNode("custom2");
                if (a != null)
                    item.CustomField2 = this.GetAttrValue(a, 0);
                a = userNode.SelectSingleNode("custom3");
                if (a != null)
                    item.CustomField3 = this.GetAttrValue(a, 0);
                a = userNode.SelectSingleNode("custom4");
                if (a != null)
                    item.CustomField4 = this.GetAttrValue(a, 0);
                a = userNode.SelectSingleNode("custom5");
                if (a != null)
                    item.CustomField5 = this.GetAttrValue(a, 0);

                // SelectNodes keeps only children named AssociatedSalesRepID, and other children
                // are ignored. A malformed Guid throws, and duplicates are added as they appear.
                XmlNode salesRepIDs = userNode.SelectSingleNode("AssociatedSalesRepIDs");
                if (salesRepIDs != null)
                {
                    foreach (XmlNode salesRepIDNode in salesRepIDs.SelectNodes("AssociatedSalesRepID"))
                    {
						item.SalesRepIDs.Add(new Guid(this.GetAttrValue(salesRepIDNode, 0)));
                    }
                }

                // BrandIDs
                a = userNode.SelectSingleNode("BrandIDs");
                if (a != null)
                {
                    // Unlike the sales rep IDs, every child is visited regardless of name. Values
                    // that fail int.TryParse or are already in the list are skipped; for example,
                    // children holding 3, 3, x and 5 yield [3, 5].
                    foreach (XmlNode brandIDNode in a)
                    {
                        int brandID;
                        if (int.TryParse(this.GetAttrValue(brandIDNode, 0), out brandID)
                            && !item.BrandIDs.Contains(brandID))
                            item.BrandIDs.Add(brandID);
                    }
                }

                a = userNode.SelectSingleNode("DealerAdmin");
                if (a != null)
                    item.DealerAdmin = int.Parse(this.GetAttrValue(a, 0));
                a = userNode.SelectSingleNode("UserNamePrefix");
                if (a != null)
                    item.UserNamePrefix = int.Parse(this.GetAttrValue(a, 0));

                a = userNode.SelectSingleNode("PasswordExpirationDate");
                if (a != null)
                {
                    // Always the exact yyyy-MM-dd pattern, whatever NewDateFormat says. Under the
                    // default invariant culture, legacy text in another layout throws.
                    item.PasswordExpirationDate = DateTime.ParseExact(this.GetAttrValue(a, 0), "yyyy-MM-dd", formatProvider);
                }
                a = userNode.SelectSingleNode("UserContext");
                if (a != null)
                    item.UserContext = int.Parse(this.GetAttrValue(a, 0));

                a = userNode.SelectSingleNode("TwoStep");
                if (a != null)
                    item.TwoStep = Convert.ToBoolean(this.GetAttrValue(a, 0));

                a = userNode.SelectSingleNode("CellPhoneNumber");
                if (a != null)
                    item.CellPhoneNumber = this.GetAttrValue(a, 0);

                a = userNode.SelectSingleNode("SupportedUserIDs");
                if (a != null)
                {
                    // Every child is treated as one supported-user entry, with no name filter and
                    // no de-duplication. A malformed Guid throws.
                    foreach (XmlNode supportedUserIDNode in a)
                    {
                        item.SupportedUsers.Add(new Guid(this.GetAttrValue(supportedUserIDNode, 0)));
                    }
                }

                a = userNode.SelectSingleNode("ManufacturerRestrictedClients");
                if (a != null)
                {
                    item.ManufacturerRestrictedClients = Convert.ToBoolean(this.GetAttrValue(a, 0));
                }

                a = userNode.SelectSingleNode("AutoAddNewBrands");
                if (a != null)
                {
                    item.AutoAddNewBrands = Convert.ToBoolean(this.GetAttrValue(a, 0));
                }

                // A user is added only after all its fields have loaded. Any exception before this
                // point abandons the whole result, and no partial list is returned.
                result.Add(item);
            }
            return result;
        }

        #endregion

        #endregion // end of Methods
        #region 7.7 Serialization

        #region BinarySerialization

        #region GetBinary

        /// <summary>
        /// Writes the version and then every field, with no default-skipping. Strings and IDs come
        /// first, in roughly alphabetical order by property name, followed by a trailing group of
        /// fields. LoadBinarySerialization must read the same types in exactly this order.
        /// Inserting, removing or reordering a field on one side only shifts all later values.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // Pairs with ReadOptimizedInt16 in the loader. The optimized and plain forms are not
            // interchangeable between writer and reader.
            writer.WriteOptimized(m_iBinarySerializeVersion);

            writer.Write(m_sAddress1);
            writer.Write(m_sAddress2);
            writer.Write(m_iBusinessSegmentDefaultID);
            writer.Write(m_sCity);
            // This is the only Guid written with WriteOptimized, and it is matched by
            // ReadOptimizedGuid. The other Guids use plain Write and ReadGuid, so the pairing must
            // stay the same on both sides.
            writer.WriteOptimized(m_gClientDefaultID);
            writer.Write(m_sCompanyAddress1);
            writer.Write(m_sCompanyAddress2);
            writer.Write(m_sCompanyAddress3);
            writer.Write(m_sCompanyCity);
            writer.Write(m_sCompanyEmail);
            writer.Write(m_sCompanyFax);
            writer.Write(m_sCompanyName);
            writer.Write(m_sCompanyPhone);
            writer.Write(m_sCompanyState);
            writer.Write(m_sCompanyZip);
            writer.Write(m_sContactID);
            writer.Write(m_sContactName);
            writer.Write(m_sCustomField1);
            writer.Write(m_sCustomField2);
            writer.Write(m_sCustomField3);
            writer.Write(m_sCustomField4);
            writer.Write(m_sCustomField5);
            writer.Write(m_iDealerAdmin);
            writer.Write(m_sEmail);
            writer.Write(m_sFax);
            writer.Write(m_sFirstName);
            writer.Write(m_sFullName);
            writer.Write(m_GroupID);
            writer.Write(m_sGroupName);
            writer.Write(m_sLastName);
            writer.Write(m_dtLastServerLogin);
            writer.Write(m_dtLastUpdate);
            writer.Write(m_bManufacturer);
            writer.Write(m_MarkupDisplayType);
            writer.Write(m_fMaxMarkupAmt);
            writer.Write(m_fMaxMarkupPct);
            writer.Write(m_fMinMarkupAmt);
            writer.Write(m_fMinMarkupPct);
            writer.Write(m_sPassword);
            writer.Write(m_dtPasswordExpirationDate);
            writer.Write(m_sPhone);
            writer.Write(m_sQuoteHeaderConfigXML);
            writer.Write(m_gSalesRepID);
            // Generic list writes pair with ReadList<Guid> and ReadList<int> in the loader. The
            // loader assigns the returned lists wholesale, with no de-duplication of brand IDs.
            writer.Write<Guid>(m_alSalesRepIDs);
            writer.Write<int>(m_lBrandIDs);
            writer.Write(m_sSecurityXML);
            writer.Write(m_sState);
            writer.Write(m_bSuperUser);
            writer.Write(m_fTwoStepMarkupAmt);
            writer.Write(m_fTwoStepMarkupPct);
            writer.Write(m_UserID);
            writer.Write(m_sUserName);
            writer.Write(m_iUserNamePrefix);
            writer.Write(m_sUserProjects);
            writer.Write(m_iUserStatus);
            writer.Write(m_iWindowStoreDefaultID);
            writer.Write(m_sZipcode);           

            // Optimized 32-bit integers, matched by ReadOptimizedInt32 in the loader.
            writer.WriteOptimized(m_iRemoteServerID);
            writer.WriteOptimized(m_iUserContext);
            writer.Write(TwoStep);

            writer.Write(CellPhoneNumber);
            writer.Write(IntegrationID);
            writer.Write<Guid>(SupportedUsers);
            writer.Write(ManufacturerRestrictedClients);
            writer.Write(AutoAddNewBrands);
            // The hash and the salt are written as typed arrays and read back with ReadByteArray,
            // in this order: hash first, then salt.
            writer.WriteTypedArray(m_HashedPassword);
            writer.WriteTypedArray(m_Salt);

            // Passes the writer and the CalledFromParent flag to SerializationWriter.ReturnData,
            // which produces the byte array returned to the caller.
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }
        #endregion // GetBinary            
        #region LoadBinary

        /// <summary>
        /// Restores every field through its property setter, reading in exactly the order
        /// GetBinarySerialization wrote. A stored version different from m_iBinarySerializeVersion
        /// throws before any field is read.
        /// </summary>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            short iBinarySerializeVersion = reader.ReadOptimizedInt16();
            if (iBinarySerializeVersion != m_iBinarySerializeVersion)
            {
                // The message comes from SerializationReader.GetVersionMismatchMessage. The stored
                // version number is not included in the message.
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }            

            Address1 = reader.ReadString();
            Address2 = reader.ReadString();
            BusinessSegmentDefaultID = reader.ReadInt32();
            City = reader.ReadString();
            // ReadOptimizedGuid mirrors the WriteOptimized call for ClientDefaultID. The other
            // Guids are read with ReadGuid.
            ClientDefaultID = reader.ReadOptimizedGuid();
            CompanyAddress1 = reader.ReadString();
            CompanyAddress2 = reader.ReadString();
            CompanyAddress3 = reader.ReadString();
            CompanyCity = reader.ReadString();
            CompanyEmail = reader.ReadString();
            CompanyFax = reader.ReadString();
            CompanyName = reader.ReadString();
            CompanyPhone = reader.ReadString();
            CompanyState = reader.ReadString();
            CompanyZip = reader.ReadString();
            ContactID = reader.ReadString();
            ContactName = reader.ReadString();
            CustomField1 = reader.ReadString();
            CustomField2 = reader.ReadString();
            CustomField3 = reader.ReadString();
            CustomField4 = reader.ReadString();
            CustomField5 = reader.ReadString();
            DealerAdmin = reader.ReadInt32();
            Email = reader.ReadString();
            Fax = reader.ReadString();
            FirstName = reader.ReadString();
            FullName = reader.ReadString();
            GroupID = reader.ReadGuid();
            GroupName = reader.ReadString();
            LastName = reader.ReadString();
            LastServerLogin = reader.ReadDateTime();
            LastUpdate = reader.ReadDateTime();
            Manufacturer = reader.ReadBoolean();
            MarkupDisplayType = reader.ReadInt32();
            MaxMarkupAmt = reader.ReadSingle();
            MaxMarkupPct = reader.ReadSingle();
            MinMarkupAmt = reader.ReadSingle();
            MinMarkupPct = reader.ReadSingle();
            Password = reader.ReadString();
            PasswordExpirationDate = reader.ReadDateTime();
            Phone = reader.ReadString();
            QuoteHeaderConfigXML = reader.ReadString();
            SalesRepID = reader.ReadGuid();
            // The deserialized lists replace the constructor's lists rather than being merged into
            // them.
            SalesRepIDs = reader.ReadList<Guid>();
            BrandIDs = reader.ReadList<int>();
            SecurityXML = reader.ReadString();
            State = reader.ReadString();
            SuperUser = reader.ReadBoolean();
            TwoStepMarkupAmt = reader.ReadSingle();
            TwoStepMarkupPct = reader.ReadSingle();
            UserID = reader.ReadGuid();
            UserName = reader.ReadString();
            UserNamePrefix = reader.ReadInt32();
            UserProjects = reader.ReadString();
            UserStatus = reader.ReadInt32();
            WindowStoreDefaultID = reader.ReadInt32();
            Zipcode = reader.ReadString();

            RemoteServerID = reader.ReadOptimizedInt32();
            UserContext = reader.ReadOptimizedInt32();

            TwoStep = reader.ReadBoolean();

            CellPhoneNumber = reader.ReadString();

            IntegrationID = reader.ReadString();
            SupportedUsers = reader.ReadList<Guid>();

            ManufacturerRestrictedClients = reader.ReadBoolean();
            AutoAddNewBrands = reader.ReadBoolean();
            // Read last, hash before salt, mirroring the two WriteTypedArray calls.
            HashedPassword = reader.ReadByteArray();
            Salt = reader.ReadByteArray();

            // The reader is closed only when this object started the read itself. When
            // CalledFromParent is true, it stays open so an enclosing object sharing the reader
            // can keep reading after these fields.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }

        #endregion

        #endregion

        #endregion
    }
}
