/*
 * Loads VelveRel's view field customizer and programming points the way the scheduler does, from
 * an encrypted configuration naming their assembly and class. InFolder writes that configuration,
 * and optionally encrypted Milenix settings, into a fresh temporary folder and makes it the
 * current directory. It runs the check against a SchedulerConfiguration on that folder, then
 * restores the directory and deletes the folder. Customizer obtains the customizer from a
 * BaseDataAccess given only that configuration. MessageBoxCloser.Run's result is compared with the
 * text of the message the call shows, or with null when none is expected.
 */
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
        private static void InFolder(Action<SchedulerConfiguration> test, string milenixSettings = null)
        {
            // A new GUID per call keeps each run's folder separate from any other.
            string folder = Path.Combine(Path.GetTempPath(), "velverel-" + Guid.NewGuid().ToString("N"));
            // The current directory is saved so the finally block can restore it before deleting
            // the folder, which is then no longer the current directory.
            string current = Directory.GetCurrentDirectory();
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config ProgrammingPointAssembly=\"VelveRel\" ProgrammingPointClass=\"VelveRel.CalnovioProgrammingPoints\""
                    + " ViewFieldCustomizerAssembly=\"VelveRel\" ViewFieldCustomizerClass=\"VelveRel.MilenixViewFieldCustomizer\" /></scheduler>",
                    Path.Combine(folder, "scheduler.config.enc"));
                // The Milenix settings file is written only when settings are passed; the first
                // case passes none.
                if (milenixSettings != null)
                    new Encryption().Encrypt("<CONFIGURATION>" + milenixSettings + "</CONFIGURATION>", Path.Combine(folder, "MilenixSettings.config.enc"));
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

        private static ViewFieldCustomizer Customizer(SchedulerConfiguration config)
        {
            BaseDataAccess dataAccess = new BaseDataAccess();
            // Only the scheduler configuration is supplied; every other argument is null or an
            // empty GUID.
            dataAccess.Initialize(null, null, null, Guid.Empty, config, null, null);
            return dataAccess.GetViewFieldCustomizer();
        }

        [Fact]
        public void WithoutTheMilenixSettingsTheConfiguredCustomizerAddsNoViewField()
        {
            InFolder(config =>
            {
                ViewFieldCustomizer customizer = Customizer(config);

                // The customizer's type is the class the configuration names.
                Assert.IsType<MilenixViewFieldCustomizer>(customizer);
                Assert.Empty(customizer.GetAdditionalViewFields(ViewTypes.WorkOrder));
            });
        }

        [Fact]
        public void AMissingCredentialOrTheTestServersFailureIsShownInAMessage()
        {
            // The server points at port 1 with a two-second connect timeout, so the failing query
            // returns quickly.
            const string server = "<ConnectionSettings><ConnectionSetting Key='Test_Milenix' Server='localhost,1;Connect Timeout=2' Database='Milenix' /></ConnectionSettings>";
            const string testing = "<GlobalSettings><config UsedForTesting='true' /></GlobalSettings>";
            // These settings name a server but hold no credential, so loading the customizer shows
            // the missing-credential message.
            InFolder(config => Assert.Equal("Error Loading Milenix configuration file: \n\nFENMERO Database Admin credential not found.",
                MessageBoxCloser.Run(() => Customizer(config))), testing + server);
            // With the credential added, loading shows no message; the error appears only when the
            // view fields are requested.
            InFolder(config =>
            {
                ViewFieldCustomizer customizer = null;
                Assert.Null(MessageBoxCloser.Run(() => customizer = Customizer(config)));
                // The process has no main window (under Mono never a handle), so the messages have no owner.
                // No SQL Server listens here: the view fields' query fails and says so.
                Assert.StartsWith("Error adding custom view field \n\n",
                    MessageBoxCloser.Run(() => Assert.Empty(customizer.GetAdditionalViewFields(ViewTypes.WorkOrder))));
            }, testing + server + "<Credentials><Credential Key='FENMERODatabaseAdmin' UserID='reader' Password='secret' /></Credentials>");
        }

        [Fact]
        public void TheSchedulersStartLoadsTheConfiguredProgrammingPointsAndRunsTheirLoginStep()
        {
            InFolder(config =>
            {
                // Initialize builds the instance from the class the configuration names; the login
                // step with a user name and password is expected to complete without throwing.
                ACalnovioProgrammingPoints.Initialize(config);

                Assert.IsType<CalnovioProgrammingPoints>(ACalnovioProgrammingPoints.Instance);
                ACalnovioProgrammingPoints.Instance.AlternateCalnovioLoginProcess(new AlternateMPLoginProcessData(new[] { "planner", "secret" }));
            });
        }
    }
}
