using System;
using System.IO;
using Ionic.Zip;

namespace ZALDETIA.FileCompressor
{
    /// <summary>
    /// Password-protected zip archives of files, as the user import/export form uses
    /// them; no given file declares the namespace, and DotNetZip does the work. Only the members its
    /// callers use are here.
    /// </summary>
    public class ZALDETIAFileCompressorLib
    {
        private readonly string m_sWorkingFolder;

        /// <param name="workingFolder">The folder for the archive's temporary files while it is saved.</param>
        /// <param name="progress">The callers pass null: no progress is reported.</param>
        public ZALDETIAFileCompressorLib(string workingFolder, EventHandler progress)
        {
            m_sWorkingFolder = LocalPath(workingFolder);
        }

        /// <summary>
        /// Adds the file, under its own name and encrypted with the password, to the archive,
        /// which is made when it is not there; an entry of that name is replaced.
        /// </summary>
        public void AddFile(string fileNameAndPath, string zipFileNameAndPath, string password)
        {
            string zipFile = LocalPath(zipFileNameAndPath);
            using (ZipFile zip = File.Exists(zipFile) ? ZipFile.Read(zipFile) : new ZipFile())
            {
                zip.TempFileFolder = m_sWorkingFolder;
                zip.Password = password;
                zip.UpdateFile(LocalPath(fileNameAndPath), "");
                zip.Save(zipFile);
            }
        }

        /// <summary>
        /// Whether the file is an archive that holds the entry and the password opens it; false for
        /// a missing file, a file that is no archive, and a wrong password.
        /// </summary>
        public bool ContainsFile(string zipFileNameAndPath, string password, string entryName)
        {
            string zipFile = LocalPath(zipFileNameAndPath);
            if (!File.Exists(zipFile) || !ZipFile.IsZipFile(zipFile))
                return false;
            try
            {
                using (ZipFile zip = ZipFile.Read(zipFile))
                {
                    ZipEntry entry = zip[entryName];
                    if (entry == null)
                        return false;
                    entry.ExtractWithPassword(Stream.Null, password);
                    return true;
                }
            }
            catch (ZipException)
            {
                return false;
            }
        }

        /// <summary>
        /// Reads the whole archive into memory and extracts every entry into the folder, replacing
        /// files of the same name; false when the archive can't be read or the password is wrong.
        /// </summary>
        public bool UnZipWithMemoryCache(string zipFileNameAndPath, string destinationFolder, string password)
        {
            try
            {
                using (MemoryStream cache = new MemoryStream(File.ReadAllBytes(LocalPath(zipFileNameAndPath))))
                using (ZipFile zip = ZipFile.Read(cache))
                {
                    foreach (ZipEntry entry in zip)
                    {
                        entry.ExtractWithPassword(LocalPath(destinationFolder), ExtractExistingFileAction.OverwriteSilently, password);
                    }
                }
                return true;
            }
            catch (Exception ex) when (ex is ZipException || ex is IOException)
            {
                return false;
            }
        }

        /// <summary>The callers join paths with backslashes; elsewhere than on Windows they become the system's separator.</summary>
        private static string LocalPath(string path)
        {
            return path == null || Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', Path.DirectorySeparatorChar);
        }
    }
}
