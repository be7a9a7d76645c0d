/*
 * Maps int keys to NFRCValue2 entries and turns the whole map into bytes and back with
 * BinaryFormatter. LoadSerialization casts what it reads to NFRCValueList, so it expects bytes
 * that GetBinarySerialization produced.
 */
using System.IO;
using TormeVex;
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The NFRC values of a unit's answers.</summary>
    [Serializable]
    public class NFRCValueList : Dictionary<int, NFRCValue2>
    {

        /// <summary>The values, binary-serialized for the NFRC values store.</summary>
        public byte[] GetBinarySerialization()
        {
            using (System.IO.MemoryStream stream = new System.IO.MemoryStream())
            {
                new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(stream, this);
                return stream.ToArray();
            }
        }

        public static NFRCValueList LoadSerialization(byte[] data)
        {
            using (System.IO.MemoryStream stream = new System.IO.MemoryStream(data))
            {
                return (NFRCValueList)new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(stream);
            }
        }

        public NFRCValueList()
        {
        }

        /// <summary>
        /// Dictionary is ISerializable, so deserialization rebuilds the list through this protected
        /// constructor, and BinaryFormatter could not load it without one.
        /// </summary>
        protected NFRCValueList(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }
    }
}
