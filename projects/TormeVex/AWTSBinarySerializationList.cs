using System;
using System.Collections.Generic;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// A list whose binary form is its version, its count, then each item in the same writer.
    /// Items are read back as new instances of ChildObjectType; a stream of another version throws.
    /// </summary>
    [Serializable]
    public abstract class AWTSBinarySerializationList<T> : List<T>, IWTSBinarySerialization where T : IWTSBinarySerialization
    {
        protected AWTSBinarySerializationList() { }

        protected AWTSBinarySerializationList(int capacity) : base(capacity) { }

        protected AWTSBinarySerializationList(IEnumerable<T> collection) : base(collection) { }

        /// <summary>The version written first; a stream of any other version is refused.</summary>
        protected abstract short BinarySerializeVersion { get; }

        /// <summary>The type made for each item read back.</summary>
        protected abstract Type ChildObjectType { get; }

        public byte[] GetBinarySerialization()
        {
            return GetBinarySerialization(new SerializationWriter(), false);
        }

        public byte[] GetBinarySerialization(SerializationWriter writer)
        {
            return GetBinarySerialization(writer, true);
        }

        public void LoadBinarySerialization(byte[] data)
        {
            LoadBinarySerialization(new SerializationReader(data), false);
        }

        public void LoadBinarySerialization(SerializationReader reader)
        {
            LoadBinarySerialization(reader, true);
        }

        protected virtual byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.WriteOptimized(BinarySerializeVersion);
            writer.WriteOptimized(Count);
            foreach (T item in this)
            {
                item.GetBinarySerialization(writer);
            }
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>Adds the items read to those the list already holds.</summary>
        protected virtual void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            if (reader.ReadOptimizedInt16() != BinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            int count = reader.ReadOptimizedInt32();
            for (int i = 0; i < count; i++)
            {
                T item = (T)Activator.CreateInstance(ChildObjectType);
                item.LoadBinarySerialization(reader);
                Add(item);
            }
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
