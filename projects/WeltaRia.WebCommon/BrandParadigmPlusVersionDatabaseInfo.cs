using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// The branded database entries of one brand's version, as a flat list (web service) or
    /// keyed by the entries' own key fields (local).
    /// </summary>
    public class BrandParadigmPlusVersionDatabaseInfo
    {
        public BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionDatabaseInfoContext context)
        {
            Context = context;
            DatabaseInfosFlat = new List<BrandedParadigmPlusDatabaseInfo>();
            DatabaseInfos = new Dictionary<BrandedParadigmPlusDatabaseInfo, BrandedParadigmPlusDatabaseInfo>();
        }

        public BrandParadigmPlusVersionDatabaseInfoContext Context { get; private set; }

        public List<BrandedParadigmPlusDatabaseInfo> DatabaseInfosFlat { get; private set; }

        public Dictionary<BrandedParadigmPlusDatabaseInfo, BrandedParadigmPlusDatabaseInfo> DatabaseInfos { get; private set; }
    }
}
