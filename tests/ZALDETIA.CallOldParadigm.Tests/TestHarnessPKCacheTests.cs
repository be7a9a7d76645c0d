/*
 * Checks that the PK data cache of a configurator made the way the test harness makes it holds the
 * window classes named in the PK's DLL list. The built brand's pk101 folder is renamed pk-1 to
 * match PKVersion -1, and a one-entry list is written into it. The cache generated from the
 * configurator must then key its window classes by 12 alone.
 */
using System;
using System.IO;
using System.Reflection;
using TormeVex;
using WeltaRia;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class TestHarnessPKCacheTests
    {
        [Fact]
        public void TheLivePKsCacheHoldsTheClassesItsDLLListNames()
        {
            string folder = Path.Combine(Path.GetTempPath(), "callconfigurator" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            string pkRoot = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PK101");
            try
            {
                typeof(CallConfiguratorTests).GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { folder, pkRoot });
                // The brand as the test harness runs its live PK (version -1, in its pk-1 folder), whose DLL list names its window.
                Directory.Move(Path.Combine(pkRoot, "pk101"), Path.Combine(pkRoot, "pk-1"));
                // Written with BinaryWriter: an int entry count of 1, then one entry made of the
                // type, 12, 0, two length-prefixed strings and -1.
                using (BinaryWriter list = new BinaryWriter(File.Create(Path.Combine(pkRoot, "pk-1", "PK_DLLList_0.dat"))))
                {
                    list.Write(1);
                    list.Write((int)PKDLLTypes.Window); list.Write(12); list.Write(0); list.Write("W12.dll"); list.Write("W12.dll"); list.Write(-1);
                }
                // The configurator as the harness makes it for its live PK, whose PK cache it then generates.
                PKToolsConfig toolsConfig = new PKToolsConfig(PKToolsConfig.PKTools.PKTestHarness);
                PreloadedUserClientQuote preloaded = new PreloadedUserClientQuote();
                preloaded.Load(toolsConfig, null, null, new ZALDETIA.User.clsUser { UserID = Guid.NewGuid() }, Guid.Empty, null, DateTime.Today, null, null);
                // WorkingPath is pkRoot, so the configurator finds its PK under the renamed pk-1
                // folder.
                ConfiguratorStructPP version = new ConfiguratorStructPP { PKVersion = -1, WorkingPath = pkRoot, PKVersionXML = "" };
                IConfigurator configurator = UnitTestHelperRoutines.CreateConfigurator(ConfiguratorDataAccessModes.Local, toolsConfig, null, version, 0, preloaded,
                    true, null, CompiledPKDLLTypes.VBNET, null, null, true, true, true, true, DateTime.MinValue, DateTime.MinValue, PKDataMethods.Unknown, null, false, null, false, default(WebConfiguratorContext));
                // The MRU file path lies in the temp folder, so the finally block removes it.
                PKDataCache cache = (PKDataCache)((IConfiguratorNoDomain)configurator).GetPKDataCache(Path.Combine(folder, "PKCacheMRU.dat"));
                // 12 is the number written in the list entry; no other window class may appear.
                Assert.Equal(new[] { 12 }, cache.BrandCache[0].WindowCacheClass.Keys);
            }
            finally
            {
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
                if (Directory.Exists(pkRoot)) Directory.Delete(pkRoot, true);
            }
        }
    }
}
