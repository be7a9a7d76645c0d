using System;
using System.Collections.Generic;
using System.Collections;

namespace WeltaRiaEditor
{
    #region FullAnswer
    /***************************************************************************/
    /* FullAnswers; this object is used to get all the data about an answer 
     * at once to make it easy to save the entire answer with all questions at once. */

    /***************************************************************************/

    public class FullAnswer
    {
        /// <summary>
        /// Sentinel meaning no float value has been set; the constructor starts FloatValue here, so
        /// a real value of -1 cannot be told apart from "unset".
        /// </summary>
        public const float DEFAULT_FLOATVALUE = -1f;

        public FullAnswer()
        {
            m_gAnswerID = Guid.Empty;
            m_iAnswerIntID = 0;
            m_Visible = true;
            m_sDisplayName = null;
            m_sBackendName = null;
            m_sStringValue = null;
            m_fFloatValue = DEFAULT_FLOATVALUE;
            // Int32.MaxValue marks the order as unset. UpdateOrderFields treats this value as a
            // gap to fill, so a new answer gets a number after its locked neighbours instead of
            // sorting first.
            m_iAnswerOrder = Int32.MaxValue;
            m_sHelpImage = null;
            m_sHelpDescription = null;
            m_sCustomReportValue = null;
            Assignments = null;

            // A new answer starts as not yet in the DB and not dirty. Property setters only raise
            // IsDirty once RecordExists is true, so edits made before the first save stay inside
            // the insert.
            RecordExists = false;
            DeleteRecord = false;
            IsDirty = false;
            // Both include flags default to true, so a new answer is included unless a caller
            // clears them.
            m_bIncludeInGC = true;
            m_bIncludeInPref = true;
            m_sInfoLinkIconURL = null;
            m_sInfoLinkURL = null;
            m_sInfoLinkToolTipMessage = null;
        }

        #region Public methods
        /***************************************************************************/
        /* Call this method when you've successfully saved the data for 
         * this answer to the DB, so it knows it doesn't need another save. */

        public void SaveSucceeded()
        {
            // Must run only after the DB write has really succeeded. A record that was deleted
            // ends with RecordExists false, so it no longer counts as existing. With DeleteRecord
            // still set, NeedsSave then returns false, which stops a second delete.
            IsDirty = false;
            RecordExists = !(DeleteRecord);
            // Assignments may be null for an answer with no links. Saving cascades into the child
            // list so its flags reset at the same point.
            if (Assignments != null)
                Assignments.SaveSucceeded();
        }
        #endregion

        #region Private variables
        private Guid    m_gAnswerID;
        private int     m_iAnswerIntID;
        private bool    m_Visible;
        private string  m_sDisplayName;
        private string  m_sBackendName;
        private string  m_sStringValue;
        private float   m_fFloatValue;
        private int     m_iAnswerOrder;
        private string  m_sHelpImage;
        private string  m_sHelpDescription;
        private string  m_sCustomReportValue;
        private bool    m_bIncludeInGC;
        private bool    m_bIncludeInPref;

        private string  m_sInfoLinkIconURL;
        private string  m_sInfoLinkURL;
        private string  m_sInfoLinkToolTipMessage;
        #endregion

        #region Properties
        public override string ToString()
        {
            // Can return null when DisplayName was never set, for example in a fresh answer.
            return DisplayName;
        }

        /***************************************************************************/
        /* Gives the appropriate BackendName to save, based on the values of BackendName and
         * DisplayName. */

        public string BackendNameToSave
        {
            get
            {
                // A null or empty BackendName falls back to DisplayName, so a save always has a
                // name when DisplayName is set. For example, BackendName "" with DisplayName "Yes"
                // saves "Yes".
                if ((m_sBackendName == null) || (m_sBackendName.Length == 0))
                    return m_sDisplayName;
                else
                    return m_sBackendName;
            }
        }

        /***************************************************************************/
        /* Added after 12605 was released; we could not import a Q or A w/ no assignments, so 
         * there was no way to bring in just an Q&A. But if a Q&A was assigned only to a 
         * studyID 0, it was in the ecields2 table; then if the question was assigned to an answer,
         * that line was added to the ecieldlabel_answers2 table. If they exported and commented out 
         * some questions/answers deletions later did not get deleted. So added this method. */

        #region NeedsSave
        public bool NeedsSave
        {
            get
            {
                // A record marked for delete that was never stored needs no DB work at all.
                // Without this check, the !RecordExists clause below would make it look like an
                // insert.
                if (DeleteRecord && (!(RecordExists)))
                    return false;

                // Otherwise a save is needed for an edit to a stored record, a delete of a stored
                // record, or a first insert.
                return ((IsDirty) || (DeleteRecord) || (!(RecordExists)));
            }
        }
        #endregion 

        #region AnswerID, AnswerIntID, DisplayName, BackendName, StringValue, FloatValue, AnswerOrder
        public Guid AnswerID
        {
            get
            {
                return m_gAnswerID;
            }
            set
            {
                // Setting the same value is a no-op, so re-binding unchanged editor values does
                // not mark the record dirty. This pattern repeats in every setter below.
                if (m_gAnswerID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gAnswerID = value;
                }
            }
        }

        public int AnswerIntID
        {
            get
            {
                return m_iAnswerIntID;
            }
            set
            {
                if (m_iAnswerIntID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iAnswerIntID = value;
                }
            }
        }

        public bool Visible
        {
            get
            {
                return m_Visible;
            }
            set
            {
                if (m_Visible != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_Visible = value;
                }
            }
        }

