/*
 * Tests for the workflow task list: sorting by a named key, and working out each task's deadline
 * from the project's last day. They also check that a deadline survives a DataContractSerializer
 * round trip, and look tasks up by ID, name, instance and range.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using TormeVex;
using Xunit;

namespace PrineDex.Tests
{
    public class QuoteTaskTests
    {
        private static CALRILINQuoteTask Task(string name, int deadline, QuoteTaskPriorities priority, int startDay, string quoteNumber)
        {
            var task = new CALRILINQuoteTask { Name = name, StartDay = startDay, Length = 1, Priority = priority, QuoteNumber = quoteNumber };
            task.DeadlineDay = deadline;
            return task;
        }

        [Fact]
        public void Sort_PutsTheChosenKeyFirst_AndBreaksTiesWithTheOthers()
        {
            var list = new CALRILINQuoteTaskList
            {
                Task("a", 9, QuoteTaskPriorities.High, 1, "30"),
                Task("b", 5, QuoteTaskPriorities.Low, 2, "20"),
                Task("c", 7, QuoteTaskPriorities.Low, 1, "10"),
            };
            // Both Low tasks come before the High one. Their tie goes to the earlier deadline (b
            // at 5 before c at 7), not to start day or quote number, which would both put c first.
            list.Sort("Priority");
            Assert.Equal(new[] { "b", "c", "a" }, list.Select(t => t.Name));
            // Quote numbers sort as 10, 20, 30.
            list.Sort("QuoteNumber");
            Assert.Equal(new[] { "c", "b", "a" }, list.Select(t => t.Name));
        }

        [Fact]
        public void CalculateDeadlines_UsesTheDayBeforeTheEarliestChild_ButNeverBeforeTheEnd()
        {
            var parent = new CALRILINQuoteTask { StartDay = 2, Length = 3 };
            parent.ChildLinks.Add(new QuoteWFLink { ChildTask = new QuoteTask { StartDay = 20 } });
            parent.ChildLinks.Add(new QuoteWFLink { ChildTask = new QuoteTask { StartDay = 18 } });
            var lastTask = new CALRILINQuoteTask { StartDay = 25, Length = 2 };
            var blocked = new CALRILINQuoteTask { StartDay = 1, Length = 1, BufferDays = 4, Status = QuoteTaskStatuses.DNP };
            var tooLong = new CALRILINQuoteTask { StartDay = 27, Length = 5 };
            var list = new CALRILINQuoteTaskList { parent, lastTask, blocked, tooLong };

            // With 30 as the project's last day, the parent's earliest child starts on 18, giving
            // 17, and lastTask has no children and gets 29. The DNP task gets 5, its end day 1
            // plus its 4 buffer days. tooLong ends on 27 + 5 - 1 = 31, past 29, so 31 is kept.
            list.CalculateDeadlines(30);

            Assert.Equal(new[] { 17, 29, 5, 31 }, list.Select(t => t.DeadlineDay));
        }

        [Fact]
        public void ATaskReadFromTheServiceKeepsItsDeadline_AndHasNoChildrenToRecalculateFrom()
        {
            var serializer = new DataContractSerializer(typeof(CALRILINQuoteTask));
            var stream = new MemoryStream();
            serializer.WriteObject(stream, new CALRILINQuoteTask { StartDay = 10, Length = 3, DeadlineDay = 15 });
            stream.Position = 0;
            // ReadObject builds the task without running its constructor or field initializers, so
            // the recalculation below runs on a task made only from the serialized data.
            var task = (CALRILINQuoteTask)serializer.ReadObject(stream);
            Assert.Equal(15, task.DeadlineDay);

            new CALRILINQuoteTaskList { task }.CalculateDeadlines(30);
            // With no child links the deadline falls back to the day before the project end, 29,
            // replacing the stored 15.
            Assert.Equal(29, task.DeadlineDay);
        }

        [Fact]
        public void ListLookups_ReadTaskIDsNotPositions_AndGetRangeStopsAtTheEnd()
        {
            var list = new CALRILINQuoteTaskList
            {
                new CALRILINQuoteTask { TaskID = 7, Name = "x", Instance = 1 },
                new CALRILINQuoteTask { TaskID = 3, Name = "y", Instance = 1 },
                new CALRILINQuoteTask { TaskID = 5, Name = "z", Instance = 2 },
            };
            // The int indexer looks up TaskID, not position: 3 finds y, and 0 matches no task and
            // gives null.
            Assert.Equal("y", list[3].Name);
            Assert.Null(list[0]);
            Assert.Equal("z", list["z"].Name);
            // Both x and y have instance 1, and y is the one returned.
            Assert.Equal("y", list.GetTaskByInstance(1).Name);
            // Asking for five tasks from index 1 returns the two that remain instead of failing.
            Assert.Equal(new[] { "y", "z" }, list.GetRange(1, 5).Select(t => t.Name));
        }
    }
}
