/*
 * Runs VBNETCompile end to end on a small VB.NET class and an MSBuild project fragment. Each test
 * first copies the assemblies that hold object, Uri and Microsoft.VisualBasic.Strings into a
 * folder beside the compiler's assembly. It then calls CompileAndSave into a new temp folder. One
 * test loads the library it builds and calls its method. The other two check that a compile error
 * or a reference that can't be resolved throws ApplicationException, with a message that names the
 * problem.
 */
using System;
using System.IO;
using System.Reflection;
using Xunit;

namespace ZALDETIA.CreateNewPK.Tests
{
    public class VBNETCompileTests
    {
        /// <summary>
        /// Only RootNamespace and two references are given, and RootNamespace is why the built
        /// class is found as PKSample.Pricing.
        /// </summary>
        private const string Project =
            "<Project xmlns=\"http://schemas.microsoft.com/developer/msbuild/2003\"><PropertyGroup><RootNamespace>PKSample</RootNamespace></PropertyGroup>" +
            "<ItemGroup><Reference Include=\"System\" /><Reference Include=\"Microsoft.VisualBasic\" /></ItemGroup></Project>";

        /// <summary>
        /// UnitedInches only adds its two arguments, so 30 and 40 give 70.
        /// </summary>
        private const string Code =
            "Public Class Pricing\n" +
            "    Public Function UnitedInches(ByVal Width As Single, ByVal Height As Single) As Single\n" +
            "        Return Width + Height\n" +
            "    End Function\n" +
            "End Class\n";

        /// <summary>
        /// The configurator's folder beside the editor (Configurators\PP\PP1, as the compiler names it)
        /// with the framework assemblies a PK source needs: the ones this run stands on.
        /// </summary>
        private static void ConfiguratorFolderWithTheFramework()
        {
            string folder = Path.Combine(Path.GetDirectoryName(typeof(VBNETCompile).Assembly.Location), @"Configurators\PP\PP1");
            Directory.CreateDirectory(folder);
            // Copying with overwrite set to true lets every test repeat this setup in the same
            // folder without failing on files already there.
            foreach (Assembly framework in new[] { typeof(object).Assembly, typeof(Uri).Assembly, typeof(Microsoft.VisualBasic.Strings).Assembly })
                File.Copy(framework.Location, Path.Combine(folder, Path.GetFileName(framework.Location)), true);
        }

        private static string OutputFolder()
        {
            // Each call gives a new, empty folder, so the broken-compile test can check that
            // nothing was left in it.
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            return folder;
        }

        [Fact]
        public void APKSourceIsCompiledIntoALibraryNamedForThePKVersion()
        {
            ConfiguratorFolderWithTheFramework();
            var compiler = new VBNETCompile(1020, false, true, true);

            string library = compiler.CompileAndSave(Code, Project, "PKSample", OutputFolder(), null, null, false);

            // The file name joins the given name and the constructor's version: PKSample and 1020
            // give PKSample_1020.dll.
            Assert.Equal("PKSample_1020.dll", Path.GetFileName(library));
            // Loading from the file's bytes instead of its path leaves the file unlocked.
            Type pricing = Assembly.Load(File.ReadAllBytes(library)).GetType("PKSample.Pricing");
            object result = pricing.GetMethod("UnitedInches").Invoke(Activator.CreateInstance(pricing), new object[] { 30F, 40F });
            Assert.Equal(70F, (float)result);
        }

        [Fact]
        public void ASourceThatDoesNotCompileIsRefusedWithItsError()
        {
            ConfiguratorFolderWithTheFramework();
            var compiler = new VBNETCompile(1020, false, true, true);

            string folder = OutputFolder();
            // Single has no Area member, so the compile fails on that line.
            var error = Assert.Throws<ApplicationException>(() => compiler.CompileAndSave(Code.Replace("Return Width + Height", "Return Width.Area"), Project, "PKBroken", folder, null, null, false));

            Assert.Contains("Area", error.Message);
            // A failed compile leaves no output file in its folder.
            Assert.Empty(Directory.GetFiles(folder));
        }

        [Fact]
        public void ACompileIsRefusedWhenAReferenceStandsInNoFolderItSearches()
        {
            ConfiguratorFolderWithTheFramework();
            var compiler = new VBNETCompile(1020, false, true, true);

            // PKMissing is in none of the folders that are searched, and the error names it with
            // .dll added.
            var error = Assert.Throws<ApplicationException>(() => compiler.CompileAndSave(Code, Project.Replace("Microsoft.VisualBasic", "PKMissing"), "PKSample", OutputFolder(), null, null, false));

            Assert.Contains("PKMissing.dll", error.Message);
        }
    }
}
