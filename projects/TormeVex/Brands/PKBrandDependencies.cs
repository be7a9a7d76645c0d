/*
 * Records which brand IDs depend on one PK version, identified by a version number and a Guid, and
 * converts that record to XML and back. The copy constructor gives the new object its own Brands
 * list, so adding to one does not change the other. GetSerialization writes the version, the Guid
 * and one Brand element per ID; LoadSerialization reads them back and appends the IDs to the
 * existing list.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Text;
using System.Linq;

namespace TormeVex.Brands
{
    public class PKBrandDependencies
    {
        #region Constructors

        /// <summary>
        /// Constructor that sets the PK version
        /// </summary>
        /// <param name="PKVersion"></param>
        public PKBrandDependencies(int PKVersion)
        {
            Brands = new List<int>();
            this.PKVersion = PKVersion;
        }

        /// <summary>
        /// Constructor that copies the information from an existing PKBrandDependencies class
        /// </summary>
        /// <param name="Copied"></param>
        public PKBrandDependencies(PKBrandDependencies Copied)
        {
            // PKVersion has a private setter, so after construction only copying or loading can
            // change it.
            PKVersion = Copied.PKVersion;
            PKVersionID = Copied.PKVersionID;
            Brands = new List<int>();

            foreach (int BrandID in Copied.Brands)
            {
                Brands.Add(BrandID);
            }
        }

        #endregion Constructors

        #region Public Properties

        /// <summary>
        /// Gets the PK Version.
        /// </summary>
        public int PKVersion
        {
            get;
            private set;

        }
        /// <summary>
        /// Gets or sets the PK Version ID.
        /// </summary>
        public Guid PKVersionID
        {
            get;
            set;
        }


        /// <summary>
        /// The setter is private, but callers can still edit the list itself; nothing here stops an
        /// ID from being added twice.
        /// </summary>
        public List<int> Brands { get; private set; }

        #endregion Public Properties

        #region Serializers

        /// <summary>
        /// Gets the serialization of this PKBrandDependencies
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            StringBuilder oSB = new StringBuilder();
            XmlWriterSettings oXWS = new XmlWriterSettings();
            oXWS.Indent = true;
            oXWS.OmitXmlDeclaration = true;
            XmlWriter oXW = XmlWriter.Create(oSB, oXWS);

            oXW.WriteStartElement("PKBrandDependencies");

            oXW.WriteStartElement("PKVersion");
            oXW.WriteString(PKVersion.ToString());
            oXW.WriteEndElement();

            oXW.WriteStartElement("PKVersionID");
            // Written in the default Guid text form, which new Guid(string) in LoadSerialization
            // accepts.
            oXW.WriteString(PKVersionID.ToString());
            oXW.WriteEndElement();

            //Add Brands
            oXW.WriteStartElement("Brands");
            foreach (int BrandID in Brands)
            {
                oXW.WriteStartElement("Brand");
                oXW.WriteString(BrandID.ToString());
                oXW.WriteEndElement();
            }
            oXW.WriteEndElement();

            oXW.WriteEndElement();
            oXW.Flush();
            oXW.Close();
            return (oSB.ToString());
        }

        /// <summary>
        /// Loads the serialization for this PKBrandDependencies
        /// </summary>
        /// <param name="sSerialization"></param>
        public void LoadSerialization(string sSerialization)
        {
            XmlDocument oXD = new XmlDocument();
            oXD.LoadXml(sSerialization);
            LoadSerialization(oXD.DocumentElement);
        }

        /// <summary>
        /// Loads the serialization from another XmlNode
        /// </summary>
        /// <param name="oNode"></param>
        public void LoadSerialization(XmlNode oNode)
        {
            // The PKVersion, PKVersionID and Brands elements must exist. A non-numeric PKVersion
            // becomes 0, and a malformed Guid throws.
            int iTemp;
            XmlNode oTemp = oNode.SelectSingleNode("PKVersion");
            Int32.TryParse(oTemp.InnerText, out iTemp);
            PKVersion = iTemp;

            oTemp = oNode.SelectSingleNode("PKVersionID");
            PKVersionID = new Guid(oTemp.InnerText);

            oTemp = oNode.SelectSingleNode("Brands");
            foreach (XmlNode oBrandNode in oTemp.SelectNodes("Brand"))
            {
                // A non-numeric entry is added as 0 rather than skipped. Loaded IDs are appended,
                // so loading into a non-empty object keeps its earlier entries.
                Int32.TryParse(oBrandNode.InnerText, out iTemp);
                Brands.Add(iTemp);
            }
        }
        #endregion Serializers

    }
}
