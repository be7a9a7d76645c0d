/*
 * Models one scheduled workflow task for a quote, plus a list type that finds, orders, slices and
 * schedules such tasks. Each task sits on a day grid: StartDay, Length and UnavailableDays give
 * EndDay, and BufferDays extends that to DeadlineDay, with matching calendar dates derived from
 * StartDate. CalculateDeadlines sets each task's DeadlineDay from its children's start days. Sort
 * orders the list with a CALRILINQuoteTaskComparer whose option chooses the key compared first.
 * The task is a data contract: deserialization callbacks keep DeadlineDay consistent once the day
 * fields are restored, and ConvertToQuoteTask copies properties by name onto a TormeVex.QuoteTask.
 */
using System;
using System.Collections.Generic;
using CommonLibrary;
using System.Collections;
using System.Reflection;
using System.Runtime.Serialization;

namespace PrineDex
{
    [DataContract]
    public class CALRILINQuoteTask
    {
        /// <summary>
        /// This is not a data member, so it is not serialized and comes back false.
        /// </summary>
        public bool IsSilentProcess { get; set; }
        /// <summary>
        /// Both task-ID lists are created only by the constructor, which data contract
        /// deserialization does not run, so ParentTasks and ChildTasks are null on a deserialized
        /// task.
        /// </summary>
        private List<int> m_alParentTasks;
        private List<int> m_alChildTasks;
        public CALRILINQuoteTask()
        {
            m_alParentTasks = new List<int>();
            m_alChildTasks = new List<int>();
            this.ParentLinks = new TormeVex.QuoteWFLinkList();
            this.ChildLinks = new TormeVex.QuoteWFLinkList();
            this.CustomFields = new Dictionary<string, string>();
        }

        [DataMember]
        public Dictionary<string, string> CustomFields { get; set; }

        #region Task Calculated Properties

        /// <summary>
        /// Number of Days that are required for this task (including Unavailability)
        /// </summary>
		public int Size
        {
            // Example: Length 3 with 1 unavailable day gives Size 4; buffer days are not counted.
            get { return this.Length + UnavailableDays; }
        }
        #endregion

        #region Task Settings

		[DataMember]
        public int UnavailableDays { get; set; }

		[DataMember]
        public int WorkflowID { get; set; }

		[DataMember]
        public int GroupID { get; set; }

        /// <summary>
        /// WorkFlowTask Step
        /// </summary>
		[DataMember]
        public int Step { get; set; }

        /// <summary>
        /// Day this workflow starts
        /// </summary>
		[DataMember]
        public int StartDay { get; set; }

        /// <summary>
        /// Task Length, required number of days this task schedule
        /// </summary>
		[DataMember]
        public int Length { get; set; }

        /// <summary>
        /// Buffer Days after this task is completed
        /// </summary>
		[DataMember]
        public int BufferDays { get; set; }

        /// <summary>
        /// Canvas Row This task is located
        /// </summary>
		[DataMember]
        public int Row { get; set; }

        /// <summary>
        /// Task Notes
        /// </summary>
		[DataMember]
        public string Notes { get; set; }

        /// <summary>
        /// Task Triggers
        /// </summary>
		[DataMember]
        public string Triggers { get; set; }

        /// <summary>
        /// Whether this task is required before next level tasks can be processed
        /// </summary>
		[DataMember]
        public bool Required { get; set; }

        #endregion

        #region Task Calculated Properties
        /// <summary>
        /// Parent Tasks
        /// </summary>
        public List<int> ParentTasks
        {
            get { return this.m_alParentTasks; }
        }

        /// <summary>
        /// Child Tasks
        /// </summary>
        public List<int> ChildTasks
        {
            get { return this.m_alChildTasks; }
        }

        /// <summary>
        /// When the task is scheduled to end
        /// </summary>
        public int EndDay
        {
            // This is the inclusive last day: StartDay 5, Length 3 and UnavailableDays 1 give
            // 5+3+1-1 = 8.
            get { return this.StartDay + this.Length + this.UnavailableDays - 1; }
        }

