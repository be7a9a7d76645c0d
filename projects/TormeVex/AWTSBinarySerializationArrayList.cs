using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>A list a configuration session writes into its saved state and reads back when it is restored.</summary>
    public interface AWTSBinarySerializationArrayList
    {
        void GetBinarySerialization(SerializationWriter writer);
        void LoadBinarySerialization(SerializationReader reader);
    }
}
