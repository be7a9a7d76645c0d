using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ZALDETIA.AutoloaderLib
{
    public partial class Encryption
    {
        /// <summary>The config files of one family, ordered as TormeVex.Security orders them.</summary>
        public static List<FileInfo> GetOrderedConfigFiles(FileInfo[] files, string prefix, string extension, bool localized)
        {
            return TormeVex.Security.Encryption.GetOrderedConfigFiles(files, prefix, extension, localized);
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
