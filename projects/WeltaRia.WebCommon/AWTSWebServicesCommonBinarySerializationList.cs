using System;
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// A list that saves itself as binary data: its version, its count, then each item in the
    /// same stream. Items are read back as new instances of ChildObjectType.
    /// </summary>
    public abstract class AWTSWebServicesCommonBinarySerializationList<T> : List<T>
        where T : AWTSWebServicesCommonBinarySerialization
    {
        protected abstract Int16 BinarySerializeVersion { get; }

        protected abstract Type ChildObjectType { get; }

        public byte[] GetBinarySerialization()
        {
            SerializationWriter writer = new SerializationWriter();
            writer.WriteOptimized(BinarySerializeVersion);
            writer.WriteOptimized(Count);
            foreach (T item in this)
                item.GetBinarySerialization(writer);
            return SerializationWriter.ReturnData(writer, false);
        }

        public void LoadBinarySerialization(byte[] data)
        {
            using (SerializationReader reader = new SerializationReader(data))
            {
                if (reader.ReadOptimizedInt16() != BinarySerializeVersion)
                    throw new Exception(SerializationReader.GetVersionMismatchMessage());
                int count = reader.ReadOptimizedInt32();
                for (int i = 0; i < count; i++)
                {
                    T item = (T)Activator.CreateInstance(ChildObjectType);
                    item.LoadBinarySerialization(reader);
                    Add(item);
                }
            }
        }
    }
}
