using System;
using System.Xml;
using System.Text;
using System.Linq;
using System.IO;

using WeltaRia.WebCommon;


namespace TormeVex.Brands
{
  /// <summary>
  /// A class containing the information for one brand.  
  /// This contains the brand's ID, display name, and information about it's ProductTree.
  /// </summary>
  public class CPBrand : AWTSBinarySerialization
  {
    const short m_iBinarySerializeVersion = 1;

    const int SerializationVersion = 1;

    #region Data Members

    private int m_iBrandID;
    private string m_sDisplayName;

    #endregion Data Members

    public CPBrand()
    {
      m_iBrandID = 0;
      m_sDisplayName = String.Empty;
      Status = BrandStatus.Unknown;
      PKVendorBackendName = String.Empty;
    }

    /// <summary>
    /// Overrides the base class' ToString function to return the DisplayName, instead of the class name
    /// </summary>
    public override string ToString()
    {
      return m_sDisplayName;
    }

		#region Public Properties

    /// <summary>
    /// Gets or sets the id number of the brand.
    /// </summary>
    public int BrandID
    {
		  get { return m_iBrandID; }
		  set { m_iBrandID = value; }
    }

    /// <summary>
    /// Gets or sets the name of the brand to be displayed.
    /// </summary>
    public string DisplayName
    {
		  get { return m_sDisplayName; }
		  set { m_sDisplayName = value; }
    }

    /// <summary>
    /// Gets or sets the version for the brand.
    /// </summary>
    public int BrandPKVersion
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the file location for the product tree image.
    /// </summary>
    public string ProductTreeImageLocation
    {
      get;
      set;
    }

    public BrandStatus Status { get; set; }
    public string PKVendorBackendName { get; set; }

		#endregion Public Properties

		#region Serializers

    /// <summary>
    /// Gets the XML serialization of this CPBrand
    /// </summary>
    public string GetSerialization()
    {
      // A fresh instance supplies the default values, so only fields that differ from a new
      // CPBrand are written and loading falls back to those same defaults.
      CPBrand oDefaults = new CPBrand();
      StringBuilder oSB = new StringBuilder();
      XmlWriter oXW = XmlWriter.Create(oSB, XmlSettingHelper.GetSettings());
      oXW.WriteStartElement("CPBrand");
      if(m_iBrandID != oDefaults.BrandID)
      {
        oXW.WriteStartElement("BrandID");
        oXW.WriteString(m_iBrandID.ToString());
        oXW.WriteEndElement();
      }

      if(m_sDisplayName != oDefaults.DisplayName)
      {
        oXW.WriteStartElement("DisplayName");
        oXW.WriteString(m_sDisplayName);
        oXW.WriteEndElement();
      }

      // Status is always written, even when it equals Unknown, as its numeric enum value.
      oXW.WriteStartElement("Status");
      oXW.WriteString(Convert.ToInt32(Status).ToString());
      oXW.WriteEndElement();

      if (this.PKVendorBackendName != oDefaults.PKVendorBackendName)
      {
        oXW.WriteStartElement("PKVendorBackendName");
        oXW.WriteString(this.PKVendorBackendName);
        oXW.WriteEndElement();
      }

      // ProductTreeImageLocation is null on a new instance, so any non-null value, including an
      // empty string, is written.
      if(ProductTreeImageLocation != oDefaults.ProductTreeImageLocation)
      {
        oXW.WriteStartElement("ProductTreeImageLocation");
        oXW.WriteString(this.ProductTreeImageLocation);
        oXW.WriteEndElement();
      }

      oXW.WriteEndElement();
      oXW.Flush();
      oXW.Close();

      string sRetVal = oSB.ToString();
      return(sRetVal);
    }

    /// <summary>
    /// Loads the serialization.
    /// </summary>
    /// <param name="sSerialization">The s serialization.</param>
    public void LoadSerialization(string sSerialization)
    {
      XmlDocument oDoc = new XmlDocument();
      oDoc.LoadXml(sSerialization);
      LoadSerialization(oDoc.DocumentElement);
    }

    /// <summary>
    /// Loads the serialization.
    /// </summary>
    /// <param name="oNode">The o node.</param>
    public void LoadSerialization(XmlNode oNode)
    {
      string sValue;

      // Unknown elements are ignored, and elements that are absent leave the current value
      // untouched, so loading into a used instance can keep old values.
      foreach(XmlNode oCurrNode in oNode.ChildNodes)
      {
        if(oCurrNode.NodeType == XmlNodeType.Element)
        {
          sValue = oCurrNode.InnerText;
          switch(oCurrNode.Name)
          {
            case "BrandID":
              // On a parse failure TryParse sets the brand id to zero rather than keeping the
              // earlier value.
              int.TryParse(sValue, out m_iBrandID);
              break;
            case "DisplayName":
              m_sDisplayName = sValue;
              break;
            case "Status":
              int iValue;
              // A non-numeric Status keeps the previous value; any integer is cast without
              // checking that it is a defined BrandStatus member.
              if (int.TryParse(sValue, out iValue))
                Status = (BrandStatus) iValue;
              break;
            case "PKVendorBackendName":
              PKVendorBackendName = sValue;
              break;
            case "ProductTreeImageLocation":
              ProductTreeImageLocation = sValue;
              break;
          }
        }
      }
    }

    #endregion Serializers

    #region Binary Serializers

    /// <summary>
    /// Performs the actual serialization of the CPBrand into binary format.
    /// </summary>
    /// <param name="writer">The object to be written to.</param>
    /// <param name="CalledFromParent">If false, then the stream will be flushed and closed off.  If true, then the stream will be left open to allow other serializations to occur.</param>
    /// <returns>
    /// The byte array that is ready to be persisted.  This array contains both DataVersion and SerializeVersion information
    /// preceding the actual serialized data.
    /// </returns>
    protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
    {
      // The version comes first so the reader can reject data written by a different layout before
      // reading any field.
      writer.WriteOptimized(m_iBinarySerializeVersion);

      // The field order here must match LoadBinarySerialization exactly, because the stream
      // carries no field names.
      writer.WriteOptimized(BrandID);
      writer.Write(DisplayName);
      writer.WriteOptimized(Convert.ToInt32(Status));
      // PKVendorBackendName uses the optimized string form and must be read back with
      // ReadOptimizedString, unlike the other two strings.
      writer.WriteOptimized(PKVendorBackendName);
      writer.Write(ProductTreeImageLocation);

      return SerializationWriter.ReturnData(writer, CalledFromParent);
    }

    /// <summary>
    /// Loads the properties of the CPBrand from their binary format.
    /// </summary>
    /// <param name="reader">The object to be read from.</param>
    /// <param name="CalledFromParent">If false, then the reader will be closed afterwards.</param>
    protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
    {
      short iDataVersion = reader.ReadOptimizedInt16();

      // Any version other than the current one is refused; there is no upgrade path for older
      // binary data.
      if(iDataVersion != m_iBinarySerializeVersion)
        throw(new Exception(SerializationReader.GetVersionMismatchMessage()));

      BrandID = reader.ReadOptimizedInt32();
      DisplayName = reader.ReadString();
      Status = (BrandStatus) reader.ReadOptimizedInt32();
      PKVendorBackendName = reader.ReadOptimizedString();
      ProductTreeImageLocation = reader.ReadString();

      // When called from a parent the reader stays open so the parent can read the following
      // objects.
      if(!CalledFromParent)
        reader.Close();

    }

    #endregion Binary Serializers

  }
}
