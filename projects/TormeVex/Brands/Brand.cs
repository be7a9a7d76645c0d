/*
 * Holds the settings for one brand (identity, status, names, database and connection details,
 * hotfix flags, version and info links) and turns them into XML and back. Clone copies every
 * setting, including the saved original ID, into a new object. Static helpers build connection
 * strings: one swaps in the brand's database name, and the other appends a version number to the
 * database name. GetSerialization always writes the identity, status, name, version and publish
 * elements, and writes the others only when they differ from the constructor defaults.
 * LoadSerialization reads the required elements and overwrites the optional ones only when their
 * element is present, so a missing element keeps whatever the object already held.
 */
namespace TormeVex.Brands
{
  using System;
  using System.Data.Common;
  using System.Xml;
  using System.Text;

  /// <summary>
  /// A class containing the information for one brand.  
  /// This contains the brand's ID, display name, and information about it's ProductTree.
  /// </summary> 
  public class Brand
  {
    /// <summary>
    /// Current brand ID. For a hotfix brand, SetHotFixBrandID replaces it and moves the earlier
    /// value into m_iNonHotFixBrandID.
    /// </summary>
    private int m_iBrandID;
    private BrandStatus m_eStatus;
    private string m_sBackendName;
    private string m_sDisplayName;
    private string m_sDatabaseName;
    private string m_sDescription;
    /// <summary>
    /// Null until SetHotFixBrandID first runs or a NonHotFixBrandID element is loaded; while it is
    /// null, NonHotFixBrandID reports m_iBrandID.
    /// </summary>
    private int? m_iNonHotFixBrandID;

    private string m_sSqlConnectionString;
    private string m_sLocalDatabaseLocation;

    private bool m_bIsHotFix;
    private bool m_bIsHotFixMainDB;
    private int m_iPKVersion;

    /// <summary>
    /// Starts with a zero brand ID and no hotfix flag, so a new Brand reports IsMainDB as true.
    /// PublishBrandID starts at -1 and IsTopLevel at true, while LocalDatabaseLocation,
    /// ProductTreeImageLocation and PKVendorBackendName stay null.
    /// </summary>
    public Brand()
    {
      m_iBrandID = 0;
      m_eStatus = BrandStatus.Unknown;
      m_sBackendName = string.Empty;
      m_sDisplayName = string.Empty;
      m_sDatabaseName = string.Empty;
      m_sDescription = string.Empty;
      m_sSqlConnectionString = string.Empty;
      m_bIsHotFix = false;
      m_bIsHotFixMainDB = false;
      m_iPKVersion = 0;
      PKVendorBackendName = null;
      IsTopLevel = true;
      PublishBrandID = -1;
      m_iNonHotFixBrandID = null;
      UseRandomBaseAddresses = false;
      StartingBaseAddress = 0;
      InfoLinkURL = string.Empty;
      InfoLinkIconURL = string.Empty;
      InfoLinkToolTipMessage = string.Empty;
    }

    public Brand Clone()
    {
      // The initializer sets m_iNonHotFixBrandID directly because NonHotFixBrandID has no setter,
      // so the saved original ID carries over to the copy.
      return new Brand
        {
          BrandID = BrandID,
          Status = Status,
          BackendName = BackendName,
          DisplayName = DisplayName,
          DatabaseName = DatabaseName,
          Description = Description,
          
          SqlConnectionString = SqlConnectionString,
          LocalDatabaseLocation = LocalDatabaseLocation,
          
          IsHotFix = IsHotFix,
          IsHotFixMainDB = IsHotFixMainDB,
          PKVersion = PKVersion,
          ProductTreeImageLocation = ProductTreeImageLocation,
          PKVendorBackendName = this.PKVendorBackendName,
          PublishBrandID = PublishBrandID,
          IsTopLevel = this.IsTopLevel,
          m_iNonHotFixBrandID = this.m_iNonHotFixBrandID,
          UseRandomBaseAddresses = this.UseRandomBaseAddresses,
          StartingBaseAddress = this.StartingBaseAddress,
          DefinesNomenclature = DefinesNomenclature,
          InfoLinkURL = InfoLinkURL,
          InfoLinkIconURL = InfoLinkIconURL,
          InfoLinkToolTipMessage = InfoLinkToolTipMessage
        };
    }

