/*
 * Provides a user control that edits the target question of a rule definition through five
 * drop-down lists: target type, question group, question, answer and property. Callers fill the
 * public Available lists. Each list's ListChanged event goes through an On…Modified method; when
 * the matching AutoRefresh flag is on, that method rebuilds a private filtered copy bound to the
 * combo box, led by an optional N/A entry. Combo box selection changes come out as
 * Selected…Changed events, which per-list reloading flags mute while a filtered list is being
 * rebuilt. LoadRuleDetails copies a rule's target into the selections, AreRuleDetailsValid checks
 * them and SaveDetailsToRule writes them back, each guided by the Show flags.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

using TormeVex.NameValue;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    /// <summary>
    /// An implemented control for interacting with a SimpleRule's TargetQuestion
    /// </summary>
    public partial class QnATargetControl : BaseControl
    {
        #region Private Members
        /// <summary>
        /// There is one reloading guard per filtered list. Each stays true for the whole
        /// clear-and-refill in the matching Refresh method. Any SelectedIndexChanged the combo box
        /// raises while its bound list is emptied and refilled then reaches the On…Selected…Changed
        /// method, which sees the flag and does not raise its public event.
        /// </summary>
        private bool m_bReloadingFilteredAvailableQuestionGroups;
        private bool m_bReloadingFilteredAvailableQuestions;
        private bool m_bReloadingFilteredAvailableAnswers;
        private bool m_bReloadingFilteredAvailableTargetTypes;
        private bool m_bReloadingFilteredAvailableProperties;

        /// <summary>
        /// These filtered lists are the DataSource of the combo boxes. Each holds an optional
        /// leading N/A entry followed by the entries of the matching public Available list, and
        /// only the Refresh methods change them. The Set…By… methods search these lists, not the
        /// Available lists, so a value can only be selected once a refresh has copied it here.
        /// </summary>
        private BindingList<NameGUID> m_oFilteredAvailableQuestionGroups = new BindingList<NameGUID>();
        private BindingList<NameGUID> m_oFilteredAvailableQuestions = new BindingList<NameGUID>();
        private BindingList<KeyValuePair<string, string>> m_oFilteredAvailableAnswers = new BindingList<KeyValuePair<string, string>>();
        private BindingList<KeyValuePair<string, SimpleRuleQuestionTypes>> m_oFilteredAvailableTargetTypes = new BindingList<KeyValuePair<string, SimpleRuleQuestionTypes>>();
        #endregion

        #region Constructors
        /// <summary>
        /// Creates a new instance of the QnATargetControl
        /// </summary>
        public QnATargetControl()
        {
            InitializeComponent();

            // Display and value members are set so the combo boxes show Name or Key, while
            // SelectedValue returns the ID Guid, the backend string or the SimpleRuleQuestionTypes
            // value. The validation, save and CurrentProperty code casts SelectedValue to exactly
            // these types, so changing a member name here breaks those casts.
            cbxQuestionGroups.DisplayMember = "Name";
            cbxQuestionGroups.ValueMember = "ID";
            cbxQuestionGroups.DataSource = m_oFilteredAvailableQuestionGroups;

            cbxQuestions.DisplayMember = "Name";
            cbxQuestions.ValueMember = "ID";
            cbxQuestions.DataSource = m_oFilteredAvailableQuestions;

            cbxAnswers.DisplayMember = "Key";
            cbxAnswers.ValueMember = "Value";
            cbxAnswers.DataSource = m_oFilteredAvailableAnswers;

            cbxTargetType.DisplayMember = "Key";
            cbxTargetType.ValueMember = "Value";
            cbxTargetType.DataSource = m_oFilteredAvailableTargetTypes;

            cbxProperties.DisplayMember = "Key";
            cbxProperties.ValueMember = "Value";
            // m_oFilteredAvailableProperties is declared further down the class, but like every
            // field initialiser it has already run before this constructor body, so the binding
            // gets a real list.
            cbxProperties.DataSource = m_oFilteredAvailableProperties;

            // These subscriptions mean every add, remove, reset or item change on a public
            // Available list calls the matching On…Modified method. Nothing reaches the combo
            // boxes unless AutoRefresh is on or a Refresh method is called.
            AvailableQuestionGroups.ListChanged += new ListChangedEventHandler(AvailableQuestionGroups_ListChanged);
            AvailableQuestions.ListChanged += new ListChangedEventHandler(AvailableQuestions_ListChanged);
            AvailableAnswers.ListChanged += new ListChangedEventHandler(AvailableAnswers_ListChanged);
            AvailableTargetTypes.ListChanged += new ListChangedEventHandler(AvailableTargetTypes_ListChanged);
            AvailableProperties.ListChanged += new ListChangedEventHandler(AvailableProperties_ListChanged);

            // Leaves no group selected, so SelectedQuestionGroup returns its blank fallback until
            // an entry is chosen.
            cbxQuestionGroups.SelectedIndex = -1;
        }
        #endregion

        #region Public Propeties
        /// <summary>
        /// The Available Groups
        /// </summary>
        public BindingList<NameGUID> AvailableQuestionGroups
        {
            // The list instance is fixed and has no setter. Callers change its contents, which
            // raises ListChanged and drives the handler wired in the constructor.
            get { return m_oAvailableQuestionGroups; }
        }
        private BindingList<NameGUID> m_oAvailableQuestionGroups = new BindingList<NameGUID>();

        /// <summary>
        /// The Available Questions
        /// </summary>
        public BindingList<NameGUID> AvailableQuestions
        {
            get { return m_oAvailableQuestions; }
        }
        private BindingList<NameGUID> m_oAvailableQuestions = new BindingList<NameGUID>();

        /// <summary>
        /// The Available Answers
        /// </summary>
        public BindingList<KeyValuePair<string, string>> AvailableAnswers
        {
            get { return m_oAvailableAnswers; }
        }
        private BindingList<KeyValuePair<string, string>> m_oAvailableAnswers = new BindingList<KeyValuePair<string, string>>();

        /// <summary>
        /// The Available Target Types
        /// </summary>
        public BindingList<KeyValuePair<string, SimpleRuleQuestionTypes>> AvailableTargetTypes
        {
            get { return m_oAvailableTargetTypes; }
        }
        private BindingList<KeyValuePair<string, SimpleRuleQuestionTypes>> m_oAvailableTargetTypes = new BindingList<KeyValuePair<string, SimpleRuleQuestionTypes>>();

        /// <summary>
        /// Available Groups will automatically refresh when the Available list is changed
        /// </summary>
        [DefaultValue(false)]
        public bool AutoRefreshAvailableQuestionGroups
        {
            // The setter only stores the flag. OnAvailableQuestionGroupsModified reads it on each
            // list change; while it is false the combo box keeps its old entries until
            // RefreshAvailableQuestionGroups is called.
            get { return bAutoRefreshAvailableQuestionGroups; }
            set
            {
                if (bAutoRefreshAvailableQuestionGroups != value)
                {
                    bAutoRefreshAvailableQuestionGroups = value;
                }
            }
        }
        private bool bAutoRefreshAvailableQuestionGroups;

        /// <summary>
        /// Available Questions will automatically refresh when the Available list is changed
        /// </summary>
        [DefaultValue(false)]
        public bool AutoRefreshAvailableQuestions
        {
            // The setter only stores the flag. OnAvailableQuestionsModified reads it to decide
            // whether a change to AvailableQuestions rebuilds the question combo box at once.
            get { return bAutoRefreshAvailableQuestions; }
            set
            {
                if (bAutoRefreshAvailableQuestions != value)
                {
                    bAutoRefreshAvailableQuestions = value;
                }
            }
        }
        private bool bAutoRefreshAvailableQuestions;

        /// <summary>
        /// Available Answers will automatically refresh when the Available list is changed
        /// </summary>
        [DefaultValue(false)]
        public bool AutoRefreshAvailableAnswers
        {
            // The setter only stores the flag, which OnAvailableAnswersModified reads on every
            // change to AvailableAnswers.
            get { return bAutoRefreshAvailableAnswers; }
            set
            {
                if (bAutoRefreshAvailableAnswers != value)
                {
                    bAutoRefreshAvailableAnswers = value;
                }
            }
        }
        private bool bAutoRefreshAvailableAnswers;

        /// <summary>
        /// Available TargetTypes will automatically refresh when the Available list is changed
        /// </summary>
        [DefaultValue(false)]
        public bool AutoRefreshAvailableTargetTypes
        {
            // The setter only stores the flag, which OnAvailableTargetTypesModified reads on every
            // change to AvailableTargetTypes.
            get { return bAutoRefreshAvailableTargetTypes; }
            set
            {
                if (bAutoRefreshAvailableTargetTypes != value)
                {
                    bAutoRefreshAvailableTargetTypes = value;
                }
            }
        }
        private bool bAutoRefreshAvailableTargetTypes;

        /// <summary>
        /// AllowBlankQuestionGroup property
        /// </summary>
        [DefaultValue(false)]
        public bool AllowBlankQuestionGroup
        {
            // Setting this only raises AllowBlankQuestionGroupChanged. The N/A entry is added or
            // dropped on the next RefreshAvailableQuestionGroups, not here. With the flag false
            // and an empty AvailableQuestionGroups list, a refresh leaves the combo box without
            // entries; SelectedValue is then null and AreRuleDetailsValid reports the group as not
            // selected.
            get { return m_bAllowBlankQuestionGroup; }
            set
            {
                if (m_bAllowBlankQuestionGroup != value)
                {
                    m_bAllowBlankQuestionGroup = value;
                    OnAllowBlankQuestionGroupChanged();
                }
            }
        }
        private bool m_bAllowBlankQuestionGroup;

        /// <summary>
        /// AllowBlankQuestion property
        /// </summary>
        [DefaultValue(true)]
        public bool AllowBlankQuestion
        {
            // Only raises AllowBlankQuestionChanged. RefreshAvailableQuestions reads the flag to
            // decide whether an N/A entry with Guid.Empty heads the question list.
            get { return m_bAllowBlankQuestion; }
            set
            {
                if (m_bAllowBlankQuestion != value)
                {
                    m_bAllowBlankQuestion = value;
                    OnAllowBlankQuestionChanged();
                }
            }
        }
        private bool m_bAllowBlankQuestion = true;

        /// <summary>
        /// AllowBlankAnswer property
        /// </summary>
        [DefaultValue(true)]
        public bool AllowBlankAnswer
        {
            // Only raises AllowBlankAnswerChanged. RefreshAvailableAnswers reads the flag to
            // decide whether an N/A pair with an empty Value heads the answer list.
            get { return m_bAllowBlankAnswer; }
            set
            {
                if (m_bAllowBlankAnswer != value)
                {
                    m_bAllowBlankAnswer = value;
                    OnAllowBlankAnswerChanged();
                }
            }
        }
        private bool m_bAllowBlankAnswer = true;

        /// <summary>
        /// AllowBlankTargetType property
        /// </summary>
        [DefaultValue(true)]
        public bool AllowBlankTargetType
        {
            // Unlike the other AllowBlank flags, this one adds no entry, because
            // RefreshAvailableTargetTypes never inserts an N/A pair. AreRuleDetailsValid reads it,
            // where false makes a selected None value an error. LoadRuleDetails also reads it,
            // where true together with ShowTargetType lets a rule without a target load without
            // error.
            get { return m_bAllowBlankTargetType; }
            set
            {
                if (m_bAllowBlankTargetType != value)
                {
                    m_bAllowBlankTargetType = value;
                    OnAllowBlankTargetTypeChanged();
                }
            }
        }
        private bool m_bAllowBlankTargetType = true;

        /// <summary>
        /// ShowQuestionGroups Property
        /// </summary>
        [DefaultValue(true)]
        public bool ShowQuestionGroups
        {
            // The setter calls OnShowQuestionGroupsChanged to show or hide the combo box and its
            // label. The same flag decides whether AreRuleDetailsValid checks the group and
            // whether SaveDetailsToRule writes GroupID and GroupName.
            get { return m_bShowQuestionGroups; }
            set
            {
                if (m_bShowQuestionGroups != value)
                {
                    m_bShowQuestionGroups = value;
                    OnShowQuestionGroupsChanged();
                }
            }
        }
        private bool m_bShowQuestionGroups = true;

        /// <summary>
        /// ShowQuestions Property
        /// </summary>
        [DefaultValue(true)]
        public bool ShowQuestions
        {
            // Hides or shows the question combo box and label. It also gates the question check in
            // validation and the QuestionID and DimensionID step in SaveDetailsToRule.
            get { return m_bShowQuestions; }
            set
            {
                if (m_bShowQuestions != value)
                {
                    m_bShowQuestions = value;
                    OnShowQuestionsChanged();
                }
            }
        }
        private bool m_bShowQuestions = true;

        /// <summary>
        /// ShowAnswers property
        /// </summary>
        [DefaultValue(true)]
        public bool ShowAnswers
        {
            // Hides or shows the answer combo box and label. It also gates the answer check in
            // validation and the AnswerName step in SaveDetailsToRule.
            get { return m_bShowAnswers; }
            set
            {
                if (m_bShowAnswers != value)
                {
                    m_bShowAnswers = value;
                    OnShowAnswersChanged();
                }
            }
        }
        private bool m_bShowAnswers = true;

        /// <summary>
        /// ShowTargetType property
        /// </summary>
        [DefaultValue(false)]
        public bool ShowTargetType
        {
            // Defaults to false, unlike the group, question and answer flags. While it is false,
            // SaveDetailsToRule neither changes the target type nor can set TargetQuestion to
            // null, and validation skips the type.
            get { return m_bShowTargetType; }
            set
            {
                if (m_bShowTargetType != value)
                {
                    m_bShowTargetType = value;
                    OnShowTargetTypeChanged();
                }
            }
        }
        private bool m_bShowTargetType = false;
        #endregion

        #region Public Methods
        /// <summary>
        /// Gets or sets the group currently selected in the FilteredAvailableQuestionGroups
        /// </summary>
        public NameGUID SelectedQuestionGroup
        {
            get 
            {
                // Never returns null: with no selection it returns a new pair with an empty Name
                // and Guid.Empty. That pair differs from the N/A entry added by
                // RefreshAvailableQuestionGroups, whose Name is Strings.NA, although both carry
                // Guid.Empty as ID.
                if (cbxQuestionGroups.SelectedItem != null)
                {
                    return (NameGUID)cbxQuestionGroups.SelectedItem;
                }
                else
                {
                    return new NameGUID { Name = "", ID = Guid.Empty };
                }
            }
            set
            {
                cbxQuestionGroups.SelectedItem = value;
            }
        }

        /// <summary>
        /// Gets or sets the question currently selected in the FilteredAvailableQuestions
        /// </summary>
        public NameGUID SelectedQuestion
        {
            get
            {
                // Same fallback as SelectedQuestionGroup: with no selection the result has an
                // empty Name and Guid.Empty, so callers can test the ID without a null check.
                if (cbxQuestions.SelectedItem != null)
                {
                    return (NameGUID)cbxQuestions.SelectedItem;
                }
                else
                {
                    return new NameGUID { Name = "", ID = Guid.Empty };
                }
            }
            set
            {
                cbxQuestions.SelectedItem = value;
            }
        }

        /// <summary>
        /// Gets or sets the answer currently selected in the FilteredAvailableAnswers
        /// </summary>
        public KeyValuePair<string, string> SelectedAnswer
        {
            get
            {
                // With no selection the result is an empty-keyed, empty-valued pair. The N/A entry
                // has Strings.NA as Key but also an empty Value, so both read as no answer by
                // Value.
                if (cbxAnswers.SelectedItem != null)
                {
                    return (KeyValuePair<string, string>)cbxAnswers.SelectedItem;
                }
                else
                {
                    return new KeyValuePair<string, string>("", "");
                }
            }
            set
            {
                cbxAnswers.SelectedItem = value;
            }
        }

        /// <summary>
        /// Gets or sets the target type currently selected in the FilteredAvailableTargetTypes
        /// </summary>
        public SimpleRuleQuestionTypes SelectedTargetType
        {
            get 
            { 
                // SelectedValue is the Value of the selected pair, so it casts straight to
                // SimpleRuleQuestionTypes. With nothing selected, None is returned.
                if(cbxTargetType.SelectedValue != null)
                {
                    return (SimpleRuleQuestionTypes)cbxTargetType.SelectedValue;
                }
                else
                {
                    return SimpleRuleQuestionTypes.None;
                }
            }
            set { cbxTargetType.SelectedValue = value; }
        }

        /// <summary>
        /// Selects the group in the FilteredAvailableQuestionGroups that had the supplied BackendName
        /// </summary>
        public void SetSelectedQuestionGroupByBackendName(string QuestionGroupBackendName)
        {
            // Matches on Name, the text shown in the combo box, and selects the first equal entry.
            // If no entry matches, the current selection stays as it was and nothing reports the
            // miss.
            foreach (NameGUID Group in m_oFilteredAvailableQuestionGroups)
            {
                if (Group.Name == QuestionGroupBackendName)
                {
                    cbxQuestionGroups.SelectedItem = Group;
                    return;
                }
            }
        }

        /// <summary>
        /// Same search by ID. Passing Guid.Empty selects the N/A entry when AllowBlankQuestionGroup
        /// put one at the head of the list, because that entry's ID is Guid.Empty and it is found
        /// first.
        /// </summary>
        public void SetSelectedQuestionGroupByID(Guid QuestionGroupID)
        {
            foreach (NameGUID Group in m_oFilteredAvailableQuestionGroups)
            {
                if (Group.ID == QuestionGroupID)
                {
                    cbxQuestionGroups.SelectedItem = Group;
                    return;
                }
            }
        }

        /// <summary>
        /// Selects the question in the FilteredAvailableQuestions that had the supplied ID
        /// </summary>
        public void SetSelectedQuestionByID(Guid QuestionID)
        {
            // Searches only the filtered questions, so the question must already have been copied
            // there by RefreshAvailableQuestions. LoadRuleDetails also passes dimension IDs
            // through this method.
            foreach (NameGUID Question in m_oFilteredAvailableQuestions)
            {
                if (Question.ID == QuestionID)
                {
                    cbxQuestions.SelectedItem = Question;
                    return;
                }
            }
        }

        /// <summary>
        /// Selects the answer in the FilteredAvailableAnswers that had the supplied BackendName
        /// </summary>
        public void SetSelectedAnswerByBackendName(string AnswerBackendName)
        {
            // Compares against the pair's Value, the backend name, not the Key shown to the user.
            // An empty string matches the N/A entry, whose Value is empty.
            foreach (KeyValuePair<string, string> Ans in m_oFilteredAvailableAnswers)
            {
                if (Ans.Value == AnswerBackendName)
                {
                    cbxAnswers.SelectedItem = Ans;
                    return;
                }
            }
        }

        /// <summary>
        /// Selects the property in the FilteredAvailableProperties that had the supplied name
        /// </summary>
        public void SetSelectedPropertyByPropertyName(string PropertyName)
        {
            // Same lookup on Value for properties; only the first matching pair is selected, and a
            // miss leaves the selection unchanged.
            foreach (KeyValuePair<string, string> Prop in m_oFilteredAvailableProperties)
            {
                if (Prop.Value == PropertyName)
                {
                    cbxProperties.SelectedItem = Prop;
                    return;
                }
            }
        }

        /// <summary>
        /// Selects the target Q type in the FilteredAvailableTargetTypes that had the supplied value
        /// </summary>
        public void SetSelectedTargetTypeByValue(SimpleRuleQuestionTypes TargetType)
        {
            // The first pair whose Value equals the type wins. None is found only if the caller
            // put a None pair into AvailableTargetTypes, since no blank entry is added for target
            // types.
            foreach (KeyValuePair<string, SimpleRuleQuestionTypes> TType in m_oFilteredAvailableTargetTypes)
            {
                if (TType.Value == TargetType)
                {
                    cbxTargetType.SelectedItem = TType;
                    return;
                }
            }
        }

        /// <summary>
        /// Updates the filtered question groups shown in the combo box using the data from the AvailableQuestionGroups BindingList
        /// </summary>
        public void RefreshAvailableQuestionGroups(bool UpdateSelectedQuestionGroup)
        {
            // Rebuilds the filtered group list from scratch under the reloading guard. With
            // AllowBlankQuestionGroup true and three available groups, the result has four
            // entries: N/A with Guid.Empty at index 0, then the three groups in their original
            // order.
            m_bReloadingFilteredAvailableQuestionGroups = true;
            m_oFilteredAvailableQuestionGroups.Clear();
            if (AllowBlankQuestionGroup)
            {
                m_oFilteredAvailableQuestionGroups.Add(new NameGUID { Name = WeltaRiaEditor.RuleBuilder.UI.Strings.NA, ID = Guid.Empty } );
            }
            foreach (NameGUID QuestionGroup in AvailableQuestionGroups)
            {
                m_oFilteredAvailableQuestionGroups.Add(QuestionGroup);
            }
            m_bReloadingFilteredAvailableQuestionGroups = false;
            // After the guard is lifted, a single SelectedQuestionGroupChanged is raised for a
            // non-null selection when the caller asks for it. This is the only selection event
            // that comes out of the rebuild.
            if (UpdateSelectedQuestionGroup && cbxQuestionGroups.SelectedItem != null)
            {
                OnSelectedQuestionGroupChanged();
            }
        }

        /// <summary>
        /// Updates the filtered questions shown in the combo box using the data from the AvailableQuestions BindingList
        /// </summary>
        public void RefreshAvailableQuestions(bool UpdateSelectedQuestion)
        {
            // Same rebuild as for groups, using AvailableQuestions and AllowBlankQuestion and its
            // own reloading guard.
            m_bReloadingFilteredAvailableQuestions = true;
            m_oFilteredAvailableQuestions.Clear();
            if (AllowBlankQuestion)
            {
                m_oFilteredAvailableQuestions.Add(new NameGUID { Name = WeltaRiaEditor.RuleBuilder.UI.Strings.NA, ID = Guid.Empty });
            }
            foreach (NameGUID Question in AvailableQuestions)
            {
                m_oFilteredAvailableQuestions.Add(Question);
            }
            m_bReloadingFilteredAvailableQuestions = false;
            if (UpdateSelectedQuestion && cbxQuestions.SelectedItem != null)
            {
                OnSelectedQuestionChanged();
            }
        }

        /// <summary>
        /// Updates the filtered answers shown in the combo box using the data from the AvailableAnswers BindingList
        /// </summary>
        public void RefreshAvailableAnswers(bool UpdateSelectedAnswer)
        {
            // Answers use a blank pair whose Key is Strings.NA and whose Value is an empty string.
            // SaveDetailsToRule and SetSelectedAnswerByBackendName therefore treat that entry as
            // no answer.
            m_bReloadingFilteredAvailableAnswers = true;
            m_oFilteredAvailableAnswers.Clear();
            if (AllowBlankAnswer)
            {
                m_oFilteredAvailableAnswers.Add(new KeyValuePair<string, string>(WeltaRiaEditor.RuleBuilder.UI.Strings.NA, ""));
            }
            foreach (KeyValuePair<string, string> Answer in AvailableAnswers)
            {
                m_oFilteredAvailableAnswers.Add(Answer);
            }
            m_bReloadingFilteredAvailableAnswers = false;
            if (UpdateSelectedAnswer && cbxAnswers.SelectedItem != null)
            {
                OnSelectedAnswerChanged();
            }
        }

        /// <summary>
        /// Updates the filtered target types shown in the combo box using the data from the AvailableTargetTypes BindingList
        /// </summary>
        public void RefreshAvailableTargetTypes(bool UpdateSelectedTargetType)
        {
            // Target types are copied as they are, with no blank entry whatever
            // AllowBlankTargetType holds. With an empty AvailableTargetTypes list the combo box is
            // left empty and SelectedTargetType returns None.
            m_bReloadingFilteredAvailableTargetTypes = true;
            m_oFilteredAvailableTargetTypes.Clear();
            foreach (KeyValuePair<string, SimpleRuleQuestionTypes> TargetType in AvailableTargetTypes)
            {
                m_oFilteredAvailableTargetTypes.Add(TargetType);
            }
            m_bReloadingFilteredAvailableTargetTypes = false;
            if (UpdateSelectedTargetType && cbxTargetType.SelectedItem != null)
            {
                OnSelectedTargetTypeChanged();
            }
        }
        #endregion

        #region BaseControl Implementation
        /// <summary>
        /// BaseControl Implementation
        /// </summary>
        public override RuleDetailControlTypes Type { get { return RuleDetailControlTypes.Target; } }

        /// <summary>
        /// BaseControl Implementation
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            // Only what is shown is checked: each combo box is tested only when its Show flag is
            // on. Nothing is tested while Visible is false, which in Windows Forms is also the
            // case while a parent is hidden, and true is returned then. Every failing check adds
            // its message, so one call can report several errors.
            bool RetVal = true;
            if (this.Visible)
            {
                if (ShowTargetType)
                {
                    // The target type fails when nothing is selected, or when blanks are not
                    // allowed and the selected value is None. Example: with AllowBlankTargetType
                    // false and a pair with Value None selected, the TargetTypeNotSelected message
                    // is added.
                    if (cbxTargetType.SelectedValue == null || (!m_bAllowBlankTargetType && ((SimpleRuleQuestionTypes)cbxTargetType.SelectedValue) == SimpleRuleQuestionTypes.None))
                    {
                        ValidationErrors.AddMessage(WeltaRiaEditor.RuleBuilder.UI.Strings.RuleValidationTargetTypeNotSelected);
                        RetVal = false;
                    }
                }

                // Only a missing selection fails here. The N/A entry's SelectedValue is
                // Guid.Empty, not null, so it passes. The question and answer checks below behave
                // the same way, the N/A answer giving an empty string.
                if (ShowQuestionGroups && cbxQuestionGroups.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(WeltaRiaEditor.RuleBuilder.UI.Strings.RuleValidationQuestionGroupNotSelected);
                    RetVal = false;
                }

                if (ShowQuestions && cbxQuestions.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(WeltaRiaEditor.RuleBuilder.UI.Strings.RuleValidationTargetQuestionNotSelected);
                    RetVal = false;
                }

                if (ShowAnswers && cbxAnswers.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(WeltaRiaEditor.RuleBuilder.UI.Strings.RuleValidationTargetAnswerNotSelected);
                    RetVal = false;
                }
            }
            return RetVal;
        }

        /// <summary>
        /// BaseControl Implementation
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            // Copies the rule's TargetQuestion into the selections. Each Set call finds its value
            // only in the filtered lists, which must already have been refreshed. A missing value
            // leaves that combo box as it was, and no load error is added for it.
            bool RetVal = true;

            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                SetSelectedTargetTypeByValue(SourceRuleDef.ActionInformation.TargetQuestion.Type);
                SetSelectedQuestionGroupByID(SourceRuleDef.ActionInformation.TargetQuestion.GroupID);
                // A plain question target keeps its ID in QuestionID. SaveDetailsToRule saves
                // related-score targets with an empty QuestionID and the chosen entry in
                // DimensionID, and this branch reads whichever one is set back into the same
                // question combo box.
                if(SourceRuleDef.ActionInformation.TargetQuestion.QuestionID != Guid.Empty)
                {
                    SetSelectedQuestionByID(SourceRuleDef.ActionInformation.TargetQuestion.QuestionID);
                }
                else
                {
                    SetSelectedQuestionByID(SourceRuleDef.ActionInformation.TargetQuestion.DimensionID);
                }
                SetSelectedAnswerByBackendName(SourceRuleDef.ActionInformation.TargetQuestion.AnswerName);
                if (ShowProperties)
                {
                    // If the rule has a target property name, set the selected property to that 
                    SetSelectedPropertyByPropertyName(SourceRuleDef.ActionInformation.TargetPropertyName);
                }
            }
            else if (SourceRuleDef.ActionInformation.CustomActionFunctionID <= 0 && 
                (!ShowTargetType || !AllowBlankTargetType))
            {
                // Reached when the rule has no TargetQuestion. This is an error only if the rule
                // has no custom action function (CustomActionFunctionID zero or less) and a blank
                // target type is not acceptable, that is, ShowTargetType is off or
                // AllowBlankTargetType is false. Example: ID 0 with both flags true returns true
                // and adds no message.
                RetVal = false;
                LoadErrors.AddMessage(WeltaRiaEditor.RuleBuilder.UI.Strings.RuleTargetIsNull);
            }

            return RetVal;
        }

        /// <summary>
        /// BaseControl Implementation
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            // An existing TargetQuestion object is required and none is ever created; a null one
            // adds RuleTargetIsNull and returns false. The steps run in the order type, group,
            // question, answer, property. The group, question and answer steps each check
            // TargetQuestion again because the type step may set it to null.
            bool RetVal = true;

            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                // Set when the chosen type is a related composite, risk score or risk level. It
                // sends the selected question into DimensionID instead of QuestionID further down.
                bool bRelatedScore = false;

                if (ShowTargetType)
                {
                    if (cbxTargetType.SelectedValue != null && cbxTargetType.SelectedValue.ToString().Length > 0)
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = (SimpleRuleQuestionTypes)cbxTargetType.SelectedValue;
                        // RiskScore and Composite targets get AnswerValue "0"; other types leave
                        // AnswerValue untouched.
                        switch ((SimpleRuleQuestionTypes)cbxTargetType.SelectedValue)
                        {
                            case SimpleRuleQuestionTypes.RiskScore: //fall through
                            case SimpleRuleQuestionTypes.Composite:
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = "0";
                                break;

                            case SimpleRuleQuestionTypes.RelatedComposite: //fall through
                            case SimpleRuleQuestionTypes.RelatedRiskScore: //fall through
                            case SimpleRuleQuestionTypes.RelatedRiskLevel:
                                bRelatedScore = true;
                                break;
                        }
                    }
                    else
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.None;
                    }
                    // A None type, whether selected or the result of an empty selection, removes
                    // the whole TargetQuestion, so the group, question and answer steps are
                    // skipped. TargetPropertyName is still written below because it is stored on
                    // ActionInformation.
                    if (SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.None)
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion = null;
                    }
                }

                if (ShowQuestionGroups && SourceRuleDef.ActionInformation.TargetQuestion != null)
                {
                    // A real group stores its ID and displayed Name. The N/A entry or no selection
                    // clears both, so Guid.Empty here always means no group.
                    if (cbxQuestionGroups.SelectedValue != null && (Guid)cbxQuestionGroups.SelectedValue != Guid.Empty)
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.GroupID = (Guid)cbxQuestionGroups.SelectedValue;
                        SourceRuleDef.ActionInformation.TargetQuestion.GroupName = ((NameGUID)cbxQuestionGroups.SelectedItem).Name;
                    }
                    else
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.GroupID = Guid.Empty;
                        SourceRuleDef.ActionInformation.TargetQuestion.GroupName = String.Empty;
                    }
                }

                if (ShowQuestions && SourceRuleDef.ActionInformation.TargetQuestion != null)
                {
                    // Example: with RelatedRiskScore selected and a question with ID G chosen,
                    // QuestionID and QuestionName are cleared and DimensionID becomes G with its
                    // name. With any other type, QuestionID becomes G and the dimension fields are
                    // cleared. Exactly one of the two ID fields is filled, which is what
                    // LoadRuleDetails relies on.
                    if (cbxQuestions.SelectedValue != null && (Guid)cbxQuestions.SelectedValue != Guid.Empty)
                    {
                        if (bRelatedScore)
                        {
                            SourceRuleDef.ActionInformation.TargetQuestion.QuestionID = Guid.Empty;
                            SourceRuleDef.ActionInformation.TargetQuestion.QuestionName = String.Empty;
                            SourceRuleDef.ActionInformation.TargetQuestion.DimensionID = (Guid)cbxQuestions.SelectedValue;
                            SourceRuleDef.ActionInformation.TargetQuestion.DimensionName = ((NameGUID)cbxQuestions.SelectedItem).Name;
                        }
                        else
                        {
                            SourceRuleDef.ActionInformation.TargetQuestion.QuestionID = (Guid)cbxQuestions.SelectedValue;
                            SourceRuleDef.ActionInformation.TargetQuestion.QuestionName = ((NameGUID)cbxQuestions.SelectedItem).Name;
                            SourceRuleDef.ActionInformation.TargetQuestion.DimensionID = Guid.Empty;
                            SourceRuleDef.ActionInformation.TargetQuestion.DimensionName = String.Empty;
                        }
                    }
                    else
                    {
                        // The N/A entry or no selection clears both the question fields and the
                        // dimension fields.
                        SourceRuleDef.ActionInformation.TargetQuestion.QuestionID = Guid.Empty;
                        SourceRuleDef.ActionInformation.TargetQuestion.QuestionName = String.Empty;
                        SourceRuleDef.ActionInformation.TargetQuestion.DimensionID = Guid.Empty;
                        SourceRuleDef.ActionInformation.TargetQuestion.DimensionName = String.Empty;
                    }
                }

                if (ShowAnswers && SourceRuleDef.ActionInformation.TargetQuestion != null)
                {
                    // SelectedValue is the backend name taken from the pair's Value. The N/A pair
                    // has an empty Value and is stored as an empty AnswerName.
                    if (cbxAnswers.SelectedValue != null && cbxAnswers.SelectedValue.ToString().Length > 0)
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = cbxAnswers.SelectedValue.ToString();
                    }
                    else
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = String.Empty;
                    }
                }

                // Unlike the three steps above, this one does not check TargetQuestion, because
                // the property name is stored on ActionInformation itself. A blank entry or no
                // selection stores an empty string.
                if (ShowProperties)
                {
                    if (cbxProperties.SelectedValue != null && cbxProperties.SelectedValue.ToString().Length > 0)
                    {
                        SourceRuleDef.ActionInformation.TargetPropertyName = cbxProperties.SelectedValue.ToString();
                    }
                    else
                    {
                        SourceRuleDef.ActionInformation.TargetPropertyName = String.Empty;
                    }
                }
            }
            else
            {
                RetVal = false;
                SaveErrors.AddMessage(WeltaRiaEditor.RuleBuilder.UI.Strings.RuleTargetIsNull);
            }

            return RetVal;
        }
        #endregion

        #region On Event Methods
        /// <summary>
        /// Raises the AvailableQuestionGroupsModified event
        /// </summary>
        protected virtual void OnAvailableQuestionGroupsModified(ListChangedEventArgs SourceArgs)
        {
            // The refresh runs before AvailableQuestionGroupsModified is raised, so handlers see
            // the rebuilt combo box. It is passed false, so it raises no selection event itself.
            // The last step instead raises SelectedQuestionGroupChanged when exactly one filtered
            // entry exists and is selected, for example only the N/A entry after the available
            // list was cleared with AllowBlankQuestionGroup on.
            if (AutoRefreshAvailableQuestionGroups)
            {
                RefreshAvailableQuestionGroups(false);
            }
            if (AvailableQuestionGroupsModified != null)
            {
                AvailableQuestionGroupsModified(this, SourceArgs);
            }
            if (AutoRefreshAvailableQuestionGroups && m_oFilteredAvailableQuestionGroups.Count == 1 && cbxQuestionGroups.SelectedItem != null)
            {
                OnSelectedQuestionGroupChanged();
            }
        }
        /// <summary>
        /// Raises the AvailableQuestionsModified event
        /// </summary>
        protected virtual void OnAvailableQuestionsModified(ListChangedEventArgs SourceArgs)
        {
            // Same order as for groups: rebuild first, then the public event, then the selection
            // event when exactly one filtered question is left and selected.
            if (AutoRefreshAvailableQuestions)
            {
                RefreshAvailableQuestions(false);
            }
            if (AvailableQuestionsModified != null)
            {
                AvailableQuestionsModified(this, SourceArgs);
            }
            if (AutoRefreshAvailableQuestions && m_oFilteredAvailableQuestions.Count == 1 && cbxQuestions.SelectedItem != null)
            {
                OnSelectedQuestionChanged();
            }
        }
        /// <summary>
        /// Raises the AvailableAnswersModified event
        /// </summary>
        protected virtual void OnAvailableAnswersModified(ListChangedEventArgs SourceArgs)
        {
            // Same order for answers: refresh, AvailableAnswersModified, then
            // SelectedAnswerChanged when the single remaining entry is selected.
            if (AutoRefreshAvailableAnswers)
            {
                RefreshAvailableAnswers(false);
            }
            if (AvailableAnswersModified != null)
            {
                AvailableAnswersModified(this, SourceArgs);
            }
            if (AutoRefreshAvailableAnswers && m_oFilteredAvailableAnswers.Count == 1 && cbxAnswers.SelectedItem != null)
            {
                OnSelectedAnswerChanged();
            }
        }
        /// <summary>
        /// Raises the AvailableTargetTypesModified event
        /// </summary>
        protected virtual void OnAvailableTargetTypesModified(ListChangedEventArgs SourceArgs)
        {
            // Same order for target types. Because no blank entry is ever added, a count of one
            // here means exactly one real type is available.
            if (AutoRefreshAvailableTargetTypes)
            {
                RefreshAvailableTargetTypes(false);
            }
            if (AvailableTargetTypesModified != null)
            {
                AvailableTargetTypesModified(this, SourceArgs);
            }
            if (AutoRefreshAvailableTargetTypes && m_oFilteredAvailableTargetTypes.Count == 1 && cbxTargetType.SelectedItem != null)
            {
                OnSelectedTargetTypeChanged();
            }
        }
        /// <summary>
        /// Raised when the AvailableQuestionGroups list is modified
        /// </summary>
        public event EventHandler<ListChangedEventArgs> AvailableQuestionGroupsModified;
        /// <summary>
        /// Raised when the AvailableQuestions list is modified
        /// </summary>
        public event EventHandler<ListChangedEventArgs> AvailableQuestionsModified;
        /// <summary>
        /// Raised when the AvailableAnswers list is modified
        /// </summary>
        public event EventHandler<ListChangedEventArgs> AvailableAnswersModified;
        /// <summary>
        /// Raised when the AvailableTargetTypes list is modified
        /// </summary>
        public event EventHandler<ListChangedEventArgs> AvailableTargetTypesModified;

        /// <summary>
        /// Raises the AllowBlankQuestionGroupChanged event
        /// </summary>
        protected virtual void OnAllowBlankQuestionGroupChanged()
        {
            // Only raises the event. The filtered list is not rebuilt here, so the change appears
            // after the next refresh.
            if (AllowBlankQuestionGroupChanged != null)
            {
                AllowBlankQuestionGroupChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the AllowBlankQuestionChanged event
        /// </summary>
        protected virtual void OnAllowBlankQuestionChanged()
        {
            if (AllowBlankQuestionChanged != null)
            {
                AllowBlankQuestionChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the AllowBlankAnswerChanged event
        /// </summary>
        protected virtual void OnAllowBlankAnswerChanged()
        {
            if (AllowBlankAnswerChanged != null)
            {
                AllowBlankAnswerChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raises the AllowBlankTargetTypeChanged event
        /// </summary>
        protected virtual void OnAllowBlankTargetTypeChanged()
        {
            if (AllowBlankTargetTypeChanged != null)
            {
                AllowBlankTargetTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raised when AllowBlankQuestionGroup changes
        /// </summary>
        public event EventHandler AllowBlankQuestionGroupChanged;
        /// <summary>
        /// Raised when AllowBlankQuestion changes
        /// </summary>
        public event EventHandler AllowBlankQuestionChanged;
        /// <summary>
        /// Raised when AllowBlankAnswer changes
        /// </summary>
        public event EventHandler AllowBlankAnswerChanged;
        /// <summary>
        /// Raised when AllowBlankTargetType changes
        /// </summary>
        public event EventHandler AllowBlankTargetTypeChanged;

        /// <summary>
        /// Raises the SelectedQuestionGroupChanged event
        /// </summary>
        protected virtual void OnSelectedQuestionGroupChanged()
        {
            // Every combo box SelectedIndexChanged and every refresh path comes through here. The
            // guard drops calls made while RefreshAvailableQuestionGroups clears and refills the
            // bound list.
            if (!m_bReloadingFilteredAvailableQuestionGroups && SelectedQuestionGroupChanged != null)
            {
                SelectedQuestionGroupChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the SelectedQuestionChanged event
        /// </summary>
        protected virtual void OnSelectedQuestionChanged()
        {
            // Muted by the question reloading guard in the same way, so rebuilding the question
            // list publishes no selection changes.
            if(!m_bReloadingFilteredAvailableQuestions && SelectedQuestionChanged != null)
            {
                SelectedQuestionChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the SelectedAnswerChanged event
        /// </summary>
        protected virtual void OnSelectedAnswerChanged()
        {
            if (!m_bReloadingFilteredAvailableAnswers && SelectedAnswerChanged != null)
            {
                SelectedAnswerChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the SelectedTargetTypeChanged event
        /// </summary>
        protected virtual void OnSelectedTargetTypeChanged()
        {
            if (!m_bReloadingFilteredAvailableTargetTypes && SelectedTargetTypeChanged != null)
            {
                SelectedTargetTypeChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raised when the selected question group changes
        /// </summary>
        public event EventHandler SelectedQuestionGroupChanged;
        /// <summary>
        /// Raised when the selected question changes
        /// </summary>
        public event EventHandler SelectedQuestionChanged;
        /// <summary>
        /// Raised when the selected answer changes
        /// </summary>
        public event EventHandler SelectedAnswerChanged;
        /// <summary>
        /// Raised when the selected target type changes
        /// </summary>
        public event EventHandler SelectedTargetTypeChanged;

        /// <summary>
        /// Raises the ShowQuestionGroupsChanged event
        /// </summary>
        protected virtual void OnShowQuestionGroupsChanged()
        {
            // Keeps the combo box and its label in step with the flag. The setter calls this only
            // when the value actually changes.
            cbxQuestionGroups.Visible = ShowQuestionGroups;
            lblGroup.Visible = ShowQuestionGroups;
            if (ShowQuestionGroupsChanged != null)
            {
                ShowQuestionGroupsChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the ShowQuestionsChanged event
        /// </summary>
        protected virtual void OnShowQuestionsChanged()
        {
            cbxQuestions.Visible = ShowQuestions;
            lblQuestion.Visible = ShowQuestions;
            if (ShowQuestionsChanged != null)
            {
                ShowQuestionsChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the ShowAnswersChanged event
        /// </summary>
        protected virtual void OnShowAnswersChanged()
        {
            cbxAnswers.Visible = ShowAnswers;
            lblAnswer.Visible = ShowAnswers;
            if (ShowAnswersChanged != null)
            {
                ShowAnswersChanged(this, new EventArgs());
            }
        }
        /// <summary>
        /// Raises the ShowTargetTypeChanged event
        /// </summary>
        protected virtual void OnShowTargetTypeChanged()
        {
            // Shows or hides the target type combo box and label together; this is the only place
            // their visibility follows ShowTargetType.
            cbxTargetType.Visible = ShowTargetType;
            lblTargetType.Visible = ShowTargetType;
            if (ShowTargetTypeChanged != null)
            {
                ShowTargetTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raised when ShowQuestionGroups changes
        /// </summary>
        public event EventHandler ShowQuestionGroupsChanged;
        /// <summary>
        /// Raised when ShowQuestions changes
        /// </summary>
        public event EventHandler ShowQuestionsChanged;
        /// <summary>
        /// Raised when ShowAnswers changes
        /// </summary>
        public event EventHandler ShowAnswersChanged;
        /// <summary>
        /// Raised when ShowTargetType changes
        /// </summary>
        public event EventHandler ShowTargetTypeChanged;
        #endregion

        #region Private Methods

        #region ListChanged
        /// <summary>
        /// Bridges the BindingList event to the overridable On method and passes the original
        /// change arguments on unchanged.
        /// </summary>
        private void AvailableQuestionGroups_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnAvailableQuestionGroupsModified(e);
        }

        private void AvailableQuestions_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnAvailableQuestionsModified(e);
        }

        private void AvailableAnswers_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnAvailableAnswersModified(e);
        }

        private void AvailableTargetTypes_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnAvailableTargetTypesModified(e);
        }
        #endregion

        #region Selection Changes
        /// <summary>
        /// Every selection change is forwarded, including those caused by list rebuilds or the Set
        /// methods. The reloading guard in OnSelectedQuestionGroupChanged decides whether it is
        /// published.
        /// </summary>
        private void cbxQuestionGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedQuestionGroupChanged();
        }

        private void cbxQuestions_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedQuestionChanged();
        }

        private void cbxAnswers_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedAnswerChanged();
        }

        private void cbxTargetType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedTargetTypeChanged();
        }
        #endregion
        #endregion
        #region ShowProperties
        /// <summary>
        /// ShowProperties property
        /// </summary>
        [DefaultValue(false)]
        public bool ShowProperties
        {
            // Also gates the property step of LoadRuleDetails and SaveDetailsToRule. While it is
            // false, TargetPropertyName is neither read into the combo box nor written from it.
            get { return m_bShowProperties; }
            set
            {
                if (m_bShowProperties != value)
                {
                    m_bShowProperties = value;
                    OnShowPropertiesChanged();
                }
            }
        }
        private bool m_bShowProperties;
        /// <summary>
        /// ShowPropertiesChanged event
        /// </summary>
        public event EventHandler ShowPropertiesChanged;
        /// <summary>
        /// Raises the ShowPropertiesChanged event
        /// </summary>
        protected virtual void OnShowPropertiesChanged()
        {
            cbxProperties.Visible = ShowProperties;
            lblProperties.Visible = ShowProperties;
            if (ShowPropertiesChanged != null)
            {
                ShowPropertiesChanged(this, new EventArgs());
            }
        }

        #endregion

        #region AllowBlankPropertyChanged
        public event EventHandler AllowBlankPropertyChanged;

        /// <summary>
        /// Raised only from the AllowBlankPropertyChanged setter path. The N/A property entry
        /// changes on the next RefreshAvailableProperties.
        /// </summary>
        protected virtual void OnAllowBlankPropertyChanged()
        {
            if (AllowBlankPropertyChanged != null)
            {
                AllowBlankPropertyChanged(this, new EventArgs());
            }
        }
        #endregion

        #region AvailableProperties

        public BindingList<KeyValuePair<string, string>> AvailableProperties
        {
            // Source list for properties. Its ListChanged event is wired in the constructor to
            // OnAvailablePropertiesModified.
            get { return m_oAvailableProperties; }
        }

        private BindingList<KeyValuePair<string, string>> m_oAvailableProperties = new BindingList<KeyValuePair<string, string>>();

        [DefaultValue(true)]
        public bool AllowBlankProperty
        {
            get { return m_bAllowBlankProperty; }
            set
            {
                if (m_bAllowBlankProperty != value)
                {
                    m_bAllowBlankProperty = value;
                    OnAllowBlankPropertyChanged();
                }
            }
        }
        private bool m_bAllowBlankProperty = true;

        private BindingList<KeyValuePair<string, string>> m_oFilteredAvailableProperties = new BindingList<KeyValuePair<string, string>>();

        #endregion
        #region private and protected methods
        private void cbxProperties_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedPropertyChanged();
        }

        /// <summary>
        /// Unlike the other selection raisers this one is not virtual, so subclasses cannot
        /// override it. It is muted by the property reloading guard.
        /// </summary>
        protected void OnSelectedPropertyChanged()
        {
            if (!m_bReloadingFilteredAvailableProperties && SelectedPropertyChanged != null)
            {
                SelectedPropertyChanged(this, new EventArgs());
            }
        }

        #endregion

        private void AvailableProperties_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnAvailablePropertiesModified(e);
        }

        public event EventHandler SelectedPropertyChanged;

        #region AvailablePropertiesModified
        public event EventHandler<ListChangedEventArgs> AvailablePropertiesModified;

        [DefaultValue(false)]
        public bool AutoRefreshAvailableProperties
        {
            // The setter only stores the flag, which OnAvailablePropertiesModified reads on every
            // change to AvailableProperties.
            get { return bAutoRefreshAvailableProperties; }
            set
            {
                if (bAutoRefreshAvailableProperties != value)
                {
                    bAutoRefreshAvailableProperties = value;
                }
            }
        }
        private bool bAutoRefreshAvailableProperties;

        public void RefreshAvailableProperties(bool UpdateSelectedProperty)
        {
            // Same rebuild as RefreshAvailableAnswers: an N/A pair with an empty Value comes first
            // when AllowBlankProperty is on, then the available properties in order, all under the
            // property reloading guard.
            m_bReloadingFilteredAvailableProperties = true;
            m_oFilteredAvailableProperties.Clear();
            if (AllowBlankProperty)
            {
                m_oFilteredAvailableProperties.Add(new KeyValuePair<string, string>(WeltaRiaEditor.RuleBuilder.UI.Strings.NA, ""));
            }
            foreach (KeyValuePair<string, string> Answer in AvailableProperties)
            {
                m_oFilteredAvailableProperties.Add(Answer);
            }
            m_bReloadingFilteredAvailableProperties = false;
            if (UpdateSelectedProperty && cbxProperties.SelectedItem != null)
            {
                OnSelectedPropertyChanged();
            }
        }

        protected virtual void OnAvailablePropertiesModified(ListChangedEventArgs SourceArgs)
        {
            // Same order as the other lists: refresh without a selection event,
            // AvailablePropertiesModified, then SelectedPropertyChanged when one selected entry
            // remains.
            if (AutoRefreshAvailableProperties)
            {
                RefreshAvailableProperties(false);
            }
            if (AvailablePropertiesModified != null)
            {
                AvailablePropertiesModified(this, SourceArgs);
            }
            if (AutoRefreshAvailableProperties && m_oFilteredAvailableProperties.Count == 1 && cbxProperties.SelectedItem != null)
            {
                OnSelectedPropertyChanged();
            }
        }
        #endregion

        public string CurrentProperty
        {
            // Returns the selected pair's Value, or an empty string when nothing is selected. The
            // N/A entry also yields an empty string, so both cases read as no property.
            get { return cbxProperties.SelectedValue != null ? cbxProperties.SelectedValue.ToString() : String.Empty; }
        }
    }
}
