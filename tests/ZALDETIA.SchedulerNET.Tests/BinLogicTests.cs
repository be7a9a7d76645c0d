/*
 * Checks how BaseBinLogic.CreateBinsPMS places assembly sequences, using the writes that
 * RecordingDataAccess records. Five sequences are expected to spread over two carts, and an empty
 * list is expected to return false and write nothing.
 */
using System.Collections.Generic;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class BinLogicTests
    {
        /// <summary>
        /// Builds count sequences with IDs 1 to count; a count of zero gives an empty list.
        /// </summary>
        private static List<AssemblySequence> Sequences(int count)
        {
            List<AssemblySequence> list = new List<AssemblySequence>();
            for (int i = 1; i <= count; i++)
                list.Add(new AssemblySequence { AssemblySequenceID = i });
            return list;
        }

        [Fact]
        public void PMSBinsFillACartThenStartTheNextAtTheFirstBin()
        {
            RecordingDataAccess data = new RecordingDataAccess();
            BaseBinLogic logic = new BaseBinLogic();
            logic.Initialize("", 3, 1, 1, data);

            Assert.True(logic.CreateBinsPMS(Sequences(5)));

            // Each expected write pairs a sequence ID with two counters: after three sequences the
            // first counter moves from 1 to 2 and the second restarts at 1.
            Assert.Equal(new[] { "1:1/1", "2:1/2", "3:1/3", "4:2/1", "5:2/2" }, data.Writes);
        }

        [Fact]
        public void NoSequencesWriteNothing()
        {
            RecordingDataAccess data = new RecordingDataAccess();
            BaseBinLogic logic = new BaseBinLogic();
            logic.Initialize("", 3, 1, 1, data);

            Assert.False(logic.CreateBinsPMS(new List<AssemblySequence>()));
            Assert.Empty(data.Writes);
        }
    }
}
