using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.Autoloader
{
    #region PurgeFileList
    //classes used by configurations for storing Purge configurations can be found in the files DeleteFile.cs and inside the folder 
    //folder named Autoloader.  Change to the other classes or collapse them if this one you are viewing.
    /// <summary>
    /// Represents a collection of FolderType/path pairs representing folder paths 
    /// combined with folder types.
    /// </summary>
    public class PurgeFileList : List<PurgeFile>
    {
        /// <summary>
        /// Gets the serialized representation of this instance of PurgeFileList.
        /// </summary>
        /// <returns>A string containing the xml serialized representation of this 
        /// instance of PurgeFileList.</returns>
        public string GetSerialization()
        {
            XmlWriterSettings writerSettings = new XmlWriterSettings();
            writerSettings.Indent = true;
            writerSettings.OmitXmlDeclaration = true;
            writerSettings.ConformanceLevel = System.Xml.ConformanceLevel.Auto;

            //Gets an xmlwriter to access the string to 
            StringBuilder builder = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(builder, writerSettings);

            //Use the GetSerialization overload method to fill the StringBuilder object
            this.GetSerialization(writer);

            // Flush and Close must run before the builder is read, or buffered text may be
            // missing.
            writer.Flush();
            writer.Close();

            //return the string representation of this class
            return builder.ToString();
        }


        /// <summary>
        /// Incrementally builds an XML string representation of itself, 
        /// using the writer passed in to it.
        /// </summary>
        /// <param name="writer">XML writer that will build the xml serialization.</param>
        internal void GetSerialization(XmlWriter writer)
        {
            // Entries sit inside a Children element under PurgeFileList, the nesting
            // LoadSerialization(XmlNode) expects. An empty list still writes both elements.
            writer.WriteStartElement("PurgeFileList");
            writer.WriteStartElement("Children");
            foreach (PurgeFile purgeFile in this)
                purgeFile.GetSerialization(writer);

            writer.WriteEndElement();
            writer.WriteEndElement();
        }

        /// <summary>
        /// Loads a new instance from a serialization of FolderTypeList.
        /// </summary>
        /// <param name="serialization">Serialized data set consisting of 
        /// one or more FolderTypeList instances.</param>
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            // The document element must be the PurgeFileList element itself, because Children is
            // searched as its direct child.
            this.LoadSerialization(doc.DocumentElement);
        }

        /// <summary>
        /// Loads a new instance from a specific XMLNode representing a 
        /// serialized instance of FolderTypeList.
        /// </summary>
        /// <param name="node">A serialization of FolderTypeList in XML</param>
        public void LoadSerialization(XmlNode node)
        {
            // A Children element is required. Every child node of it is read as one PurgeFile, and
            // entries are appended to whatever the list already holds rather than replacing it.
            XmlNode serializedData = node.SelectSingleNode("Children");

            foreach (XmlNode childNode in serializedData.ChildNodes)
            {
                PurgeFile folderType = new PurgeFile();
                folderType.LoadSerialization(childNode);
                Add(folderType);
            }
        }

    }
    #endregion
}
