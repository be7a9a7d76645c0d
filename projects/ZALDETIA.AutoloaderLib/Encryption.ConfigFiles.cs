using System.Collections.Generic;
using System.IO;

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
        /// The encrypted config with every later encrypted file and then every IP file merged over it
        /// in order (an override or a localized file over its base), as TormeVex.Security merges them
        /// with the same key and format.
        /// </summary>
        public string DecryptAndUpdateIP(List<FileInfo> encryptedFiles, List<FileInfo> ipFiles)
        {
            return new TormeVex.Security.Encryption(Key).DecryptAndUpdateIP(encryptedFiles, ipFiles);
        }
    }
}
