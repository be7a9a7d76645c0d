using System;
using WeltaRia.WebCommon;
namespace TormeVex
{
    /// <summary>
    /// FENMERO IWTSBinarySerialization For Binary Serialization
    /// </summary>
    /// <remarks></remarks>
    public interface IWTSBinarySerialization
    {
        // Public Methods (4) 

        /// <summary>
        /// Gets the binary serialization.
        /// </summary>
        /// <returns>Byte()</returns>
        /// <remarks></remarks>
        byte[] GetBinarySerialization();
        /// <summary>
        /// Gets the binary serialization.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <returns>byte[].</returns>
        byte[] GetBinarySerialization(SerializationWriter writer);

        /// <summary>
        /// Loads the binary serialization.
        /// </summary>
        /// <param name="data">The data.</param>
        void LoadBinarySerialization(byte[] data);
        /// <summary>
        /// Loads the binary serialization.
        /// </summary>
        /// <param name="reader">The reader.</param>
        void LoadBinarySerialization(SerializationReader reader);
    }

    /// <summary>
    /// FENMERO IWTSBinarySerialization For Binary Serialization
    /// </summary>
    /// <remarks></remarks>
    public interface IWTSBinarySerializationWithKey : IWTSBinarySerialization
    {
        // Public Properties (1) 

        /// <summary>
        /// For SerializationDictionary Collections where it is desireable to have
        /// a Key in the parent.
        /// </summary>
        /// <value>The object to use as the key.</value>
        /// <remarks></remarks>
        object Key { get; }
    }

    /// <summary>
    /// FENMERO IWTSBinarySerialization For Binary Serialization
    /// </summary>
    /// <remarks></remarks>
    public interface IWTSBinarySerializationWithTag
    {
        // Public Methods (3) 

        /// <summary>
        /// Gets the binary serialization.
        /// </summary>
        /// <param name="tag">The tag.</param>
        /// <param name="fileLocation">The file location.</param>
        void GetBinarySerialization(IWTSBinarySerializationTag tag, string fileLocation);
        /// <summary>
        /// Gets the binary serialization.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="tag">The tag.</param>
        void GetBinarySerialization(SerializationWriter writer, IWTSBinarySerializationTag tag); 
        
        /// <summary>
        /// Loads data that was written with a tag; pass the same kind of tag used when writing.
        /// </summary>
        void LoadBinarySerialization(SerializationReader reader, IWTSBinarySerializationTag tag);
    }
}
