using System;

namespace TormeVex.CustomAttributes
{
    /// <summary>Helpers over enum types.</summary>
    public static class EnumHelpers
    {
        /// <summary>The member named by the key, in any case; the member with value 0 for an unknown or empty key.</summary>
        public static T GetEnumObjectByKey<T>(string enumKey) where T : struct, IComparable
        {
            T value;
            return Enum.TryParse<T>(enumKey, true, out value) ? value : default(T);
        }
    }
}
