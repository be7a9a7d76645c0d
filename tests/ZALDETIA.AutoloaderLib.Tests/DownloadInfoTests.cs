/*
 * Checks how clsDownloadInfo turns timed chunks and buffer steps into the percent shown on the
 * bar, the average transfer rate and the time left.
 */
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
            // Ten chunks are set up, but only five are timed here, which is why the bar stops
            // short of full.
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

        /// <summary>
        /// The buffer steps hand out the whole buffer share (10): three steps of 3, 3 and the rest, so a
        /// finished download reaches 100.
        /// </summary>
        [Fact]
        public void UpdatePercentCompleted_OverThreeBufferSteps_AddsTheWholeBufferShare()
        {
            clsDownloadInfo info = new clsDownloadInfo();
            // The three buffers are added and handed out before any chunk is timed. The ten chunks
            // after them then fill the rest of the bar.
            info.Initialize(10, 0, 0, 90);
            for (int i = 0; i < 3; i++)
                info.AddBuffer();
            for (int i = 0; i < 3; i++)
                info.UpdatePercentCompleted();
            Assert.Equal(10, info.PercentCompleted);

            for (int i = 0; i < 10; i++)
            {
                info.StartTimer();
                // This overload takes no argument, unlike the first test, which passes 45.0 to
                // each StopTimer call.
                info.StopTimer();
            }
            Assert.Equal(100, info.PercentCompleted);
        }
    }
}
