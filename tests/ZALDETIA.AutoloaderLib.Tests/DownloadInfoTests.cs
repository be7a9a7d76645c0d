using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class DownloadInfoTests
    {
        [Fact]
        public void StopTimer_ShowsTheChunksShareOfTheBarAndTheTimeLeftAtTheChunksRealRate()
        {
            clsDownloadInfo info = new clsDownloadInfo();
            info.Initialize(10, 0, 0, 0);
            for (int i = 0; i < 5; i++)
            {
                info.StartTimer();
                info.StopTimer(45.0);
            }

            Assert.Equal(45, info.PercentCompleted);
            Assert.Equal(43.59375f, info.CurrentAvgTransferRate);
            Assert.Equal("10 sec", info.EstTimeLeft);
        }
    }
}
