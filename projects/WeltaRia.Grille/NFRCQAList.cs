/*
 * Round-trips an NFRC question-and-answer list through BinaryFormatter, turning it into a byte
 * array and back again.
 */
using TormeVex;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace WeltaRia
{
    /// <summary>The questions and answers of an NFRC group, kept binary-serialized in the NFRC group store.</summary>
    [Serializable]
    public class NFRCQAList : List<NFRCQandA2>
    {
        public byte[] GetBinarySerialization()
        {
            using (MemoryStream stream = new MemoryStream())
            {
                new BinaryFormatter().Serialize(stream, this);
                // ToArray copies the written bytes out before the using block disposes the stream.
                return stream.ToArray();
            }
        }

        public static NFRCQAList LoadSerialization(byte[] data)
        {
            using (MemoryStream stream = new MemoryStream(data))
            {
                // The cast throws if the bytes hold some other type, and the stream is disposed
                // once deserializing ends.
                return (NFRCQAList)new BinaryFormatter().Deserialize(stream);
            }
        }
    }
}
