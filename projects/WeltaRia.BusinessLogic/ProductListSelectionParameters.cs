/*
 * Holds the product list tile a user chose and writes it to, and reads it back from, a binary form
 * through the base class's serialization hooks. The writer puts the version number first and then
 * the six properties in a fixed order. The reader reads the version, throws on a newer one, and
 * reads the fields back in that same order, so both methods must change together.
 */
using System;
using WeltaRia.WebCommon;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The product list tile a user chose, with the search text and answers chosen with it.
    /// </summary>
    public class ProductListSelectionParameters : AWTSWebServicesCommonBinarySerialization
    {
        /// <summary>
        /// Written ahead of the fields; data carrying a higher version than this is rejected by
        /// LoadBinarySerialization.
        /// </summary>
        protected const short _binarySerializeVersion = 1;

        public string ProductListBackendName { get; set; }
        public string ProductListTileBackendName { get; set; }
        public string ProductListTileDisplayName { get; set; }
        public int ProductListTileBrandID { get; set; }
        public string ProductListSearchText { get; set; }
        public string SelectedAnswers { get; set; }

        override protected byte[] GetBinarySerialization(SerializationWriter writer, Boolean CalledFromParent)
        {
            writer.WriteOptimized(_binarySerializeVersion);
            writer.WriteOptimized(this.ProductListBackendName);
            writer.WriteOptimized(this.ProductListTileBackendName);
            writer.WriteOptimized(this.ProductListTileDisplayName);
            writer.WriteOptimized(this.ProductListTileBrandID);
            writer.WriteOptimized(this.ProductListSearchText);
            writer.WriteOptimized(this.SelectedAnswers);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        override protected void LoadBinarySerialization(SerializationReader reader, Boolean CalledFromParent)
        {
            short version = reader.ReadOptimizedInt16();
            // Only newer data is refused: version 2 data read against version 1 throws before any
            // property is set, while version 1 data loads.
            if (version > _binarySerializeVersion)
            {
                throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
            }
            this.ProductListBackendName = reader.ReadOptimizedString();
            this.ProductListTileBackendName = reader.ReadOptimizedString();
            this.ProductListTileDisplayName = reader.ReadOptimizedString();
            this.ProductListTileBrandID = reader.ReadOptimizedInt32();
            this.ProductListSearchText = reader.ReadOptimizedString();
            this.SelectedAnswers = reader.ReadOptimizedString();
            // A nested read, with CalledFromParent true, does not close the reader, so the parent
            // can go on reading from it.
            if (CalledFromParent == false) reader.Close();
        }
    }
}
