/*
 * Holds report values as name-to-text pairs and round-trips them as bytes: an Int32 count, then
 * each key and value as a length-prefixed string, read back in that order.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class ReportValueList : Dictionary<string, string>
    {
        /// <summary>The values as bytes: their count, then each name and value.</summary>
        public byte[] GetBinarySerialization()
        {
            using (System.IO.MemoryStream stream = new System.IO.MemoryStream())
            using (System.IO.BinaryWriter writer = new System.IO.BinaryWriter(stream))
            {
                writer.Write(Count);
                foreach (KeyValuePair<string, string> value in this)
                {
                    writer.Write(value.Key);
                    // BinaryWriter throws on a null string, so a null value is written as empty
                    // and reloads as empty.
                    writer.Write(value.Value ?? string.Empty);
                }
                writer.Flush();
                return stream.ToArray();
            }
        }

        public void LoadBinarySerialization(byte[] data)
        {
            // Clearing first drops the old entries even when reading then fails on short or
            // malformed data.
            Clear();
            using (System.IO.BinaryReader reader = new System.IO.BinaryReader(new System.IO.MemoryStream(data)))
            {
                int count = reader.ReadInt32();
                for (int i = 0; i < count; i++)
                    this[reader.ReadString()] = reader.ReadString();
            }
        }




    }
}