        public string DisplayName
        {
            get
            {
                return m_sDisplayName;
            }
            set
            {
                if (m_sDisplayName != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sDisplayName = value;
                }
            }
        }

        public string BackendName
        {
            get
            {
                return m_sBackendName;
            }
            set
            {
                if (m_sBackendName != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sBackendName = value;
                }
            }
        }

        public string StringValue
        {
            get
            {
                return m_sStringValue;
            }
            set
            {
                if (m_sStringValue != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sStringValue = value;
                }
            }
        }

        public float FloatValue
        {
            get
            {
                return m_fFloatValue;
            }
            set
            {
                // Exact float comparison: any bit-level difference counts as a change and dirties
                // the record.
                if (m_fFloatValue != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_fFloatValue = value;
                }
            }
        }

        public int AnswerOrder
        {
            get
            {
                return m_iAnswerOrder;
            }
            set
            {
                if (m_iAnswerOrder != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iAnswerOrder = value;
                }
            }
        }

        public string HelpImage
        {
            get
            {
                return m_sHelpImage;
            }
            set
            {
                if (m_sHelpImage != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sHelpImage = value;
                }
            }
        }

        public string HelpDescription
        {
            get
            {
                return m_sHelpDescription;
            }
            set
            {
                if (m_sHelpDescription != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sHelpDescription = value;
                }
            }
        }

        public string CustomReportValue
        {
            get
            {
                return m_sCustomReportValue;
            }
            set
            {
                if (m_sCustomReportValue != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sCustomReportValue = value;
                }
            }
        }
        #endregion

        #region IncludeInGC, IncludeInPref
        public bool IncludeInGC
        {
            get
            {
                return m_bIncludeInGC;
            }
            set
            {
                if (m_bIncludeInGC != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_bIncludeInGC = value;
                }
            }
        }

        public bool IncludeInPref
        {
            get
            {
                return m_bIncludeInPref;
            }
            set
            {
                if (m_bIncludeInPref != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_bIncludeInPref = value;
                }
            }
        }
        #endregion

        #region InfoLinkURL
        /// <summary>
        /// Gets/Sets the URL to be clicked through on
        /// </summary>
        public string InfoLinkURL
        {
            get
            {
                return m_sInfoLinkURL;
            }
            set
            {
                // Null and empty count as the same state. Moving between them with no real text
                // does not change the field or dirty the record. For example, null to "" is
                // ignored, and "" to "x" is stored.
                bool v1IsNullOrEmpty = String.IsNullOrEmpty(m_sInfoLinkURL);
                bool v2IsNullOrEmpty = String.IsNullOrEmpty(value);

                // Special Handling for NULL/EMPTY vs. NOT-NULL/NOT-EMPTY
                // Without this extra check for IsNullOrEmpty, we could set
                // null to string.empty when creating new records and not be
                // able to identify those changes as state changes since
                // both null and string.empty evaluate as equal when using a
                // regular equals check.
                if (v1IsNullOrEmpty != v2IsNullOrEmpty ||
                    (m_sInfoLinkURL != value && !v2IsNullOrEmpty))
                {
                    if (RecordExists)
                        IsDirty = true;

                    m_sInfoLinkURL = value;
                }
            }
        }
        #endregion

        #region InfoLinkToolTipMessage
        /// <summary>
        /// Gets/Sets the tooltip that should be displayed for the INFO link
        /// </summary>
        public string InfoLinkToolTipMessage
        {
            get
            {
                return m_sInfoLinkToolTipMessage;
            }
            set
            {
                bool v1IsNullOrEmpty = String.IsNullOrEmpty(m_sInfoLinkToolTipMessage);
                bool v2IsNullOrEmpty = String.IsNullOrEmpty(value);

                // Same null/empty rule as InfoLinkURL: only a change between blank and non-blank,
                // or to a different non-blank value, is stored and dirties the record.
                if (v1IsNullOrEmpty != v2IsNullOrEmpty ||
                    (m_sInfoLinkToolTipMessage != value && !v2IsNullOrEmpty))
                {
                    if (RecordExists)
                        IsDirty = true;

                    m_sInfoLinkToolTipMessage = value;
                }
            }
        }
        #endregion

        #region InfoLinkIconURL

        public string InfoLinkIconURL
        {
            get
            {
                return m_sInfoLinkIconURL;
            }
            set
            {
                bool v1IsNullOrEmpty = String.IsNullOrEmpty(m_sInfoLinkIconURL);
                bool v2IsNullOrEmpty = String.IsNullOrEmpty(value);

                // Special Handling for NULL/EMPTY vs. NOT-NULL/NOT-EMPTY
                // Without this extra check for IsNullOrEmpty, we could set
                // null to string.empty when creating new records and not be
                // able to identify those changes as state changes since
                // both null and string.empty evaluate as equal when using a
                // regular equals check.
                if (v1IsNullOrEmpty != v2IsNullOrEmpty ||
                    (m_sInfoLinkIconURL != value && !v2IsNullOrEmpty))
                {
                    if (RecordExists)
                        IsDirty = true;

                    m_sInfoLinkIconURL = value;
                }
            }
        }
        #endregion
        #endregion

        #region Public Variables

        /// <summary>
        /// Public fields, not properties: writing them directly bypasses change tracking. The save
        /// code is expected to set RecordExists when loading rows from the DB.
        /// </summary>
        public QuestionAnswerAssignmentList Assignments;
        public bool RecordExists;
        public bool IsDirty;
        public bool DeleteRecord;

