using System.IO;

namespace TormeVex
{
    public static class BaseSerializationHelper
    {
        /// <summary>The bytes as a stream positioned at their start.</summary>
        public static Stream ReadFully(byte[] data)
        {
            return new MemoryStream(data);
        }
    }
}
