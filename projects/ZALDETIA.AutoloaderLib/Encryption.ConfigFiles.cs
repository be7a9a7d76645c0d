using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ZALDETIA.AutoloaderLib
{
    public partial class Encryption
    {
        /// <summary>
        /// The config files named prefix + ... + extension (e.g. AutoloaderIP.config,
        /// AutoloaderIP2.config), in name order.
        /// </summary>
        public static List<FileInfo> GetOrderedConfigFiles(FileInfo[] files, string prefix, string extension, bool localized)
        {
            return files.Where(f => f.Name.StartsWith(prefix, System.StringComparison.OrdinalIgnoreCase)
                                    && f.Name.EndsWith(extension, System.StringComparison.OrdinalIgnoreCase)
                                    && f.Name.Length >= prefix.Length + extension.Length)
                        .OrderBy(f => f.Name.Length).ThenBy(f => f.Name, System.StringComparer.OrdinalIgnoreCase).ToList();
        }

        /// <summary>
        /// The encrypted config with the addresses of the IP config put in; the last file of each
        /// list (an override or a localized file) wins.
        /// </summary>
        public string DecryptAndUpdateIP(List<FileInfo> encryptedFiles, List<FileInfo> ipFiles)
        {
            return DecryptAndUpdateIP(encryptedFiles.Last().FullName, ipFiles.Last().FullName);
        }
    }
}