        #endregion

        #region HoverText region
        private string m_sHoverText;

        public string HoverText
        {
            get
            {
                return m_sHoverText;
            }
            set
            {
                //Handle null and empty string states the same way
                bool v1IsNullOrEmpty = String.IsNullOrEmpty(m_sHoverText);

                bool v2IsNullOrEmpty = String.IsNullOrEmpty(value);

                //Special Handling for NULL/EMPTY vs. NOT-NULL/NOT-EMPTY
                //Without this extra check for IsNullOrEmpty, we could set
                //null to string.empty when creating new records and not be
                //able to identify those changes as state changes since
                //both null and string.empty evaluate as equal when using a
                //regular equals check.
                if (v1IsNullOrEmpty != v2IsNullOrEmpty ||
                    (m_sHoverText != value && !v2IsNullOrEmpty))
                {
                    if (RecordExists)
                        IsDirty = true;

                    m_sHoverText = value;
                }
            }
        }
        #endregion
    }
    #endregion

    #region FullAnswerList
    /***************************************************************************/
    /* This collection of FullAnswer objects can sort itself by AnswerOrder,
     * and find an individual answer based on its logical ID (a Guid). */

    public class FullAnswerList : List<FullAnswer>
    {
        #region Method overrides

        #region Constructors
        public FullAnswerList() : base() { }
        public FullAnswerList(int capacity) : base(capacity) { }
        public FullAnswerList(IEnumerable<FullAnswer> collection) : base(collection) { }
        #endregion
        #endregion

        #region Save-related methods
        /***************************************************************************/
        /* Call this method when you've successfully saved the data for 
         * this answer to the DB, so it knows it doesn't need another save. */

        public void SaveSucceeded()
        {
            foreach (FullAnswer answer in this)
                answer.SaveSucceeded();
        }
        #endregion

        #region Find answers and subsets of answers
        /***************************************************************************/
        /* This method looks for an answer that has the same logical ID (a Guid) as the one you passed in. */

        public FullAnswer FindByID(Guid ID)
        {
            // Linear search that returns the first match. With duplicate IDs, later entries are
            // never found. Returns null when nothing matches.
            foreach (FullAnswer answer in this)
            {
                if (answer.AnswerID == ID)
                    return answer;
            }
            return null;
        }

        public FullAnswer FindByID(int ID)
        {
            foreach (FullAnswer answer in this)
            {
                if (answer.AnswerIntID == ID)
                    return answer;
            }
            return null;
        }

        /***************************************************************************/
        /* This method creates a new FullAnswerList with just the answers that 
         * have the given question's assignments. */

        public FullAnswerList SubsetByQuestion(Guid QuestionID)
        {
            FullAnswerList results = new FullAnswerList();
            foreach (FullAnswer answer in this)
            {
                // Answers with a null Assignments list are skipped rather than throwing. The
                // result holds the same answer objects, not copies, so edits show in both lists.
                if ((answer.Assignments != null) && 
                    answer.Assignments.ContainsQuestion(QuestionID))
                {
                    results.Add(answer);
                }
            }
            return results;
        }

        public FullAnswerList SubsetByQuestion(int QuestionIntID)
        {
            FullAnswerList results = new FullAnswerList();
            foreach (FullAnswer answer in this)
            {
                if ((answer.Assignments != null) && 
                    answer.Assignments.ContainsQuestion(QuestionIntID))
                    results.Add(answer);
            }
            return results;
        }
        #endregion

        #region Assignment methods
        /***************************************************************************/
        /* Returns a master list of QuestionAnswerAssigments made up of all individiual
         * answers' assignment lists. */

        public QuestionAnswerAssignmentList GetAllAssignments()
        {
            // A flattened view of every answer's assignments. The list is new, but the assignment
            // objects are shared with the answers.
            QuestionAnswerAssignmentList assignments =
                new QuestionAnswerAssignmentList();

            foreach (FullAnswer answer in this)
            {
                if (answer.Assignments != null)
                    assignments.AddRange(answer.Assignments);
            }
            return assignments;
        }
        #endregion

        #region Sorting
        /***************************************************************************/
        /* Resets the AnswerOrder fields, so thereafter the records will sort 
         * in the same order that the rows appear in List. */

        public void ResetOrder()
        {
            // Steps of 100 leave room for 99 later inserts between neighbours before a full
            // renumber is needed. For example, 3 rows get 100, 200, 300.
            Int32 NextOrder = 100;
            foreach (FullAnswer answer in this)
            {
                answer.AnswerOrder = NextOrder;
                NextOrder += 100;
            }
        }

