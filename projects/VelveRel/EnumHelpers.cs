using System;

namespace VelveRel
{
    /// <summary>
    /// Helper methods dealing with enumerators
    /// </summary>
    public static class EnumHelpers
    {
        /// <summary>
        /// Converts a string key into an Enumertor
        /// </summary>
        /// <typeparam name="T">Enumertor Type</typeparam>
        /// <param name="enumKey">Enumertor String Key</param>
        /// <returns></returns>
        public static T GetEnumObjectByKey<T>(string enumKey) where T : struct, IComparable
        {
            T enumMode;
            // Parsing ignores case, so "live" and "LIVE" match the same member; an unknown or
            // empty key returns default(T), the member with value 0, instead of throwing.
            if (Enum.TryParse<T>(enumKey, true, out enumMode))
            {
                return enumMode;
            }
            return default(T);
        }

        /// <summary>
        /// Convert an Id into an Enumertor
        /// </summary>
        /// <typeparam name="T">Enumterator Type</typeparam>
        /// <param name="valueId">Enumerator Id</param>
        /// <returns></returns>
        public static T GetEnumObjectByValue<T>(int valueId)
        {
            // An id with no matching member is still converted without error, so the result may be
            // a value not named in T.
            return (T)Enum.ToObject(typeof(T), valueId);
        }
    }
}
