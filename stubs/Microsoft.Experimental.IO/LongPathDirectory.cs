// Stand-in for Microsoft.Experimental.IO (not served here): the long-path folder call that
// FileUtilities makes, done over System.IO.
using System.IO;

namespace Microsoft.Experimental.IO
{
    public static class LongPathDirectory
    {
        public static void Create(string path) => Directory.CreateDirectory(LongPath.Normalize(path));
    }
}