        public void UpdateOrder(Dictionary<Guid, Int32> answerIdToLockedOrderNumber)
        {
            // An empty list has nothing to renumber. The array code below also assumes Count is at
            // least 1.
            if (this.Count < 1) return;
            Int32[] OldOrderNums = new Int32[Count];
            for (Int32 j = 0; j < Count; j++)
                OldOrderNums[j] = this[j].AnswerOrder;
            // First pass fills gaps in the current orders while keeping the existing numbers where
            // they are still increasing.
            Int32[] NewOrderNums = UpdateOrderFields(OldOrderNums);

            if (answerIdToLockedOrderNumber != null && answerIdToLockedOrderNumber.Count > 0)
            {
                Boolean atLeastOneLockedOrderExists = false;
                Int32[] LockedOrderNums = new Int32[Count];
                for (Int32 j = 0; j < Count; j++)
                {
                    Int32 lockedOrderNum;
                    // Locked answers keep their fixed number. All other answers become MaxValue,
                    // meaning unset, so the second pass fits them in around the locks.
                    if (answerIdToLockedOrderNumber.TryGetValue(this[j].AnswerID, out lockedOrderNum))
                    {
                        LockedOrderNums[j] = lockedOrderNum;
                        // The second pass runs only if some locked number differs from what the
                        // first pass produced. If every lock already matches, the first result is
                        // kept.
                        atLeastOneLockedOrderExists = atLeastOneLockedOrderExists || (NewOrderNums[j] != lockedOrderNum);
                    }
                    else
                        LockedOrderNums[j] = Int32.MaxValue;
                }
                if (atLeastOneLockedOrderExists)
                    NewOrderNums = UpdateOrderFields(LockedOrderNums);
            }

            // Written back through the setter, so only answers whose order really changed become
            // dirty.
            for (Int32 j = 0; j < Count; j++)
                this[j].AnswerOrder = NewOrderNums[j];
        }

        #region UpdateOrderFields, GetDefaultOrderFields
        /***************************************************************************/
        internal static Int32[] UpdateOrderFields(Int32[] CurrentOrders)
        {
            // A single record keeps any set order. It gets 100 only if unset.
            if (CurrentOrders.Length == 1)
            {
                if (CurrentOrders[0] == Int32.MaxValue)
                    return GetDefaultOrderFields(1);
                else
                    return CurrentOrders;
            }

            Int32[] NewOrders = (Int32[])CurrentOrders.Clone();  // At the end, this will be the same length as this.Records
            Int32 LastIndex = -1;
            Int32 LastOrder = 0;
            for (Int32 j = 0; j < CurrentOrders.Length; j++)
            {
                Int32 NextOrder = CurrentOrders[j];
                if (NextOrder != Int32.MaxValue)  // See if this record has an order set
                {
                    // Orders that are set must strictly increase in list order. A tie or a drop
                    // means the numbering cannot be repaired locally, so everything is reset to
                    // 100, 200, and so on. Note that a first set value of 0 or less is accepted,
                    // since LastIndex is -1 then.
                    if (NextOrder <= LastOrder && LastIndex >= 0)  // This record's order can't be <= preceding record's order
                        return GetDefaultOrderFields(CurrentOrders.Length);  // Something went really wrong, reset all
                    if (j > LastIndex + 1)  // There are records with unset orders, so we have to set some values
                    {
                        // Unset rows between two set rows are spaced evenly by integer division.
                        // For example, set 100, then two unset rows, then set 400: the increment
                        // is 300/3 = 100, giving 200 and 300.
                        Int32 Increment = (NextOrder - LastOrder) / (j - LastIndex);
                        // An increment of 0 means the gap is smaller than the number of rows to
                        // fit. For example, 100 and 101 with one row between gives 1/2 = 0, so
                        // everything is reset.
                        if (Increment == 0)  // There wasn't enough range to hold the new values, so we'll just re-assign everything
                            return GetDefaultOrderFields(CurrentOrders.Length);
                        Int32 CurrentOrder = LastOrder;
                        for (Int32 k = LastIndex + 1; k < j; k++)
                        {
                            CurrentOrder += Increment;
                            NewOrders[k] = CurrentOrder;
                        }
                    }
                    LastIndex = j;
                    LastOrder = NextOrder;
                }
            }

            // Trailing unset rows follow the last set order in steps of 100. If every row is
            // unset, they start from 0, giving 100, 200, and so on.
            if (CurrentOrders.Length > (LastIndex + 1))  // Last records (if any) have unset orders
            {
                Int32 Increment = 100;
                Int32 CurrentOrder = LastOrder;
                for (Int32 j = LastIndex + 1; j < CurrentOrders.Length; j++)
                {
                    // Guards against Int32 overflow near MaxValue by falling back to a full reset.
                    if (CurrentOrder > (Int32.MaxValue - Increment))
                        return GetDefaultOrderFields(CurrentOrders.Length);
                    CurrentOrder += Increment;
                    NewOrders[j] = CurrentOrder;
                }
            }
            return NewOrders;
        }

        private static Int32[] GetDefaultOrderFields(Int32 RecordCount)
        {
            Int32[] DefaultOrders = new Int32[RecordCount];
            Int32 CurrentOrder = 100;
            for (Int32 j = 0; j < RecordCount; j++)
            {
                DefaultOrders[j] = CurrentOrder;
                CurrentOrder += 100;
            }
            return DefaultOrders;
        }
        #endregion

        #region AnswerOrderComparer
        /***************************************************************************/
        /* The AnswerOrderComparer is used to assist sorting the collection.
         * Use list.Sort(new AnswerOrderComparer()) to invoke. */

        public class AnswerOrderComparer : IComparer<FullAnswer>
        {
            /***************************************************************************/
            public int Compare(FullAnswer x, FullAnswer y)
            {
                // A null entry sorts as if its order were MaxValue, which places it with the unset
                // answers at the end.
                Int32 x_order = x == null ? int.MaxValue : x.AnswerOrder;
                Int32 y_order = y == null ? int.MaxValue : y.AnswerOrder;
                return x_order.CompareTo(y_order);
            }
        }

        #endregion

        #endregion
    }
    #endregion

    #region QuestionAssignment
    /***************************************************************************/
    /* A QuestionAssignment is a link between a question and a group, study,
     * or site. It indicates that a question should be included for that 
     * group, site or study. */

