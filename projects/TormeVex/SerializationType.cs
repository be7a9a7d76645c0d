namespace TormeVex
{
    /// <summary>Where BaseSerialization found a value it hands to OnEventLoadSerialization, and the
    /// other forms the scheduler's classes name.</summary>
    public enum SerializationType
    {
        Element,
        AllAttribute,
        Atomic,
        Properties,
        Property,
        Legacy
    }
}
