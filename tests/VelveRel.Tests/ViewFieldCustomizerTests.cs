using System;
using System.IO;
using TormeVex.Security;
using Xunit;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;

namespace VelveRel.Tests
{
    /// <summary>The scheduler loads VelveRel's plug-ins by the names its configuration gives.</summary>
    public class ViewFieldCustomizerTests
    {
        private static void InFolder(Action<SchedulerConfiguration> test)
        {
            string folder = Path.Combine(Path.GetTempPath(), "velverel-" + Guid.NewGuid().ToString("N"));
            string current = Directory.GetCurrentDirectory();
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config ProgrammingPointAssembly=\"VelveRel\" ProgrammingPointClass=\"VelveRel.CalnovioProgrammingPoints\""
                    + " ViewFieldCustomizerAssembly=\"VelveRel\" ViewFieldCustomizerClass=\"VelveRel.MilenixViewFieldCustomizer\" /></scheduler>",
                    Path.Combine(folder, "scheduler.config.enc"));
                // The customizer reads its settings file from the current folder.
                Directory.SetCurrentDirectory(folder);
                test(new SchedulerConfiguration(folder, ""));
            }
            finally
            {
                Directory.SetCurrentDirectory(current);
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void WithoutTheMilenixSettingsTheConfiguredCustomizerAddsNoViewField()
        {
            InFolder(config =>
            {
                BaseDataAccess dataAccess = new BaseDataAccess();
                dataAccess.Initialize(null, null, null, Guid.Empty, config, null, null);
                ViewFieldCustomizer customizer = dataAccess.GetViewFieldCustomizer();

                Assert.IsType<MilenixViewFieldCustomizer>(customizer);
                Assert.Empty(customizer.GetAdditionalViewFields(ViewTypes.WorkOrder));
            });
        }

        [Fact]
        public void TheSchedulersStartLoadsTheConfiguredProgrammingPointsAndRunsTheirLoginStep()
        {
            InFolder(config =>
            {
                ACalnovioProgrammingPoints.Initialize(config);

                Assert.IsType<CalnovioProgrammingPoints>(ACalnovioProgrammingPoints.Instance);
                ACalnovioProgrammingPoints.Instance.AlternateCalnovioLoginProcess(new AlternateMPLoginProcessData(new[] { "planner", "secret" }));
            });
        }
    }
}
