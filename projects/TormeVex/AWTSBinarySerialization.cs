using System;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// Base of the classes kept in the compact binary form. A class writes and reads its own
    /// fields in GetBinarySerialization/LoadBinarySerialization(reader, CalledFromParent); the
    /// public members make the writer or reader and say whether a parent owns it.
    /// </summary>
    [Serializable]
    public abstract class AWTSBinarySerialization : IWTSBinarySerialization
    {
        /// <summary>Returns the bytes of this object alone.</summary>
        public byte[] GetBinarySerialization()
        {
            return GetBinarySerialization(new SerializationWriter(), false);
        }

        /// <summary>Writes this object into a parent's writer.</summary>
        public byte[] GetBinarySerialization(SerializationWriter writer)
        {
            return GetBinarySerialization(writer, true);
        }

        /// <summary>Loads this object from the bytes GetBinarySerialization() returned.</summary>
        public void LoadBinarySerialization(byte[] data)
        {
            LoadBinarySerialization(new SerializationReader(data), false);
        }

        /// <summary>Reads this object from a parent's reader.</summary>
        public void LoadBinarySerialization(SerializationReader reader)
        {
            LoadBinarySerialization(reader, true);
        }

        /// <summary>The version a class writes first; a class that changes its layout gives a new one.</summary>
        protected virtual short BinarySerializeVersion
        {
            get { return 1; }
        }

        protected abstract byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent);

        protected abstract void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent);
    }
}