    /// <summary>
    /// After this call, GetSerialization omits both elements, since it writes them only when they
    /// are non-empty.
    /// </summary>
    public void ClearConnectionStrings()
    {
      SqlConnectionString = string.Empty;
      LocalDatabaseLocation = string.Empty;
    }

    public int BrandID 
    { 
      get { return m_iBrandID;} 
      set { m_iBrandID = value;} 
    }

    /// <summary>
    /// Gets or sets the non hot fix, or original, Brand ID for the corresponding brand.
    /// If this brand object is not a hot fix brand, the Brand ID will be returned.
    /// </summary>
    public int NonHotFixBrandID
    {
      // Example: a hotfix brand with ID 5 given SetHotFixBrandID(900) reports BrandID 900 and
      // NonHotFixBrandID 5; an untouched brand with ID 5 reports 5 for both.
      get { return m_iNonHotFixBrandID ?? m_iBrandID; }
    }

    /// <summary>
    /// This function sets the Brand ID for the hotfix information, while preserving the original.
    /// This function should ONLY be used to set the value for IQSalesOverride.
    /// </summary>
    /// <param name="fakeID"></param>
    internal void SetHotFixBrandID(int fakeID)
    {
      // IsHotFix must be set to true before this is called; otherwise the call throws and the
      // brand ID is left unchanged.
      if (m_bIsHotFix == false)
        throw (new InvalidOperationException("Cannot set a hotfix brand ID value on a non-hotfix brand object."));

      // Only the first call saves the original ID. After SetHotFixBrandID(900) and then
      // SetHotFixBrandID(901), NonHotFixBrandID still holds the ID from before the first call.
      if(m_iNonHotFixBrandID == null) //If it's never been set before
      {
        m_iNonHotFixBrandID = this.m_iBrandID;
      }

      m_iBrandID = fakeID;
    }

    public BrandStatus Status 
    { 
      get { return m_eStatus; } 
      set { m_eStatus = value;} 
    }

    public string BackendName 
    { 
      get { return m_sBackendName; } 
      set { m_sBackendName = value; } 
    }

    public string DisplayName 
    { 
      get { return m_sDisplayName; } 
      set { m_sDisplayName = value; } 
    }

    public string DatabaseName 
    { 
      get { return m_sDatabaseName; } 
      set { m_sDatabaseName = value; } 
    }

    public string Description 
    { 
      get { return m_sDescription; } 
      set { m_sDescription = value; } 
    }

    /// <summary>
    /// Marked obsolete as an error, so any code that reads or writes it fails to compile; the
    /// accessors do nothing.
    /// </summary>
    [Obsolete("This property was unused and is no longer supported.", true)]
    public string MainSqlConnectionString
    {
      get { return null; }
      set { }
    }

    public string SqlConnectionString 
    { 
      get { return m_sSqlConnectionString; } 
      set { m_sSqlConnectionString = value; } 
    }

    public string LocalDatabaseLocation
    {
      get { return m_sLocalDatabaseLocation; }
      set { m_sLocalDatabaseLocation = value; }
    }

    /// <summary>
    /// Like MainSqlConnectionString, any use of this property is a compile error.
    /// </summary>
    [Obsolete("This property was unused and is no longer supported.", true)]
    public string BraberenConnectionString
    {
      get { return null; }
      set { }
    }

    public bool IsHotFix
    {
      get { return m_bIsHotFix; } 
      set { m_bIsHotFix = value; } 
    }

    public bool IsHotFixMainDB 
    { 
      get { return m_bIsHotFixMainDB; } 
      set { m_bIsHotFixMainDB = value; } 
    }

    public int PKVersion
    {
      get { return m_iPKVersion; } 
      set  {m_iPKVersion = value; } 
    }

    public string ProductTreeImageLocation { get; set; }
    public string PKVendorBackendName  { get; set; }

    public int PublishBrandID {get; set;}
    public bool IsTopLevel { get; set; }

    public bool IsMainDB 
    { 
      get 
      {
        // A hotfix brand never counts as the main database, even with ID 0; IsHotFixMainDB is a
        // separate flag and is not consulted here.
        return BrandID == 0 && !IsHotFix;
      }
    }

