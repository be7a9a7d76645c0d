using System;
using System.Collections.Generic;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// WebCommon's binary list (its version, its count, then each item in the same writer) of
    /// TormeVex's IWTSBinarySerialization items.
    /// </summary>
    [Serializable]
    public abstract class AWTSBinarySerializationList<T> : AWTSWebServicesCommonBinarySerializationList<T>, IWTSBinarySerialization where T : IWTSBinarySerialization
    {
        protected AWTSBinarySerializationList() { }

        protected AWTSBinarySerializationList(int capacity) : base(capacity) { }

        protected AWTSBinarySerializationList(IEnumerable<T> collection) : base(collection) { }

        protected override void WriteItem(T item, SerializationWriter writer)
        {
            item.GetBinarySerialization(writer);
        }

        protected override void ReadItem(T item, SerializationReader reader)
        {
            item.LoadBinarySerialization(reader);
        }
    }
}
