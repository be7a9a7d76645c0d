using System;
using System.Text.RegularExpressions;

namespace TormeVex
{
    /// <summary>
    /// Written from its callers (no project holds it): a dealer client type as the administrative UI's client form lists it ("Property Owner") and
    /// the type a listed string stands for.
    /// </summary>
    public static class DealerClientTypeStatic
    {
        public static string ConvertToReadableString(this DealerClientType type)
        {
            return Regex.Replace(type.ToString(), "(?<=[a-z])(?=[A-Z])", " ");
        }

        public static DealerClientType ConvertFromReadableString(this string text)
        {
            return (DealerClientType)Enum.Parse(typeof(DealerClientType), text.Replace(" ", ""));
        }
    }
}
