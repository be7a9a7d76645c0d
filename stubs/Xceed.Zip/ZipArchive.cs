// Stand-in for Xceed Zip (stubs/Xceed.Zip): lists the files of a zip archive through DotNetZip.
using System.Collections.Generic;
using Xceed.FileSystem;

namespace Xceed.Zip
{
    public class ZipArchive
    {
        private readonly AbstractFile m_oZipFile;

        public ZipArchive(AbstractFile zipFile)
        {
            m_oZipFile = zipFile;
        }

        /// <summary>The archive's files (folders left out); recursive false keeps those of its root only.</summary>
        public AbstractFile[] GetFiles(bool recursive)
        {
            List<AbstractFile> files = new List<AbstractFile>();
            using (Ionic.Zip.ZipFile zip = Ionic.Zip.ZipFile.Read(m_oZipFile.FullName))
            {
                foreach (Ionic.Zip.ZipEntry entry in zip.Entries)
                {
                    if (!entry.IsDirectory && (recursive || entry.FileName.TrimEnd('/').IndexOf('/') < 0))
                        files.Add(new ZippedFile(entry.FileName));
                }
            }
            return files.ToArray();
        }

        private class ZippedFile : AbstractFile
        {
            private readonly string m_sFullName;

            public ZippedFile(string fullName)
            {
                m_sFullName = fullName;
            }

            public override string FullName
            {
                get { return m_sFullName; }
            }
        }
    }
}