    public class QuestionAssignment
    {
        public QuestionAssignment()
        {
            m_iQuestionIntID = 0;
            m_gQuestionID = Guid.Empty;
            m_iMappedID = 0;
            m_sDefaultAnswer = null;
            m_DefinesStandard = false;

            RecordExists = false;
            IsDirty = false;
            DeleteRecord = false;
        }

        #region Public methods
        /***************************************************************************/
        /* Call this method when you've successfully saved the data for 
         * this answer to the DB, so it knows it doesn't need another save. */

        public void SaveSucceeded()
        {
            IsDirty = false;
            // After a successful delete the record no longer exists. With DeleteRecord still set,
            // NeedsSave returns false from then on.
            RecordExists = !(DeleteRecord);
        }
        #endregion

        #region Private variables
        private Guid    m_gQuestionID;
        private int     m_iQuestionIntID;
        private int     m_iMappedID;
        private string  m_sDefaultAnswer;
        private bool    m_DefinesStandard;
        #endregion

        #region Properties

        #region NeedsSave
        /***************************************************************************/
        /* Added after 12605 was released; we could not import a Q or A w/ no assignments, so 
         * there was no way to bring in just an Q&A. But if a Q&A was assigned only to a 
         * studyID 0, it was in the ecields2 table; then if the question was assigned to an answer,
         * that line was added to the ecieldlabel_answers2 table. If they exported and commented out 
         * some questions/answers deletions later did not get deleted. So added this method. */

        public bool NeedsSave
        {
            get
            {
                if (DeleteRecord && (!(RecordExists)))
                    return false;

                return ((IsDirty) || (DeleteRecord) || (!(RecordExists)));
            }
        }
        #endregion

        #region QuestionID, QuestionIntID, MappedID, DefaultAnswer
        public Guid QuestionID
        {
            get
            {
                return m_gQuestionID;
            }
            set
            {
                if (m_gQuestionID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gQuestionID = value;
                }
            }
        }

        public int QuestionIntID
        {
            get
            {
                return m_iQuestionIntID;
            }
            set
            {
                if (m_iQuestionIntID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iQuestionIntID = value;
                }
            }
        }

        public int MappedID
        {
            get
            {
                return m_iMappedID;
            }
            set
            {
                if (m_iMappedID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iMappedID = value;
                }
            }
        }

        public string DefaultAnswer
        {
            get
            {
                return m_sDefaultAnswer;
            }
            set
            {
                if (m_sDefaultAnswer != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sDefaultAnswer = value;
                }
            }
        }
        #endregion

        #region DefinesStandard
        public bool DefinesStandard
        {
            get
            {
                return m_DefinesStandard;
            }
            set
            {
                if (m_DefinesStandard != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_DefinesStandard = value;
                }
            }
        }
        #endregion
        #endregion

        #region Public Variables

        public bool RecordExists;
        public bool IsDirty;
        public bool DeleteRecord;

        #endregion
    }
    #endregion

    #region QuestionAssignmentList (of QuestionAssignment)
    /***************************************************************************/
    /* This collection of QuestionAssignment objects makes it easy to check whether
     * an assignment to a given mapped ID already exists. */

    public class QuestionAssignmentList : List<QuestionAssignment>
    {
        /***************************************************************************/
        /* Call this method when you've successfully saved the data for 
         * these assignment to the DB, so it knows it doesn't need another save. */

        #region Method overrides

        #region Constructors
        public QuestionAssignmentList() : base() { }
        public QuestionAssignmentList(int capacity) : base(capacity) { }
        public QuestionAssignmentList(IEnumerable<QuestionAssignment> collection) : base(collection) { }
        #endregion
        #endregion

        #region Save-related methods
        public void SaveSucceeded()
        {
            foreach (QuestionAssignment assignment in this)
                assignment.SaveSucceeded();
        }
        #endregion

        #region GetMappedIDs
        /***************************************************************************/
        /* Used in arguments where a list of assigned MappedIDs is needed. */

        public List<int> GetMappedIDs()
        {
            List<int> list = new List<int>(this.Count);
            foreach (QuestionAssignment assignment in this)
                list.Add(assignment.MappedID);
            return list;
        }
        #endregion

        #region SubsetByQuestion
        /***************************************************************************/
        /* This method creates a new QuestionAssignmentList with just the assignments that 
         * apply to the given question. */

        public QuestionAssignmentList SubsetByQuestion(Guid QuestionID)
        {
            QuestionAssignmentList results = new QuestionAssignmentList();
            foreach (QuestionAssignment assignment in this)
            {
                if (assignment.QuestionID == QuestionID)
                    results.Add(assignment);
            }
            return results;
        }

        public QuestionAssignmentList SubsetByQuestion(int QuestionIntID)
        {
            QuestionAssignmentList results = new QuestionAssignmentList();
            foreach (QuestionAssignment assignment in this)
            {
                if (assignment.QuestionIntID == QuestionIntID)
                    results.Add(assignment);
            }
            return results;
        }
        #endregion

        #region Update, SetDeletedFlag
        /***************************************************************************/

