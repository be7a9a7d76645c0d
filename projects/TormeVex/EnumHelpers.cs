using System;

namespace TormeVex
{
    /// <summary>Parsing of enum settings.</summary>
    public static class EnumHelpers
    {
        /// <summary>The member of T named by the text (ignoring case), or the fallback when none is.</summary>
        public static T SafeParse<T>(string value, T fallback) where T : struct
        {
            T result;
            return Enum.TryParse(value, true, out result) && Enum.IsDefined(typeof(T), result) ? result : fallback;
        }
    }
}
