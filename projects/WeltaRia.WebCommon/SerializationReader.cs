using System;
using System.Collections.Generic;
using System.IO;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Reads back, in the same order, what SerializationWriter wrote.
    /// </summary>
    public class SerializationReader : BinaryReader
    {
        public SerializationReader(byte[] data)
            : base(new MemoryStream(data))
        {
        }

        public short ReadOptimizedInt16()
        {
            return (short)Read7BitEncodedInt();
        }

        public int ReadOptimizedInt32()
        {
            return Read7BitEncodedInt();
        }

        public Guid ReadOptimizedGuid()
        {
            return ReadByte() == 0 ? Guid.Empty : ReadGuid();
        }

        public Guid ReadGuid()
        {
            return new Guid(ReadBytes(16));
        }

        public DateTime ReadDateTime()
        {
            return DateTime.FromBinary(ReadInt64());
        }

        public override string ReadString()
        {
            return ReadBoolean() ? base.ReadString() : null;
        }

        public List<T> ReadList<T>()
        {
            int count = ReadInt32();
            if (count < 0)
                return null;
            List<T> values = new List<T>(count);
            for (int i = 0; i < count; i++)
            {
                object item;
                if (typeof(T) == typeof(int))
                    item = ReadInt32();
                else if (typeof(T) == typeof(Guid))
                    item = ReadGuid();
                else
                    item = ReadString();
                values.Add((T)item);
            }
            return values;
        }

        public static string GetVersionMismatchMessage()
        {
            return "The binary data was written by another version of this type and cannot be read.";
        }
    }
}
