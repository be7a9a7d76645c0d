using System;
using System.Globalization;
using System.Xml;

namespace ZALDETIA.Autoloader
{
    #region PurgeFile Custom Classes
    //classes used by configurations for storing Purge configurations can be found in the files DeleteFile.cs and inside the folder 
    //folder named Autoloader.  Change to the other classes or collapse them if this one you are viewing.

    /// <summary>
    /// Represents a type/path pair in a FolderTypeList, which represents a folder path 
    /// combined with a FolderType
    /// </summary>
    public class PurgeFile
    {
        /// <summary>
        /// the folder type ID
        /// </summary>
        public int FolderTypeID { get; set; }

        /// <summary>
        /// the folder path (ex. Product_Types, MUST NOT end in a '\').
        /// </summary>
        public string FilePath { get; set; }

        /// <summary>
        /// Constructor that initializes properties to default values.
        /// </summary>
        public PurgeFile()
            : this(0, string.Empty) { }

        /// <summary>
        /// Constructor that initializes properties to specified values.
        /// </summary>
        /// <param name="ID"></param>
        /// <param name="Name"></param>
        public PurgeFile(int ID, string Name)
        {
            this.FolderTypeID = ID;
            this.FilePath = Name;
        }

        #region XML Serialization functions

        /// <summary>
        /// Incrementally builds an XML string representation of itself, 
        /// using the writer passed in to it.
        /// </summary>
        /// <param name="writer">XML writer that will build the xml serialization.</param>
        internal void GetSerialization(XmlWriter writer)
        {
            //Write the current object data to the writer
            writer.WriteStartElement("PurgeFile");

            // Values are written as InvariantCulture text so LoadSerialization reads them back the
            // same on any machine locale.
            writer.WriteStartElement("FolderTypeID", null);
            writer.WriteString(this.FolderTypeID.ToString(CultureInfo.InvariantCulture));
            writer.WriteEndElement();

            writer.WriteStartElement("FilePath", null);
            // FilePath must be non-null here, since calling ToString on a null string throws.
            writer.WriteString(this.FilePath.ToString(CultureInfo.InvariantCulture));
            writer.WriteEndElement();


            writer.WriteEndElement();

        }

        /// <summary>
        /// Loads a new instance from a specific XMLNode representing a serialized instance of FolderType.
        /// </summary>
        /// <param name="node">A serialization of FolderType in XML</param>
        internal void LoadSerialization(XmlNode node)
        {
            // A missing child element leaves the current value, which is 0 and an empty path for a
            // new instance. A FolderTypeID that is empty or not an integer makes Convert.ToInt32
            // throw a FormatException.
            XmlNode xNode = node.SelectSingleNode("FolderTypeID");
            if (xNode != null)
                this.FolderTypeID = Convert.ToInt32(xNode.InnerText, CultureInfo.InvariantCulture);

            xNode = node.SelectSingleNode("FilePath");
            if (xNode != null)
                this.FilePath = xNode.InnerText;
        }
        #endregion
    }
    #endregion

}
