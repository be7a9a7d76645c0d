using System;
using System.Collections.Generic;
using System.IO;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Writes an object's fields to a binary stream, read back in the same order by
    /// SerializationReader. The optimized forms write integers in 7-bit groups and Guid.Empty as
    /// one byte; a string may be null; a list is written as its count (-1 for null) and items.
    /// </summary>
    public partial class SerializationWriter : BinaryWriter
    {
        public SerializationWriter()
            : base(new MemoryStream())
        {
        }

        public void WriteOptimized(short value)
        {
            Write7BitEncodedInt(value);
        }

        public void WriteOptimized(int value)
        {
            Write7BitEncodedInt(value);
        }

        public void WriteOptimized(string value)
        {
            Write(value);
        }

        public void WriteOptimized(decimal value)
        {
            Write(value);
        }

        public void WriteOptimized(DateTime value)
        {
            Write(value);
        }

        public void WriteOptimized(Guid value)
        {
            if (value == Guid.Empty)
            {
                Write((byte)0);
            }
            else
            {
                Write((byte)1);
                Write(value);
            }
        }

        public void Write(Guid value)
        {
            Write(value.ToByteArray());
        }

        public void Write(DateTime value)
        {
            Write(value.ToBinary());
        }

        public override void Write(string value)
        {
            Write(value != null);
            if (value != null)
                base.Write(value);
        }

        public void Write<T>(List<T> values)
        {
            if (values == null)
            {
                Write(-1);
                return;
            }
            Write(values.Count);
            foreach (T value in values)
                WriteItem(value, typeof(T));
        }

        /// <summary>
        /// A dictionary is written as its count (-1 for null) and each key and value; a value may
        /// itself be a dictionary.
        /// </summary>
        public void Write<TKey, TValue>(Dictionary<TKey, TValue> values)
        {
            WriteItem(values, typeof(Dictionary<TKey, TValue>));
        }

        private void WriteItem(object item, Type type)
        {
            if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(Dictionary<,>))
            {
                if (item == null)
                {
                    Write(-1);
                    return;
                }
                System.Collections.IDictionary dictionary = (System.Collections.IDictionary)item;
                Type[] types = type.GetGenericArguments();
                Write(dictionary.Count);
                foreach (System.Collections.DictionaryEntry entry in dictionary)
                {
                    WriteItem(entry.Key, types[0]);
                    WriteItem(entry.Value, types[1]);
                }
            }
            else if (type == typeof(int))
                Write((int)item);
            else if (type == typeof(Guid))
                Write((Guid)item);
            else
                Write((string)item);
        }

        /// <summary>
        /// A boxed value with a type byte before it, so ReadObject gives back the same type:
        /// 0 null, 1 float, 2 double, 3 int, 4 string.
        /// </summary>
        public void WriteObject(object value)
        {
            if (value == null)
                Write((byte)0);
            else if (value is float)
            {
                Write((byte)1);
                Write((float)value);
            }
            else if (value is double)
            {
                Write((byte)2);
                Write((double)value);
            }
            else if (value is int)
            {
                Write((byte)3);
                Write((int)value);
            }
            else if (value is string)
            {
                Write((byte)4);
                Write((string)value);
            }
            else
                throw new NotSupportedException("WriteObject cannot write a " + value.GetType().Name + ".");
        }

        /// <summary>An int array as its length (-1 for null) and items.</summary>
        public void Write(int[] values)
        {
            if (values == null)
            {
                Write(-1);
                return;
            }
            Write(values.Length);
            foreach (int value in values)
                Write(value);
        }

        /// <summary>A byte array as its length (-1 for null) and bytes.</summary>
        public void WriteTypedArray(byte[] values)
        {
            if (values == null)
            {
                Write(-1);
                return;
            }
            Write(values.Length);
            Write(values);
        }

        /// <summary>
        /// An object written inside its parent's stream returns null; one written on its own
        /// returns its bytes, and the writer is closed.
        /// </summary>
        public static byte[] ReturnData(SerializationWriter writer, bool CalledFromParent)
        {
            if (CalledFromParent)
                return null;
            writer.Flush();
            byte[] data = ((MemoryStream)writer.BaseStream).ToArray();
            writer.Close();
            return data;
        }
    }
}
