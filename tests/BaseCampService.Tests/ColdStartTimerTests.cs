using System;
using System.IO;
using System.Reflection;
using System.Threading;
using BaseCampCommon;
using Xunit;

namespace BaseCampService.Tests
{
    public class ColdStartTimerTests
    {
        /// <summary>
        /// A service start's cold start timer ticks at once, on a pool thread, and disposes the timer it reads from
        /// its field: the field holds it by then (it didn't when the tick came before the assignment; the tick's
        /// null reference was logged and the cold start waited ten seconds). Many starts on a busy machine.
        /// </summary>
        [Fact]
        public void TheColdStartTimersFirstTickFindsItsTimer()
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sAppPath);
            string sLog = Path.Combine(sAppPath, "error.log");
            MethodInfo oStart = typeof(MainService).GetMethod("StartColdStartTimer", BindingFlags.Instance | BindingFlags.NonPublic);
            var oStop = new ManualResetEvent(false);
            for (int t = 0; t < 6; t++)
                new Thread(() => { while (!oStop.WaitOne(0)) Thread.SpinWait(1000); }) { IsBackground = true }.Start();
            for (int i = 0; i < 20000; i++)
                oStart.Invoke(new MainService(new LogFile(sLog), sAppPath), null);
            oStop.Set();
            Thread.Sleep(200);
            Assert.False(File.Exists(sLog), File.Exists(sLog) ? File.ReadAllText(sLog) : "");
            Directory.Delete(sAppPath, true);
        }
    }
}
