using System;
using System.Resources;

namespace TormeVex
{
    /// <summary>The display names of enum values, read from a string resource named "Type_Value".</summary>
    public static class EnumUIStaticLibrary
    {
        /// <summary>The value's localized name, or the value's own name where the resources hold none.</summary>
        public static string GetLocalizedName<TEnum>(this TEnum value, ResourceManager resourceManager)
        {
            string name = value.ToString();
            string text = resourceManager == null ? null : resourceManager.GetString(value.GetType().Name + "_" + name);
            return string.IsNullOrEmpty(text) ? name : text;
        }
    }
}
