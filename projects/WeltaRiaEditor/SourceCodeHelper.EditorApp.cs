using TormeVex.Brands;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The constructor the editor's app object and CompileVBNETPK call: the brand's PK
    /// database, whether the PK history database is used, and the program and user files folders,
    /// kept for the members that read them (none in the given code yet).
    /// </summary>
    public partial class SourceCodeHelper
    {
        private readonly string m_sPPlusConnectionString;
        private readonly Brand m_oBrand;
        private readonly bool m_bUsePKHistoryDatabase;
        private readonly string m_sApplicationPath;
        private readonly string m_sUserFilesPath;

        public SourceCodeHelper() { }

        public SourceCodeHelper(string PPlusConnectionString, Brand brand, bool usePKHistoryDatabase, string applicationPath, string userFilesPath)
        {
            m_sPPlusConnectionString = PPlusConnectionString;
            m_oBrand = brand;
            m_bUsePKHistoryDatabase = usePKHistoryDatabase;
            m_sApplicationPath = applicationPath;
            m_sUserFilesPath = userFilesPath;
        }
    }
}
