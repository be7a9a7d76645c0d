using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace TormeVex.Brands
{
    /// <summary>
    /// A list of dependency records, normally one per PK version, each naming the brands that
    /// depend on that version.
    /// </summary>
    public class PKBrandDependenciesList : List<PKBrandDependencies>
    {
        #region constructors

        public PKBrandDependenciesList()
        {
        }

        /// <summary>
        /// Each record is copied, so changing the copy's brand lists does not change the source
        /// list.
        /// </summary>
        public PKBrandDependenciesList(PKBrandDependenciesList Copied)
        {
            foreach (PKBrandDependencies pkBrandDependency in Copied)
            {
                this.Add(new PKBrandDependencies(pkBrandDependency));
            }
        }

        #endregion

        public PKBrandDependencies GetPKBrandDependencies(int PKVersion)
        {
            PKBrandDependencies retVal = null;
            // Returns the first record with this PK version, or null when there is none.
            foreach (PKBrandDependencies oBPKDependencies in this)
            {
                if (oBPKDependencies.PKVersion == PKVersion)
                {
                    retVal = oBPKDependencies;
                    break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Remove all instances of brand dependencies for the specified PK version
        /// </summary>
        /// <param name="pkVersion"></param>
        /// <returns>true if a dependency for this PK version existed</returns>
        public bool Remove(int pkVersion)
        {
            bool retval = false;

            // build a list of all PK versions that we want to remove
            // because we need to iterate over the list object to find records to remove
            // and we are not allowed to modify (remove) objects during that iteration
            PKBrandDependenciesList targetedVersions = new PKBrandDependenciesList();
            foreach (PKBrandDependencies oBPKDependencies in this)
            {
                if (oBPKDependencies.PKVersion == pkVersion)
                {
                    retval = true;
                    targetedVersions.Add(oBPKDependencies);
                }
            }

            // remove the versions matching our criteria
            foreach (PKBrandDependencies oBPKDependencies in targetedVersions)
            {
                Remove(oBPKDependencies);
            }

            return retval;
        }

        /// <summary>
        /// Creates the record for the version when missing; a brand id already present is not added
        /// twice.
        /// </summary>
        public void AddBrand(int pkVersion, int brandID)
        {
            PKBrandDependencies oBPKDependencies = null;

            // attempt to find dependency record for this PK Version
            foreach (PKBrandDependencies brandPKDependency in this)
            {
                if (brandPKDependency.PKVersion == pkVersion)
                {
                    oBPKDependencies = brandPKDependency;
                    break;
                }
            }

            if (oBPKDependencies == null)
            {
                // create new dependency record for this PK version
                oBPKDependencies = new PKBrandDependencies(pkVersion);
                oBPKDependencies.Brands.Add(brandID);
                this.Add(oBPKDependencies);
            }
            else
            {
                if (!oBPKDependencies.Brands.Contains(brandID))
                    oBPKDependencies.Brands.Add(brandID);

            }
        }
        
		///<summary>
		/// Add a new PKBrandDependenciesList to the existing PKBrandDependenciesList
	    /// </summary>
	    /// <param name="dependencyToAdd"></param>
	    public void AddPKBrandDependenciesList(PKBrandDependenciesList dependencyToAdd)
	    {
            // Records are merged by PK version and brand ids are added only once; the PKVersionID
            // of incoming records is not carried over.
            if (dependencyToAdd == null)
		        {
			        throw new System.ArgumentNullException("dependencyToAdd");
			    
                }

            foreach (PKBrandDependencies pkBrandDependency in dependencyToAdd)
            {
                PKBrandDependencies temp = this.GetPKBrandDependencies(pkBrandDependency.PKVersion);
                if (temp == null)
                {
                    temp = new PKBrandDependencies(pkBrandDependency.PKVersion);
                    this.Add(temp);
                }
                foreach (var brandID in pkBrandDependency.Brands)
                {
                    if (!temp.Brands.Contains(brandID))
                        temp.Brands.Add(brandID);
                }
            }
        }

		/// <summary>
		/// Copies the PKBrandDependenciesList to a different PKBrandDependenciesList
		/// </summary>
		/// <param name="destinationList"></param>
        public void CopyTo(PKBrandDependenciesList destinationList)
        {
            // A null destination is ignored without error.
            if (destinationList == null)
                return;
		    // The destination is cleared first and then given the same record objects, not copies,
		    // so both lists share them afterwards.
		    destinationList.Clear();
            foreach (PKBrandDependencies pkBrandDependency in this)
            {
                destinationList.Add(pkBrandDependency);
            }
        }


        public bool Contains(int pkVersion)
        {
            foreach (PKBrandDependencies oBPKDependencies in this)
            {
                if (oBPKDependencies.PKVersion == pkVersion)
                {
                    return true;
                }
            }
            return false;
        }

        #region Serializers

        /// <summary>
        /// Gets the serialization of this PKBrandDependenciesList
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            StringBuilder oSB = new StringBuilder();
            // Own writer settings are used here instead of the shared helper: indented output with
            // no XML declaration, so the text can be embedded with WriteRaw.
            XmlWriterSettings oXWS = new XmlWriterSettings();
            oXWS.Indent = true;
            oXWS.OmitXmlDeclaration = true;
            XmlWriter oXW = XmlWriter.Create(oSB, oXWS);

            oXW.WriteStartElement("PKBrandDependenciesList");

            //Add PKBrandDependencies serializations
            foreach (PKBrandDependencies oPKBD in this)
            {
                oXW.WriteRaw(oPKBD.GetSerialization());
            }
            oXW.WriteEndElement();
            oXW.Flush();
            oXW.Close();
            return (oSB.ToString());
        }

        /// <summary>
        /// Loads the serialization for this PKBrandDependenciesList
        /// </summary>
        /// <param name="sXML"></param>
        public void LoadSerialization(string sXML)
        {
            XmlDocument oXD = new XmlDocument();
            oXD.LoadXml(sXML);
            // Only direct child elements named PKBrandDependencies are read; other nodes are
            // skipped.
            foreach (XmlNode oPKBDNode in oXD.DocumentElement.SelectNodes("PKBrandDependencies"))
            {
                // The version given here is a placeholder that LoadSerialization overwrites from
                // the XML.
                PKBrandDependencies oPKBD = new PKBrandDependencies(0);
                oPKBD.LoadSerialization(oPKBDNode);
                // Records are appended to whatever the list already holds, so loading twice
                // duplicates them.
                this.Add(oPKBD);
            }
        }
        
        #endregion
    }
}
