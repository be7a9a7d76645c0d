/*
 * Checks the MRU records that a limited PK cache uses. PKCacheMRUInformation reads a binary file
 * kind by kind with some kinds excluded, and PKDataCache purges records that were never loaded
 * before it renumbers.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using TormeVex;
using WeltaRia;
using Xunit;

namespace WeltaRia.Tests
{
    /// <summary>The PK cache's use records as the configurator builds a limited cache: read from the MRU file, purged and numbered.</summary>
    public class PKCacheMRUTests
    {
        [Fact]
        public void MRUFile_IsReadKindByKind_SkippingExcludedKinds()
        {
            string path = Path.GetTempFileName();
            try
            {
                using (var writer = new BinaryWriter(File.Create(path)))
                {
                    // For each kind in turn, the file holds a record count and then that many
                    // records of ID, brand, MRU number and a length-prefixed class name. The kinds
                    // here are windows (2), grille apps (1), grille patterns (0) and PK libraries
                    // (1).
                    writer.Write(2);
                    writer.Write(12); writer.Write(5); writer.Write(40); writer.Write("");
                    writer.Write(13); writer.Write(0); writer.Write(41); writer.Write("");
                    writer.Write(1);
                    writer.Write(7); writer.Write(5); writer.Write(3); writer.Write("");
                    writer.Write(0);
                    writer.Write(1);
                    writer.Write(200); writer.Write(5); writer.Write(9); writer.Write("CSSharedFunctions");
                }

                var info = new PKCacheMRUInformation();
                // Excluding GrilleApp drops its record but still reads past it, since the PK
                // library record after it comes back intact.
                info.LoadBinarySerializationFromFile(path, new List<PKDLLTypes> { PKDLLTypes.GrilleApp });

                Assert.Equal(2, info.WindowMRUInfo.Count);
                Assert.Equal(41, info.WindowMRUInfo[1].MRUNumber);
                // Only the first window has brand 5; the second has brand 0.
                Assert.Single(info.WindowMRUInfo.GetListByBrand(5));
                Assert.Empty(info.GrilleAppMRUInfo);
                Assert.Empty(info.GrillePatternMRUInfo);
                Assert.Equal("CSSharedFunctions", info.PKLibraryMRUInfo[0].ClassName);
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void UnusedRecordsArePurged_ThenEachKindNumbersOnFromItsHighest()
        {
            var cache = new PKDataCache(PKCacheLogLevels.None);
            Assembly loaded = typeof(PKCacheMRUTests).Assembly;
            cache.AllCachedWindows.Add(new WindowCacheInfo(null, loaded, 7, 1, 5));
            // This entry comes only from an MRU record with number 30 and no loaded assembly, and
            // it is also registered under brand 5.
            var neverLoaded = new WindowCacheInfo(new CachedObjectMRU { ID = 2, BrandID = 5, MRUNumber = 30 });
            cache.AllCachedWindows.Add(neverLoaded);
            cache.BrandCache[5] = new PKCachedData();
            cache.BrandCache[5].WindowCacheClass[2] = neverLoaded;

            cache.PurgeUnUsedMRURecords();
            cache.CalculateMRUNumbers();

            Assert.Single(cache.AllCachedWindows);
            Assert.Empty(cache.BrandCache[5].WindowCacheClass);
            // The window counter is 8, not 31, so the purged record's 30 is not counted; with no
            // grille apps, that counter stays at 0.
            Assert.Equal(8, cache.CurrentWindowMRUNumber);
            Assert.Equal(0, cache.CurrentGrilleAppMRUNumber);
        }
    }
}
