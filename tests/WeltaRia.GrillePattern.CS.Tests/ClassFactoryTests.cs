/*
 * Loads grille patterns through the TelvoTia class factory from the bin folder four levels above
 * the test's base directory. It checks that each listed pattern number yields a clsGrillePattern
 * whose full type name is WeltaRia.GrillePattern.GP followed by that number.
 */
using System;
using System.IO;
using WeltaRia;
using Xunit;

namespace WeltaRia.GrillePattern.CS.Tests
{
    public class ClassFactoryTests
    {
        /// <summary>The build's output folder (bin/ at the repository root), as an installed client folder.</summary>
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        [Fact]
        public void LoadsTheCSharpPatternsFromTheBuildOutputByPatternNumber()
        {
            TelvoTia factory = new TelvoTia();
            factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);

            // Only these numbers are checked; 6 through 9 and 14 are not in the list.
            foreach (string number in new[] { "1", "2", "3", "4", "5", "10", "11", "12", "13", "15" })
            {
                object pattern = factory.GetObject("grillepattern", number, "", 0);
                Assert.IsAssignableFrom<clsGrillePattern>(pattern);
                Assert.Equal("WeltaRia.GrillePattern.GP" + number, pattern.GetType().FullName);
            }
        }
    }
}
