/*
 * Checks that a debug setting placed after a nested group inside the FensaZa application element
 * is still read, and that loading again picks up a rewritten file. The test writes the encrypted
 * MilenixSettings.config.enc into a temporary folder and makes that folder the current directory.
 * It then loads the file and reads the flag, rewrites the file with a commented GlobalSettings and
 * the flag false, and loads again.
 */
using System;
using System.IO;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class FensaZaSettingsTests
    {
        [Fact]
        public void ASettingAfterANestedGroupKeepsItsApplicationKey()
        {
            string folder = Path.Combine(Path.GetTempPath(), "FensaZa." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            new TormeVex.Security.Encryption().Encrypt("<CONFIGURATION><GlobalSettings/><Applications><Application Key=\"FensaZa\">"
                + "<Bins><Bin Key=\"1\" Size=\"4\"/></Bins><Setting Debug=\"true\"/></Application></Applications></CONFIGURATION>",
                Path.Combine(folder, "MilenixSettings.config.enc"));
            string previous = Directory.GetCurrentDirectory();
            try
            {
                Directory.SetCurrentDirectory(folder);
                FensaZa.loadConfig();
                Assert.True(FensaZa.getDebugFlag());

                new TormeVex.Security.Encryption().Encrypt("<CONFIGURATION><GlobalSettings><!-- none yet --></GlobalSettings><Applications><Application Key=\"FensaZa\">"
                    + "<Setting Debug=\"false\"/></Application></Applications></CONFIGURATION>", Path.Combine(folder, "MilenixSettings.config.enc"));
                FensaZa.loadConfig();
                Assert.False(FensaZa.getDebugFlag());
            }
            finally
            {
                // The previous directory is restored before the delete, since Windows cannot
                // remove a folder that is the process's current directory.
                Directory.SetCurrentDirectory(previous);
                Directory.Delete(folder, true);
            }
        }
    }
}
