// Stand-in for Microsoft.Experimental.IO (not served here): the long-path file calls that
// FileUtilities makes, done over System.IO, which has no path length limit on Mono.
using System.IO;

namespace Microsoft.Experimental.IO
{
    public static class LongPathFile
    {
        public static bool Exists(string path) => File.Exists(LongPath.Normalize(path));

        public static void Copy(string sourcePath, string destinationPath, bool overwrite)
            => File.Copy(LongPath.Normalize(sourcePath), LongPath.Normalize(destinationPath), overwrite);

        public static void Move(string sourcePath, string destinationPath)
            => File.Move(LongPath.Normalize(sourcePath), LongPath.Normalize(destinationPath));

        public static void Delete(string path) => File.Delete(LongPath.Normalize(path));
    }
}
