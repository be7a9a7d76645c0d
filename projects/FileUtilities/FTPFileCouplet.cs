/*
 * Holds a file name and its size as a mutable pair; the parameterless constructor starts with an
 * empty name and a size of -1, while the other stores both values as given.
 */
namespace ZALDETIA.EvlaRa
{
    public class FTPFileCouplet
    {
        private string m_sFileName;
        private long m_lFileSize;

        public FTPFileCouplet()
        {
            m_sFileName = string.Empty;
            m_lFileSize = -1;
        }

        public FTPFileCouplet(string FileName, long FileSize)
        {
            m_sFileName = FileName;
            m_lFileSize = FileSize;
        }

        public string FileName
        {
            get { return m_sFileName; }
            set { m_sFileName = value; }
        }

        public long FileSize
        {
            get { return m_lFileSize; }
            set { m_lFileSize = value; }
        }
    }
}