        public void UpdateAssignments(List<int> AssignedIDs, Guid QuestionID)
        {
            // Go thru current list of assignments, and for every ID in the AssignedIDs list, reset the 
            // assignment. If any aren't, mark them as DeleteRecord.
            foreach (QuestionAssignment assignment in this)
            {
                // AssignedIDs is changed by the caller's reference: matched IDs are removed, and
                // whatever is left becomes the set of new rows. Callers must pass a list they can
                // give up. Remove takes out only the first occurrence, so duplicate IDs in the
                // input can still add a row.
                if (AssignedIDs.Contains(assignment.MappedID))
                {
                    // A row that is wanted again is un-deleted rather than re-added, which keeps
                    // its existing record.
                    assignment.DeleteRecord = false;
                    AssignedIDs.Remove(assignment.MappedID);
                }
                else
                    assignment.DeleteRecord = true;
            }

            // All remaining items in AssignedIDs are new and should now get added to  to the list.
            foreach (int ID in AssignedIDs)
            {
                // New assignments start with RecordExists false, so NeedsSave reports them as
                // inserts.
                QuestionAssignment assignment = new QuestionAssignment();
                assignment.MappedID = ID;
                assignment.QuestionID = QuestionID;
                this.Add(assignment);
            }
        }

        public void UpdateAssignments(List<int> AssignedIDs, int QuestionIntID)
        {
            // Go thru current list of assignments, and for every ID in the AssignedIDs list, reset the 
            // assignment. If any aren't, mark them as DeleteRecord.
            foreach (QuestionAssignment assignment in this)
            {
                if (AssignedIDs.Contains(assignment.MappedID))
                {
                    assignment.DeleteRecord = false;
                    AssignedIDs.Remove(assignment.MappedID);
                }
                else
                    assignment.DeleteRecord = true;
            }

            // All remaining items in AssignedIDs are new and should now get added to  to the list.
            foreach (int ID in AssignedIDs)
            {
                QuestionAssignment assignment = new QuestionAssignment();
                assignment.MappedID = ID;
                assignment.QuestionIntID = QuestionIntID;
                this.Add(assignment);
            }
        }

        // This method changes the DefaultAnswer on all assignments currently in the list.
        public void SetDefaultAnswer(string DefaultAnswer)
        {
            // Existing records become dirty only if the new value differs from the old one.
            foreach (QuestionAssignment assignment in this)
                assignment.DefaultAnswer = DefaultAnswer;
        }

        /***************************************************************************/
        /* The method below iterates thru the collection and sets the 
         * DeleteRecord flag on every assignment. */

        public void SetDeletedFlag()
        {
            foreach (QuestionAssignment assignment in this)
                assignment.DeleteRecord = true;
        }
        #endregion

        #region ReplaceQuestionID
        /***************************************************************************/
        /* This method was written to handle when a question is already assigned
         * to a given mappedid, but then is needed by a different frequency and
         * is imported into that freq as new. The old values get loaded at runtime,
         * but are then overwritten by the new values that get written to the KA file. */

        public void ReplaceQuestionID(int OldID, int NewID)
        {
            foreach (QuestionAssignment Assignment in this)
            {
                // Changing the ID on a stored assignment marks it dirty, so the new ID gets saved.
                if (Assignment.QuestionIntID == OldID)
                    Assignment.QuestionIntID = NewID;

            }
        }
        #endregion

        #region ContainsMappedID
        public bool ContainsMappedID(int MappedID)
        {
            foreach (QuestionAssignment assignment in this)
                if (assignment.MappedID == MappedID)
                    return true;

            return false;
        }
        #endregion
    }
    #endregion

    #region QuestionAnswerAssignment
    /***************************************************************************/
    /* A QuestionAnswerAssignment is a link between a question and answer. It indicates
     * that a question should be tied to a particular answer, for a certain group, site or study. */

    public class QuestionAnswerAssignment
    {
        public QuestionAnswerAssignment()
        {
            m_iAnswerIntID = 0;
            m_gAnswerID = Guid.Empty;
            m_iQuestionIntID = 0;
            m_gQuestionID = Guid.Empty;
            m_iMappedID = 0;
            m_iLeadTime = 0;

            RecordExists = false;
            IsDirty = false;
            DeleteRecord = false;
        }

        #region Public methods
        /***************************************************************************/
        /* Call this method when you've successfully saved the data for 
         * this answer to the DB, so it knows it doesn't need another save. */

        public void SaveSucceeded()
        {
            IsDirty = false;
            RecordExists = !(DeleteRecord);
        }
        #endregion

        #region Private variables
        private Guid    m_gAnswerID;         // Logical ID for the answer this assignment is made to
        private int     m_iAnswerIntID;
        private Guid    m_gQuestionID;      // Logical ID for the question this assignment is based on
        private int     m_iQuestionIntID;
        private int     m_iMappedID;        // Links this assignment to a grp, site, or study
        private int     m_iLeadTime;
        #endregion

        #region Properties

        #region NeedsSave
        /***************************************************************************/
        /* Added after 12605 was released; we could not import a Q or A w/ no assignments, so 
         * there was no way to bring in just an Q&A. But if a Q&A was assigned only to a 
         * studyID 0, it was in the ecields2 table; then if the question was assigned to an answer,
         * that line was added to the ecieldlabel_answers2 table. If they exported and commented out 
         * some questions/answers deletions later did not get deleted. So added this method. */

        public bool NeedsSave
        {
            get
            {
                if (DeleteRecord && (!(RecordExists)))
                    return false;

                return ((IsDirty) || (DeleteRecord) || (!(RecordExists)));
            }
        }
        #endregion

        #region AnswerID, AnswerIntID, QuestionID, QuestionIntID, MappedID
        public Guid AnswerID
        {
            get
            {
                return m_gAnswerID;
            }
            set
            {
                if (m_gAnswerID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gAnswerID = value;
                }
            }
        }
        
        public int AnswerIntID
        {
            get
            {
                return m_iAnswerIntID;
            }
            set
            {
                if (m_iAnswerIntID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iAnswerIntID = value;
                }
            }
        }