        /// <summary>
        /// Final day that this task can be assigned to (including buffer days)
        /// </summary>
		[DataMember]
        public int DeadlineDay
        {
            // The deadline is stored as BufferDays, not as a day, so changing StartDay, Length or
            // UnavailableDays later moves DeadlineDay with them. Example: with EndDay 8, setting
            // DeadlineDay to 11 stores BufferDays 3.
            get { return this.EndDay + this.BufferDays; }
            set
            {
                // During deserialization EndDay may not be final yet. Data members are assigned in
                // alphabetical order by default, and DeadlineDay comes before Length, StartDay and
                // UnavailableDays, so the value is held until OnDeserializedTask.
                if (m_bDeserializing)
                    m_nPendingDeadlineDay = value;
                else
                    this.BufferDays = value - this.EndDay;
            }
        }

        private bool m_bDeserializing;
        private int? m_nPendingDeadlineDay;

        [OnDeserializing]
        private void OnDeserializingTask(StreamingContext context)
        {
            // This is set before any member is assigned, so the DeadlineDay setter buffers instead
            // of computing from unset day fields.
            m_bDeserializing = true;
            m_nPendingDeadlineDay = null;
        }

        [OnDeserialized]
        private void OnDeserializedTask(StreamingContext context)
        {
            m_bDeserializing = false;
            // This runs after all members are set, so EndDay is now correct. It overrides the
            // serialized BufferDays with the one implied by DeadlineDay; if no DeadlineDay was
            // read, the serialized BufferDays stands.
            if (m_nPendingDeadlineDay.HasValue)
                this.BufferDays = m_nPendingDeadlineDay.Value - this.EndDay;
        }
        #endregion

        #region CALRILIN Added Quote Properties

		[DataMember]
        public int Instance { get; set; }

		[DataMember]
        public TormeVex.QuoteTaskPriorities Priority { get; set; }

		[DataMember]
        public Guid QuoteID { get; set; }

		[DataMember]
        public string QuoteNumber { get; set; }

		[DataMember]
        public float PercentComplete { get; set; }
        #endregion

        #region Calculated WFQ Dates

        public DateTime DeadlineDate
        {
            // The date is offset by the day difference: StartDay 5 and DeadlineDay 11 give
            // StartDate plus 6 days.
            get { return this.StartDate.AddDays(this.DeadlineDay - this.StartDay); }
        }

		[DataMember]
        public DateTime StartDate { get; set; }

        [DataMember]
        public DateTime CompletedDate { get; set; }

        public DateTime EndDate
        {
            // This uses the same inclusive span as EndDay: Length 3 with 1 unavailable day gives
            // StartDate plus 3 days.
            get { return this.StartDate.AddDays(this.Length + this.UnavailableDays - 1); }
        }
        #endregion

 		[DataMember]
        public TormeVex.QuoteTaskStatuses Status { get; set; }

		[DataMember]
        public bool IsAdHoc { get; set; }

        #region Parent/Child Items

        /// <summary>
        /// These links are created empty in the constructor and filled in place. They are not data
        /// members, so they are unset after deserialization.
        /// </summary>
        public TormeVex.QuoteWFLinkList ParentLinks { get; private set; }
        public TormeVex.QuoteWFLinkList ChildLinks { get; private set; }

		[DataMember]
        public Guid LineItemID { get; set; }

		[DataMember]
        public Guid SerializationGuid { get; set; }

        #endregion

		[DataMember]
        public string ClientName { get; set; }

		[DataMember]
        public string Brand { get; set; }

		[DataMember]
        public string Territory { get; set; }

		[DataMember]
        public DateTime SubmissionDate { get; set; }

		[DataMember]
        public DateTime OriginalSubmissionDate { get; set; }

		[DataMember]
        public string Comments { get; set; }

 		[DataMember]
        public string QuoteName { get; set; }

		[DataMember]
        public string ProjectName { get; set; }

		[DataMember]
        public int TaskID { get; set; }

		[DataMember]
        public string Name { get; set; }

		[DataMember]
        public TormeVex.TaskTypes Type { get; set; }

		[DataMember]
        public bool JustForOneQuote { get; set; }

		[DataMember]
        public string Description { get; set; }

		[DataMember]
        public string Message { get; set; }

		[DataMember]
        public bool EmailGroup { get; set; }

		[DataMember]
        public int AppointmentType { get; set; }

		[DataMember]
        public TormeVex.QuoteTaskStatuses EmailOnStatus { get; set; }

		[DataMember]
        public string UserName { get; set; }

		[DataMember]
        public string PONumber { get; set; }

