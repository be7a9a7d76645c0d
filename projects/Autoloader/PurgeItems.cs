using System.IO;
using System.Text;
using System.Xml;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// <para>This class represents a collection of collections that define file folders to 
    /// be deleted from users' machines. The collections include
    /// (1) a collection of files to be deleted
    /// (2) a collection of file/folder types whose containing files are to be deleted from 
    /// their associated folders</para>
    /// <para>Loosely, this represents data defined in the file typically called DeleteFiles.dat, 
    /// though the class itself does not provide a concrete distinction between these files and 
    /// folders.</para>
    /// </summary>
    public class PurgeItems
    {
        /// <summary>
        /// Gets or sets a collection of files to be deleted from users' machines.
        /// </summary>
        public PurgeFileList PurgeFiles { get; set; }

        /// <summary>
        /// Gets or sets a collection of file/folder types whose folders are to be deleted 
        /// and files are to be deleted from their associated folders on users' machines.
        /// </summary>
        public PurgeFolderList PurgeFolders { get; set; }

        /// <summary>
        /// Constructor that initializes the properties to default values (empty collections).
        /// </summary>
        public PurgeItems() : this(new PurgeFileList(), new PurgeFolderList())
        {
        }

        /// <summary>
        /// Constructor that initializes the properties to specified values.
        /// </summary>
        /// <param name="purgeFiles">A list of file paths for files to be deleted.</param>
        /// <param name="purgeFolders">A list of folder paths whose folder and all containing 
        /// folders and files are to be deleted, and a list of file folder types whose 
        /// containing files within a folder are to be deleted.</param>
        public PurgeItems(PurgeFileList purgeFiles, PurgeFolderList purgeFolders)
        {
            // The lists are stored by reference, so later changes the caller makes to them show up
            // here.
            this.PurgeFiles = purgeFiles;
            this.PurgeFolders = purgeFolders;
        }

        /// <summary>
        /// Loads an instance from a file path specified.
        /// </summary>
        /// <param name="filePath">File path to be loaded from.</param>
        public void Load(string filePath)
        {
            // The whole file is read into one byte array because Decrypt takes the complete
            // encrypted content at once.
            BinaryReader br = new BinaryReader(System.IO.File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite));
            byte[] arrEnc = br.ReadBytes((int)br.BaseStream.Length);
            br.Close();

            BaseCampEncryption f = new BaseCampEncryption();
            byte[] arrRaw = f.Decrypt(arrEnc);

            // The decrypted bytes are decoded as UTF-8 and parsed as XML; content that is not
            // well-formed XML makes LoadXml throw.
            this.LoadSerialization(System.Text.Encoding.UTF8.GetString(arrRaw));
        }

        #region XML Serialization Methods
        /// <summary>
        /// Gets the serialized representation of this instance of PurgeItems.
        /// </summary>
        /// <returns>A string containing the xml serialized representation of this 
        /// instance of PurgeItems.</returns>
        protected string GetSerialization()
        {
            XmlWriterSettings writerSettings = new XmlWriterSettings();
            writerSettings.Indent = true;
            // The result is a bare PurgeItems element with no XML declaration, the same shape
            // LoadSerialization(string) accepts.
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
        protected void GetSerialization(XmlWriter writer)
        {
            //Write the current object data to the writer
            writer.WriteStartElement("PurgeItems");

            // Both lists must be non-null here. Files are written before folders, but reading
            // finds each list by element name, so the order does not matter for loading back.
            this.PurgeFiles.GetSerialization(writer);
            this.PurgeFolders.GetSerialization(writer);

            writer.WriteEndElement();

        }

        /// <summary>
        /// Loads a new instance from a serialization of PurgeItems.
        /// </summary>
        /// <param name="serializedData">Serialized data set consisting of PurgeItems.</param>
        public void LoadSerialization(string serializedData)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serializedData);
            // Only the root element is used; its direct PurgeFileList and PurgeFolderList children
            // are looked up.
            this.LoadSerialization(doc.DocumentElement);
        }

        /// <summary>
        /// Loads a new instance from a specific XMLNode representing a serialized collection 
        /// of PurgeItems.
        /// </summary>
        /// <param name="node">A serialization of PurgeItems in XML</param>
        protected void LoadSerialization(XmlNode node)
        {
            // Both lists are replaced with new ones even when their element is missing. After
            // loading, neither is null, and a missing element gives an empty list rather than
            // keeping old entries.
            XmlNode serializedData = node.SelectSingleNode("PurgeFileList");

            this.PurgeFiles = new PurgeFileList();
            if (serializedData != null)
                this.PurgeFiles.LoadSerialization(serializedData);

            serializedData = node.SelectSingleNode("PurgeFolderList");

            this.PurgeFolders = new PurgeFolderList();
            if (serializedData != null)
                this.PurgeFolders.LoadSerialization(serializedData);
        }
        #endregion

    }
}
