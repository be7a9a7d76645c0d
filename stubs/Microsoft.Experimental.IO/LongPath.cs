// Stand-in for Microsoft.Experimental.IO (not served here): callers build Windows paths with
// backslashes; where the separator is another character they are turned into it.
using System.IO;

namespace Microsoft.Experimental.IO
{
    internal static class LongPath
    {
        internal static string Normalize(string path)
            => Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', Path.DirectorySeparatorChar);
    }
}