        public Guid QuestionID
        {
            get
            {
                return m_gQuestionID;
            }
            set
            {
                if (m_gQuestionID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gQuestionID = value;
                }
            }
        }
       
        public int QuestionIntID
        {
            get
            {
                return m_iQuestionIntID;
            }
            set
            {
                if (m_iQuestionIntID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iQuestionIntID = value;
                }
            }
        }

        public int MappedID
        {
            get
            {
                return m_iMappedID;
            }
            set
            {
                if (m_iMappedID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iMappedID = value;
                }
            }
        }

        public int LeadTime
        {
            get
            {
                return m_iLeadTime;
            }
            set
            {
                if (m_iLeadTime != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iLeadTime = value;
                }
            }
        }
        #endregion

        #endregion

        #region Public Variables

        public bool RecordExists;
        public bool IsDirty;
        public bool DeleteRecord;

        #endregion

    }
    #endregion

    #region QuestionAnswerAssignmentList (of QuestionAnswerAssignment)
    /***************************************************************************/
    /* This collection of QuestionAnswerAssignment objects makes it easy to check whether
     * an assignment to a given mapped ID already exists and find subsets of records
     * for a certain question or answer. */

    public class QuestionAnswerAssignmentList : List<QuestionAnswerAssignment>
    {
		#region Override constructors
        public QuestionAnswerAssignmentList() : base() { }
        public QuestionAnswerAssignmentList(int capacity) : base(capacity) { }
        public QuestionAnswerAssignmentList(IEnumerable<QuestionAnswerAssignment> collection) : base(collection) { }
        #endregion
        #region save succeeded

        /***************************************************************************/
        /* Call this method when you've successfully saved the data for 
         * these assignment to the DB, so it knows it doesn't need another save. */
        public void SaveSucceeded()
        {
            foreach (QuestionAnswerAssignment assignment in this)
                assignment.SaveSucceeded();
        }

        #endregion

        #region containing
        /***************************************************************************/
        /* Booleans indicating whether the collection contains an assignment 
         * to a given mapped ID. */

        public bool ContainsMappedID(int MappedID)
        {
            foreach (QuestionAnswerAssignment assignment in this)
                if (assignment.MappedID == MappedID)
                    return true;

            return false;
        }

        public bool ContainsQuestion(Guid QuestionID)
        {
            foreach (QuestionAnswerAssignment assignment in this)
                if (assignment.QuestionID == QuestionID)
                    return true;

            return false;
        }

        public bool ContainsQuestion(int QuestionIntID)
        {
            foreach (QuestionAnswerAssignment assignment in this)
                if (assignment.QuestionIntID == QuestionIntID)
                    return true;

            return false;
        }

        /// <summary>
        /// Searches for an assignment of the given answer ID.
        /// </summary>
        /// <param name="AnswerID">The Answer ID to search for.</param>
        /// <returns>True if an assignment was found with this Answer ID.</returns>
        public bool ContainsAnswer(Guid AnswerID)
        {
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.AnswerID == AnswerID)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Searches for an assignment of the given question ID.
        /// </summary>
        /// <param name="QuestionID">The Question ID to search for.</param>
        /// <returns>True if an assignment was found with this Question ID.</returns>
        public bool ContainsCategoryAnswer(Int32 QuestionID)
        {
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.QuestionIntID == QuestionID)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Searches for an assignment of the given answer ID.
        /// </summary>
        /// <param name="AnswerIntID">The Answer ID to search for.</param>
        /// <returns>True if an assignment was found with this Answer ID.</returns>
        public bool ContainsAnswer(Int32 AnswerIntID)
        {
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.AnswerIntID == AnswerIntID)
                    return true;
            }

