/*
 * Checks three pieces of saved session state: the performance record's binary round trip and its
 * timeout accounting, the reset that record gets when a new or copied line begins, and the
 * tree-order comparer used to sort quick codes in an untyped ArrayList. Each test builds its
 * objects directly and asserts on their public properties, and no state is shared between the
 * tests.
 */
using System;
using System.Collections;
using WeltaRia.BusinessLogic.SavedState;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class SessionInfoTests
    {
        [Fact]
        public void PerformanceInfoSurvivesSavingAndTimesOut()
        {
            DateTime start = new DateTime(2026, 1, 2, 8, 0, 0, DateTimeKind.Utc);
            WebConfiguratorSessionPerformanceInfo info = new WebConfiguratorSessionPerformanceInfo
            {
                ConfigurationStartTimeUTC = start, LastUserWorkflowUTC = start.AddSeconds(90), TotalProcessingMS = 12.5, CopyPreviousChoices = false,
            };
            info.PerformanceOperationInfo[(PerformanceOperationType)3] = new PerformanceOperationInfo { ClickCount = 4, ProcessingTimeMS = 1.5 };

            WebConfiguratorSessionPerformanceInfo loaded = new WebConfiguratorSessionPerformanceInfo();
            // The target is seeded with a key the source lacks. At the end, Single finds only the
            // source's entry, so loading replaces the operation dictionary rather than merging
            // into it.
            loaded.PerformanceOperationInfo[(PerformanceOperationType)9] = new PerformanceOperationInfo();
            loaded.LoadBinarySerialization(info.GetBinarySerialization());
            // The expected 180000 ms is twice the 90000 ms between ConfigurationStartTimeUTC and
            // LastUserWorkflowUTC. So the test expects each of the two timeout calls to add that
            // span to PreviousSessionTimeToConfigureMS.
            loaded.OnSessionTimeout();
            loaded.OnSessionTimeout();

            Assert.Equal(start, loaded.ConfigurationStartTimeUTC);
            Assert.Equal(12.5, loaded.TotalProcessingMS);
            Assert.False(loaded.CopyPreviousChoices.Value);
            Assert.Equal(4, Assert.Single(loaded.PerformanceOperationInfo).Value.ClickCount);
            Assert.Equal(180000, loaded.PreviousSessionTimeToConfigureMS);
        }

        [Fact]
        public void NewLineRestartsTheMeasuring()
        {
            WebConfiguratorSessionPerformanceInfo info = new WebConfiguratorSessionPerformanceInfo { PreviousSessionTimeToConfigureMS = 5, TotalProcessingMS = 5, CopyPreviousChoices = true };
            DateTime now = DateTime.UtcNow;

            // After this first call, the previous time is back to 0, the last workflow time is the
            // given moment and the nullable copy choice is null. The flag picks the init type:
            // false gives SessionInitStartCopy and true gives SessionInitFinishAndNew.
            info.ClearAfterAcceptAndNewOrCopyLine(now, false);
            Assert.Equal(PerformanceSessionInitType.SessionInitStartCopy, info.SessionInitType);
            Assert.Equal(0, info.PreviousSessionTimeToConfigureMS);
            Assert.Equal(now, info.LastUserWorkflowUTC);
            Assert.Null(info.CopyPreviousChoices);
            info.ClearAfterAcceptAndNewOrCopyLine(now, true);
            Assert.Equal(PerformanceSessionInitType.SessionInitFinishAndNew, info.SessionInitType);
        }

        [Fact]
        public void QuickCodesSortByTreeOrder()
        {
            ArrayList codes = new ArrayList { new QuickCode { TreeOrder = 3 }, new QuickCode { TreeOrder = 1 }, new QuickCode { TreeOrder = 2 } };

            codes.Sort(new QuickCodeOrderComparer());

            Assert.Equal(new[] { 1, 2, 3 }, new[] { ((QuickCode)codes[0]).TreeOrder, ((QuickCode)codes[1]).TreeOrder, ((QuickCode)codes[2]).TreeOrder });
            // A non-QuickCode argument makes Compare throw InvalidCastException, so any list
            // sorted with this comparer must hold QuickCode items.
            Assert.Throws<InvalidCastException>(() => new QuickCodeOrderComparer().Compare(new QuickCode(), "x"));
        }
    }
}