        [DataMember]
        public DateTime WorkflowStartTime { get; set; }

        public int CompareTo(CALRILINQuoteTask other)
        {
            // This is a culture-sensitive string.CompareTo on Name; the comparer uses it as its
            // last tie-break.
            return this.Name.CompareTo(other.Name);
        }

        public TormeVex.QuoteTask ConvertToQuoteTask()
        {
            TormeVex.QuoteTask qt = new TormeVex.QuoteTask();
            // Every writable public property of QuoteTask is filled from the property of the same
            // name on this task, so each such property must exist here with an assignable type.
            // Read-only properties such as EndDay on the target are skipped.
            PropertyInfo[] properties = qt.GetType().GetProperties();
            foreach (PropertyInfo property in properties)
            {
                if (property.CanWrite)
                {
                    property.SetValue(qt, this.GetType().GetProperty(property.Name).GetValue(this, null));
                }
            }

            return qt;
        }
    }

    [CollectionDataContract(Name = "CALRILINQuoteTaskList")]
    public class CALRILINQuoteTaskList : List<CALRILINQuoteTask>
    {
		[DataMember]
        public int TotalTaskCount { get; set; }

        #region Indexers

        /// <summary>
        /// This replaces positional access for code holding a CALRILINQuoteTaskList: list[3] means
        /// the task whose TaskID is 3, not the fourth element. It returns the first match, or null
        /// when none matches.
        /// </summary>
        public CALRILINQuoteTask this[int taskID]
        {
            get
            {
                foreach (CALRILINQuoteTask qt in this)
                {
                    if (qt.TaskID == taskID)
                        return qt;
                }
                return null;
            }
        }

        /// <summary>
        /// It returns the first task whose Name equals name by ordinal string equality, or null
        /// when none matches.
        /// </summary>
        public CALRILINQuoteTask this[string name]
        {
            get
            {
                foreach (CALRILINQuoteTask qt in this)
                {
                    if (qt.Name == name)
                        return qt;
                }
                return null;
            }
        }
        #endregion

        /// <summary>
        /// This sorts the list in place through List.Sort, which is not stable; the accepted option
        /// strings are the ones handled in CALRILINQuoteTaskComparer.Compare.
        /// </summary>
        public void Sort(string option)
        {
            this.Sort(new CALRILINQuoteTaskComparer(option));
        }

        /// <summary>
        /// It walks by enumeration, so the TaskID indexer is not involved. Positions index through
        /// index+length-1 are copied. An index at or past Count gives an empty list, and a length
        /// that runs past the end stops at the last task, with no exception. Example: with 5 tasks,
        /// GetRange(3, 4) returns positions 3 and 4. TotalTaskCount is not copied.
        /// </summary>
        public CALRILINQuoteTaskList GetRange(int index, int length)
        {
            CALRILINQuoteTaskList retval = new CALRILINQuoteTaskList();
            int i = 0;
            bool go = false;
            foreach (CALRILINQuoteTask task in this)
            {
                if (i == index) go = true;
                if (i == index + length) break;
                if (go) retval.Add(task);
                i++;
            }
            return retval;
        }

        /// <summary>
        /// Tasks in status DNP, IP or NA keep their deadline unchanged. Otherwise the deadline is
        /// the day before the earliest child start, at most numDays - 1, and never earlier than the
        /// task's own EndDay.
        /// </summary>
        public void CalculateDeadline(CALRILINQuoteTask oTask, int numDays)
        {
            switch (oTask.Status)
            {
                case TormeVex.QuoteTaskStatuses.DNP:
                case TormeVex.QuoteTaskStatuses.IP:
                case TormeVex.QuoteTaskStatuses.NA:
                    return;
            }

            int thisDay = numDays;
            // ChildLinks may be unset, and then the task counts as having no children.
            if (oTask.ChildLinks != null)
            foreach (TormeVex.QuoteWFLink link in oTask.ChildLinks)
            {
                TormeVex.QuoteTask childTask = link.ChildTask;
                if (childTask.StartDay < thisDay)
                {
                    thisDay = childTask.StartDay;
                }
            }
            // Example: EndDay 4, numDays 20 and children starting on days 10 and 8 give
            // DeadlineDay 7, which stores BufferDays 3. A child starting on day 4 would give 3,
            // which is then raised to 4, so BufferDays is 0.
            oTask.DeadlineDay = thisDay - 1;
            if (oTask.DeadlineDay < oTask.EndDay)
            {
                oTask.DeadlineDay = oTask.EndDay;
            }
        }

