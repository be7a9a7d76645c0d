using System;
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// A list that saves itself as binary data: its version, its count, then each item in the
    /// same stream. Items are read back as new instances of ChildObjectType; a stream of another
    /// version throws. Standing alone it gets its own stream; inside a parent it shares the parent's.
    /// </summary>
    [Serializable]
    public abstract class AWTSWebServicesCommonBinarySerializationList<T> : List<T>
    {
        protected AWTSWebServicesCommonBinarySerializationList() { }

        protected AWTSWebServicesCommonBinarySerializationList(int capacity) : base(capacity) { }

        protected AWTSWebServicesCommonBinarySerializationList(IEnumerable<T> collection) : base(collection) { }

        protected abstract Int16 BinarySerializeVersion { get; }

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
                WriteItem(item, writer);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>Adds the items read to those the list already holds.</summary>
        protected virtual void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            if (reader.ReadOptimizedInt16() != BinarySerializeVersion)
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            int count = reader.ReadOptimizedInt32();
            for (int i = 0; i < count; i++)
            {
                T item = (T)Activator.CreateInstance(ChildObjectType);
                ReadItem(item, reader);
                Add(item);
            }
            if (!CalledFromParent)
                reader.Close();
        }

        /// <summary>Writes one item into the list's stream: here an item of WebCommon's base.</summary>
        protected virtual void WriteItem(T item, SerializationWriter writer)
        {
            ((AWTSWebServicesCommonBinarySerialization)(object)item).GetBinarySerialization(writer);
        }

        protected virtual void ReadItem(T item, SerializationReader reader)
        {
            ((AWTSWebServicesCommonBinarySerialization)(object)item).LoadBinarySerialization(reader);
        }
    }
}