            return false;
        }

        #endregion

        #region getting mapped IDs for a question
        public List<int> GetMappedIDsForQuestion(Guid QuestionID)
        {
            List<int> list = new List<int>(Count);
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.QuestionID == QuestionID)
                    list.Add(assignment.MappedID);
            }
            return list;
        }

        public List<int> GetMappedIDs()
        {
            List<int> list = new List<int>(Count);
            foreach (QuestionAnswerAssignment assignment in this)
            {
                list.Add(assignment.MappedID);
            }
            return list;
        }

        public List<int> GetMappedIDsForQuestion(int QuestionIntID)
        {
            List<int> list = new List<int>(Count);
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.QuestionIntID == QuestionIntID)
                    list.Add(assignment.MappedID);
            }
            return list;
        }

        #endregion

        #region Subsets
        /***************************************************************************/
        /* This method creates a new QuestionAnswerAssignmentList with just the assignments that 
         * apply to the given question. */

        public QuestionAnswerAssignmentList SubsetByQuestion(Guid QuestionID)
        {
            QuestionAnswerAssignmentList results = new QuestionAnswerAssignmentList();
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.QuestionID == QuestionID)
                    results.Add(assignment);
            }
            return results;
        }
        public QuestionAnswerAssignmentList SubsetByQuestion(int QuestionIntID)
        {
            QuestionAnswerAssignmentList results = new QuestionAnswerAssignmentList();
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.QuestionIntID == QuestionIntID)
                    results.Add(assignment);
            }
            return results;
        }

        #endregion

        #region Remove...
        /// <summary>
        /// This method removes assignments specified by Question ID.
        /// </summary>
        public void RemoveQuestion(Guid QuestionID)
        {
            // Loops backwards so that RemoveAt does not shift the indexes still to be checked.
            // This removes rows from memory only and does not flag them for delete in the DB.
            for (int index = (Count - 1); index >= 0; index--)
            {
                if (this[index].QuestionID == QuestionID)
                    this.RemoveAt(index);
            }
        }

        public void RemoveQuestion(Int32 QuestionIntID)
        {
            for (int index = (Count - 1); index >= 0; index--)
            {
                if (this[index].QuestionIntID == QuestionIntID)
                    this.RemoveAt(index);
            }
        }

        #endregion

        #region Remove...
        /// <summary>
        /// This method removes assignments specified by Answer ID.
        /// </summary>
        public void RemoveAnswer(Guid AnswerID)
        {
            for (int index = (Count - 1); index >= 0; index--)
            {
                if (this[index].AnswerID == AnswerID)
                    this.RemoveAt(index);
            }
        }

        public void RemoveAnswer(Int32 AnswerIntID)
        {
            for (int index = (Count - 1); index >= 0; index--)
            {
                if (this[index].AnswerIntID == AnswerIntID)
                    this.RemoveAt(index);
            }
        }

        #endregion

        #region SubsetByAnswer
        /***************************************************************************/
        /* This method creates a new QuestionAnswerAssignmentList with just the assignments that 
         * apply to the given answer. */

        public QuestionAnswerAssignmentList SubsetByAnswer(Guid AnswerID)
        {
            QuestionAnswerAssignmentList results = new QuestionAnswerAssignmentList();
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.AnswerID == AnswerID)
                    results.Add(assignment);
            }
            return results;
        }

        public QuestionAnswerAssignmentList SubsetByAnswer(Int32 AnswerIntID)
        {
            QuestionAnswerAssignmentList results = new QuestionAnswerAssignmentList();
            foreach (QuestionAnswerAssignment assignment in this)
            {
                if (assignment.AnswerIntID == AnswerIntID)
                    results.Add(assignment);
            }
            return results;
        }

        #endregion

        #region Update, SetDeletedFlag
        /***************************************************************************/
        /* The method below iterates over a list of QuestionAnswerAssignments and removes
         * entries that are not in passed-in list of ids.  After the loop adds any ids that
         * are left in the list after the iteration. */

        public void UpdateAssignments(List<int> AssignedIDs, Guid QuestionID, Guid AnswerID)
        {
            // Only this question's assignments are matched or flagged for delete. Because
            // SubsetByQuestion returns the same objects, the flags land on this list's entries.
            // AssignedIDs is consumed, the same way as in
            // QuestionAssignmentList.UpdateAssignments.
            foreach (QuestionAnswerAssignment assignment in SubsetByQuestion(QuestionID))
            {
                if (AssignedIDs.Contains(assignment.MappedID))
                {
                    assignment.DeleteRecord = false;
                    AssignedIDs.Remove(assignment.MappedID);
                }
                else
                    assignment.DeleteRecord = true;
            }

            // New rows are added to the whole list, not to the subset, tied to both the question
            // and the answer given.
            foreach (int ID in AssignedIDs)
            {
                QuestionAnswerAssignment assignment = new QuestionAnswerAssignment();
                assignment.MappedID = ID;
                assignment.QuestionID = QuestionID;
                assignment.AnswerID = AnswerID;
                this.Add(assignment);
            }
        }

        public void UpdateAssignments(List<int> AssignedIDs, int QuestionIntID, int AnswerIntID)
        {
            foreach (QuestionAnswerAssignment assignment in SubsetByQuestion(QuestionIntID))
            {
                if (AssignedIDs.Contains(assignment.MappedID))
                {
                    assignment.DeleteRecord = false;
                    AssignedIDs.Remove(assignment.MappedID);
                }
                else
                    assignment.DeleteRecord = true;
            }

            foreach (int ID in AssignedIDs)
            {
                QuestionAnswerAssignment assignment = new QuestionAnswerAssignment();
                assignment.MappedID = ID;
                assignment.QuestionIntID = QuestionIntID;
                assignment.AnswerIntID = AnswerIntID;
                this.Add(assignment);
            }
        }

        /***************************************************************************/
        /* The method below iterates thru the collection and sets the 
         * DeleteRecord flag on every assignment. */

        public void SetDeletedFlag()
        {
            foreach (QuestionAnswerAssignment assignment in this)
                assignment.DeleteRecord = true;
        }


        public bool AreAllDeleted()
        {
             // An empty list counts as all deleted.
             foreach (QuestionAnswerAssignment assignment in this)
            {
                if (!(assignment.DeleteRecord))
                    return false;
            }

           return true;
        }
        #endregion

        #region ReplaceAnswerID
        public void ReplaceAnswerID(int OldID, int NewID)
        {
            foreach (QuestionAnswerAssignment Assignment in this)
            {
                if (Assignment.AnswerIntID == OldID)
                    Assignment.AnswerIntID = NewID;
            }
        }
        #endregion

        #region ReplaceQuestionID
        public void ReplaceQuestionID(int OldID, int NewID)
        {
            foreach (QuestionAnswerAssignment Assignment in this)
            {
                if (Assignment.QuestionIntID == OldID)
                    Assignment.QuestionIntID = NewID;
            }
        }
        #endregion

        #region SetMappedID

        /// <summary>
        /// Sets every assignment to one MappedID. Stored records whose ID changes become dirty.
        /// </summary>
        public void SetMappedID(int NewID)
        {
            foreach (QuestionAnswerAssignment Assignment in this)
            {
                Assignment.MappedID = NewID;
            }
        }

        #endregion
    }
    #endregion
}
