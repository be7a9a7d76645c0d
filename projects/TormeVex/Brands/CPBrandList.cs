using System;
using System.Collections.Generic;
using System.Xml;
using System.Text;

using WeltaRia.WebCommon;

namespace TormeVex.Brands
{
  /// <summary>
  /// A class containing a list of objects of type CPBrand.  
  /// This is the list of brands available reported by both SQL and Braberen databases (as they should be identical).
  /// </summary>
  public class CPBrandList : AWTSBinarySerializationList<CPBrand>
  {
    const short m_iBinarySerializeVersion = 1;

    const int SerializationVersion = 1;

    #region Constructors

    /// <summary>
    /// Default constructor
    /// </summary>
    public CPBrandList()
    {

    }

    /// <summary>
    /// Constructor that takes an initial capacity as a parameter
    /// </summary>
    /// <param name="capacity"></param>
    public CPBrandList(int capacity)
      : base(capacity)
    {

    }

    /// <summary>
    /// Constructor that takes a collection of CPBrands
    /// </summary>
    /// <param name="collection"></param>
    public CPBrandList(IEnumerable<CPBrand> collection)
      : base(collection)
    {
    }

    #endregion  Constructors

    #region Serializers

    /// <summary>
    /// Gets the XML serialization of this CPBrandList
    /// </summary>
    public string GetSerialization()
    {
      // The parameterless form owns its writer and closes it; the XmlWriter overload leaves
      // closing to the caller.
      StringBuilder oSB = new StringBuilder();
      XmlWriter oXW = XmlWriter.Create(oSB, XmlSettingHelper.GetSettings());
      GetSerialization(oXW);
      oXW.Flush();
      oXW.Close();

      string sRetVal = oSB.ToString();
      return (sRetVal);
    }
    
    /// <summary>
    /// Does like GetSerialization, but working off of an already existing XML Writer.  Used for efficiency in function calls.
    /// </summary>
    /// <param name="Writer"></param>
    public void GetSerialization(XmlWriter Writer)
    {
      Writer.WriteStartElement("CPBrands");
      foreach (CPBrand oCPBrand in this)
      {
        // Each brand is written as its own XML text through WriteRaw, so its content is inserted
        // without being checked or escaped again.
        Writer.WriteRaw(oCPBrand.GetSerialization());
      }
      Writer.WriteEndElement();
    }

    /// <summary>
    /// Loads the serialization.
    /// </summary>
    /// <param name="sXML">The S XML.</param>
    public void LoadSerialization(string sXML)
    {
      XmlDocument oDoc = new XmlDocument();
      oDoc.LoadXml(sXML);
      LoadSerialization(oDoc.DocumentElement);
    }

    /// <summary>
    /// Loads the serialization.
    /// </summary>
    /// <param name="oNode">The o node.</param>
    public void LoadSerialization(XmlNode oNode)
    {
      // Every child node is turned into a brand, including whitespace or comments, which become a
      // CPBrand with default values.
      foreach(XmlNode oCurrNode in oNode.ChildNodes)
      {
        CPBrand oResult = new CPBrand();
        oResult.LoadSerialization(oCurrNode);
        Add(oResult);
      }
    }

    #endregion Serializers

    #region Binary Serializers

    /// <summary>
    /// Gets the version data needed by the serializer (within CommonLibrary)
    /// </summary>
    protected override short BinarySerializeVersion
    {
      get { return m_iBinarySerializeVersion; }
    }

    /// <summary>
    /// Gets the type of the child object. 
    /// </summary>
    protected override Type ChildObjectType
    {
      get
      {
        return typeof(CPBrand);
      }
    }

    #endregion Binary Serializers

    #region Helper Functions

    /// <summary>
    /// Gets the brand i ds.
    /// </summary>
    /// <param name="List">The list.</param>
    public static IEnumerable<int> GetBrandIDs(CPBrandList List)
    {
        // A null list yields an empty sequence rather than throwing.
        if (List != null)
            foreach (CPBrand Brand in List)
            {
                yield return Brand.BrandID;
            }
    }

    /// <summary>
    /// Test to see if the specified brand is in the list.
    /// </summary>
    /// <param name="BrandID"></param>
    /// <returns></returns>
    public bool ContainsBrand(int BrandID)
    {
      bool Retval = false;

      foreach(CPBrand oBrand in this)
      {
        if (oBrand.BrandID == BrandID)
        {
          Retval = true;
          break;
        }
      }

      return Retval;
    }

    /// <summary>
    /// Gets the cP brand.
    /// </summary>
    /// <param name="BrandID">The brand ID.</param>
    /// <returns></returns>
    public CPBrand GetByBrand(int BrandID)
    {
        // Brand ids are not kept unique; the first match in list order is returned, or null when
        // none matches.
        foreach (CPBrand brand in this)
        {
            if (brand.BrandID.Equals(BrandID))
            {
              return brand;
            }
        }
        return null;
    }

    /// <summary>
    /// Sorts the CPBrandList by BrandID.
    /// </summary>
    public void SortByBrandID()
    {
        this.Sort((item1, item2) => item1.BrandID.CompareTo(item2.BrandID));
    }

    /// <summary>
    /// Sorts the CPBrandList by DisplayName.
    /// </summary>
    public void SortByDisplayName()
    {
        // A null DisplayName on the left-hand item throws during the sort.
        this.Sort((item1, item2) => item1.DisplayName.CompareTo(item2.DisplayName));
    }

    #endregion Helper Functions

  }
}
