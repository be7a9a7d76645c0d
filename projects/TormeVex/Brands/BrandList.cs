namespace TormeVex.Brands
{
  using System;
  using System.Collections.Generic;
  using System.Linq;
  using System.Xml;
  using System.Text;

  /// <summary>
  /// A class containing a list of objects of type Brand.  
  /// This is a list of Brands that are available for connection, merged from the most accessible source.  
  /// In some cases, this data will all come from Braberen, and thus the Connection strings will be null.
  /// </summary>
  public class BrandList : List<Brand>
  {
    #region Constructors

    /// <summary>
    /// Default constructor
    /// </summary>
    public BrandList()
    {

    }

    /// <summary>
    /// Constructor that takes an initial capacity as a parameter
    /// </summary>
    /// <param name="capacity"></param>
    public BrandList(int capacity)
      : base(capacity)
    {

    }
    /// <summary>
    /// Constructor that takes a collection of brands
    /// </summary>
    /// <param name="collection"></param>
    public BrandList(IEnumerable<Brand> collection)
      : base(collection)
    {
    }

    #endregion  Constructors

    #region Public Properties

    /// <summary>
    /// Gets or sets the Braberen connection string.
    /// </summary>
    [Obsolete("The connection strings at the BrandList level were unused and are no longer supported.", true)]
    public string BraberenConnectionString
    {
      get { return null; }
      set { }
    }

    /// <summary>
    /// Gets or sets the Paradigm Plus connection string.
    /// </summary>
    [Obsolete("The connection strings at the BrandList level were unused and are no longer supported.", true)]
    public string ParadigmPlusConnectionString
    {
      get { return null; }
      set { }
    }

    #endregion Public Properties

    public Brand Find(int iBrandID)
    {
      // Returns the first brand with this id, or null when none matches.
      return base.Find(oBrand => oBrand.BrandID == iBrandID);
    }

    /// <summary>
    /// With SkipDefaultBrand true, brands whose BackendName is null or empty are left out; with
    /// false every name is returned, including empty ones.
    /// </summary>
    public List<string> GetBrandNames(bool SkipDefaultBrand)
    {
      var retval = new List<string>();

      foreach (Brand oBrand in this)
      {
        string sName = oBrand.BackendName;
        if (!SkipDefaultBrand || !string.IsNullOrEmpty(sName))
        {
          retval.Add(sName);
        }
      }
      return (retval);
    }
    public List<string> GetBrandNames()
    {
      return (GetBrandNames(false));
    }

		public List<int> GetBrandIDs()
		{
			var retval = new List<int>();

			foreach (Brand oBrand in this)
				retval.Add(oBrand.BrandID);
			return (retval);
		}

		/// <summary>
		/// Returns a deep copy of this list.
		/// </summary>
		/// <returns></returns>
    public BrandList Clone()
    {
      // Each brand is cloned, so changes to the copy do not reach the brands in this list.
      BrandList oCopy = new BrandList();

      foreach (Brand brand in this)
      {
        Brand oCopyBrand = brand.Clone();
        oCopy.Add(oCopyBrand);
      }

      return (oCopy);
    }

    public void SetSqlConnectionFromParadigmConnection(string sMainPPConnectionString)
    {
      foreach (Brand oBrand in this)
      {
        oBrand.SetSqlConnectionFromParadigmConnection(sMainPPConnectionString);
      }
    }

    #region Serializers

    /// <summary>
    /// Removal is done in a second pass because the list cannot be changed while it is being
    /// enumerated. A null AllowedBrandIDs throws on a non-empty list, and an empty one removes
    /// every brand.
    /// </summary>
    public void FilterBrands(List<int> AllowedBrandIDs)
    {
      // build list of brands to remove
      List<Brand> oBrandToRemove = new List<Brand>();
      foreach(Brand oBrand in this)
      {
        if(AllowedBrandIDs.Contains(oBrand.BrandID) == false)
        {
          oBrandToRemove.Add(oBrand);
        }
      }

      // remove all brands that we have decided to remove
      foreach(Brand oBrand in oBrandToRemove)
      {
        Remove(oBrand);
      }
    }

    /// <summary>
    /// Gets the serialization of this BrandList
    /// </summary>
    public string GetSerialization()
    {
      StringBuilder oSB = new StringBuilder();
      XmlWriterSettings oXWS = new XmlWriterSettings();
      oXWS.Indent = true;
      oXWS.OmitXmlDeclaration = true;
      using (XmlWriter oXW = XmlWriter.Create(oSB, oXWS))
      {
        // The writer is passed to each brand rather than embedding text, so brand content is
        // escaped normally.
        oXW.WriteStartElement("BrandList");

        //Add Brand serializations
        foreach (Brand oBrand in this)
        {
          oBrand.GetSerialization(oXW);
        }
        oXW.WriteEndElement();
        oXW.Flush();
        oXW.Close();
        return oSB.ToString();
      }
    }

    /// <summary>
    /// Loads the serialization for this BrandList
    /// </summary>
    /// <param name="sXML"></param>
    public void LoadSerialization(string sXML)
    {
      XmlDocument oXD = new XmlDocument();
      oXD.LoadXml(sXML);
      // Brands are appended to the current contents, so loading into a non-empty list keeps the
      // existing brands.
      foreach (XmlNode oBrandNode in oXD.DocumentElement.SelectNodes("Brand"))
      {
        Brand oBrand = new Brand();
        oBrand.LoadSerialization(oBrandNode);
        Add(oBrand);
      }
    }

    #endregion
  }
}
