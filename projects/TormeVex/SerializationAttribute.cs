using System;

namespace TormeVex
{
    /// <summary>Marks whether a property goes into an object's serialization, and whether compressed.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class SerializationAttribute : Attribute
    {
        public SerializationAttribute(bool Serialize, bool Compress)
        {
            this.Serialize = Serialize;
            this.Compress = Compress;
        }

        /// <summary>Marks whether the property goes into the serialization, uncompressed.</summary>
        public SerializationAttribute(bool Serialize) : this(Serialize, false)
        {
        }

        public bool Serialize { get; private set; }

        public bool Compress { get; private set; }
    }
}
