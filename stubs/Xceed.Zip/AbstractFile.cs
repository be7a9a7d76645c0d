// Stand-in for Xceed Zip (stubs/Xceed.Zip): a file on disk or inside an archive.
namespace Xceed.FileSystem
{
    public abstract class AbstractFile
    {
        /// <summary>Full path of the file: on disk, or within its archive.</summary>
        public abstract string FullName { get; }
    }
}
