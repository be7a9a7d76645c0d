using System.IO;
using System.Reflection;
using Xunit;

namespace PKTestAutomation.Tests
{
    public class AutoloadedClientFolderTests
    {
        /// <summary>
        /// The Autoloader, started as the Scheduler starts it, adds the server's new PK configurator
        /// and fetches its PK; Main, over the local database that run made, takes that PK version as
        /// its newest and goes on to the template ID (it found no PK configurator and stopped on a null reference).
        /// </summary>
        [Fact]
        public void MainTakesThePKConfiguratorTheAutoloaderAdded()
        {
            string folder = Path.GetDirectoryName(typeof(PKAutomationHelper).Assembly.Location);
            string log = Path.Combine(folder, "RunPKTestTemplate.log");
            string current = Directory.GetCurrentDirectory();
            using (AutoloadedFolder autoloaded = new AutoloadedFolder())
            {
                try
                {
                    Assert.Equal(0, autoloaded.ExitCode);
                    File.Copy(Path.Combine(autoloaded.Root, "Braberen.sdf"), Path.Combine(folder, "Braberen.sdf"), true);

                    typeof(PKAutomationHelper).Assembly.GetType("PKTestAutomation.RunPKAutomationTemplate").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)
                        .Invoke(null, new object[] { new[] { "five" } });

                    string text = File.ReadAllText(log);
                    Assert.Contains("must be provided in Integer format", text);
                    Assert.DoesNotContain("Exception", text);
                }
                finally
                {
                    Directory.SetCurrentDirectory(current);
                    System.Data.SQLite.SQLiteConnection.ClearAllPools();
                    File.Delete(Path.Combine(folder, "Braberen.sdf"));
                    File.Delete(log);
                }
            }
        }
    }
}
