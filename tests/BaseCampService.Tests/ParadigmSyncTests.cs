using System;
using System.IO;
using System.Linq;
using System.Reflection;
using BaseCampCommon;
using BaseCampService;
using Xunit;

namespace BaseCampService.Tests
{
    public class ParadigmSyncTests
    {
        /// <summary>
        /// After a client's Autoloader run the service leaves the client's sync request (folder, user and password,
        /// encrypted) in the next free SyncN.enc of its folder; a request already waiting isn't written again.
        /// </summary>
        [Fact]
        public void EachSyncRequestTakesTheNextFreeFile()
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sAppPath);
            Type tProcess = typeof(MainService).GetNestedType("clsProcessAutoloaders", BindingFlags.NonPublic);
            object oProcess = Activator.CreateInstance(tProcess, new LogFile(Path.Combine(sAppPath, "error.log")), null, null, null, sAppPath, null, string.Empty, null, false, false, null, false);
            MethodInfo mWrite = tProcess.GetMethod("WriteParadigmSync", BindingFlags.Instance | BindingFlags.NonPublic);
            foreach (string sUser in new[] { "demo", "planner", "demo" })
                mWrite.Invoke(oProcess, new object[] { new ClientConfig { UserName = sUser, Password = "secret" }, sAppPath + "\\Client1" });

            Assert.Equal(new[] { "Sync1.enc", "Sync2.enc" }, Directory.GetFiles(sAppPath, "Sync*.enc").Select(Path.GetFileName).OrderBy(s => s).ToArray());
            Directory.Delete(sAppPath, true);
        }
    }
}