    public bool UseRandomBaseAddresses
    {
      get;
      set;
    }

    public int StartingBaseAddress
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets a value indicating whether this brand is the only one that
    /// defines nomenclature (base, volume, and cracker numbers).  This does not
    /// apply to the pooled database.  
    /// </summary>
    /// <value>
    /// <c>true</c> if [controls nomenclature]; otherwise, <c>false</c>.
    /// </value>
    public bool DefinesNomenclature
    {
      get;
      set;
    }

		/// <summary>
		/// returns the specified URL for the product line info link, if it exists.
		/// Otherwise, returns an empty string.
		/// </summary>
		public string InfoLinkURL
    {
      get;
      set;
    }

    public string InfoLinkIconURL
    {
		  get; 
      set;
    }

    public string InfoLinkToolTipMessage
    {
      get;
      set;
    }

    /// <summary>
    /// Overrides the base class' ToString function to return the DisplayName, instead of the class name
    /// </summary>
    public override string ToString()
    {
      return m_sDisplayName;
    }

    public void SetSqlConnectionFromParadigmConnection(string sMainPPConnectionString)
    {
      // DatabaseName must be set before this call, because its current value becomes the database
      // in the new connection string.
      m_sSqlConnectionString = CreateBrandedParadigmPlusConnectionStringFromParadigmPlusConnectionString(sMainPPConnectionString, DatabaseName);
    }

    public static string CreateBrandedParadigmPlusConnectionStringFromParadigmPlusConnectionString(string ParadigmPlusConnectionString, string BrandedDatabaseName)
    {
      // Only the database field's value is swapped; a name that also appears in the server or
      // login is left as it is.
      return BrandsHelper.GetSqlConnectionFromParadigmConnection(ParadigmPlusConnectionString, BrandedDatabaseName);
    }

    /// <summary>
    /// The database name is looked up under the database key or the initial catalog key, with keys
    /// matched regardless of case. Example: a database value of Paint with PKVersion 3 becomes
    /// Paint3, and the builder's rebuilt string is returned.
    /// </summary>
    public static string CreateVersionedParadigmPlusConnectionStringFromUnversionedParadigmPlusConnectionString(string UnversionedConnectionString, int PKVersion)
    {
      DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
      builder.ConnectionString = UnversionedConnectionString;

      // The database key is checked first, so if both keys are present, only its value gets the
      // version appended.
      if (builder.ContainsKey("database"))
      {
        builder["database"] = builder["database"].ToString() + PKVersion.ToString();
      }
      else if(builder.ContainsKey("initial catalog"))
      {
        builder["initial catalog"] = builder["initial catalog"].ToString() + PKVersion.ToString();
      }
      else
      {
        builder = null;
      }

      // A null builder means neither key was found; the version digits are then appended to the
      // end of the whole input string as given.
      if (builder == null)
      {
        return UnversionedConnectionString + PKVersion.ToString();
      }
      else
      {
        return builder.ToString();
      }
    }

    #region Serializers

    /// <summary>
    /// Gets the XML serialization of this Brand
    /// </summary>
    public string GetSerialization()
    {
      StringBuilder oSB = new StringBuilder();
      // Delegates to the XmlWriter overload. The text is read only after Flush and Close, so every
      // buffered element has reached the builder.
      using (XmlWriter oXW = XmlWriter.Create(oSB, XmlSettingHelper.GetSettings()))
      {
        this.GetSerialization(oXW);
        oXW.Flush();
        oXW.Close();

        return oSB.ToString();
      }
    }

