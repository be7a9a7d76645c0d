using System;
using System.Collections.Generic;
using WeltaRia.WebCommon;

namespace TormeVex.Brands
{
    /// <summary>
    /// This class better represents a computer on the network by including the
    /// new unique machine id, the last time it was started up, its computer name, 
    /// and a dictionary of information for each brand it has downloaded information about.
    /// </summary>
    public class MachineDownloadInformation : AWTSBinarySerialization
    {
        /// <summary>
        /// The version is written first and must equal this value on load; any change to the layout
        /// needs this bumped, and older data then fails to load.
        /// </summary>
        private const short m_iBinarySerializeVersion = 1;

        #region Constructors

        public MachineDownloadInformation()
        {
            BrandsToDownloads = new Dictionary<int, AutoloaderDownloadInformationList>();
        }

        #endregion

        #region Methods

        /// <summary>
        /// The field order here must match LoadBinarySerialization exactly, since the format has no
        /// field tags.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            //Write the version
            writer.WriteOptimized(m_iBinarySerializeVersion);

            //Write the machine id
            writer.WriteOptimized(MachineID);

            //Write the machine name
            writer.Write(MachineName);

            //Write the last started
            writer.WriteOptimized(AutoloaderLastStarted);

            //Write the count
            writer.WriteOptimized(BrandsToDownloads.Count);
            foreach (int iBrandToDownloadKey in BrandsToDownloads.Keys)
            {
                //Write the Key
                writer.WriteOptimized(iBrandToDownloadKey);

                //write the value
                BrandsToDownloads[iBrandToDownloadKey].GetBinarySerialization(writer);
            }

            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            short iVersion = reader.ReadOptimizedInt16();

            if (iVersion != m_iBinarySerializeVersion)
            {
                // A version mismatch throws instead of trying to read an older layout.
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }

            //Read the machine id
            this.MachineID = reader.ReadOptimizedGuid();

            //Read the machine name
            this.MachineName = reader.ReadString();

            //Read the last started
            this.AutoloaderLastStarted = reader.ReadOptimizedDateTime();

            // The dictionary is replaced, not merged, so loading discards any entries already
            // present.
            this.BrandsToDownloads = new Dictionary<int, AutoloaderDownloadInformationList>();

            int iCount = reader.ReadOptimizedInt32();
            for (int i = 0; i < iCount; i++)
            {
                //Read the key
                int iBrandID = reader.ReadOptimizedInt32();

                //Read the value
                AutoloaderDownloadInformationList oCurrent = new AutoloaderDownloadInformationList();
                oCurrent.LoadBinarySerialization(reader);
                // Add throws on a duplicate key, so a stream with a repeated BrandID fails to
                // load.
                this.BrandsToDownloads.Add(iBrandID, oCurrent);
            }

            // The reader is closed only for a top-level load; nested loads leave it open for the
            // parent to keep reading.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }

        #endregion

        #region Properties

        public Guid MachineID { get; set; }
        public string MachineName { get; set; }
        public DateTime AutoloaderLastStarted { get; set; }
        public Dictionary<int, AutoloaderDownloadInformationList> BrandsToDownloads { get; set; }

        #endregion

    }
}
