// Stand-in for Xceed Zip (stubs/Xceed.Zip): a file on disk.
namespace Xceed.FileSystem
{
    public class DiskFile : AbstractFile
    {
        private readonly string m_sFullName;

        public DiskFile(string fullName)
        {
            m_sFullName = System.IO.Path.GetFullPath(fullName);
        }

        public override string FullName
        {
            get { return m_sFullName; }
        }
    }
}
