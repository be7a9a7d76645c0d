/*
 * Saves a PKDataCache holding two windows and one PK library to a temporary file and reads it back
 * through PKCacheMRUInformation. The test checks that the second window's ID, brand and number,
 * the library's class name and the empty grille kinds all survive.
 */
using System.IO;
using Xunit;

namespace WeltaRia.Tests
{
    /// <summary>The PK cache's use records as the PK test harness saves them on closing and the configurator's limited cache reads them back.</summary>
    public class PKDataCacheSaveTests
    {
        [Fact]
        public void SavedUseRecords_AreReadBackKindByKind()
        {
            var cache = new PKDataCache(PKCacheLogLevels.None);
            cache.AllCachedWindows.Add(new WindowCacheInfo(new CachedObjectMRU { ID = 12, BrandID = 5, MRUNumber = 40 }));
            cache.AllCachedWindows.Add(new WindowCacheInfo(new CachedObjectMRU { ID = 13, BrandID = 6, MRUNumber = 41 }));
            cache.AllCachedPKLibraries.Add(new PKLibraryCacheInfo(new CachedObjectMRU { ID = 200, BrandID = 5, MRUNumber = 9, ClassName = "CSSharedFunctions" }));
            string path = Path.GetTempFileName();
            try
            {
                cache.Save(path);

                var info = new PKCacheMRUInformation();
                // With null as the exclusion list, the windows and the library both come back.
                info.LoadBinarySerializationFromFile(path, null);

                Assert.Equal(2, info.WindowMRUInfo.Count);
                Assert.Equal(13, info.WindowMRUInfo[1].ID);
                Assert.Equal(6, info.WindowMRUInfo[1].BrandID);
                Assert.Equal(41, info.WindowMRUInfo[1].MRUNumber);
                Assert.Empty(info.GrilleAppMRUInfo);
                Assert.Empty(info.GrillePatternMRUInfo);
                Assert.Equal("CSSharedFunctions", info.PKLibraryMRUInfo[0].ClassName);
            }
            finally
            {
                // The temporary file is removed even when an assertion fails.
                File.Delete(path);
            }
        }
    }
}
