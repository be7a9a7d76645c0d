/*
 * Tests the units step's windowset search and the settings-backed numbers exposed by the
 * TormeVex.Constants type. The search filters windowsets with a name pattern in which * stands for
 * any text, ignores case, and lists the matches by WSID. The settings test writes a configuration
 * file to a temp folder, sets the static Configuration to it by reflection, and reads two
 * properties. The numeric setting comes back as a number, and the non-numeric one throws an
 * InvalidOperationException that names the setting.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using TormeVex;
using ValmeVo.ViewModels;
using ValmeVoTypes;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ValmeVo.Tests
{
    /// <summary>
    /// The units step's plain code. The wizard itself loads the units step as it starts, and its
    /// loading names WPF's MessageBox, which Mono lacks: neither the wizard nor the step's loading
    /// runs here.
    /// </summary>
    public class BidSheetUnitsStepTests
    {
        [Fact]
        public void UnitsStepListsTheWindowsetsThatMatchTheSearchInWSIDOrder()
        {
            var units = new BidSheetUnitsStepViewModel(new BidSheet(null, Guid.NewGuid(), new ConfiguratorStruct()));
            // The windowsets are added out of WSID order, so the sorting of the results can be
            // seen.
            units.Windowsets.AddRange(new[] { new BidSheetWindowset { WSID = 3, Name = "Double Hung", BrandID = 7 }, new BidSheetWindowset { WSID = 1, Name = "Single Hung", BrandID = 7 }, new BidSheetWindowset { WSID = 2, Name = "Casement", BrandID = 8 } });

            // *hung matches both Hung names despite their capital H, and the results come back as
            // WSIDs 1 and 3.
            units.WindowsetNameForSearching = "*hung";
            units.SearchCommand.Execute(null);
            Assert.Equal(new[] { 1, 3 }, units.WindowsetsToDisplay.Select(w => w.WSID));
            units.WindowsetNameForSearching = "case*";
            units.SearchCommand.Execute(null);
            Assert.Equal(new[] { 2 }, units.WindowsetsToDisplay.Select(w => w.WSID));
            // Emptied after a search, the box lists all again.
            units.WindowsetNameForSearching = "";
            Assert.True(units.CanSearch);
            units.SearchCommand.Execute(null);
            Assert.Equal(new[] { 1, 2, 3 }, units.WindowsetsToDisplay.Select(w => w.WSID));
            // Searching selects no windowset, and the step still may not advance.
            Assert.False(units.IsValidToAdvance());
        }

        [Fact]
        public void TheStepsNumbersAreReadFromSettingsAndAnUnsetOneFailsNamingIt()
        {
            string folder = Path.Combine(Path.GetTempPath(), "valmevo" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            // Constants is looked up by name in the step's assembly and read by reflection.
            Type constants = typeof(BidSheetUnitsStepViewModel).Assembly.GetType("TormeVex.Constants");
            PropertyInfo configuration = constants.GetProperty("Configuration");
            // Returns a static property's value or, when its getter throws, the exception
            // unwrapped from the TargetInvocationException that reflection raises.
            object Number(string name)
            {
                try
                {
                    return constants.GetProperty(name).GetValue(null);
                }
                catch (TargetInvocationException e)
                {
                    return e.InnerException;
                }
            }
            try
            {
                File.WriteAllText(folder + clsApplicationConfiguration.IPConfigFileName, "<config><settings BidSheetGenericPKLibraryID=\"3\" BidSheetClientDUNSNumberField=\"x\" /></config>");
                // Configuration is static, so this sets the settings that every Constants property
                // reads.
                configuration.SetValue(null, new clsApplicationConfiguration(folder));
                // The setting "3" comes back boxed as the int 3.
                Assert.Equal(3, Number("EXTAPPPK_GENERICLIBRARY"));
                // A value that is no number leaves the setting unset.
                var error = Assert.IsType<InvalidOperationException>(Number("EXTRAFIELDCLIENTSDUNSNUMBER"));
                Assert.Contains("BidSheetClientDUNSNumberField", error.Message);
            }
            finally
            {
                // Resetting the static Configuration keeps this folder's settings from reaching
                // other tests.
                configuration.SetValue(null, null);
                Directory.Delete(folder, true);
            }
        }
    }
}
