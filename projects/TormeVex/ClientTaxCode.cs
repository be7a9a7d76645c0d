/*
 * Holds one client tax code: location names, four rates (city, county, state, other) each tagged
 * with a group, surtax values, an exemption type, taxable defaults for shipping, handling and
 * miscellaneous charges, a vendor ID and two group names. The object converts to and from two
 * formats. GetSerialization builds an XML fragment, and either LoadSerialization overload reads it
 * back. GetBinarySerialization writes a binary stream, and LoadBinarySerialization reads it. The
 * two binary methods share a fixed field sequence that starts with a version number, so a field
 * added to one must be added to the other at the same position, while GetTotalTaxForGroup sums the
 * rates whose group tag equals the requested group.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Net.Mail;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Security.Cryptography;
using System.Globalization;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Serialization.Formatters.Binary;
using WeltaRia.WebCommon;

namespace TormeVex
{
	/// <summary>
	/// Summary description for ClientTaxCode.
	/// </summary>
	public class ClientTaxCode : AWTSBinarySerialization
	{
		/// <summary>
		/// Written as the first value of every binary stream and compared on load.
		/// LoadBinarySerialization throws on any other value, so changing the field layout together
		/// with this number makes streams in the old layout fail at once instead of being misread
		/// field by field.
		/// </summary>
		const short m_iBinarySerializeVersion = 0x001;

		#region Private Variables
		private int m_iID;
		private string m_sName;
		private string m_sCity;
		private string m_sCounty;
		private string m_sState;
		/// <summary>
		/// The city, county, state and other rates are doubles, and GetTotalTaxForGroup sums them
		/// by group tag. The surtax values below are decimals and are never part of that sum.
		/// </summary>
		private double m_dCityRate;
		private double m_dCountyRate;
		private double m_dStateRate;
        private double m_dOtherRate;
        private string m_sTaxExemptType;
        // RETWEB-4981 - SurTax
        private decimal m_mSurTaxRate;
        private decimal m_mSurTaxLimit;

		/// <summary>
		/// Each group field tags the rate of the same name. GetTotalTaxForGroup adds a rate only
		/// when its tag equals the requested group, so two rates with the same tag are added
		/// together and a rate whose tag matches nothing is never counted.
		/// </summary>
		private ClientTaxCodeGroups m_eStateGroup;
		private ClientTaxCodeGroups m_eCityGroup;
		private ClientTaxCodeGroups m_eCountyGroup;
        private ClientTaxCodeGroups m_eOtherGroup;

        // RETWEB-5978
        private TaxCalculationTypes m_eShippingTaxableDefault;
        private TaxCalculationTypes m_eHandlingTaxableDefault;
        private TaxCalculationTypes m_eMiscTaxableDefault;

        // RETWEB-6817
        private string m_sVendorID;

        // RETWEB-8050
        private bool m_bGroupTwoMultiplicative;

        // RETAUTO-8658
        private string m_sGroupOneName;
        private string m_sGroupTwoName;
        #endregion

        #region Properties
        /// <summary>
        /// Allows us to return the name of the tax code and have it work
        /// as expected in a combo box.  Plus it works on the Exhibit
        /// Manual details page.
        /// </summary>
        /// <returns></returns>
        public override string ToString ()
        {
            return m_sName;
        }

		public int ID
		{
			get
			{
				return m_iID;
			}
			set 
			{
				m_iID = value;
			}
		}
		public string Name
		{
			get
			{
				return m_sName;
			}
			set
			{
				m_sName = value;
			}
		}
		public string City
		{
			get
			{
				return m_sCity;
			}
			set
			{
				m_sCity = value;
			}
		}
		public string County
		{
			get
			{
				return m_sCounty;
			}
			set
			{
				m_sCounty = value;
			}
		}
		public string State
		{
			get
			{
				return m_sState;
			}
			set
			{
				m_sState = value;
			}
		}
		public double CityRate
		{
			get
			{
				return m_dCityRate;
			}
			set
			{
				m_dCityRate = value;
			}
		}
		public double CountyRate
		{
			get
			{
				return m_dCountyRate;
			}
			set
			{
				m_dCountyRate = value;
			}
		}
		public double StateRate
		{
			get
			{
				return m_dStateRate;
			}
			set
			{
				m_dStateRate = value;
			}
		}
		public double OtherRate
		{
			get
			{
				return m_dOtherRate;
			}
			set
			{
				m_dOtherRate = value;
			}
		}

        // RETWEB-4981 - SurTax
        public decimal SurTaxRate
        {
            get
            {
                return m_mSurTaxRate;
            }
            set
            {
                m_mSurTaxRate = value;
            }
        }

        public decimal SurTaxLimit
        {
            get
            {
                return m_mSurTaxLimit;
            }
            set
            {
                m_mSurTaxLimit = value;
            }
        }

        public string TaxExemptType
        {
            get
            {
                return m_sTaxExemptType;
            }
            set
            {
                m_sTaxExemptType = value;
            }
        }

		public ClientTaxCodeGroups StateGroup
		{
			get
			{
				return m_eStateGroup;
			}
			set
			{
				m_eStateGroup = value;
			}
		}
		public ClientTaxCodeGroups CityGroup
		{
			get
			{
				return m_eCityGroup;
			}
			set
			{
				m_eCityGroup = value;
			}
		}
		public ClientTaxCodeGroups CountyGroup
		{
			get
			{
				return m_eCountyGroup;
			}
			set
			{
				m_eCountyGroup = value;
			}
        }
        public ClientTaxCodeGroups OtherGroup
        {
            get
            {
                return m_eOtherGroup;
            }
            set
            {
                m_eOtherGroup = value;
            }
        }

        // RETWEB-5978
        public TaxCalculationTypes ShippingTaxableDefault
        {
            get
            {
                return m_eShippingTaxableDefault;
            }
            set
            {
                m_eShippingTaxableDefault = value;
            }
        }
        public TaxCalculationTypes HandlingTaxableDefault
        {
            get
            {
                return m_eHandlingTaxableDefault;
            }
            set
            {
                m_eHandlingTaxableDefault = value;
            }
        }
        public TaxCalculationTypes MiscTaxableDefault
        {
            get
            {
                return m_eMiscTaxableDefault;
            }
            set
            {
                m_eMiscTaxableDefault = value;
            }
        }

        // RETWEB-6817
        public string VendorID
        {
            get
            {
                return m_sVendorID;
            }
            set
            {
                m_sVendorID = value;
            }
        }

        
        public string GroupOneName
        {
            get { return m_sGroupOneName; }
            set { m_sGroupOneName = value; }
        }

        public string GroupTwoName
        {
            get { return m_sGroupTwoName; }
            set { m_sGroupTwoName = value; }
        }

        public bool GroupTwoMultiplicative
        {
            get { return m_bGroupTwoMultiplicative; }
            set { m_bGroupTwoMultiplicative = value; }
        }

        #endregion

        #region Serialize

        /// <summary>
		/// Function to serialize this object.
		/// </summary>
		/// <returns></returns>
		public string GetSerialization()
		{
			// Each value goes into its own child element under a ClientTaxCode root, in the order
			// below. LoadSerialization looks elements up by name, so this order can differ from
			// the order it reads them in.
			StringBuilder sb = new StringBuilder();
			
			// The writer settings come from XmlSettingHelper. The returned string is the fragment
			// that ClientTaxCodeList copies raw into its own document, so the root element name
			// here is what that list writes for each item.
			XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			writer.WriteStartElement("ClientTaxCode");

			writer.WriteStartElement("ID", null);
			writer.WriteString(ID.ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("Name", null);
			writer.WriteString(Name);
			writer.WriteEndElement();

			writer.WriteStartElement("City", null);
			writer.WriteString(City);
			writer.WriteEndElement();

			writer.WriteStartElement("County", null);
			writer.WriteString(County);
			writer.WriteEndElement();

			writer.WriteStartElement("State", null);
		
		writer.WriteString(State);
			writer.WriteEndElement();

			writer.WriteStartElement("CityRate", null);
			// Rates are written with the invariant culture, so 0.0725 always appears with a
			// period. When the root has no CultureInfo attribute, LoadSerialization also parses
			// with the invariant culture, so the values round-trip whatever the server's locale
			// is.
			writer.WriteString(CityRate.ToString(CultureInfo.InvariantCulture));
			writer.WriteEndElement();

			writer.WriteStartElement("CountyRate", null);
			writer.WriteString(CountyRate.ToString(CultureInfo.InvariantCulture));
			writer.WriteEndElement();

			writer.WriteStartElement("StateRate", null);
			writer.WriteString(StateRate.ToString(CultureInfo.InvariantCulture));
			writer.WriteEndElement();

			writer.WriteStartElement("OtherRate", null);
			writer.WriteString(OtherRate.ToString(CultureInfo.InvariantCulture));
			writer.WriteEndElement();

            writer.WriteStartElement("SurTaxRate", null);
            writer.WriteString(SurTaxRate.ToString(CultureInfo.InvariantCulture));
            writer.WriteEndElement();

            writer.WriteStartElement("SurTaxLimit", null);
            writer.WriteString(SurTaxLimit.ToString(CultureInfo.InvariantCulture));
            writer.WriteEndElement();

            writer.WriteStartElement("TaxExemptType", null);
            writer.WriteString(TaxExemptType);
            writer.WriteEndElement();

            writer.WriteStartElement("StateGroup", null);
			// Enum values are written as their underlying integers, so a group whose numeric value
			// is 2 becomes the text "2". Renumbering an enum therefore changes what already stored
			// XML means when it is loaded.
			writer.WriteString(Convert.ToInt32(StateGroup).ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("CityGroup", null);
			writer.WriteString(Convert.ToInt32(CityGroup).ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("CountyGroup", null);
			writer.WriteString(Convert.ToInt32(CountyGroup).ToString());
			writer.WriteEndElement();

			writer.WriteStartElement("OtherGroup", null);
			writer.WriteString(Convert.ToInt32(OtherGroup).ToString());
			writer.WriteEndElement();

            writer.WriteStartElement("ShippingTaxableDefault", null);
            writer.WriteString(Convert.ToInt32(ShippingTaxableDefault).ToString());
            writer.WriteEndElement();

            writer.WriteStartElement("HandlingTaxableDefault", null);
            writer.WriteString(Convert.ToInt32(HandlingTaxableDefault).ToString());
            writer.WriteEndElement();

            writer.WriteStartElement("MiscTaxableDefault", null);
            writer.WriteString(Convert.ToInt32(MiscTaxableDefault).ToString());
            writer.WriteEndElement();

            writer.WriteStartElement("VendorID", null);
            writer.WriteString(VendorID);
            writer.WriteEndElement();

            writer.WriteStartElement("GroupOneName", null);
            writer.WriteString(GroupOneName);
            writer.WriteEndElement();

            writer.WriteStartElement("GroupTwoName", null);
            writer.WriteString(GroupTwoName);
            writer.WriteEndElement();

            writer.WriteStartElement("GroupTwoMultiplicative", null);
            // bool.ToString produces "True" or "False", both of which bool.Parse in
            // LoadSerialization accepts.
            writer.WriteString(GroupTwoMultiplicative.ToString ());
            writer.WriteEndElement();


            writer.WriteEndElement();

			// Flushing and closing the writer before reading the StringBuilder puts the closing
			// root tag and any buffered text into the returned string.
			writer.Flush();
			writer.Close();

			return sb.ToString();
		}

		/// <summary>
		/// Function to deserialize this object.
		/// </summary>
		/// <param name="serialization"></param>
		public void LoadSerialization(string serialization)
		{
			XmlDocument xDoc = new XmlDocument();
			// LoadXml throws XmlException on malformed input. The root element is handed to the
			// node overload, which does all the field parsing.
			xDoc.LoadXml(serialization);

			this.LoadSerialization(xDoc.DocumentElement);
		}

		/// <summary>
		/// Function to deserialize this object given an xml node with its serialized data.
		/// </summary>
		/// <param name="node"></param>
		public void LoadSerialization(XmlNode node)
		{
            // Numbers are parsed with the invariant culture by default. An optional CultureInfo
            // attribute on the node replaces it, with user overrides enabled. GetSerialization
            // never writes that attribute, so its own output always parses invariantly.
            IFormatProvider cultureInfo = CultureInfo.InvariantCulture;
            if (null != node.Attributes)
            {
                XmlNode cultureInfoNode = node.Attributes.GetNamedItem("CultureInfo");
                if (null != cultureInfoNode)
                {
                    // An unknown culture name makes this constructor throw an ArgumentException
                    // before any field is loaded.
                    cultureInfo = new CultureInfo(cultureInfoNode.Value, true);
                }
            }
			// ID, Name, State, City, County, CountyRate, StateRate and CityRate are required. If
			// one is missing, SelectSingleNode returns null and reading InnerText throws
			// NullReferenceException, leaving the object with only the fields assigned before it.
			XmlNode valNode = node.SelectSingleNode("ID");
			this.ID = int.Parse(valNode.InnerText);

			valNode = node.SelectSingleNode("Name");
			this.Name = valNode.InnerText;  

			valNode = node.SelectSingleNode("State");
			this.State = valNode.InnerText;  

			valNode = node.SelectSingleNode("City");
			this.City = valNode.InnerText;

			valNode = node.SelectSingleNode("County");
			this.County = valNode.InnerText;

			valNode = node.SelectSingleNode("CountyRate");
			// Only the rate and surtax parses use the culture chosen above; the ID, enum and bool
			// parses do not receive it.
			this.CountyRate = double.Parse(valNode.InnerText, cultureInfo);

			valNode = node.SelectSingleNode("StateRate");
			this.StateRate = double.Parse(valNode.InnerText, cultureInfo);

			valNode = node.SelectSingleNode("CityRate");
			this.CityRate = double.Parse(valNode.InnerText, cultureInfo);

			// From here on every element is optional. When an element is absent, its field keeps
			// its current value, which on a new object is 0, null or the enum's zero value.
			valNode = node.SelectSingleNode("OtherRate");
            if (null != valNode)
            {
                this.OtherRate = double.Parse(valNode.InnerText, cultureInfo);
            }

            // RETWEB-4981 - surtax
            valNode = node.SelectSingleNode("SurTaxRate");
            if (null != valNode)
            {
                // This uses decimal.Parse with the same culture, so under the invariant culture
                // the text "0.5" gives 0.5m.
                this.SurTaxRate = decimal.Parse(valNode.InnerText, cultureInfo);
            }

            valNode = node.SelectSingleNode("SurTaxLimit");
            if (null != valNode)
            {
                this.SurTaxLimit = decimal.Parse(valNode.InnerText, cultureInfo);
            }

            valNode = node.SelectSingleNode("TaxExemptType");
            if (null != valNode)
            {
                this.TaxExemptType = valNode.InnerText;
            }

			valNode = node.SelectSingleNode("StateGroup");
			if (null != valNode)
			{
				// Convert.ToInt32 parses the text with the current culture. The cast accepts any
				// integer, whether or not the enum defines a member for it, so an unknown number
				// is kept as it is.
				this.StateGroup = (ClientTaxCodeGroups)Convert.ToInt32(valNode.InnerText);
			}

			valNode = node.SelectSingleNode("CityGroup");
			if (null != valNode)
			{
				this.CityGroup = (ClientTaxCodeGroups)Convert.ToInt32(valNode.InnerText);
			}

			valNode = node.SelectSingleNode("CountyGroup");
			if (null != valNode)
			{
				this.CountyGroup = (ClientTaxCodeGroups)Convert.ToInt32(valNode.InnerText);
			}

			valNode = node.SelectSingleNode("OtherGroup");
			if (null != valNode)
			{
				this.OtherGroup = (ClientTaxCodeGroups)Convert.ToInt32(valNode.InnerText);
			}

            // RETWEB-5978
            valNode = node.SelectSingleNode("ShippingTaxableDefault");
            if (null != valNode)
            {
                this.ShippingTaxableDefault = (TaxCalculationTypes)Convert.ToInt32(valNode.InnerText);
            }
            valNode = node.SelectSingleNode("HandlingTaxableDefault");
            if (null != valNode)
            {
                this.HandlingTaxableDefault = (TaxCalculationTypes)Convert.ToInt32(valNode.InnerText);
            }
            valNode = node.SelectSingleNode("MiscTaxableDefault");
            if (null != valNode)
            {
                this.MiscTaxableDefault = (TaxCalculationTypes)Convert.ToInt32(valNode.InnerText);
            }

            // RETWEB-6817
            valNode = node.SelectSingleNode("VendorID");
            if (null != valNode)
            {
                this.VendorID = valNode.InnerText;
            }

            // RETWEB-8050
            valNode = node.SelectSingleNode("GroupOneName");
            if (null != valNode)
            {
                this.GroupOneName = valNode.InnerText;
            }

            // RETWEB-8050
            valNode = node.SelectSingleNode("GroupTwoName");
            if (null != valNode)
            {
                this.GroupTwoName = valNode.InnerText;
            }

            // RETWEB-8050
            valNode = node.SelectSingleNode("GroupTwoMultiplicative");
            if (null != valNode)
            {
                // bool.Parse ignores case, so "true" and "True" both load; any other text,
                // including an empty element, throws FormatException.
                this.GroupTwoMultiplicative = bool.Parse(valNode.InnerText);
            }
		} 
		#endregion

        #region GetTotalTaxForGroup
        /// <summary>
        /// Given a Client tax code group, returns the tax rate totals for
        /// every state/city/county/other with that group.
        /// </summary>
        /// <param name="eGroup"></param>
        /// <returns></returns>
        public double GetTotalTaxForGroup(ClientTaxCodeGroups eGroup)
        {
            // The sum starts at zero, so a group that no rate is tagged with yields 0.
            double dTax = 0d;
            // Worked example: CityRate 1.0, StateRate 6.0 and OtherRate 0.25 are tagged with group
            // A, and CountyRate 0.5 is tagged with B. Asking for A gives 1.0 + 6.0 + 0.25 = 7.25,
            // and asking for B gives 0.5.
            if (this.CityGroup == eGroup)
            {
                dTax += this.CityRate;
            }
            if (this.CountyGroup == eGroup)
            {
                dTax += this.CountyRate;
            }
            if (this.StateGroup == eGroup)
            {
                dTax += this.StateRate;
            }
            if (this.OtherGroup == eGroup)
            {
                dTax += this.OtherRate;
            }
            return dTax;
        }
        #endregion

        #region Binary Serialization

        #region Passed Structure Version
        /// <summary>
        /// This is called when we are serializing this object from a parent object as part of a bigger context.  In this
        /// case, we want to just return a restult that will then be serialized as part of a larger serialization byte
        /// array.  This function creates a structure version based on what fields are populated in this object and
        /// serializes up to the Writer buffer.
        /// </summary>
        /// <returns></returns>
        protected override Byte[] GetBinarySerialization(WeltaRia.WebCommon.SerializationWriter writer, bool CalledFromParent)
        {
            // serialize the version of this code whenever we call the binary serialization.
            // this allows us to track backwards compatibility over time
            writer.WriteOptimized(m_iBinarySerializeVersion);
            // The fields after the version follow a fixed sequence that LoadBinarySerialization
            // reads back one for one. Reordering, adding or removing a line here without the same
            // change there shifts every later read onto the wrong field.
            writer.Write(City);
            // Enums are written as optimized Int32 values and read back with ReadOptimizedInt32.
            // Strings and doubles use the plain Write overloads, which ReadString and ReadDouble
            // match.
            writer.WriteOptimized(Convert.ToInt32(CityGroup));
            writer.Write(CityRate);
            writer.Write(County);
            writer.WriteOptimized(Convert.ToInt32(CountyGroup));            
            writer.Write(CountyRate);
            writer.Write(GroupOneName);
            // The bool is written with the plain Write overload and read back with ReadBoolean at
            // the same position.
            writer.Write(GroupTwoMultiplicative);
            writer.Write(GroupTwoName); 
            writer.WriteOptimized(Convert.ToInt32(HandlingTaxableDefault));
            writer.WriteOptimized(ID);            
            writer.WriteOptimized(Convert.ToInt32(MiscTaxableDefault));
            writer.Write(Name);
            writer.WriteOptimized(Convert.ToInt32(OtherGroup));            
            writer.Write(OtherRate);            
            // SurTaxRate and SurTaxLimit are decimals, and LoadBinarySerialization reads them back
            // with ReadDecimal in the same two positions.
            writer.Write(SurTaxRate);
            writer.Write(SurTaxLimit);
            writer.WriteOptimized(Convert.ToInt32(ShippingTaxableDefault));
            writer.Write(State);
            writer.WriteOptimized(Convert.ToInt32(StateGroup));            
            writer.Write(StateRate);
            writer.Write(TaxExemptType);
            writer.Write(VendorID);
            

            // terminates the version and returns the data as a byte array.
            return SerializationWriter.ReturnData(writer,CalledFromParent);
        }
        #endregion

        #region Passed Structure Version
        /// <summary>
        /// This is called to load our data from the binary serialization.  The parent object
        /// is handing us its Reader class, which already has its data loaded.  This lets us
        /// make a nested structure call to load the binary structure as far as it need be
        /// based on the version of the structure that was saved in the first place.
        /// </summary>
        /// <param name="reader"></param>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // The version is read as an optimized Int16 to match the short written first. Any
            // other value throws before any field is assigned.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            // Each read assigns through the property setter in exactly the write order. For
            // example, the eleventh value after the version is ID.
            City = reader.ReadString();
            CityGroup = (ClientTaxCodeGroups)reader.ReadOptimizedInt32();
            CityRate = reader.ReadDouble();
            County = reader.ReadString();
            CountyGroup = (ClientTaxCodeGroups)reader.ReadOptimizedInt32();
            CountyRate = reader.ReadDouble();
            GroupOneName = reader.ReadString();
            GroupTwoMultiplicative = reader.ReadBoolean();
            GroupTwoName = reader.ReadString();
            HandlingTaxableDefault = (TaxCalculationTypes)reader.ReadOptimizedInt32();
            ID = reader.ReadOptimizedInt32();
            MiscTaxableDefault = (TaxCalculationTypes)reader.ReadOptimizedInt32();
            Name = reader.ReadString();
            OtherGroup = (ClientTaxCodeGroups)reader.ReadOptimizedInt32();
            OtherRate = reader.ReadDouble();
            SurTaxRate = reader.ReadDecimal();
            SurTaxLimit = reader.ReadDecimal();
            ShippingTaxableDefault = (TaxCalculationTypes)reader.ReadOptimizedInt32();
            State = reader.ReadString();
            StateGroup = (ClientTaxCodeGroups)reader.ReadOptimizedInt32();
            StateRate = reader.ReadDouble();
            TaxExemptType = reader.ReadString();
            VendorID = reader.ReadString();
            // When a parent passes in its reader, the parent still owns it and reads more data
            // after this object, so only a standalone call closes it.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }

        #endregion

        #endregion
    }
}
