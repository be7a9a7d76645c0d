// Stand-in for Xceed Zip (stubs/Xceed.Zip): unzips an archive through DotNetZip.
using System.IO;
using System.Text.RegularExpressions;
using Ionic.Zip;

namespace Xceed.Zip
{
    public static class QuickZip
    {
        /// <summary>
        /// Extracts the files of zipFileName whose name matches one of the wildcard filters
        /// ("*", "*.dll") into destinationFolder.
        /// </summary>
        public static void Unzip(string zipFileName, string destinationFolder, bool replaceExisting, bool recursive, bool preservePaths, params string[] filesToUnzip)
        {
            using (ZipFile zip = ZipFile.Read(zipFileName))
            {
                foreach (ZipEntry entry in zip.Entries)
                {
                    string name = entry.FileName.TrimEnd('/');
                    if (entry.IsDirectory || (!recursive && name.IndexOf('/') >= 0) || !Matches(Path.GetFileName(name), filesToUnzip))
                        continue;

                    if (!preservePaths)
                        entry.FileName = Path.GetFileName(name);
                    entry.Extract(destinationFolder, replaceExisting ? ExtractExistingFileAction.OverwriteSilently : ExtractExistingFileAction.DoNotOverwrite);
                }
            }
        }

        private static bool Matches(string fileName, string[] filters)
        {
            foreach (string filter in filters)
            {
                string pattern = "^" + Regex.Escape(filter).Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
                if (Regex.IsMatch(fileName, pattern, RegexOptions.IgnoreCase))
                    return true;
            }
            return false;
        }
    }
}