    /// <summary>
    /// Writes one Brand element. The hotfix and top-level flags are written as 0 or 1, while
    /// UseRandomBaseAddresses and DefinesNomenclature are written as bool text, matching how
    /// LoadSerialization parses each.
    /// </summary>
    public void GetSerialization(XmlWriter writer)
    {
      writer.WriteStartElement("Brand");

      writer.WriteStartElement("BrandID");
      writer.WriteString(m_iBrandID.ToString());
      writer.WriteEndElement();

      // Written only when an original ID was saved, so a hotfix brand keeps both IDs across a
      // round trip.
      if(m_iNonHotFixBrandID != null) 
      {
        writer.WriteElementString("NonHotFixBrandID", m_iNonHotFixBrandID.Value.ToString());
      }

      writer.WriteStartElement("Status");
      // Status is stored as its integer value, which LoadSerialization casts back.
      writer.WriteString(Convert.ToInt32(this.m_eStatus).ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("BackendName");
      writer.WriteString(this.m_sBackendName);
      writer.WriteEndElement();

      writer.WriteStartElement("DisplayName");
      writer.WriteString(this.m_sDisplayName);
      writer.WriteEndElement();

      writer.WriteStartElement("DatabaseName");
      writer.WriteString(this.m_sDatabaseName);
      writer.WriteEndElement();

      if(!string.IsNullOrEmpty(m_sDescription))
      {
        writer.WriteStartElement("Description");
        writer.WriteString(this.m_sDescription);
        writer.WriteEndElement();
      }

      if(!string.IsNullOrEmpty(m_sSqlConnectionString))
      {
        writer.WriteStartElement("SqlConnectionString");
        writer.WriteString(m_sSqlConnectionString);
        writer.WriteEndElement();
      }

      if (this.PKVendorBackendName != null)
      {
        writer.WriteStartElement("PKVendorBackendName");
        writer.WriteString(PKVendorBackendName);
        writer.WriteEndElement();
      }

      if (this.ProductTreeImageLocation != null)
      {
        writer.WriteStartElement("ProductTreeImageLocation");
        writer.WriteString(this.ProductTreeImageLocation);
        writer.WriteEndElement();
      }
      // This and the elements below are written only when they differ from the constructor
      // defaults; IsTopLevel, whose default is true, is therefore written only when false.
      if(this.UseRandomBaseAddresses  != false)
      {
        writer.WriteStartElement("UseRandomBaseAddresses");
        writer.WriteString(UseRandomBaseAddresses.ToString());
        writer.WriteEndElement();
      }

      if(this.StartingBaseAddress != 0)
      {
        writer.WriteStartElement("StartingBaseAddress");
        writer.WriteString(StartingBaseAddress.ToString());
        writer.WriteEndElement();
      }

      if (DefinesNomenclature == true)
      {
        writer.WriteElementString("DefinesNomenclature", DefinesNomenclature.ToString());
      }

      // Compared with string.Empty rather than IsNullOrEmpty, so these are skipped only when
      // exactly empty, which is the constructor default.
      if (InfoLinkURL != string.Empty)
      {
        writer.WriteElementString("InfoLinkURL", InfoLinkURL);
      }

      if (InfoLinkIconURL != string.Empty)
      {
        writer.WriteElementString("InfoLinkIconURL", InfoLinkIconURL);
      }

      if (InfoLinkToolTipMessage != string.Empty)
      {
        writer.WriteElementString("InfoLinkToolTipMessage", InfoLinkToolTipMessage);
      }

      if(!string.IsNullOrEmpty(LocalDatabaseLocation))
      {
				writer.WriteElementString("LocalDatabaseLocation", LocalDatabaseLocation);
      }

      if (IsHotFixMainDB == true)
      {
        writer.WriteElementString("IsHotFixMainDB", Convert.ToInt32(IsHotFixMainDB).ToString());
      }

      if (IsTopLevel == false)
      {
        writer.WriteElementString("IsTopLevel", Convert.ToInt32(IsTopLevel).ToString());
      }

      if (IsHotFix == true)
      {
        writer.WriteElementString("IsHotFix", Convert.ToInt32(IsHotFix).ToString());
      }

      writer.WriteElementString("PKVersion", PKVersion.ToString());
      writer.WriteElementString("PublishBrandID", PublishBrandID.ToString());
      writer.WriteEndElement();
    }

    /// <summary>
    /// Loads the serialization.
    /// </summary>
    /// <param name="sSerialization">The s serialization.</param>
    public void LoadSerialization(string sSerialization)
    {
      // LoadXml throws on malformed text before any field is changed.
      XmlDocument oDoc = new XmlDocument();
      oDoc.LoadXml(sSerialization);
      this.LoadSerialization(oDoc.DocumentElement);
    }

    /// <summary>
    /// Loads the serialization.
    /// </summary>
    /// <param name="oNode">The o node.</param>
    public void LoadSerialization(XmlNode oNode)
    {
      // The BrandID, Status, BackendName, DisplayName and DatabaseName elements must exist, since
      // their nodes are read without a null check. Every other element is optional and, when
      // absent, leaves the current value in place.
      XmlNode oCurrNode;

      oCurrNode = oNode.SelectSingleNode("BrandID");
      // A non-numeric BrandID leaves the field at 0, since TryParse writes 0 on failure.
      int.TryParse(oCurrNode.InnerText, out m_iBrandID);

      oCurrNode = oNode.SelectSingleNode("NonHotFixBrandID");
      if (oCurrNode != null)
      {
        // Unlike BrandID, this uses int.Parse, so a non-numeric value throws.
        m_iNonHotFixBrandID = int.Parse(oCurrNode.InnerText);
      }

      oCurrNode = oNode.SelectSingleNode("Status");
      int iValue;
      // A non-numeric Status keeps the previous status.
      if (Int32.TryParse(oCurrNode.InnerText, out iValue))
        this.m_eStatus = (BrandStatus)iValue;

      oCurrNode = oNode.SelectSingleNode("BackendName");
      m_sBackendName = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("DisplayName");
      m_sDisplayName = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("DatabaseName");
      m_sDatabaseName = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("Description");
      if (oCurrNode != null)
        m_sDescription = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("SqlConnectionString");
      if (oCurrNode != null)
        m_sSqlConnectionString = oCurrNode.InnerText;
      
      oCurrNode = oNode.SelectSingleNode("ProductTreeImageLocation");
      if (oCurrNode != null)
        this.ProductTreeImageLocation = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("PKVendorBackendName");
      if (oCurrNode != null)
        PKVendorBackendName = oCurrNode.InnerText;

      // These two use TryParse, so bad text keeps the current value; DefinesNomenclature, the 0/1
      // flags, PKVersion and PublishBrandID below use Parse and throw on bad text.
      bool oBoolResult = false;
      oCurrNode = oNode.SelectSingleNode("UseRandomBaseAddresses");
      if(oCurrNode != null && bool.TryParse(oCurrNode.InnerText, out oBoolResult))
        UseRandomBaseAddresses = oBoolResult;

      int oIntResult = 0;
      oCurrNode = oNode.SelectSingleNode("StartingBaseAddress");
      if (oCurrNode != null && int.TryParse(oCurrNode.InnerText, out oIntResult))
        StartingBaseAddress = oIntResult;

      oCurrNode = oNode.SelectSingleNode("DefinesNomenclature");
      if (oCurrNode != null)
        DefinesNomenclature = Boolean.Parse(oCurrNode.InnerText);

      oCurrNode = oNode.SelectSingleNode("InfoLinkURL");
      if (oCurrNode != null)
        InfoLinkURL = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("InfoLinkIconURL");
      if (oCurrNode != null)
        InfoLinkIconURL = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("InfoLinkToolTipMessage");
      if (oCurrNode != null)
        InfoLinkToolTipMessage = oCurrNode.InnerText;

			oCurrNode = oNode.SelectSingleNode("LocalDatabaseLocation");
			if(oCurrNode != null)
				LocalDatabaseLocation = oCurrNode.InnerText;

      oCurrNode = oNode.SelectSingleNode("IsHotFixMainDB");
      // Expects 0 or 1 as written by GetSerialization; any non-zero integer reads as true.
      if(oCurrNode != null)
        IsHotFixMainDB = Convert.ToBoolean(Int32.Parse(oCurrNode.InnerText));

      oCurrNode = oNode.SelectSingleNode("IsTopLevel");
      if (oCurrNode != null)
        IsTopLevel = Convert.ToBoolean(Int32.Parse(oCurrNode.InnerText));

      oCurrNode = oNode.SelectSingleNode("IsHotFix");
      if (oCurrNode != null)
        IsHotFix = Convert.ToBoolean(Int32.Parse(oCurrNode.InnerText));

      oCurrNode = oNode.SelectSingleNode("PKVersion");
      if (oCurrNode != null)
        PKVersion = Int32.Parse(oCurrNode.InnerText);

      oCurrNode = oNode.SelectSingleNode("PublishBrandID");
      if (oCurrNode != null)
        PublishBrandID = Int32.Parse(oCurrNode.InnerText);
    }

    #endregion Serializers

  }
}
