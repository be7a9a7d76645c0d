/*
 * Appends a value to a StringBuilder, writing the delimiter first only when the builder already
 * holds text.
 */
using System.Text;
namespace TormeVex.ABTesting
{
    internal static class StringBuilderHelpers
    {
        public static StringBuilder AppendDelimited(this StringBuilder builder, string delimiter, string value)
        {
            if (builder.Length > 0)
                builder.Append(delimiter);
            return builder.Append(value);
        }
    }
}
