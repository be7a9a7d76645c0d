/*
 * A base for dictionaries kept in WebCommon's binary form. The public overloads choose the
 * CalledFromParent flag. Bytes, or no writer, mean the dictionary has its own fresh reader or
 * writer (false). A reader or writer passed in means it shares a parent's stream (true), so the
 * derived class must handle exactly its own entries.
 */
using System;
using System.Collections.Generic;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// A dictionary kept in the binary form; the derived class writes and reads its entries in
    /// GetBinarySerialization/LoadBinarySerialization(reader, CalledFromParent).
    /// </summary>
    [Serializable]
    public abstract class AWTSBinarySerializationDictionary<TKey, TValue> : Dictionary<TKey, TValue>, IWTSBinarySerialization
    {
        protected AWTSBinarySerializationDictionary() { }

        protected abstract short BinarySerializeVersion { get; }

        protected abstract Type ChildObjectType { get; }

        public byte[] GetBinarySerialization()
        {
            // A fresh writer, so the dictionary is the whole stream and CalledFromParent is false.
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
            // A parent's reader, so this reads only its own entries and leaves the reader open for
            // the parent.
            LoadBinarySerialization(reader, true);
        }

        protected abstract byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent);

        protected abstract void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent);
    }
}
