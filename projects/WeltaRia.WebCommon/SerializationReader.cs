/*
 * Turns bytes written by SerializationWriter back into values, reading from a MemoryStream over
 * the array given. Fields must be read in the order and the form they were written in. The
 * optimized readers undo 7-bit integers and a flag byte before a Guid, and every string carries a
 * presence flag. Lists, dictionaries and arrays start with an Int32 count, where a negative count
 * means null.
 */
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
            // The 7-bit value is read as an int, and the cast keeps only its low 16 bits.
            return (short)Read7BitEncodedInt();
        }

        public int ReadOptimizedInt32()
        {
            return Read7BitEncodedInt();
        }

        public string ReadOptimizedString()
        {
            return ReadString();
        }

        public decimal ReadOptimizedDecimal()
        {
            return ReadDecimal();
        }

        public DateTime ReadOptimizedDateTime()
        {
            return ReadDateTime();
        }

        public Guid ReadOptimizedGuid()
        {
            // A flag byte of 0 means Guid.Empty with nothing after it; any other flag is followed
            // by the Guid's 16 bytes.
            return ReadByte() == 0 ? Guid.Empty : ReadGuid();
        }

        public Guid ReadGuid()
        {
            return new Guid(ReadBytes(16));
        }

        public DateTime ReadDateTime()
        {
            // The Int64 is in DateTime.ToBinary's form, so the value comes back with the Kind it
            // was written with.
            return DateTime.FromBinary(ReadInt64());
        }

        public override string ReadString()
        {
            // Overrides BinaryReader's method, so every string read here, optimized or not, starts
            // with a Boolean; false gives null and reads nothing more.
            return ReadBoolean() ? base.ReadString() : null;
        }

        public List<T> ReadList<T>()
        {
            int count = ReadInt32();
            if (count < 0)
                return null;
            List<T> values = new List<T>(count);
            for (int i = 0; i < count; i++)
                values.Add((T)ReadItem(typeof(T)));
            return values;
        }

        public Dictionary<TKey, TValue> ReadDictionary<TKey, TValue>()
        {
            return (Dictionary<TKey, TValue>)ReadItem(typeof(Dictionary<TKey, TValue>));
        }

        /// <summary>
        /// Chooses the reader by type. A Dictionary&lt;,&gt; is a count (negative for null) and
        /// then each key and value, read recursively so nested dictionaries work. Int and Guid have
        /// their own forms, and any other type is read as a string. Keys go through
        /// IDictionary.Add, so a repeated key in the data throws.
        /// </summary>
        private object ReadItem(Type type)
        {
            if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(Dictionary<,>))
            {
                int count = ReadInt32();
                if (count < 0)
                    return null;
                System.Collections.IDictionary dictionary = (System.Collections.IDictionary)Activator.CreateInstance(type);
                Type[] types = type.GetGenericArguments();
                for (int i = 0; i < count; i++)
                {
                    object key = ReadItem(types[0]);
                    dictionary.Add(key, ReadItem(types[1]));
                }
                return dictionary;
            }
            if (type == typeof(int))
                return ReadInt32();
            if (type == typeof(Guid))
                return ReadGuid();
            return ReadString();
        }

        /// <summary>Reads what SerializationWriter.WriteObject wrote, as the same type.</summary>
        public object ReadObject()
        {
            // The leading byte is WriteObject's type code; any code outside 0 to 4 throws.
            switch (ReadByte())
            {
                case 0:
                    return null;
                case 1:
                    return ReadSingle();
                case 2:
                    return ReadDouble();
                case 3:
                    return ReadInt32();
                case 4:
                    return ReadString();
                default:
                    throw new InvalidDataException("Unknown object type in the binary data.");
            }
        }

        public byte[] ReadByteArray()
        {
            int count = ReadInt32();
            return count < 0 ? null : ReadBytes(count);
        }

        /// <summary>Reads what SerializationWriter.Write(int[]) wrote; null stays null.</summary>
        public int[] ReadInt32Array()
        {
            int count = ReadInt32();
            if (count < 0)
                return null;
            int[] values = new int[count];
            for (int i = 0; i < count; i++)
                values[i] = ReadInt32();
            return values;
        }

        public static string GetVersionMismatchMessage()
        {
            return "The binary data was written by another version of this type and cannot be read.";
        }
    }
}
