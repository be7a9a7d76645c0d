/*
 * Exercises TelvoTia, whose GetObject creates classes from PK DLLs compiled at test time and found
 * through PKDLLInfoByVersion entries or by file name. Each test instance works in its own temp
 * folder: cfg is the configurator path, where Install places versioned DLLs under PK5, an optional
 * brand folder and a type folder, and base is the working path. Dispose deletes the whole folder.
 * Compile builds source against the assembly holding AVSAPKLibrary and fails the test on any
 * compile error. NewFactory calls Initialize; the tests cover name resolution, brand folders,
 * missing DLLs and types, private-path loading, and the PK cache built by GeneratePKCache and
 * served by a later factory.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.CSharp;
using TormeVex;
using TormeVex.Brands;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

/// <summary>
/// The PK class factory (TelvoTia) over PK DLLs that each test compiles into its own folders: the
/// configurator folder with PK5\... for versioned DLLs, the working folder for unversioned ones.
/// Versioned file names carry the test's own suffix, so that no two tests load the same assembly.
/// </summary>
public class ClassFactoryTests : IDisposable
{
    /// <summary>
    /// The first eight hex digits of a new GUID; they name the temp folder.
    /// </summary>
    private readonly string m_sId = Guid.NewGuid().ToString("N").Substring(0, 8);
    private readonly string m_sDir;
    private readonly string m_sConfiguratorPath;
    private readonly string m_sBasePath;

    public ClassFactoryTests()
    {
        m_sDir = Path.Combine(Path.GetTempPath(), "ClassFactoryTests" + m_sId);
        m_sConfiguratorPath = Path.Combine(m_sDir, "cfg");
        m_sBasePath = Path.Combine(m_sDir, "base");
        // Only base is created up front. cfg folders appear when Install compiles into them, so a
        // test that installs nothing has no configurator folder.
        Directory.CreateDirectory(m_sBasePath);
    }

    public void Dispose()
    {
        Directory.Delete(m_sDir, true);
    }

    private PKDLLInfoByVersion Info(PKDLLTypes eType, int iID, string sBaseDLLName, int iBrandID = 0)
    {
        // DLLPKVersion 5 matches the PK5 folder and NewFactory's default iPKVersion; for example,
        // W12.dll becomes W12_ followed by the ID and .dll.
        return new PKDLLInfoByVersion
        {
            PKDLLType = eType,
            ID = iID,
            BrandID = iBrandID,
            BaseDLLName = sBaseDLLName,
            VersionedDLLName = Path.GetFileNameWithoutExtension(sBaseDLLName) + "_" + m_sId + ".dll",
            DLLPKVersion = 5
        };
    }

    /// <summary>Compiles the source into the versioned file of the entry, where the factory looks for it.</summary>
    private void Install(PKDLLInfoByVersion oInfo, string sWithin, string sSource, string sBrandFolder = "")
    {
        // The path is cfg, PK5, brand, type folder, file; an empty brand folder is ignored by
        // Path.Combine.
        Compile(Path.Combine(m_sConfiguratorPath, "PK5", sBrandFolder, sWithin, oInfo.VersionedDLLName), sSource);
    }

    private static void Compile(string sPath, string sSource)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(sPath));
        // The output references only the assembly that defines AVSAPKLibrary, so PK library
        // sources can derive from it.
        CompilerParameters oParameters = new CompilerParameters(new[] { typeof(AVSAPKLibrary).Assembly.Location }, sPath);
        CompilerResults oResults = new CSharpCodeProvider().CompileAssemblyFromSource(oParameters, sSource);
        // The compiler errors are joined into the assert message so a failed compile shows them.
        Assert.False(oResults.Errors.HasErrors, string.Join("\n", oResults.Errors.Cast<CompilerError>()));
    }

    /// <summary>A factory over the test's folders; with a cache, over an empty configurator folder, so that only the cache serves.</summary>
    private TelvoTia NewFactory(PKDLLInfoByVersionList lstInfo, int iPKVersion = 5, object oCache = null, BrandList lstBrands = null,
        CompiledPKDLLTypes eCompiled = CompiledPKDLLTypes.VBNET)
    {
        TelvoTia oFactory = new TelvoTia();
        // With a cache, the configurator path is base, which has no PK5 tree, so any object must
        // come from the cache. The compiled type is passed as its int value.
        oFactory.Initialize(false, null, m_sBasePath, "Company", oCache == null ? m_sConfiguratorPath : m_sBasePath, lstInfo, (int)eCompiled, oCache, lstBrands,
            iPKVersion, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
        return oFactory;
    }

    private const string Window12 = "namespace WeltaRia.LoadedWindows { public class WID12 { } }";
    /// <summary>
    /// Special derives from Pricing and so only indirectly from AVSAPKLibrary; the cache test uses
    /// this difference.
    /// </summary>
    private const string PKLibrary3 = "namespace WeltaRia.PKLibrary { public class Pricing : WeltaRia.AVSAPKLibrary { } public class Special : Pricing { } }";

    [Fact]
    public void GetObjectCreatesTheScriptClassFromTheVersionedDLL()
    {
        // Install receives the type folders w, p and wrap for these entries.
        PKDLLInfoByVersionList lstInfo = new PKDLLInfoByVersionList { Info(PKDLLTypes.Window, 12, "W12.dll"), Info(PKDLLTypes.Parametric, 0, "PDoor.dll"),
            Info(PKDLLTypes.Wrap, 7, "WRAP7.dll") };
        Install(lstInfo[0], "w", Window12);
        Install(lstInfo[1], "p", "namespace WeltaRia.Parametrics { public class Slab { } }");
        Install(lstInfo[2], "wrap", "namespace WeltaRia.Wrapping { public class WRAP7 { } }");
        TelvoTia oFactory = NewFactory(lstInfo);

        // The type name is matched regardless of case ("Window" here, "window" elsewhere), and the
        // class name is WID plus the ID.
        Assert.Equal("WeltaRia.LoadedWindows.WID12", oFactory.GetObject("Window", "12", "moniker", 0).GetType().FullName);
        // The parametric DLL is named after the moniker's last part, the class after the ID.
        Assert.Equal("WeltaRia.Parametrics.Slab", oFactory.GetObject("parametric", "Slab", "doors/Door", 0).GetType().FullName);
        // mullwindowgroup with ID 7 resolves to the wrap entry.
        Assert.Equal("WeltaRia.Wrapping.WRAP7", oFactory.GetObject("mullwindowgroup", "7", 0).GetType().FullName);
        // A door request with no door entry gives null rather than an exception.
        Assert.Null(oFactory.GetObject("door", "12", "moniker", 0));
    }

    [Fact]
    public void NGENCompliantLoadingFindsTheAssemblyOnThePrivateBinPath()
    {
        PKDLLInfoByVersionList lstInfo = new PKDLLInfoByVersionList { Info(PKDLLTypes.Window, 12, "W12.dll") };
        // A folder name relative to the app's base directory, passed as the private bin path with
        // the following flag set to true.
        string sPrivatePath = "ClassFactoryTests" + m_sId;
        TelvoTia oFactory = new TelvoTia();
        oFactory.Initialize(false, null, m_sBasePath, "Company", m_sConfiguratorPath, lstInfo, (int)CompiledPKDLLTypes.VBNET, null, null,
            5, false, false, sPrivatePath, true, false, PKCacheLogLevels.None, false);
        // The DLL is compiled under the probed path, not cfg, so it can only be found through the
        // private bin path.
        string sProbed = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sPrivatePath);
        try
        {
            Compile(Path.Combine(sProbed, "PK5", "w", lstInfo[0].VersionedDLLName), Window12);
            Assert.Equal("WeltaRia.LoadedWindows.WID12", oFactory.GetObject("window", "12", "", 0).GetType().FullName);
        }
        finally
        {
            // The probed folder lies outside m_sDir, so Dispose would not remove it.
            Directory.Delete(sProbed, true);
        }
    }

    [Fact]
    public void ABrandsDLLsComeFromItsFolderAndAnUnknownBrandUsesTheUnbrandedOnes()
    {
        // Both entries are window 12; the second belongs to brand 7 and is installed under that
        // brand's folder.
        PKDLLInfoByVersionList lstInfo = new PKDLLInfoByVersionList { Info(PKDLLTypes.Window, 12, "W12.dll"), Info(PKDLLTypes.Window, 12, "Acme.W12.dll", 7) };
        Install(lstInfo[0], "w", Window12);
        Install(lstInfo[1], "w", Window12, "Acme");
        // The brand list maps ID 7 to the folder name used at install.
        BrandList lstBrands = new BrandList { new Brand { BrandID = 7, BackendName = "Acme" } };
        TelvoTia oFactory = NewFactory(lstInfo, lstBrands: lstBrands);

        // Brand 7 loads from its brand folder; brand 9 has no list entry and gets the unbranded
        // DLL.
        Assert.Contains("Acme", oFactory.GetObject("window", "12", "", 7).GetType().Assembly.Location);
        Assert.DoesNotContain("Acme", oFactory.GetObject("window", "12", "", 9).GetType().Assembly.Location);
    }

    [Fact]
    public void AMissingDLLIsReportedAndAWindowGroupsFailureIsHandedBack()
    {
        // Neither DLL is installed.
        PKDLLInfoByVersionList lstInfo = new PKDLLInfoByVersionList { Info(PKDLLTypes.Window, 12, "W12.dll"), Info(PKDLLTypes.WindowGroup, 0, "WindowGroup.dll") };
        TelvoTia oFactory = NewFactory(lstInfo);

        // Window 13 has no entry, and the message names the base DLL name built from W and the ID.
        Exception oNoVersion = Assert.Throws<Exception>(() => oFactory.GetObject("window", "13", "", 0));
        Assert.Equal("ERROR - unable to find version information for W13.dll", oNoVersion.Message);
        // Window 12 has an entry but no file.
        Assert.Throws<FileNotFoundException>(() => oFactory.GetObject("window", "12", "", 0));

        Exception oFailed;
        // For the window group, the failure comes back through the out parameter with a null
        // result instead of being thrown.
        Assert.Null(oFactory.GetObject("windowgroup", 0, out oFailed));
        Assert.IsType<FileNotFoundException>(oFailed);

        // The file now exists but defines WID13, so looking up WID12 fails with an
        // ApplicationException.
        Install(lstInfo[0], "w", "namespace WeltaRia.LoadedWindows { public class WID13 { } }");
        Assert.StartsWith("Failed to find type WeltaRia.LoadedWindows.WID12 in assembly",
            Assert.Throws<ApplicationException>(() => oFactory.GetObject("window", "12", "", 0)).Message);
    }

    [Fact]
    public void UnversionedTestOutputIsFoundByTheStemOfItsName()
    {
        // The DLL sits under base\w as W12, a dot, the ID and .dll; no version list is given, and
        // the PK version is -1.
        Compile(Path.Combine(m_sBasePath, "w", "W12." + m_sId + ".dll"), Window12);
        TelvoTia oFactory = NewFactory(null, -1);

        Assert.Equal("WeltaRia.LoadedWindows.WID12", oFactory.GetObject("window", "12", "", 0).GetType().FullName);
        // Window 13 has no file, so the unversioned lookup reports a missing DLL.
        Assert.StartsWith("ERROR - unable to find DLL", Assert.Throws<Exception>(() => oFactory.GetObject("window", "13", "", 0)).Message);
    }

    [Fact]
    public void OnlyVBNETCompiledPackagesAreLoaded()
    {
        // Release is a compiled type other than VBNET, so GetObject for common fails with
        // NotSupportedException.
        TelvoTia oFactory = NewFactory(new PKDLLInfoByVersionList(), eCompiled: CompiledPKDLLTypes.Release);

        Assert.Contains("Visual Studio for Applications", Assert.Throws<NotSupportedException>(() => oFactory.GetObject("common", 0)).Message);
    }

    [Fact]
    public void GeneratePKCacheLoadsEachDLLOnceAndTheFactoryServesFromIt()
    {
        // The wrap and window group DLLs are listed but never installed.
        PKDLLInfoByVersionList lstInfo = new PKDLLInfoByVersionList { Info(PKDLLTypes.Window, 12, "W12.dll"), Info(PKDLLTypes.WindowSet, 4, "WS4.dll"),
            Info(PKDLLTypes.PKLibrary, 3, "PK3.dll"), Info(PKDLLTypes.Common, 0, "Common.dll"), Info(PKDLLTypes.Wrap, 7, "WRAP7.dll"),
            Info(PKDLLTypes.WindowGroup, 0, "WindowGroup.dll") };
        Install(lstInfo[0], "w", Window12);
        Install(lstInfo[1], "ws", "namespace WeltaRia.LoadedWindowSets { public class WSID4 { } }");
        Install(lstInfo[2], "library", PKLibrary3);
        Install(lstInfo[3], "common", "namespace WeltaRia.Common { public class Common { } }");

        // The wrap DLL is excluded, and the missing window group DLL does not stop the cache.
        PKDataCache oCache = (PKDataCache)NewFactory(lstInfo).GeneratePKCache(new List<PKDLLTypes> { PKDLLTypes.Wrap }, null, null, null, false);
        // Brand 0 holds the unbranded entries.
        PKCachedData oBrand = oCache.BrandCache[0];
        Assert.NotNull(oBrand.WindowCacheClass[12].Assembly);
        // Window set assemblies are keyed by base DLL name.
        Assert.Equal(new[] { "WS4.dll" }, oBrand.WindowsetCacheAssembly.Keys);
        Assert.Empty(oBrand.WrappingCacheAssembly);
        Assert.Null(oBrand.WindowGroupAssembly);
        // Only the classes that derive directly from AVSAPKLibrary are registered.
        Assert.Equal(new[] { "Pricing" }, oBrand.PKLibraryCacheClass[3].Keys);

        // This factory's configurator path holds no DLLs, so these objects come from the cache.
        TelvoTia oFactory = NewFactory(lstInfo, oCache: oCache);
        Assert.Equal("WeltaRia.LoadedWindows.WID12", oFactory.GetObject("window", "12", "", 0).GetType().FullName);
        Assert.Equal("WeltaRia.LoadedWindowSets.WSID4", oFactory.GetObject("windowset", "4", "", 0).GetType().FullName);
        // Special is created through library 3 even though only Pricing was registered.
        Assert.Equal("WeltaRia.PKLibrary.Special", oFactory.GetObject("pklibrary", "3", "Special", 0).GetType().FullName);
        Assert.Equal("WeltaRia.Common.Common", oFactory.GetObject("common", 0).GetType().FullName);
        // A clone gets no cache, so it loads from the files, which are not there.
        Assert.Throws<FileNotFoundException>(() => ((TelvoTia)oFactory.Clone()).GetObject("window", "12", "", 0));
    }

    [Fact]
    public void ALimitedCacheLoadsOnlyTheMostRecentlyUsedObjectsThatTheVersionHolds()
    {
        // The configuration in m_sDir limits the cache to one window and one PK library class.
        File.WriteAllText(Path.Combine(m_sDir, clsApplicationConfiguration.IPConfigFileName),
            "<config><settings PKCacheWindowLimit=\"1\" PKCachePKLibraryLimit=\"1\" /></config>");
        clsApplicationConfiguration oAppConfig = new clsApplicationConfiguration(m_sDir);
        PKDLLInfoByVersionList lstInfo = new PKDLLInfoByVersionList { Info(PKDLLTypes.Window, 12, "W12.dll"), Info(PKDLLTypes.Window, 13, "W13.dll"),
            Info(PKDLLTypes.PKLibrary, 3, "PK3.dll") };
        Install(lstInfo[0], "w", Window12);
        Install(lstInfo[1], "w", "namespace WeltaRia.LoadedWindows { public class WID13 { } }");
        Install(lstInfo[2], "library", PKLibrary3);
        PKCacheMRUInformation oMRU = new PKCacheMRUInformation();
        // MRU numbers: window 12 at 5, 13 at 9, 14 at 10, and brand 7's window 12 at 11; the
        // higher number is the more recent use.
        oMRU.WindowMRUInfo.AddRange(new[] { new CachedObjectMRU { ID = 12, MRUNumber = 5 }, new CachedObjectMRU { ID = 13, MRUNumber = 9 },
            new CachedObjectMRU { ID = 14, MRUNumber = 10 }, new CachedObjectMRU { ID = 12, BrandID = 7, MRUNumber = 11 } });
        oMRU.PKLibraryMRUInfo.Add(new CachedObjectMRU { ID = 3, ClassName = "Pricing", MRUNumber = 2 });

        // The configuration and MRU information are passed in, and no DLL type is excluded.
        PKDataCache oCache = (PKDataCache)NewFactory(lstInfo).GeneratePKCache(new List<PKDLLTypes>(), null, oAppConfig, oMRU, true);

        // Window 14 is not in this version and brand 7 is not cached; of 12 and 13, 13 was used last.
        WindowCacheInfo oWindow = oCache.BrandCache[0].WindowCacheClass.Values.Single();
        Assert.Equal(13, oWindow.ID);
        Assert.Equal(9, oWindow.MRUNumber);
        Assert.NotNull(oWindow.Assembly);
        // AllCachedWindows holds that same single entry.
        Assert.Equal(new[] { oWindow }, oCache.AllCachedWindows);

        TelvoTia oFactory = NewFactory(lstInfo, oCache: oCache);
        // Pricing, the one library class in the MRU list, is served from the cache.
        Assert.Equal("WeltaRia.PKLibrary.Pricing", oFactory.GetObject("pklibrary", "3", "Pricing", 0).GetType().FullName);
        // Window 12 was left out of the cache and has no file under base, so it is not found.
        Assert.Throws<FileNotFoundException>(() => oFactory.GetObject("window", "12", "", 0));
    }
}
