namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Base of the types that save themselves as binary data: each writes and reads its own
    /// fields; standing alone it gets its own stream, inside a list it shares the list's.
    /// </summary>
    [System.Serializable]
    public abstract class AWTSWebServicesCommonBinarySerialization
    {
        protected abstract byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent);

        protected abstract void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent);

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
    }
}