        /// <summary>
        /// Each task is computed only from its own child links' start days, which this method does
        /// not change, so the list order does not affect the results.
        /// </summary>
        public void CalculateDeadlines(int numDays)
        {
            foreach (CALRILINQuoteTask qt in this)
            {
                this.CalculateDeadline(qt, numDays);
            }
        }

        /// <summary>
        /// The whole list is scanned without stopping, so when several tasks share the instance the
        /// last one is returned; the result is null when none matches.
        /// </summary>
        public CALRILINQuoteTask GetTaskByInstance(int taskInstance)
        {
            CALRILINQuoteTask oTask = null;
            foreach (CALRILINQuoteTask task in this)
            {
                if (task.Instance == taskInstance)
                    oTask = task;
            }
            return oTask;
        }
    }

    public class CALRILINQuoteTaskComparer : IComparer<CALRILINQuoteTask>
    {
        private string m_sOption = "";
        public CALRILINQuoteTaskComparer(string option)
        {
            m_sOption = option;
        }

        /// <summary>
        /// It builds four results in the default order deadline, priority, start day, quote number.
        /// The option moves its key to the front and keeps the others in that order; for example,
        /// "StartDay" gives start day, deadline, priority, quote number. "Deadline", any other
        /// string and null keep the default order. The first non-zero result decides, and if all
        /// four are zero, Name decides.
        /// </summary>
        public int Compare(CALRILINQuoteTask a, CALRILINQuoteTask b)
        {
            CALRILINQuoteTask taskA = (CALRILINQuoteTask)a;
            CALRILINQuoteTask taskB = (CALRILINQuoteTask)b;
            //NOTE: The 'opposite' order of these is intended.
            //It makes it so that if 'Deadline' is chosen, the other three
            //compares still happen, but don't take precendence.

            List<int> alComparison = new List<int>();
            int nDeadlineCompare = taskA.DeadlineDay.CompareTo(taskB.DeadlineDay);
            // Enum CompareTo orders by the underlying numeric values of QuoteTaskPriorities.
            int nPriorityCompare = taskA.Priority.CompareTo(taskB.Priority);
            int nStartDayCompare = taskA.StartDay.CompareTo(taskB.StartDay);

            // Quote numbers count only when both parse as int, and then compare numerically, so
            // "9" sorts before "10". If either fails to parse, this key is a tie.
            int quoteNumberCompare = 0;
            int _quoteNumA = 0;
            if (int.TryParse(taskA.QuoteNumber, out _quoteNumA))
            {
                int _quoteNumB = 0;
                if (int.TryParse(taskB.QuoteNumber, out _quoteNumB))
                    quoteNumberCompare = _quoteNumA.CompareTo(_quoteNumB);
            }

            alComparison.Add(nDeadlineCompare);
            alComparison.Add(nPriorityCompare);
            alComparison.Add(nStartDayCompare);
            alComparison.Add(quoteNumberCompare);

            switch (m_sOption)
            {
                case "Priority":
                    alComparison.RemoveAt(1);
                    alComparison.Insert(0, nPriorityCompare);
                    break;
                case "StartDay":
                    alComparison.RemoveAt(2);
                    alComparison.Insert(0, nStartDayCompare);
                    break;
                case "QuoteNumber":
                    alComparison.RemoveAt(3);
                    alComparison.Insert(0, quoteNumberCompare);
                    break;
                case "Deadline":
                    break;
            }

            int iComparison = 0;
            foreach (int nCompareResult in alComparison)
            {
                if (nCompareResult != 0)
                {
                    iComparison = nCompareResult;
                    break;
                }
            }

            if (iComparison == 0)
                iComparison = a.CompareTo(b);

            return iComparison;
        }
    }

    /// <summary>
    /// Holds three strings that WorkFlowTaskPreferenceHelper saves to and loads from an XML file;
    /// their content is whatever callers put there.
    /// </summary>
    public class WorkFlowTaskPreference
    {
        public string GroupTaskBy { get; set; }

        public string SortOrder { get; set; }

        public string Columns { get; set; }
    }
}
