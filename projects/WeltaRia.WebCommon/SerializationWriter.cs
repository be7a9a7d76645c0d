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
    public class SerializationWriter : BinaryWriter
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
            {
                object item = value;
                if (item is int)
                    Write((int)item);
                else if (item is Guid)
                    Write((Guid)item);
                else
                    Write((string)item);
            }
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
