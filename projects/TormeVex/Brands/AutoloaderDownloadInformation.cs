using WeltaRia.WebCommon;

namespace TormeVex.Brands
{
    public class AutoloaderDownloadInformationList : AWTSBinarySerializationList<AutoloaderDownloadInformation>
    {
        private const short m_iBinarySerializeVersion = 1;

        #region Constructors
        #endregion

        #region Properties
        /// <summary>
        /// The base list class uses this version and child type to write and check list data.
        /// </summary>
        protected override short BinarySerializeVersion
        {
            get { return m_iBinarySerializeVersion; }
        }

        protected override System.Type ChildObjectType
        {
            get { return typeof(AutoloaderDownloadInformation); }
        }
        #endregion

        #region Methods
        #endregion


    }

    /// <summary>
    /// This class is used for the autoloader to determine what versions it needs to download.  
    /// A collection of this class will be used in a dictionary keyed by machine ID.
    /// </summary>
    public class AutoloaderDownloadInformation : AWTSBinarySerialization
    {
        private const short m_iBinarySerializeVersion = 1;

        #region Constructors
        #endregion

        #region Methods

        /// <summary>
        /// Four ints are written in a fixed order after the version, and the loader must read them
        /// back in that same order.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            //Write the version
            writer.WriteOptimized(m_iBinarySerializeVersion);

            //Write the properties
            writer.WriteOptimized(this.BrandID);
            writer.WriteOptimized(this.PublishVersion);
            writer.WriteOptimized(this.BrandPKVersion);
            writer.WriteOptimized(this.CPFRVersion);

            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            //Read the version and check to make sure they match
            short iVersion = reader.ReadOptimizedInt16();
            if (iVersion != m_iBinarySerializeVersion)
            {
                throw new System.Exception(SerializationReader.GetVersionMismatchMessage());
            }

            this.BrandID = reader.ReadOptimizedInt32();
            this.PublishVersion = reader.ReadOptimizedInt32();
            this.BrandPKVersion = reader.ReadOptimizedInt32();
            this.CPFRVersion = reader.ReadOptimizedInt32();

            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
        #endregion

        #region Properties

        public int BrandID { get; set; }
        public int PublishVersion { get; set; }
        public int BrandPKVersion { get; set; }
        public int CPFRVersion { get; set; }

        #endregion


    }
}
