using System;

namespace WeltaRia.Data
{
    /// <summary>Reads enum values stored by their number.</summary>
    public static class AEnumeration
    {
        /// <summary>The member of T with the number id; null when T has none.</summary>
        public static T? TryGetFromId<T>(int id) where T : struct
        {
            return Enum.IsDefined(typeof(T), id) ? (T?)(T)Enum.ToObject(typeof(T), id) : null;
        }
    }
}
