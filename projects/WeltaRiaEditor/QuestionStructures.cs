using ZALDETIA.Language;
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
	// Used to store question group information in the editor modules.
	public struct QuestionGroup
	{
        public Guid GroupID;
		public string GroupName;
        public ExpandedState DefaultExpandedState;

        public override string ToString()
        {
            return GroupName;
        }
	}

	// Used to store question information in the editor modules.
	public struct Question
	{
        public Guid QuestionID;
        public string DisplayName;
        public string DefaultAnswer;
        public string GroupName;
        public QuestionTypes QuestionType;
        public string BackendName;
        public int QuestionIDInt;

        public override string ToString()
        {
            return DisplayName;
        }
	}
    // Used to store record information in the editor modules.
    public class Answer {
        public Guid AnswerID;
        public string DisplayName;

        public override string ToString() {
            return DisplayName;
        }
    }

    public class AnswerList:List<Answer>{

        public AnswerList()
        { }

        public AnswerList(int capacity) :
            base(capacity)
        { }

        public AnswerList(IEnumerable<Answer> collection) :
            base(collection) { }

        /// <summary>
        /// Walks from the end so that RemoveAt does not shift entries that are still to be checked;
        /// every answer with a matching ID is removed, not only the first, and an ID that is not
        /// present leaves the list unchanged.
        /// </summary>
        public void RemoveByID(Guid ID) {
            for(int index = this.Count - 1; index >=0; index--) {
                if(this[index].AnswerID == ID) {
                    this.RemoveAt(index);
                }
            }
        }

    }

    // Used for mullion dimension questions in the editor modules.
    public struct MullQuestion
	{
		public int		QuestionID;
        public string   DisplayName;
        public string   DefaultAnswer;

        public override string ToString()
        {
            return DisplayName;
        }
	}
	
	// Used for mullion dimension record in the editor modules.
	public struct MullAnswer
	{
		public int		AnswerID;
		public string	DisplayName;
		
        public override string ToString()
        {
            return DisplayName;
        }
	}

    // Used for room questions in the editor modules.
    public class RoomQuestion
    {
        public int QuestionID;
        public string DisplayName;
        public string DefaultAnswer;

        public override string ToString()
        {
            return DisplayName;
        }
    }

    // Used for room records in the editor modules.
    public class RoomAnswer
    {
        public int AnswerID;
        public string DisplayName;

        public override string ToString()
        {
            return DisplayName;
        }
    }

    // Used for dealing with GUID/ID and DisplayName/BackendName
    public class RecordIdAndName
    {
        public Guid ID { get; set; }
        public int IntID { get; set; }
        public string BackendName { get; set; }
        public string DisplayName { get; set; }

        /// <summary>
        /// Copies all four properties into a new object, so edits to the copy do not touch the
        /// original. The strings are shared, which is harmless because strings are immutable.
        /// </summary>
        public RecordIdAndName Clone()
        {
            return new RecordIdAndName
            {
                BackendName = BackendName,
                DisplayName = DisplayName,
                ID = ID,
                IntID = IntID
            };
        }
    }

    /// <summary>
    /// A question group and all questions in that group.
    /// This class has some extra fields that are not stored
    /// in the database table for questions groups that 
    /// might be useful to store temporarily.
    /// </summary>
    public class FullQuestionGroup
    {

        #region Member Variables
        private Guid m_gGroupID;
        private string m_sGroupName;
        private string m_sBackendName;
        private int m_iGroupOrder;
        private ExpandedState m_eDefaultExpandedState;

        private string m_sInfoLinkIconURL;
        private string m_sInfoLinkURL;
        private string m_sInfoLinkToolTipMessage;

        /// <summary>
        /// All the questions in this group.
        /// </summary>
        public FullQuestionList Questions;

        /// <summary>
        /// Set to true if there is a record in the database matching
        /// this record.
        /// </summary>
        public bool RecordExists;

        /// <summary>
        /// Set to true if the data in this record differs in any way
        /// from the database.  If RecordExists is false and IsDirty is
        /// true, the record will be inserted when saved.  If RecordExists
        /// is true and IsDirty is true, the record will be updated when
        /// saved.
        /// </summary>
        public bool IsDirty;

        /// <summary>
        /// Set to true if this record should be deleted from the database
        /// when the record (or entire list of records) is saved.
        /// </summary>
        public bool DeleteRecord;

        #endregion Member Variables

        #region Public Properties
        /// <summary>
        /// The unique identifier for this record on the question group table.
        /// </summary>
        public Guid GroupID
        {
            get { return m_gGroupID; }
            // Every tracked setter follows one rule: an assignment of the value already held does
            // nothing. A real change marks the record dirty only once RecordExists is true,
            // because a record that is not yet in the database is saved as an insert anyway (see
            // NeedsSave).
            set { if (m_gGroupID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gGroupID = value; 
                }
            } 
        }

        /// <summary>
        /// The name of this question group as it appears in the clientfdd.
        /// </summary>
        public string GroupName
        {
            get { return m_sGroupName; }
            set
            {
                if (m_sGroupName != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sGroupName = value;
                }
            }
        }

        /// <summary>
        /// The name of this question group in the backend.  This is the name
        /// that will be used in reports and may be returned by webservice calls.
        /// </summary>
        public string BackendName
        {
            get { return m_sBackendName; }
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

        /// <summary>
        /// The order in which the question group will be displayed.
        /// </summary>
        public int GroupOrder
        {
            get { return m_iGroupOrder; }
            set
            {
                if (m_iGroupOrder != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iGroupOrder = value;
                }
            }
        }

        /// <summary>
        /// The initial expanded state to display for this group in the clientfdd.
        /// </summary>
        public ExpandedState DefaultExpandedState
        {
            get { return m_eDefaultExpandedState; }
            set
            {
                if (m_eDefaultExpandedState != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_eDefaultExpandedState = value;
                }
            }
        }

        /// <summary>
        /// The integer ID for this question group.
        /// </summary>
        public int IntGroupID { get; set; }

        /// <summary>
        /// Falls back to GroupName when no backend name is set; both null and the empty string
        /// count as unset. With BackendName "" and GroupName "Glass", this returns "Glass".
        /// </summary>
        public string BackendNameToSave
        {
            get
            {
                if (m_sBackendName == null || m_sBackendName.Length == 0)
                    return m_sGroupName;

                return m_sBackendName;
            }
        }
        #endregion Public Properties

        public FullQuestionGroup()
        {
            m_gGroupID = Guid.Empty;
            m_sGroupName = null;
            m_sBackendName = null;
            // int.MaxValue sorts a new group after every ordered group, both under
            // FullQuestionGroupOrderComparer and in the input to UpdateOrder.
            m_iGroupOrder = int.MaxValue;
            // The default state is Expanded. RecordExists and IsDirty both start false, so a new
            // group needs a save even though IsDirty is false.
            m_eDefaultExpandedState = ExpandedState.Expanded;
            Questions = null;
            RecordExists = false;
            IsDirty = false;
            // -1 marks a group whose integer ID has not been assigned.
            IntGroupID = -1;
            m_sInfoLinkIconURL = null;
            m_sInfoLinkURL = null;
            m_sInfoLinkToolTipMessage = null;
        }

        public override string ToString()
        {
            return GroupName;
        }

        /// <summary>
        /// Called after this record and all related records and lists
        /// are successfully saved.
        /// </summary>
        public void SaveSucceeded()
        {
            IsDirty = false;
            // A record that was deleted no longer exists after the save. Any other record does
            // exist, which turns later edits into updates.
            RecordExists = !DeleteRecord;
            // Questions may be null when they are not loaded; in that case only this record's
            // flags are reset.
            if (Questions != null)
                Questions.SaveSucceeded();
        }

        /// <summary>
        /// True if this record or any record related to this one needs
        /// to be saved to the database.
        /// </summary>
        public bool NeedsSave
        {
            get
            {
                // A record that is marked for deletion but was never stored has nothing to save,
                // and this check has to come before the !RecordExists test below. Otherwise it
                // would be inserted.
                if (DeleteRecord && !RecordExists)
                    return false;
                // A record that is not stored yet always needs a save, even when IsDirty is false,
                // because setters only set IsDirty on records that already exist.
                return IsDirty || DeleteRecord || !RecordExists;
            }
        }
        public QuestionLevel QuestionLevel { get; set; }

        public bool IsDefaultGroup() {
            bool isDefault = false;
            // QuestionLevel is a reference type compared by reference. A null level counts as not
            // a default group.
            if(QuestionLevel != null)
            {
                if (QuestionLevel== QuestionLevel.DimensionsParentGroup ||
                    QuestionLevel == QuestionLevel.WrappingParentGroup ||
                    QuestionLevel == QuestionLevel.GrillesParentGroup)
                {
                    isDefault = true;
                }
            }
            return isDefault;
        }

        public string InfoLinkURL
        {
            get { return m_sInfoLinkURL; }
            set
            {
                // Null and the empty string count as the same value here, so changing one to the
                // other does not mark the record dirty. A change is recorded only when one side is
                // blank and the other is not, or when both are non-blank and differ.
                var existing = string.IsNullOrEmpty(m_sInfoLinkURL);
                var newData = string.IsNullOrEmpty(value);
                if (existing != newData || (!newData && m_sInfoLinkURL != value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sInfoLinkURL = value;
                }
            }
        }

        public string InfoLinkToolTipMessage
        {
            get { return m_sInfoLinkToolTipMessage; }
            set
            {
                // Same blank-equivalence rule as InfoLinkURL: switching between null and "" is not
                // a change.
                var existing = string.IsNullOrEmpty(m_sInfoLinkToolTipMessage);
                var newData = string.IsNullOrEmpty(value);
                if (existing != newData || (!newData && m_sInfoLinkToolTipMessage != value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sInfoLinkToolTipMessage = value;
                }
            }

        }

        public string InfoLinkIconURL
        {
            get { return m_sInfoLinkIconURL; }
            set
            {
                // Same blank-equivalence rule as InfoLinkURL: switching between null and "" is not
                // a change.
                var existing = string.IsNullOrEmpty(m_sInfoLinkIconURL);
                var newData = string.IsNullOrEmpty(value);
                if (existing != newData || (!newData && m_sInfoLinkIconURL != value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sInfoLinkIconURL = value;
                }
            }
        }
    }



    /// <summary>
    /// A list of FullQuestionGroup objects.
    /// </summary>
    public class FullQuestionGroupList : List<FullQuestionGroup>
    {
        public FullQuestionGroupList() : base() { }
        public FullQuestionGroupList(int capacity) : base(capacity) { }
        public FullQuestionGroupList(IEnumerable<FullQuestionGroup> collection) : base(collection) { }

        /// <summary>
        /// Should be called when all of the records in this group are saved to
        /// the database.
        /// </summary>
        public void SaveSucceeded()
        {
            // Cascades to each group and from there to its questions, so call this only after the
            // whole tree has been saved.
            foreach (FullQuestionGroup group in this)
                group.SaveSucceeded();
        }


        /// <summary>
        /// Returns the FullQuestionGroup for a specific group or null if this
        /// list does not contain that group.
        /// </summary>
        public FullQuestionGroup FindByID(Guid ID)
        {
            foreach (FullQuestionGroup group in this)
            {
                // Returns the first group whose GUID matches. If the list holds duplicate IDs, the
                // later ones are never found.
                if (group.GroupID.CompareTo(ID) == 0)
                    return group;
            }
            return null;
        }
        /// <summary>
        /// Returns all questions in all groups in this list as a single
        /// FullQuestionList object.
        /// </summary>
        /// <returns></returns>
        public FullQuestionList GetAllQuestions()
        {
            // Groups whose Questions are null are skipped. The question objects themselves are
            // shared with their groups, not copied.
            FullQuestionList allQuestions = new FullQuestionList();
            foreach (FullQuestionGroup group in this)
            {
                if (group.Questions != null)
                    allQuestions.AddRange(group.Questions);
            }
            return allQuestions;
        }

        /// <summary>
        /// Resets the order of all question groups to be 100, 200, 300,
        /// 400...
        /// </summary>
        public void ResetOrder()
        {
            // Gaps of 100 leave room to place an item between two others without renumbering. With
            // three groups the orders become 100, 200, 300. This marks every existing group dirty
            // whose order changes.
            int order = 100;
            foreach (FullQuestionGroup group in this)
            {
                group.GroupOrder = order;
                order += 100;
            }
        }
        /// <summary>
        /// Updates the order field of each question group in this list
        /// by checking the order and re-ordering all records sequentially.
        /// This should be used as a last resort because it changes the
        /// order field of all records in the list.  This method might
        /// be used after records are added to this list through the UI,
        /// but it makes sense to use one of the methods that makes the
        /// order field make sense anyway (like where the new record is
        /// supplied a Record from Cue object).
        /// </summary>
        public void UpdateOrder()
        {
            // prevent an exception where questionlist contains no records
            if (this.Count < 1) return;

            // build an array of all existing order values
            int[] orderArray = new int[this.Count];
            // Copies the orders in list position order, so the result depends on the current list
            // order, not on a sort.
            for (int iter = 0; iter < this.Count; iter++)
                orderArray[iter] = this[iter].GroupOrder;

            // hand off the re-ordering task to a static utility-method
            orderArray = FullAnswerList.UpdateOrderFields(orderArray);

            // resubmit back to the objects for set
            for (int iter = 0; iter < this.Count; iter++)
                this[iter].GroupOrder = orderArray[iter];
        }
        public class FullQuestionGroupOrderComparer : IComparer<FullQuestionGroup>
        {
            public int Compare(FullQuestionGroup x, FullQuestionGroup y)
            {
                // A null entry is treated as int.MaxValue and sorts last. It ties with any new
                // group that still has the default order.
                int xValue = x == null ? int.MaxValue : x.GroupOrder;
                int yValue = y == null ? int.MaxValue : y.GroupOrder;

                return xValue.CompareTo(yValue);
            }
        }
    }

    /// <summary>
    /// A question and all assignments and all answers associated with
    /// that question.  This class has some extra fields that are not
    /// stored in the database but might be useful for temporarily
    /// checking things like "DefaultAnswersDiffer."
    /// </summary>
    public class FullQuestion
    {

        #region Member Variables
        private Guid m_gQuestionID;
        private int m_iQuestionIntID;
        private bool m_Visible;
        private string m_sDisplayName;
        private string m_sBackendName;
        private QuestionTypes m_eQuestionType;
        private bool m_UOMConversion;
        private bool m_CausesRedraw;
        private bool m_CallQuestionChangeLogic;

        private int m_iQuestionOrder;

        private Guid m_gGroupID;

        private CommonLogicValues m_eCommonLogicValue;
        private bool m_DeleteGlass;

        private bool m_ExcludeFromHash;
        private bool m_IncludeInAttributeDisplay;
        private bool m_PreserveOnTransform;
        private bool m_AllowDrawingPreview;
        private bool m_RequireAllUnitsInWindowSetSelected;
        private LayoutQuestionTypes m_eLayoutQuestionType;

        private bool m_ShowInDEC;

        private string m_sDefaultAnswer;
        private TormeVex.StopTypeEnum m_eUnansweredStopType;

        /// <summary>
        /// Set to true  if the glass question that is included in an attribute has a 
        /// default key that is different from the mullion question that included it.
        /// </summary>
        public bool DefaultAnswersDiffer;
        private bool m_bIncludeInGC;
        private bool m_bIncludeInPref;
        private bool m_bAttrInconCheck;
        private bool m_bAttrCheckLocked;

        private string m_sInfoLinkIconURL;
        private string m_sInfoLinkURL;
        private string m_sMarketingText;

        /// <summary>
        /// The question assignments for this question.  If null, the assignments
        /// are not currently loaded.
        /// </summary>
        public QuestionAssignmentList Assignments;

        /// <summary>
        /// The answers associated with this question.  If null, the answers
        /// are not currently loaded.
        /// </summary>
        public FullAnswerList Answers;

        /// <summary>
        /// Set to true if there is a record in the database matching
        /// this record.
        /// </summary>
        public bool RecordExists;

        /// <summary>
        /// Set to true if the data in this record differs in any way
        /// from the database.  If RecordExists is false and IsDirty is
        /// true, the record will be inserted when saved.  If RecordExists
        /// is true and IsDirty is true, the record will be updated when
        /// saved.
        /// </summary>
        public bool IsDirty;

        /// <summary>
        /// Set to true if this record should be deleted from the database
        /// when the record (or entire list of records) is saved.
        /// </summary>
        public bool DeleteRecord;

        private QuestionExtraValueList m_lQuestionExtraValues;

        private QuestionLevel m_oQuestionLevel;

        #endregion Member Variables

        #region Public Properties

        /// <summary>
        /// The GUID of this question on the question table.
        /// </summary>
        public Guid QuestionID
        {
            get { return m_gQuestionID; }
            set { if (m_gQuestionID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gQuestionID = value;
                }
            }
        }

        /// <summary>
        /// The int ID of this question.  This is a deprecated concept.
        /// Questions now go by make/model and GUID.
        /// </summary>
        public int QuestionIntID
        {
            get { return m_iQuestionIntID; }
            set { if (m_iQuestionIntID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iQuestionIntID = value;
                }
            }
        }
        
        /// <summary>
        /// True if this question is visible in the clientfdd.
        /// This property is deprecated in version 8.1.
        /// </summary>
        public bool Visible
        {
            get { return m_Visible; }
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

        /// <summary>
        /// The name of this question displayed in the clientfdd to end users.
        /// </summary>
        public string DisplayName
        {
            get { return m_sDisplayName; }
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

        /// <summary>
        /// The name of this question in the backend.  This is the name that will
        /// appear in reports and might be returned in web service calls.
        /// </summary>
        public string BackendName
        {
            get { return m_sBackendName; }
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

        /// <summary>
        /// The type of question.  Is it a UI, Numeric, Multichoice, etc.
        /// </summary>
        public QuestionTypes QuestionType
        {
            get { return m_eQuestionType; }
            set
            {
                if (m_eQuestionType != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_eQuestionType = value;
                }
            }
        }

        /// <summary>
        /// Determines which units of measure are used in a Numeric with
        /// conversion question.
        /// </summary>
        public bool UOMConversion
        {
            get { return m_UOMConversion; }
            set
            {
                if (m_UOMConversion != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_UOMConversion = value;
                }
            }
        }

        /// <summary>
        /// True if the clientfdd should redraw the design when the answer 
        /// to this question changes.
        /// </summary>
        public bool CausesRedraw
        {
            get { return m_CausesRedraw; }
            set
            {
                if (m_CausesRedraw != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_CausesRedraw = value;
                }
            }
        }

        /// <summary>
        /// True if clientfdd should call question change logic when the answer to
        /// this question changes.
        /// </summary>
        public bool CallQuestionChangeLogic
        {
            get { return m_CallQuestionChangeLogic; }
            set
            {
                if (m_CallQuestionChangeLogic != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_CallQuestionChangeLogic = value;
                }
            }
        }

        /// <summary>
        /// The order in which this question is displayed in the clientfdd.
        /// </summary>
        public int QuestionOrder
        {
            get { return m_iQuestionOrder; }
            set
            {
                if (m_iQuestionOrder != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_iQuestionOrder = value;
                }
            }
        }

        /// <summary>
        /// The GUID of the question group for this question.
        /// </summary>
        public Guid GroupID
        {
            get { return m_gGroupID; }
            set { if (m_gGroupID != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_gGroupID = value;
                }
            }
        }

        /// <summary>
        /// Determines the type of glass that is assigned to an empty opening below
        /// the question level in a hierarchy.  If normal, glass is 
        /// not assigned, if centered, a lite of glass will be assigned, if watercut,
        /// dogear will be assigned.  Centered and water cut only work
        /// when an opening has no mullions or grills.
        /// </summary>
        public CommonLogicValues CommonLogicValue
        {
            get { return m_eCommonLogicValue; }
            set
            {
                if (m_eCommonLogicValue != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_eCommonLogicValue = value;
                }
            }
        }

        /// <summary>
        /// True will delete all of the glass upon redraw.
        /// </summary>
        public bool DeleteGlass
        {
            get { return m_DeleteGlass; }
            set
            {
                if (m_DeleteGlass != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_DeleteGlass = value;
                }
            }
        }

        /// <summary>
        /// True if when hashing, question logic should exclude the unit at this 
        /// level in a tree question hierarchy.
        /// </summary>
        public bool ExcludeFromHash
        {
            get { return m_ExcludeFromHash; }
            set
            {
                if (m_ExcludeFromHash != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_ExcludeFromHash = value;
                }
            }
        }

        /// <summary>
        /// If true, this question will be included when generating a new attribute.
        /// </summary>
        public bool IncludeInAttributeDisplay
        {
            get { return m_IncludeInAttributeDisplay; }
            set
            {
                if (m_IncludeInAttributeDisplay != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_IncludeInAttributeDisplay = value;
                }
            }
        }

        public bool PreserveOnTransform
        {
            get { return m_PreserveOnTransform; }
            set
            {
                if (m_PreserveOnTransform != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_PreserveOnTransform = value;
                }
            }
        }

        public bool AllowDrawingPreview
        {
            get { return m_AllowDrawingPreview; }
            set
            {
                if (m_AllowDrawingPreview != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_AllowDrawingPreview = value;
                }
            }
        }

        public bool RequireAllUnitsInWindowSetSelected
        {
            get { return m_RequireAllUnitsInWindowSetSelected; }
            set
            {
                if (m_RequireAllUnitsInWindowSetSelected != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_RequireAllUnitsInWindowSetSelected = value;
                }
            }
        }

        /// <summary>
        /// The service layout questions type for this question.
        /// </summary>
        public LayoutQuestionTypes LayoutQuestionType
        {
            get { return m_eLayoutQuestionType; }
            set
            {
                if (m_eLayoutQuestionType != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_eLayoutQuestionType = value;
                }
            }
        }

        /// <summary>
        /// True if this question should show up in the DEC.
        /// </summary>
        public bool ShowInDEC
        {
            get { return m_ShowInDEC; }
            set
            {
                if (m_ShowInDEC != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_ShowInDEC = value;
                }
            }
        }

        /// <summary>
        /// The key of the default answer for this question.
        /// </summary>
        public string DefaultAnswer
        {
            get { return m_sDefaultAnswer; }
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

        public TormeVex.StopTypeEnum UnansweredStopType
        {
            get { return m_eUnansweredStopType; }
            set
            {
                if (m_eUnansweredStopType != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_eUnansweredStopType = value;
                }
            }
        }

        /// <summary>
        /// True if a window equipment question is included in
        /// the global color hash logic 
        /// </summary>
        public bool IncludeInGC
        {
            get { return m_bIncludeInGC; }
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

        /// <summary>
        /// True if a glass question is included in
        /// the global color hash logic 
        /// </summary>
        public bool IncludeInPref
        {
            get { return m_bIncludeInPref; }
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
        /// <summary>
        /// True if a window equipment question is included in the location 
        /// attribute inconsistency check
        /// </summary>
        public bool CheckInconsistency
        {
            get { return m_bAttrInconCheck; }
            set
            {
                if (m_bAttrInconCheck != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_bAttrInconCheck = value;
                }
            }
        }

        /// <summary>
        /// True if a Attribute is "locked" from change in the fields after it has been set
        /// </summary>
        public bool InconsistencyCheckLocked
        {
            get { return m_bAttrCheckLocked; }
            set
            {
                if (m_bAttrCheckLocked != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_bAttrCheckLocked = value;
                }
            }
        }

        public QuestionLevel Level
        {
            get { return m_oQuestionLevel; }
            set { if(m_oQuestionLevel != value)
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_oQuestionLevel = value;
                }
            }
        }

        #endregion Public Properties

        public FullQuestion()
        {
            m_gQuestionID = Guid.Empty;
            m_iQuestionIntID = 0;
            m_Visible = true;
            m_sDisplayName = null;
            m_sBackendName = null;
            m_eQuestionType = QuestionTypes.MultiChoiceText;
            m_UOMConversion = false;
            m_CausesRedraw = true;
            m_CallQuestionChangeLogic = true;
            // int.MaxValue places a new question after all ordered questions until ResetOrder or
            // UpdateOrder assigns a real value.
            m_iQuestionOrder = int.MaxValue;
            m_gGroupID = Guid.Empty;
            m_eCommonLogicValue = CommonLogicValues.Normal;
            m_DeleteGlass = false;
            m_ExcludeFromHash = false;
            m_IncludeInAttributeDisplay = true;
            m_PreserveOnTransform = false;
            m_RequireAllUnitsInWindowSetSelected = false;
            m_eLayoutQuestionType = LayoutQuestionTypes.Other;
            m_ShowInDEC = true;
            m_sDefaultAnswer = null;
            // These defaults are what a new question gets. Because RecordExists is false, setting
            // the same values later does not mark it dirty.
            m_eUnansweredStopType = TormeVex.StopTypeEnum.DON_T_STOP;

            DefaultAnswersDiffer = false;

            Assignments = null;
            Answers = null;
            RecordExists = false;
            IsDirty = false;
            m_bIncludeInGC = true;
            m_bIncludeInPref = true;
            m_bAttrInconCheck = false;
            m_bAttrCheckLocked = false;

            m_sInfoLinkIconURL = null;
            m_sInfoLinkURL = null;
            m_sMarketingText = null;

            // A null level is compared by reference in SameQuestion, so two questions that both
            // have no level can still match.
            m_oQuestionLevel = null;
        }


        /// <summary>
        /// Should be called when all of the records in this group are saved to
        /// the database.
        /// </summary>
        public void SaveSucceeded()
        {
            IsDirty = false;
            // A deleted record stops existing after the save. Assignments and Answers are reset
            // only when they are loaded; a null list is skipped.
            RecordExists = !DeleteRecord;
            if (Assignments != null)
                Assignments.SaveSucceeded();
            if (Answers != null)
                Answers.SaveSucceeded();
        }

        public override string ToString()
        {
            return DisplayName;
        }

        /// <summary>
        /// Returns the backendname if not empty or null, the displayname otherwise
        /// </summary>
        public string BackendNameToSave
        {
            get
            {
                // Null or empty backend name falls back to DisplayName. With BackendName null and
                // DisplayName "Width", this returns "Width".
                if (m_sBackendName == null || m_sBackendName.Length == 0)
                    return m_sDisplayName;

                return m_sBackendName;
            }
        }
        /// <summary>
        /// True if this record or any record related to this one needs
        /// to be saved to the database.
        /// </summary>
        public bool NeedsSave
        {
            get
            {
                // Marked for deletion but never stored: nothing to do. This must be checked before
                // the insert case below.
                if (DeleteRecord && !RecordExists)
                    return false;
                return IsDirty || DeleteRecord || !RecordExists;
            }
        }

        /// <summary>
        /// Determines if two questions are the same.  Two questions are the same
        /// when their level, group and question ID match.
        /// </summary>
        public static bool SameQuestion(FullQuestion q1, FullQuestion q2)
        {
            if (q1 == null)
                return (q2 == null);
            if (q2 == null)
                return false;
            // Level is compared by reference, not by value, and all three parts must match.
            // QuestionIntID is not part of the identity.
            return ((object)q1.Level == (object)q2.Level) && (q1.GroupID == q2.GroupID) && (q1.QuestionID == q2.QuestionID);
        }

        /// <summary>
        /// If the question assignments are set, this method determines the default answer as a string
        /// by looking at the assignments.  If all assignments have the same key (or no assignments),
        /// the default answer field will contain that key.  If more than one key is in the assignments,
        /// they will be displayed as a comma-delimited list and DefaultAnswersDiffer will be set
        /// to true.
        /// </summary>
        public void SetDefaultAnswerFromAssignments()
        {
            // With no assignments loaded, or none at all, the default answer is cleared rather
            // than left stale.
            if (Assignments == null || Assignments.Count == 0)
            {
                DefaultAnswer = null;
                DefaultAnswersDiffer = false;
            }
            else
            {
                List<string> defaultAnswers = new List<string>(Assignments.Count);
                foreach (QuestionAssignment assignment in Assignments)
                {
                    // Null defaults are ignored and duplicates are dropped. The first-seen order
                    // of the keys is kept.
                    if (assignment.DefaultAnswer != null &&
                        !defaultAnswers.Contains(assignment.DefaultAnswer))
                        defaultAnswers.Add(assignment.DefaultAnswer);
                }
                if (defaultAnswers.Count > 0)
                {
                    string allDefaultAnswers = defaultAnswers[0];
                    for (int iter = 1; iter < defaultAnswers.Count; iter++)
                        allDefaultAnswers = allDefaultAnswers + ", " + defaultAnswers[iter];
                    DefaultAnswersDiffer = (defaultAnswers.Count > 1);
                    // Goes through the DefaultAnswer setter, so a stored question becomes dirty
                    // when the derived text differs from what was there before.
                    DefaultAnswer = allDefaultAnswers;
                }
                else
                {
                    // All assignments had a null default, so the result is the same as having no
                    // assignments.
                    DefaultAnswer = null;
                    DefaultAnswersDiffer = false;
                }
            }
        }

        /// <summary>
        /// True if this is a numeric question or a numeric with conversion question.
        /// </summary>
        public bool IsNumeric
        {
            get
            {
                switch (QuestionType)
                {
                    case QuestionTypes.Numeric:
                    case QuestionTypes.NumericWithConversion:
                        return true;
                    default:
                        return false;
                }
            }
        }
        /// <summary>
        /// True if this is a multichoice or multi-choice text question.
        /// </summary>
        public bool IsMultiChoice
        {
            get
            {
                switch (QuestionType)
                {
                    case QuestionTypes.MultiChoice:
                    case QuestionTypes.MultiChoiceText:
                        return true;
                    default:
                        return false;
                }
            }
        }
    

        public string InfoLinkURL
        {
            get { return m_sInfoLinkURL; }
            set
            {
                var existing = string.IsNullOrEmpty(m_sInfoLinkURL);
                var newData = string.IsNullOrEmpty(value);
                if (existing != newData || (!newData && m_sInfoLinkURL != value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sInfoLinkURL = value;
                }
            }
        }

        public string MarketingText
        {
            get { return m_sMarketingText; }
            set
            {
                // Same blank-equivalence rule as InfoLinkURL: switching between null and "" is not
                // a change.
                var existing = string.IsNullOrEmpty(m_sMarketingText);
                var newData = string.IsNullOrEmpty(value);
                if (existing != newData || (!newData && m_sMarketingText != value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sMarketingText = value;
                }
            }

        }

        public string InfoLinkIconURL
        {
            get { return m_sInfoLinkIconURL; }
            set
            {
                // Same blank-equivalence rule as InfoLinkURL: switching between null and "" is not
                // a change.
                var existing = string.IsNullOrEmpty(m_sInfoLinkIconURL);
                var newData = string.IsNullOrEmpty(value);
                if (existing != newData || (!newData && m_sInfoLinkIconURL != value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_sInfoLinkIconURL = value;
                }
            }
        }

        public QuestionExtraValueList ExtraFieldValues
        { 
            get { return m_lQuestionExtraValues; }
            set {
                // When the current list is null, any assignment counts as a change, even assigning
                // null. After that the test uses Equals on the list, which is reference equality
                // unless QuestionExtraValueList overrides it.
                if ((m_lQuestionExtraValues == null) || !m_lQuestionExtraValues.Equals(value))
                {
                    if (RecordExists)
                        IsDirty = true;
                    m_lQuestionExtraValues = value;
                }
            }
        }
        public static bool TableUsesRepurposedInfoLinkToolTipMessageAsMarketingText(TranslationTables TranslationTable)
        {
            bool ret = false;
            // True only for the tables listed below; every other table, including any value added
            // to the enum later, returns false.
            switch (TranslationTable)
            {
                case TranslationTables.WindowDimensions:
                case TranslationTables.GrilleAppQuestion:
                case TranslationTables.Dimensions:
                case TranslationTables.GrillePatternQuestion:
                case TranslationTables.LayoutQuestions:
                case TranslationTables.Questions:
                case TranslationTables.WindowGroupDimensions:
                case TranslationTables.WrappingQuestions:
                    ret = true;
                    break;
            }

            return ret;
        }

    }
}
