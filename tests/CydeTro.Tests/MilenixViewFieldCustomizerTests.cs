/*
 * Checks that a scheduler whose configuration names the CydeTro customizer class loads that class,
 * and that the customizer adds no work-order view fields when no settings file is present.
 * InFolder runs each test in a fresh temp folder made current, and restores the old folder and
 * deletes the new one even if the test throws. LoadConfiguredCustomizer writes the encrypted
 * scheduler config into that folder and asks BaseDataAccess for the customizer it names.
 */
using System;
using System.IO;
using TormeVex.Security;
using Xunit;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;

namespace CydeTro.Tests
{
    /// <summary>The scheduler loads the view field customizer its configuration names.</summary>
    public class MilenixViewFieldCustomizerTests
    {
        private static ViewFieldCustomizer LoadConfiguredCustomizer(string folder)
        {
            new Encryption().Encrypt("<scheduler><config ViewFieldCustomizerAssembly=\"CydeTro\" ViewFieldCustomizerClass=\"CydeTro.MilenixViewFieldCustomizer\" /></scheduler>",
                Path.Combine(folder, "scheduler.config.enc"));
            BaseDataAccess dataAccess = new BaseDataAccess();
            // Initialize gets only a scheduler configuration over the temp folder, whose encrypted
            // config names the customizer's assembly and class; the other arguments are null or
            // empty.
            dataAccess.Initialize(null, null, null, Guid.Empty, new SchedulerConfiguration(folder, ""), null, null);
            return dataAccess.GetViewFieldCustomizer();
        }

        private static void InFolder(Action<string> test)
        {
            string folder = Path.Combine(Path.GetTempPath(), "milenix-" + Guid.NewGuid().ToString("N"));
            string current = Directory.GetCurrentDirectory();
            Directory.CreateDirectory(folder);
            try
            {
                // The customizer reads its settings file from the current folder.
                Directory.SetCurrentDirectory(folder);
                test(folder);
            }
            finally
            {
                Directory.SetCurrentDirectory(current);
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void WithoutItsSettingsFileTheConfiguredCustomizerAddsNoViewField()
        {
            InFolder(folder =>
            {
                ViewFieldCustomizer customizer = LoadConfiguredCustomizer(folder);

                Assert.IsType<MilenixViewFieldCustomizer>(customizer);
                // The folder holds only scheduler.config.enc, so the customizer finds no settings
                // file, and the test expects an empty field list for work orders.
                Assert.Empty(customizer.GetAdditionalViewFields(ViewTypes.WorkOrder));
            });
        }
    }
}
