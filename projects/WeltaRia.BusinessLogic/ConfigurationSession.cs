using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Preferences;
using ZALDETIA.Controls.RenderControl.Primes;
using WeltaRia.CommonDLL;
using WeltaRia.Data;
using WeltaRia.DrawToContainer;
using WeltaRia.GrilleEngine;
using WeltaRia.WebCommon;
using ZALDETIA.PartsConfigurator;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Holds all per-session state: the working window group, the current question sections, the
    /// message lists, and GUID- or position-keyed caches that tie generated questions back to
    /// windowsets, mulls and wrappings. One instance can configure several lines in a row, because
    /// finish-and-new, finish-and-next and finish-and-copy reset it in place instead of creating a
    /// new session.
    /// </summary>
    public class ConfigurationSession
    {
        #region constants

        /// <summary>
        /// Format version that CreateStateForRestore writes first. The restoring constructor
        /// rejects any larger stored version. It uses smaller versions to skip legacy fields (below
        /// 2) and to decide whether product list selections (2+), performance info (3+) and the
        /// favorite (4+) were written. Raise this whenever the written layout changes, and add a
        /// matching read branch.
        /// </summary>
        protected const short _binarySerializeVersion = 4;


        #endregion

        #region private fields

        /// <summary>
        /// Stacking parameters returned through ItemBusinessLogic.SelectProductSelectionAnswer and
        /// handed back on the next product selection answer; the mulling methods read
        /// BeforeStackingRulesDisplayed from them. RefreshAllQuestions sets this to null, so it
        /// only lives while the session stays in product selection.
        /// </summary>
        private SideBySideStackingParams _sideBySideParams;

        #region used internally during DEC mode only
        /// <summary>
        /// Question/answer snapshots from the previous tracked refresh. RefreshAllQuestions
        /// compares them with the new snapshots to produce conflict notifications. Entering DEC
        /// mode and closing a subconfigurator clear them, so no differences are reported across
        /// those transitions.
        /// </summary>
        private List<QASnapshot> OldQASnapshots;
        /// <summary>
        /// Top info text computed once by InitializeTopInfo. It is passed to the helpers that set
        /// up each next line so they can build on it, while TopInfo may be overwritten per line.
        /// </summary>
        private string m_strTopInfo;
        /// <summary>
        /// Latch so that quote preferences are made available to data access at most once per
        /// session.
        /// </summary>
        private bool m_bDataAccessHasPreferences;
        /// <summary>
        /// Set when a favorite is converted into the window group; passed by ref to the finish
        /// metrics helper, which reads it and may reset it.
        /// </summary>
        private bool _useMyFavoriteToConfigureLine;

        //this is a pointer to the main configurator's product tree - i.e. the full product tree for a
        //nomenclature/touch configuration.  I suspect it can be reused during mulling as well and is not kept around in other cases.
        private ProductTreeInfo FullProductTree;
        /// <summary>
        /// Passed by ref to the helper that builds FullProductTree, so the count carries over from
        /// one rebuild to the next.
        /// </summary>
        private int _previousQuoteAssociatedProductGroupCount;


        //DEC mode visual indicators.  note that there are three places a given level of limimtation could exists...

        //the dictionary of visual indicators for the selectable windowsets (units) - most constrained indication for each subunit
        private Dictionary<Guid, VisualIndicator> _mullVisualIndicators;

        //dictionaries of visual indicators for the drawing of the currently selected unit *only* (WindowGroup.SelectedWindowsetIndex).
        //values here reflect the most constrained indications at the window and windowset level.
        private Dictionary<AWindow, VisualIndicator> _windowVisualIndicators;
        /// <summary>
        /// All three indicator dictionaries are produced together by DetermineVisualIndicators in
        /// UpdateTheWorld, then adjusted by CalculateLimitationLocation from the messages.
        /// ResetForNextLine sets them to null between lines.
        /// </summary>
        private Dictionary<AWindowset, VisualIndicator> _windowsetVisualIndicators;

        #endregion DEC mode visual indicators.

        /// <summary>
        /// Counts filled by BetweenInitialProductSelectionAndDEC when a new line enters DEC mode.
        /// They are copied onto the generated line item master for new lines and reset to zero
        /// after every finish.
        /// </summary>
        private int _grillePreferencesUsed;
        private int _windowPreferencesUsed;

        /// <summary>
        /// Window group as it was before the edit, supplied by InitializeWindowGroup. It is used
        /// when adding a windowset and when copying line item info after a brand change, and
        /// PerformUnitFinish clears it.
        /// </summary>
        private AWindowGroup _originalEditWindowGroup;
        /// <summary>
        /// Caller-supplied parameters shared with the caller. This class writes results back into
        /// it (WindowGroup, MainDataAccess, TokenID, OutputLineItemMasters, ReturnCode), so the
        /// caller sees outcomes through this object.
        /// </summary>
        private ConfigurationSessionParameters _configInfo;
        /// <summary>
        /// Set by BusinessLogicDEC.DetermineSelectedWindowset on each refresh, together with
        /// _selectedWindowsetIndex. The change workflow replaces the unit at that index.
        /// </summary>
        private AWindowset _selectedWindowset;
        /// <summary>
        /// Assessment window group for the line, or null when there is none. When present,
        /// questions are flagged where they match it, and finishing saves it onto the generated
        /// line.
        /// </summary>
        private AWindowGroup _assessmentWindowGroup;
        /// <summary>
        /// Available steps for a steps configurator; computed when DEC mode is entered and null for
        /// other configurators.
        /// </summary>
        private AvailableStepSetInformation _possibleStepSet;
        /// <summary>
        /// Section shown during product selection. During DEC, RefreshAllQuestions rebuilds it only
        /// when the selected windowset supports product selection, and inserts it as the first
        /// section.
        /// </summary>
        private QuestionSectionInformation _productSelectionSection;
        /// <summary>
        /// True when the product selection questions change an existing unit (change workflow)
        /// rather than choose the first product of a new line.
        /// </summary>
        private bool _productSelectionIsForChangeWorkflow;
        private int _selectedWindowsetIndex;
        /// <summary>
        /// Set only while an answer call runs and cleared in that call's finally block.
        /// RefreshAllQuestions snapshots this question for conflict tracking.
        /// </summary>
        private QuestionInformationForReselection _questionBeingAnswered;
        /// <summary>
        /// Filled through BuildQuestionLimitationList. Restoring uses it again so that the
        /// reinstated conflict messages are linked to the question that caused them.
        /// </summary>
        private QuestionInformationForReselection _questionThatTriggeredConflictNotifications;

        #endregion

        #region private properties

        /// <summary>
        /// Set by ResetForNextLine when the reset is for finish-and-copy. The next
        /// PerformUnitFinish then resets the PO id on the generated line.
        /// </summary>
        private Boolean IsAcceptAndCopyLine { get; set; }

        #endregion

        #region public properties

        /// <summary>
        /// Text for the top of the configurator. Per-line helpers may replace it with a non-empty
        /// special-line status.
        /// </summary>
        public string TopInfo { get; private set; }

        /// <summary>
        /// True if this session was created internally, false if it was created from the UI.
        /// </summary>
        public bool InSubconfigurator
        {
            get
            {
                // True exactly while SubconfiguratorContextInformation is set.
                // OnOpenUnitConfigurator sets it and OnCloseUnitConfigurator clears it.
                return SubconfiguratorContextInformation != null;
            }
        }

        /// <summary>
        /// Set by FinishLine with exit, by CancelLine and by HandleException. Once it is true,
        /// ThrowIfEnded blocks every guarded public call.
        /// </summary>
        public bool HasEnded { get; private set; }

        /// <summary>
        /// First exception recorded by HandleException; later ones do not replace it. ThrowIfEnded
        /// attaches it as the inner exception.
        /// </summary>
        public Exception Exception { get; private set; }

        /// <summary>
        /// Start of timing for the current line. Each InitializeConfiguration and each non-exit
        /// finish that records metrics resets it. A restore writes the saved time back after
        /// initialization, so elapsed time covers the original session.
        /// </summary>
        private DateTime ConfigurationStartTime { get; set; }
        /// <summary>
        /// Ordered log of user actions. Public mutators append to it before or while applying the
        /// change, so CreateStateForRestore can save it and the restoring constructor can replay
        /// it. ResetForNextLine starts a fresh log for each line.
        /// </summary>
        public SavedState.RecordedChanges RecordedChanges { get; set; }
        public SavedState.WebConfiguratorSessionPerformanceInfo PerformanceInfo { get; set; }

        // Performance info
        public int NumAnswerClicks { get; set; }
        /// <summary>
        /// Nothing in this class increments these counters, including NumAnswerClicks. The class
        /// saves and restores them and passes them to the finish metrics helper.
        /// </summary>
        public int NumNavClicks { get; set; }
        public int NumAnswerKeyStrokes { get; set; }
        public int NumNavKeyStrokes { get; set; }


        /// <summary>
        /// Global change list used as user preferences. It starts as configInfo.Preferences and
        /// UpdatePreference creates it on demand. It is passed into DEC initialization for new
        /// lines.
        /// </summary>
        public GlobalChangeList Preferences { get; set; }

        /// <summary>
        /// If configuration was started from a favorite, a reference to that favorite.
        /// </summary>
        public Favorite ConfigurationFavorite { get; private set; }

        /// <summary>
        /// Lookup dictionaries that ComputePreferenceLookupDictionaries rebuilds on every brand
        /// selection; they feed DEC question generation.
        /// </summary>
        private IDictionary<string, clsPreferences> DimensionPreferences { get; set; }
        private IDictionary<string, clsPreferences> NonDimensionPreferences { get; set; }
        /// <summary>
        /// Reset to null by this class whenever the change workflow or a line reset runs.
        /// CreateStateForRestore throws while it is set, because it is not written into the state.
        /// </summary>
        private ProductTreeInfo ChangeWorkflowProductTree { get; set; }
        /// <summary>
        /// These selection ID lists come from the last RefreshAllQuestions and are read by
        /// GetSelectedUnitIdsForQuestion.
        /// </summary>
        private List<Guid> SelectedHorizontalMullIDs { get; set; }
        private List<Guid> SelectedVerticalMullIDs { get; set; }
        /// <summary>
        /// Questions currently shown. RefreshAllQuestions rebuilds them in DEC;
        /// RefreshQuestionsDuringProductSelection rebuilds them during product selection. Replay
        /// finds questions by their position in the flattened enumeration of these sections, so the
        /// order they are generated in must stay stable.
        /// </summary>
        public List<QuestionSectionInformation> QuestionSections { get; private set; }
        private List<Guid> SelectedWindowIDs { get; set; }
        /// <summary>
        /// Units the user can select, recomputed in UpdateTheWorld. Replay of a unit selection
        /// indexes into this list.
        /// </summary>
        public List<SelectableUnitInformation> SelectableUnits { get; private set; }
        /// <summary>
        /// Null means questions cover all units (common mode). A non-null list means questions are
        /// shown only for those unit IDs. Code returns to null instead of keeping an empty list, so
        /// null checks are how mode is tested.
        /// </summary>
        public List<Guid> CurrentSelectedUnits { get; private set; }
        /// <summary>
        /// These two predicates are exact opposites and the only mode test used in this class.
        /// </summary>
        public bool DisplayingQandAForSelectedUnits()
       {
           return CurrentSelectedUnits != null;
       }
       public bool DisplayingQandAForCommonOverAllUnits()
       {
           return CurrentSelectedUnits == null;
       }

        private void SwitchToDisplayQandAForCommonOverAllUnits()
        {
            CurrentSelectedUnits = null;
        }

        /// <summary>
        /// Requires selected-unit mode, because it reads CurrentSelectedUnits.Count. Returns true
        /// after switching back to common mode when the list has become empty.
        /// </summary>
        private bool SwitchToDisplayQandAForCommonOverAllUnitsIfThereAreNoSelectedUnitsRemaining()
        {
            var noneRemaining = CurrentSelectedUnits.Count == 0;
            if (noneRemaining)
            {
                SwitchToDisplayQandAForCommonOverAllUnits();
            }
            return noneRemaining;
        }

        #region State

        /// <summary>
        /// True if a final order was created for this item.
        /// </summary>
        public bool WasBooked { get; set; }

        #endregion

        #region Messages

        // for messages during and after favorites start point pk update
        private ArrayList _myFavoritePKUpdateMessages { get; set; }
        /// <summary>
        /// Recomputed in UpdateTheWorld from the limitations and state. When it is true and the
        /// no-unanswered setting allows it, a "unit is complete" message is put first in
        /// AllMessages.
        /// </summary>
        private bool IsUnitComplete { get; set; }
        #endregion

        /// <summary>
        /// Uses MainConfiguratorContext, so inside a mulling subconfigurator this reflects the line
        /// being edited rather than the subconfigurator context. UpdateTheWorld passes it to
        /// CalcAllLimitations.
        /// </summary>
        public bool ForEdit
        {
            get
            {
                switch (MainConfiguratorContext)
                {
                    case ConfigurationSessionContexts.EditLine:
                    case ConfigurationSessionContexts.ChangeToSimilarProduct:
                    case ConfigurationSessionContexts.BuildFromAssessment:
                        return true;
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// During a subconfigurator, the "underlying" session.
        /// </summary>
        private ConfigurationSessionContexts MainConfiguratorContext
        {
            // CreateStateForRestore saves this value rather than Context, so state saved inside a
            // mulling subsession records the underlying line's context.
            get
            {
                if (SubconfiguratorContextInformation != null)
                {
                    return SubconfiguratorContextInformation.MainConfiguratorContext;
                }

                return Context;
            }
        }

        #region Limitations

        /// <summary>
        /// Everything shown to the user: conflict notifications first, then an optional completion
        /// message, limitations, nomenclature messages and favorite conversion messages.
        /// LimitationMessages and ConflictNotificationMessages are subsets of it, so their entries
        /// must also be removed from here whenever those lists are cleared.
        /// </summary>
        private LimitationList AllMessages { get; set; }

        /// <summary>
        /// Limitations from WindowGroup.CalcAllLimitations. PassesFinishValidationChecks blocks
        /// finishing when any of them is above data-message level and the user lacks permission.
        /// </summary>
        public LimitationList LimitationMessages { get; set; }

        /// <summary>
        /// Notifications produced by comparing question snapshots. They are kept at the front of
        /// AllMessages and removed from it before each refresh recalculates them.
        /// </summary>
        public LimitationList ConflictNotificationMessages { get; private set; }
        /// <summary>
        /// Drawing primitives of the whole window group, refilled after the second DrawMe in
        /// UpdateTheWorld.
        /// </summary>
        public PrimeContainerList MainDrawingPrimes { get; set; }

        #endregion

        public CommonLibrary.Quotation.SpecialOrderStatus SpecialOrderStatus { get; set; }

        /// <summary>
        /// Decided only on the first UpdateTheWorld of a configuration and then passed into
        /// question generation.
        /// </summary>
        private bool OnceSpecialOrderApproved { get; set; }

        #region answer state
        /// <summary>
        /// Question IDs the user forced into per-unit breakout ("differs") or back to a single
        /// common question. SetQuestionBreakoutMode keeps a question in at most one of the two
        /// lists. ClearDiffersBreakoutQuestions replaces both lists each time DEC mode is entered.
        /// </summary>
        private List<Guid> ForceDiffersBreakoutsForQuestions { get; set; }
        private List<Guid> ForceCommonQuestions { get; set; }
        #endregion

        #region DEC-mode conditional question caches

        #region window group dimensions

        /// <summary>
        /// These DEC-mode caches map positions or windowset, mull and wrapping GUIDs to question
        /// IDs, so regenerated questions keep the same identifiers between refreshes. SetInDECMode
        /// recreates them empty, and they are written into the restore state.
        /// </summary>
        private Dictionary<int, Guid> WindowGroupTipToTipDimensionIDs { get; set; }

        #endregion

        #region windowset-scoped questions

        /// <summary>
        /// Keyed by windowset ID. Replay creates windowsets with new IDs, so the restoring
        /// constructor moves each entry to the windowset at the same position.
        /// </summary>
        private Dictionary<Guid, Dictionary<int, Guid>> WindowSetStaticPropIDs { get; set; }
        private Dictionary<Guid, Dictionary<Guid, Guid>> WindowSetDimensionCache { get; set; }

        #endregion

        #region mull-scoped questions

        /// <summary>
        /// Keyed by mull window group ID, and re-keyed by position on restore just like the
        /// windowset caches.
        /// </summary>
        private Dictionary<Guid, Dictionary<Guid, Guid>> WrappingQuestionCache { get; set; }
        private Dictionary<Guid, Dictionary<Guid, Guid>> WrappingCategoryCache { get; set; }
        /// <summary>
        /// Keyed by integer position rather than object ID, so a restore assigns them back without
        /// re-keying.
        /// </summary>
        private Dictionary<int, Guid> HorizontalMullExtensibleQuestionsCache { get; set; }
        private Dictionary<int, Guid> VerticalMullExtensibleQuestionsCache { get; set; }

        #endregion

        #endregion

        /// <summary>
        /// How the line was first configured. It is copied from TentativeInitialConfigurationMethod
        /// when DEC mode is entered for the first time or a change workflow completes, and is
        /// written to the generated line item master.
        /// </summary>
        private InitialConfigurationMethods CompletedInitialConfigurationMethod { get; set; }

        #region ChangeWorkflow
        /// <summary>
        /// User is selecting a new product in such a way that they expect answers for common questions to be transferred, even
        /// if they were not last answered when on a similar product.  Only relevant to not subconfigurator contexts.
        /// </summary>
        private Boolean ChangeWorkflowIsForClearAnswers { get; set; }

        #endregion

        /// <summary>
        /// Product tree the product selection answers are drawn from. After a refresh in DEC it is
        /// the same object as FullProductTree. WindowsetIsAccessibleInTree uses its
        /// RestrictToWindowsets.
        /// </summary>
        private ProductTreeInfo CurrentProductTree { get; set; }

        /// <summary>
        /// An initial configuration method for all questions that are entered after this call (until changed again).
        /// </summary>
        public InitialConfigurationMethods TentativeInitialConfigurationMethod { get; set; }

        public ConfigurationSessionParameters Parameters { get { return _configInfo; } }

        /// <summary>
        /// Changes during the session. OnOpenUnitConfigurator switches it to a subconfigurator
        /// context and OnCloseUnitConfigurator restores the main one; ResetForNextLine returns it
        /// to NewLine except for finish-and-next.
        /// </summary>
        public ConfigurationSessionContexts Context { get; private set; }

        /// <summary>
        /// Line item master for the line being configured. InitializeConfiguration obtains it (new,
        /// or the one being edited), and finish-and-copy replaces it with a clone. LineNumber reads
        /// it, so LineNumber is only usable after initialization.
        /// </summary>
        private CommonLibrary.Quotation.clsLineItemMaster NextLIM { get; set; }

        /// <summary>
        /// Only set through SetWindowGroup, which keeps _configInfo.WindowGroup pointing at the
        /// same object.
        /// </summary>
        public AWindowGroup WindowGroup { get; private set; }
        /// <summary>
        /// Windowset built by the product selection answers so far. Once it is non-null and no
        /// further selection question is pending, it is added to WindowGroup or replaces a unit
        /// there.
        /// </summary>
        private AWindowset ProductSelectionWindowset { get; set; }


        #region Business logic

        /// <summary>
        /// The business logic helpers are created once in ConstructorShared from _configInfo's data
        /// access and application objects, and are not recreated when the brand changes.
        /// </summary>
        private AddFormBusinessLogic AddFormBusinessLogic { get; set; }
        private ItemBusinessLogic ItemBusinessLogic { get; set; }
        private BusinessLogicLayoutQuestions BusinessLogicLayoutQuestions { get; set; }
        private BusinessLogicDEC BusinessLogicDEC { get; set; }
        private BusinessLogicWrapping BusinessLogicWrapping { get; set; }
        private CustomerPricingBusinessLogic CustomerPricingBL { get; set; }

        #endregion

        /// <summary>
        /// If this session is a subconfigurator, information related to that context.  Null otherwise.
        /// </summary>
        private SubsessionContextInformation SubconfiguratorContextInformation { get; set; }

        /// <summary>
        /// Created in ConstructorShared with English manufacturer units.
        /// SetCurrentConfigurationBrandID later sets its backend measurement type from the selected
        /// brand's data access.
        /// </summary>
        public NumericDisplayParameters NumericDisplayParameters { get; private set; }

        #region engines


        /// <summary>
        /// Phase of the session. Product selection states show only _productSelectionSection. DEC
        /// shows the full question sections and allows mulling, quantity, deletion and unit
        /// selection; many public methods throw or return early outside DEC.
        /// </summary>
        public CurrentConfiguratorState CurrentConfiguratorState { get; private set; }

        /// <summary>
        /// Null unless the session is a steps configurator; rebuilt alongside QuestionSections.
        /// </summary>
        public StepSetInformation StepsForEndUserDisplay { get; private set; }

        #endregion

        /// <summary>
        /// Throws a null reference if read before InitializeConfiguration has set NextLIM.
        /// </summary>
        public int LineNumber
        {
            get
            {
                return NextLIM.NumberForDisplay;
            }
        }

        #region change tracking

        /// <summary>
        /// Has this session changed the unit in any way? Used to determine if the step bar should be displayed or not.
        /// </summary>
        public Boolean Modified { get; set; }

        #endregion change tracking
       
        /// <summary>
        /// Question and limitation pairs that the helper rebuilds in BuildQuestionLimitationList
        /// after each refresh. RefreshQuestionsDuringProductSelection and ResetForNextLine empty
        /// it.
        /// </summary>
        public List<Tuple<QuestionInformation, Limitations>> QuestionLimitationList { get; private set; }

        /// <summary>
        /// Starts empty and is passed to product selection part data outside subconfigurators. If
        /// it ever holds entries, CreateStateForRestore throws, because it is not part of the saved
        /// state.
        /// </summary>
        private Dictionary<int, List<PartTreeNode>> m_lsAllPartTreeNodesByAdditionalDatabaseID = new Dictionary<int, List<PartTreeNode>>();
        #endregion

        #region public methods

        #region startup and shutdown

        /// <summary>
        /// Only NewLine and EditLine can start a session here; every other context throws,
        /// including subconfigurator contexts, which are entered later through
        /// OnOpenUnitConfigurator. The C# switch allows default to sit before the accepted cases.
        /// </summary>
        public ConfigurationSession(ConfigurationSessionParameters configInfo, ConfigurationSessionContexts context)
        {
            switch(context)
            {
                case ConfigurationSessionContexts.SubconfiguratorForSelected:
                    {
                        throw new ArgumentException("Unit selection mode is not accomplished with a subconfigurator for a session.");
                    }

                case ConfigurationSessionContexts.SubconfiguratorForMulledUnit:
                case ConfigurationSessionContexts.SubconfiguratorForMullWindowGroup:
                    {
                        throw new ArgumentException("Subconfigurator contexts cannot be used to construct the session.");
                    }
                case ConfigurationSessionContexts.ChangeToSimilarProduct:
                    {
                        throw new NotImplementedException("The specified context has not been implemented in this class yet.");
                    }
                case ConfigurationSessionContexts.BuildFromAssessment:
                {
                    throw new NotImplementedException("The specified context has not been implemented in this class yet.");
                }

                default:
                    {
                        throw new NotImplementedException("The specified context has not been implemented.");
                    }

                case ConfigurationSessionContexts.NewLine:
                case ConfigurationSessionContexts.EditLine:

                    {
                        // Sunroom data access is rejected before any state is set up.
                        if (configInfo.MainDataAccess.InSunRoomConfigurator)
                        {
                            throw new NotImplementedException("Sunroom configurations have not been implemented in this class yet.");
                        }

                        // Order matters here. ConstructorShared creates the helpers and lists used
                        // by everything else; Context must be set before InitializeTopInfo; and
                        // the change log must exist before InitializeConfiguration, so that an
                        // automatic product selection answer made during start-up is logged and
                        // can be replayed.
                        ConstructorShared(configInfo);
                        Context = context;
                        InitializeTopInfo();

                        RecordedChanges = new SavedState.RecordedChanges();
                        PerformanceInfo = new SavedState.WebConfiguratorSessionPerformanceInfo();

                        InitializeConfiguration();
                        break;
                    }
            }
        }

        /// <summary>
        /// Rebuilds a session from CreateStateForRestore output. It reads the fields in exactly the
        /// order they were written, runs InitializeConfiguration in replay mode, replays the
        /// recorded changes, and only then reattaches caches and unique identifiers.
        /// RecordedChanges stays null during the replay, so replayed calls do not log themselves
        /// again; the loaded log is assigned afterwards.
        /// </summary>
        public ConfigurationSession(ConfigurationSessionParameters configInfo, byte[] savedState)
        {
            ConstructorShared(configInfo);

            var recordedChanges = new SavedState.RecordedChanges();
            var performanceInfo = new SavedState.WebConfiguratorSessionPerformanceInfo();
            List<Guid> widthIds, heightIds;
            var unitIdsExist = false;
            var unitIdsExist2 = false;
            // Always true here. It makes InitializeConfiguration skip automatic product selection
            // answering, because the original automatic answer is already in the recorded log and
            // will be replayed.
            var replaySession = true;
            var actualConfigurationStartTime = DateTime.MinValue;
            var mullWindowGroupIds = new List<Guid>();
            var windowsetIds = new List<Guid>();
            Dictionary<int, Guid> windowGroupTipToTipDimensionIDs;
            Dictionary<Guid, Dictionary<int, Guid>> windowSetStaticPropIDs;
            Dictionary<Guid, Dictionary<Guid, Guid>> windowSetDimensionCache, wrappingQuestionCache, wrappingCategoryCache;
            Dictionary<int, Guid> horizontalMullExtensibleQuestionsCache, verticalMullExtensibleQuestionsCache;

            using (SerializationReader sr = new SerializationReader(savedState))
            {
                // A stored version newer than this code understands throws. Older versions are
                // accepted and handled by the version branches below.
                var version = sr.ReadOptimizedInt16();
                if (version > _binarySerializeVersion)
                {
                    throw new ApplicationException(SerializationReader.GetVersionMismatchMessage());
                }

                // This is the main configurator context as saved. For version 1 states it may be
                // replaced by a second stored value further down.
                Context = (ConfigurationSessionContexts)sr.ReadOptimizedInt32();
                windowSetStaticPropIDs = SavedState.GuidIntGuidMappingSerializer.LoadSerialization(sr);
                windowGroupTipToTipDimensionIDs = SavedState.IntGuidDictonaryMappingSerializer.LoadSerialization(sr);
                windowSetDimensionCache = SavedState.GuidGuidGuidMappingSerializer.LoadSerialization(sr);
                wrappingQuestionCache = SavedState.GuidGuidGuidMappingSerializer.LoadSerialization(sr);
                wrappingCategoryCache = SavedState.GuidGuidGuidMappingSerializer.LoadSerialization(sr);
                horizontalMullExtensibleQuestionsCache = SavedState.IntGuidDictonaryMappingSerializer.LoadSerialization(sr);
                verticalMullExtensibleQuestionsCache = SavedState.IntGuidDictonaryMappingSerializer.LoadSerialization(sr);

                // The version 1 layout had two booleans here. They are read and discarded so the
                // following reads stay aligned.
                if (version < 2)
                {
                    //used to have this info here
                    sr.ReadBoolean();
                    sr.ReadBoolean();
                }
                
                // Whether the saved session had already ended; any later guarded call will then
                // throw.
                HasEnded = sr.ReadBoolean();
                actualConfigurationStartTime = sr.ReadDateTime();
                recordedChanges.LoadBinarySerialization(sr);

                NumAnswerClicks = sr.ReadOptimizedInt32();
                NumNavClicks = sr.ReadOptimizedInt32();
                NumAnswerKeyStrokes = sr.ReadOptimizedInt32();
                NumNavKeyStrokes = sr.ReadOptimizedInt32();

                
                // Version 1 stored a block of flags, two GUID lists and counters here. Each is
                // read only to advance the reader.
                if (version < 2)
                {
                    sr.ReadBoolean();
                    sr.ReadBoolean();
                    SavedState.GuidListSerializer.LoadSerialization(sr);
                    SavedState.GuidListSerializer.LoadSerialization(sr);
                    sr.ReadOptimizedInt32();
                    sr.ReadOptimizedInt32();
                    sr.ReadOptimizedInt32();
                    sr.ReadBoolean();
                    sr.ReadOptimizedInt32();
                }

                // A presence flag and a GUID list for the full product tree's unique identifiers,
                // then the same for the current product tree. The writer always writes a list,
                // possibly empty, so both lists are read unconditionally.
                unitIdsExist = sr.ReadBoolean();
                widthIds = SavedState.GuidListSerializer.LoadSerialization(sr);

                unitIdsExist2 = sr.ReadBoolean();
                heightIds = SavedState.GuidListSerializer.LoadSerialization(sr);
                
                // Version 1 stored a second context value. -1 keeps the context read earlier; any
                // other value replaces it.
                if (version < 2)
                {
                    var candidate = sr.ReadOptimizedInt32();
                    if (candidate > -1)
                    {
                        Context = (ConfigurationSessionContexts)candidate;
                    }
                }

                // Touch quote parameters are stored as a string serialization behind a presence
                // flag and recreated on _configInfo.
                var hasTouchQuoteParameters = sr.ReadBoolean();
                if (hasTouchQuoteParameters)
                {
                    _configInfo.TouchQuoteParameters = new TouchQuoteParameters();
                    _configInfo.TouchQuoteParameters.LoadSerialization(sr.ReadString());
                }

                ((AWTSBinarySerializationArrayList)_configInfo.OutputLineItemMasters).LoadBinarySerialization(sr);

                // Old mull window group IDs in saved order. After replay they are matched by
                // position to the rebuilt groups so that the wrapping caches can be carried over.
                if (sr.ReadBoolean())
                {
                    var count = sr.ReadOptimizedInt32();
                    for (var i = 0; i < count; i++)
                    {
                        mullWindowGroupIds.Add(sr.ReadGuid());
                    }
                }

                // Old windowset IDs in saved order, used the same way for the windowset-keyed
                // caches.
                if (sr.ReadBoolean())
                {
                    var count = sr.ReadOptimizedInt32();
                    for (var i = 0; i < count; i++)
                    {
                        windowsetIds.Add(sr.ReadGuid());
                    }
                }

                // Short-circuit evaluation matters: version 1 did not write this flag, so it is
                // read only for version 2 and later.
                if (version >= 2 && sr.ReadBoolean())
                {
                    var ps = new ProductListSelectionParameters();
                    ps.LoadBinarySerialization(sr);
                    _configInfo.InitialProductListSelections = BusinessLogicProductLists.LoadProductListSelections(ps, _configInfo.AllDataAccess);
                }

                // Performance info exists from version 3. Older states keep the freshly created
                // empty object.
                if (version >= 3)
                {
                    performanceInfo.LoadBinarySerialization(sr);
                }

                // The favorite exists from version 4, behind a flag; otherwise the session has no
                // favorite.
                if (version >= 4 && sr.ReadBoolean())
                {
                    ConfigurationFavorite = new Favorite();
                    ConfigurationFavorite.LoadBinarySerialization(sr);
                }
                else
                {
                    ConfigurationFavorite = null;
                }


                sr.Close();
            }

            
            // RecordedChanges is still null at this point, so the replay below does not append
            // anything; the loaded log is assigned only after the replay.
            PerformanceInfo = performanceInfo;

            // Top info and the configuration are initialized exactly as for a new session, then
            // the recorded actions rebuild the user's state on top.
            InitializeTopInfo();
            InitializeConfiguration(replaySession);

            // InitializeConfiguration stamps the current time, so the saved start time is applied
            // afterwards.
            ConfigurationStartTime = actualConfigurationStartTime;

            // Replays the actions in their original order. Any replay failure throws out of the
            // constructor, and the session cannot be restored.
            ReplayUserChanges(recordedChanges);
            RecordedChanges = recordedChanges;

            // Replay gives the mull window groups new IDs, so cache entries stored under old IDs
            // are copied to the group at the same position. Example: saved IDs [A, B] and rebuilt
            // groups with IDs [X, Y] move A's entries to X and B's to Y. Extra rebuilt groups get
            // no entry, and extra saved IDs are ignored.
            if (mullWindowGroupIds.Count > 0)
            {
                var i = 0;

                foreach (AMullWindowGroup mullWindowGroup in WindowGroup.mullWindowGroups)
                {
                    if (i < mullWindowGroupIds.Count)
                    {
                        var oldId = mullWindowGroupIds[i];
                        var newId = mullWindowGroup.ID;
                        
                        // A copy of each inner dictionary is stored, so the rebuilt session does
                        // not share dictionaries with the deserialized data.
                        if (wrappingCategoryCache != null)
                        {
                            Dictionary<Guid,Guid> retVal;
                            if (wrappingCategoryCache.TryGetValue(oldId, out retVal))
                            {
                                this.WrappingCategoryCache[newId] = new Dictionary<Guid, Guid>(retVal);
                            }
                        }

                        if (wrappingQuestionCache != null)
                        {
                            Dictionary<Guid, Guid> retVal;
                            if (wrappingQuestionCache.TryGetValue(oldId, out retVal))
                            {
                                this.WrappingQuestionCache[newId] = new Dictionary<Guid, Guid>(retVal);
                            }
                        }
                    }

                    i++;
                }
            }

            // The same position-based re-keying for windowset-keyed caches. Example: the third
            // saved windowset ID's entries go to the third windowset in WindowGroup.WindowSets.
            if (windowsetIds.Count > 0)
            {
                var i = 0;

                foreach (AWindowset windowset in WindowGroup.WindowSets)
                {
                    if (i < windowsetIds.Count)
                    {
                        var oldId = windowsetIds[i];
                        var newId = windowset.ID;

                        if (windowSetDimensionCache != null)
                        {
                            Dictionary<Guid, Guid> retVal;
                            if (windowSetDimensionCache.TryGetValue(oldId, out retVal))
                            {
                                this.WindowSetDimensionCache[newId] = new Dictionary<Guid, Guid>(retVal);
                            }
                        }

                        if (windowSetStaticPropIDs != null)
                        {
                            Dictionary<int, Guid> retVal;
                            if (windowSetStaticPropIDs.TryGetValue(oldId, out retVal))
                            {
                                this.WindowSetStaticPropIDs[newId] = new Dictionary<int, Guid>(retVal);
                            }
                        }
                    }

                    i++;
                }
            }

            // Position-keyed caches need no re-keying. When the saved value is present, it
            // replaces the empty cache created while entering DEC mode.
            if (windowGroupTipToTipDimensionIDs != null)
            {
                WindowGroupTipToTipDimensionIDs = windowGroupTipToTipDimensionIDs;
            }

            if (horizontalMullExtensibleQuestionsCache != null)
            {
                HorizontalMullExtensibleQuestionsCache = horizontalMullExtensibleQuestionsCache;
            }

            if (verticalMullExtensibleQuestionsCache != null)
            {
                VerticalMullExtensibleQuestionsCache = verticalMullExtensibleQuestionsCache;
            }

            // Reapplies the saved unique identifiers to the product tree nodes, so identifiers
            // recorded against those nodes stay valid.
            if (unitIdsExist && FullProductTree != null)
            {
                ItemBusinessLogic.SetUniqueIdentifiers(FullProductTree.ProductTree, widthIds);
            }

            // The current tree is skipped when it is the same object as the full tree and the full
            // tree's identifiers were just applied, so one tree does not receive two lists.
            if (unitIdsExist2 && CurrentProductTree != null && (!ReferenceEquals(CurrentProductTree, FullProductTree) || !unitIdsExist))
            {
                ItemBusinessLogic.SetUniqueIdentifiers(CurrentProductTree.ProductTree, heightIds);
            }

            if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
            {
                // The snapshots used for the conflict notifications are created by Refresh All Questions, but the conflict notifications
                // are calculated BEFORE the refresh. The result is that the conflict notification is almost always wrong. In order
                // to fix this we keep a copy of the conflict notificiations and re-add them after the question refresh.
                var savedConflictMessage = _questionThatTriggeredConflictNotifications;
                // A copy is taken because the live list is cleared next. The saved messages are
                // detached from AllMessages first, so the refresh starts without them.
                var savedNotificationMessages = new ArrayList(ConflictNotificationMessages);
                foreach (var savedNotificationMessage in savedNotificationMessages)
                {
                    AllMessages.Remove(savedNotificationMessage);
                }
                ConflictNotificationMessages.Clear();

                // Passing true stops new notifications being generated from snapshot differences,
                // while still rebuilding OldQASnapshots from the restored state.
                RefreshAllQuestions(true);

                // Any notifications the refresh left are removed, and the saved ones are placed
                // back at the front of both lists, in their saved order.
                foreach (var savedNotificationMessage in ConflictNotificationMessages)
                {
                    AllMessages.Remove(savedNotificationMessage);
                }
                ConflictNotificationMessages.Clear();

                ConflictNotificationMessages.AddRange(savedNotificationMessages);
                AllMessages.InsertRange(0, savedNotificationMessages);

                // End of conflict message clean up.

                if (savedNotificationMessages.Count != 0)
                {
                    // Briefly restores the question that triggered the saved notifications so the
                    // rebuilt limitation list links them to it, then clears the field as the
                    // answer methods do.
                    _questionBeingAnswered = savedConflictMessage;
                    BuildQuestionLimitationList();
                    _questionBeingAnswered = null;
                }
            }
            else
            {
                // If the subsection for product selection exists update the unique ids.
                if (_productSelectionSection != null)
                {
                    // Outside DEC, product selection questions take their unique identifier from
                    // their tree node, which now carries the restored IDs. Questions without a
                    // node, and the top-level selection question with its fixed identifier, are
                    // left unchanged.
                    foreach (var question in _productSelectionSection.EnumerateQuestions())
                    {
                        if (question.TreeNode == null || question.UniqueIdentifier == BusinessLogicQandA.TOP_LEVEL_PRODUCT_SELECTION_QUESTION_ID)
                        {
                            continue;
                        }

                        question.UniqueIdentifier = question.TreeNode.UniqueID;
                    }
                }
            }

        }


        #endregion

        #region preferences

        /// <summary>
        /// Returns the first preference in list order that matches the brand, has TreatAsPreference
        /// set, has the given type and has a name equal after trimming and invariant upper-casing,
        /// so " Color " matches "COLOR". Returns null when Preferences is null or nothing matches.
        /// questionName must not be null.
        /// </summary>
        public GlobalChange GetPreference(int brandId, string questionName, ConfiguratorPreferenceType prefType)
        {
            GlobalChange retval = null;
            if (Preferences != null)
            {
                foreach (GlobalChange gc in Preferences)
                {
                    if (gc.BrandID == brandId && gc.TreatAsPreference
                        && gc.Name.Trim().ToUpperInvariant() == questionName.Trim().ToUpperInvariant()
                        && gc.PreferenceType == prefType)
                    {
                        retval = gc;
                        break;
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Removes only the first match found by GetPreference; nothing happens when there is none.
        /// </summary>
        public void RemovePreference(int brandId, string questionName, ConfiguratorPreferenceType prefType)
        {
            if (Preferences != null)
            {
                GlobalChange gc = GetPreference(brandId, questionName, prefType);
                if (gc != null)
                {
                    Preferences.Remove(gc);
                }
            }
        }

        /// <summary>
        /// Updates the matching preference in place, or appends a new one that also applies to
        /// unanswered questions. answerName goes to ReplacementValue and answerValue to
        /// ReplacementAnswerValue.
        /// </summary>
        public void UpdatePreference(int brandId, string questionName, string answerName, string answerValue, ConfiguratorPreferenceType prefType)
        {
            if (Preferences == null)
                Preferences = new GlobalChangeList();

            GlobalChange gc = GetPreference(brandId, questionName, prefType);

            if (gc != null)
            {
                gc.ReplacementAnswerValue = answerValue;
                gc.ReplacementValue = answerName;
            }
            else
            {
                GlobalChange ngc = new GlobalChange
                {
                    ReplacementValue = answerName,
                    ReplacementAnswerValue = answerValue,
                    BrandID = brandId,
                    Name = questionName,
                    MatchUnanswered = true,
                    PreferenceType = prefType//added to handle QA / Dimension Preferences separately
                };

                Preferences.Add(ngc);
            }
        }

        public bool ActivatePreference(int brandId, string questionName, ConfiguratorPreferenceType prefType)
        {
            return SetPreferenceActiveFlag(brandId, questionName, prefType, true);
        }

        public bool DeactivatePreference(int brandId, string questionName, ConfiguratorPreferenceType prefType)
        {
            return SetPreferenceActiveFlag(brandId, questionName, prefType, false);
        }

        /// <summary>
        /// Shared by activate and deactivate. Returns false when there are no preferences or no
        /// match, and true after setting the flag on the first match.
        /// </summary>
        private bool SetPreferenceActiveFlag(int brandId, string questionName, ConfiguratorPreferenceType prefType, bool active)
        {
            var retVal = false;

            if (Preferences != null)
            {
                var gc = GetPreference(brandId, questionName, prefType);

                if (gc != null)
                {
                    gc.PreferenceIsActive = active;
                    retVal = true;
                }
            }

            return retVal;
        }

        #endregion

        /// <summary>
        /// Reapplies each logged action, in order, through the same methods the user called. The
        /// positions stored in each change (question index, answer index, unit index, mulling
        /// sites) are resolved against the session as it is at that step, so replay only reproduces
        /// the session if each earlier step left the same questions and units. Any action that
        /// cannot be handled throws and aborts the restore.
        /// </summary>
        private void ReplayUserChanges(SavedState.RecordedChanges changes)
        {
            foreach (var change in changes)
            {
                // Some changes are marked as not restorable when they are recorded; meeting one
                // during playback ends the restore.
                if (change.DisallowRestore)
                {
                    throw new NotImplementedException("An entry was found during playback that can't be replayed. This session cannot be restored");
                }

                switch (change.Action)
                {
                    case SavedState.RecordedActions.ApplyMultichoiceAnswer:
                        {
                            // QuestionIndex counts all questions in the flattened sections. A
                            // QuestionDiffersBreakout above 0 picks that 1-based breakout
                            // sub-question instead. The text fields are refreshed from the live
                            // question for display.
                            var question = GetQuestionByIndex(change.QuestionIndex, change.QuestionDiffersBreakout);
                            var answer = GetAnswerByIndex(question, change.AnswerIndex);
                            // false for alreadySelected, so the answer is handled as a fresh pick
                            // with pricing cache clearing.
                            ApplyMultichoiceAnswer(question, answer, false);
                            change.QuestionText = question.QuestionText;
                            change.AnswerText = answer.AnswerText;
                            
                            break;
                        }
                    case SavedState.RecordedActions.ApplyTextAnswer:
                        {
                            var question = GetQuestionByIndex(change.QuestionIndex, change.QuestionDiffersBreakout);
                            ApplyTextAnswer(question, change.AnswerFreeText);
                            change.QuestionText = question.QuestionText;
                            change.AnswerText = change.AnswerFreeText;
                            break;
                        }
                    case SavedState.RecordedActions.SetQuestionBreakoutMode:
                        {
                            var question = GetQuestionByIndex(change.QuestionIndex, change.QuestionDiffersBreakout);
                            SetQuestionBreakoutMode(question, change.BreakoutMode, false);
                            change.QuestionText = question.QuestionText;
                            break;
                        }
                    case SavedState.RecordedActions.ChangeQty:
                        {
                            // The quantity is stored as text. Replay does not enforce the hard
                            // maximum and passes alwaysAllowQuantity, so the quantity is reapplied
                            // even if the quantity field is now hidden; TrySetQuantity's message
                            // is ignored.
                            float qty;
                            if (float.TryParse(change.AnswerFreeText, out qty))
                            {
                                string errorMessage;
                                TrySetQuantity(qty, false, out errorMessage, true);
                            }
                            else
                            {
                                throw new InvalidOperationException("The qty for replay was in an invalid format");
                            }
                            
                            break;
                        }
                    case SavedState.RecordedActions.CopyAndMullUnit:
                        {
                            // The unit to copy is taken by position in WindowSets. CustomChange
                            // carries the auto-select flag as text, and empty means false. The
                            // mulling sites are resolved again by index through
                            // MullingSiteSelection and passed on as selected and available lists.
                            AWindowset unitToCopy;
                            if (change.UnitIndex < WindowGroup.WindowSets.Count)
                            {
                                unitToCopy = WindowGroup.WindowSets[change.UnitIndex];
                            }
                            else
                            {
                                throw new IndexOutOfRangeException("failed to locate windowset for copy and mull replay");
                            }

                            var customChange = change.CustomChange;
                            var autoSelectNewlyAddedUnits = !string.IsNullOrEmpty(customChange) && Convert.ToBoolean(customChange);
                            var results = MullingSiteSelection(MullingActions.AddCopyOfUnit, change.MullingSiteIndexes.ToList(), unitToCopy, null);
                            CopyAndMullUnit(unitToCopy, new MullingSiteList(results.SelectedItems), new MullingSiteList(results.AvailableItems), autoSelectNewlyAddedUnits);

                            break;
                        }
                    case SavedState.RecordedActions.ChangeUnitSelection:
                        {
                            // CustomChange holds the SelectionChangeType as a number. RemoveAll
                            // needs no unit; the other types look up the unit by its position in
                            // SelectableUnits.
                            var changeType = (SelectionChangeType)Convert.ToInt32(change.CustomChange);
                            Guid unitId;

                            if (changeType == SelectionChangeType.RemoveAll)
                            {
                                unitId = Guid.Empty;
                            }
                            else
                            {
                                var index = change.UnitIndex;
                                if (index >= 0 && index < SelectableUnits.Count)
                                {
                                    unitId = SelectableUnits[index].ID;
                                }
                                else
                                {
                                    throw new IndexOutOfRangeException("failed to locate unit for change unit selection replay");
                                }
                            }

                            ChangeSpecifiedUnitSelectionState(unitId, changeType);
                            break;
                        }

                    case SavedState.RecordedActions.Custom:
                        {
                            throw new NotImplementedException("Custom actions replay not currently supported");
                        }
                    case SavedState.RecordedActions.DeleteUnit:
                        {
                            AWindowset unitToDelete;
                            if (change.UnitIndex < WindowGroup.WindowSets.Count)
                            {
                                unitToDelete = WindowGroup.WindowSets[change.UnitIndex];
                            }
                            else
                            {
                                throw new IndexOutOfRangeException("failed to locate windowset for delete replay");
                            }

                            DeleteUnit(unitToDelete);
                            break;
                        }
                    // FinishMullingSubsession only logs itself after it succeeds, so a message
                    // here means replay did not reproduce the original state; it is thrown to
                    // abort the restore.
                    case SavedState.RecordedActions.FinishMullingSubsession:
                        {
                            var customChange = change.CustomChange;
                            var autoSelectNewlyAddedUnits = !string.IsNullOrEmpty(customChange) && Convert.ToBoolean(customChange);

                            var indexes = new List<int>();
                            if (change.MullingSiteIndexes != null)
                            {
                                indexes.AddRange(change.MullingSiteIndexes);
                            }

                            var errMsg = FinishMullingSubsession(autoSelectNewlyAddedUnits, indexes);

                            if (!string.IsNullOrEmpty(errMsg))
                            {
                                throw new Exception(errMsg);
                            }

                            break;
                        }
                    case SavedState.RecordedActions.NotSet:
                        {
                            throw new NotImplementedException("Logic error - an action of NotSet was found when replaying actions");
                        }
                    case SavedState.RecordedActions.StartProductSelectionForMullUnit:
                        {
                            // StartProductSelectionForMullUnit takes all sites first and the
                            // selected sites second, the reverse of CopyAndMullUnit.
                            var results = MullingSiteSelection(MullingActions.AddUnit, change.MullingSiteIndexes.ToList(), null, null);
                            StartProductSelectionForMullUnit(new MullingSiteList(results.AvailableItems), new MullingSiteList(results.SelectedItems));
                            break;
                        }
                    case SavedState.RecordedActions.TryInitiateSessionFromWindowSetID:
                    {
                        // CustomChange is parsed as "mode|numberWide|autoDefault". Example:
                        // "NoUnansweredLayoutQuestions|3|True" gives that mode, number wide 3 and
                        // auto-defaulting. An unparsable mode falls back to
                        // NoUserChoicesForLayoutQuestions, and an empty middle part leaves number
                        // wide null. Split always yields at least one part.
                        var customChange = change.CustomChange ?? string.Empty;

                        int? numberWide = null;
                        string splitless;

                        var splitted = customChange.Split('|');

                        var whenToEnterConfigurationMode =
                            InitiateSessionFromWindowSetWhenToEnterConfigurationMode.NoUserChoicesForLayoutQuestions;
                        var autoDefaultLayoutQuestions = false;

                        if (splitted.Length >= 1)
                        {
                            splitless = splitted[0];

                            InitiateSessionFromWindowSetWhenToEnterConfigurationMode setConfiguration;
                            if (!Enum.TryParse(splitless, out setConfiguration))
                            {
                                setConfiguration = InitiateSessionFromWindowSetWhenToEnterConfigurationMode.NoUserChoicesForLayoutQuestions;
                            }

                            whenToEnterConfigurationMode = setConfiguration;
                        }

                        if (splitted.Length >= 2)
                        {
                            splitless = splitted[1];
                            if (!string.IsNullOrEmpty(splitless))
                            {
                                numberWide = Convert.ToInt32(splitless);
                            }
                        }

                        if (splitted.Length >= 3)
                        {
                            autoDefaultLayoutQuestions = Convert.ToBoolean(splitted[2]);
                        }

                        TryInitiateSessionFromWindowSetID(change.WindowSetId, change.BrandId,
                            whenToEnterConfigurationMode, autoDefaultLayoutQuestions, numberWide);

                        
                        break;
                    }
                    // AnswerFreeText holds the ID of the line item master that was copied, which
                    // must be among the output line item masters restored from the state. The
                    // overload used here does not run PerformUnitFinish, so the saved line is not
                    // generated again; only the copy into the new line is repeated.
                    case SavedState.RecordedActions.FinishAndCopy:
                        {
                            if (_configInfo.OutputLineItemMasters.ContainsID(Guid.Parse(change.AnswerFreeText)))
                            {
                                var fromLim = _configInfo.OutputLineItemMasters.GetLineItemMaster(Guid.Parse(change.AnswerFreeText));
                                DoFinishAndCopy(fromLim);
                            }
                            else
                            {
                                throw new InvalidOperationException(string.Format("Failed to find LIM {0} in list for replay", change.AnswerFreeText));
                            }

                            break;
                        }

                   // Replays a product list tile switch with the stored parameters; a refusal
                   // message aborts the restore.
                   case SavedState.RecordedActions.ApplyNewProductListTile:
                        {
                            if (change.ProductListSelection != null)
                            {
                                var message = string.Empty;
                                if (!SelectNewProductListTile(change.ProductListSelection, out message))
                                {
                                    throw new InvalidOperationException(message);
                                }
                            }
                            break;
                        }

                   // The favorite is read again by ID from data access, so the result depends on
                   // the stored favorite still existing. The returned message is ignored.
                   case SavedState.RecordedActions.ConvertFavoriteToWindowGroup:
                        {
                            if (change.FavoriteId != null)
                            {
                                TryInitiateSessionFromMyFavorite(change.FavoriteId.Value);
                            }
                            break;
                        }
                    // Finish-and-new starts a fresh log whose first entry is this marker. The line
                    // it introduced was already initialized by the constructor, so nothing is
                    // done.
                    case SavedState.RecordedActions.FinishAndNew:
                        {
                            break;
                        }
                    default:
                        {
                            throw new NotImplementedException(string.Format("The replay type of {0} was not handled", change.Action));
                        }
                }
            }
        }

        /// <summary>
        /// Writes the restore state in a fixed field order that the restoring constructor reads
        /// back. Both methods must change together, along with _binarySerializeVersion. Throws
        /// NotSupportedException when the change workflow product tree or part tree nodes are
        /// present, because neither is written.
        /// </summary>
        public byte[] CreateStateForRestore()
        {
            #region prohibited conditions

            if (ChangeWorkflowProductTree != null)
            {
                throw new NotSupportedException("The change work flow product tree is not supported");
            }

            if (m_lsAllPartTreeNodesByAdditionalDatabaseID != null && m_lsAllPartTreeNodesByAdditionalDatabaseID.Count > 0)
            {
                throw new NotSupportedException("The AllPartTreeNodesByAdditionalDatabaseID collection is not supported");
            }

            #endregion

            using (SerializationWriter sw = new SerializationWriter())
            {
                var version = _binarySerializeVersion;
                sw.WriteOptimized(version);

                // Writes the main context, so state saved inside a mulling subsession records the
                // underlying line's context.
                sw.WriteOptimized(Convert.ToInt32(MainConfiguratorContext));

                SavedState.GuidIntGuidMappingSerializer.WriteSerialization(WindowSetStaticPropIDs, sw);
                SavedState.IntGuidDictonaryMappingSerializer.WriteSerialization(WindowGroupTipToTipDimensionIDs, sw);
                SavedState.GuidGuidGuidMappingSerializer.WriteSerialization(WindowSetDimensionCache, sw);
                SavedState.GuidGuidGuidMappingSerializer.WriteSerialization(WrappingQuestionCache, sw);
                SavedState.GuidGuidGuidMappingSerializer.WriteSerialization(WrappingCategoryCache, sw);
                SavedState.IntGuidDictonaryMappingSerializer.WriteSerialization(HorizontalMullExtensibleQuestionsCache, sw);
                SavedState.IntGuidDictonaryMappingSerializer.WriteSerialization(VerticalMullExtensibleQuestionsCache, sw);

                sw.Write(HasEnded);
                sw.Write(ConfigurationStartTime);
                RecordedChanges.GetBinarySerialization(sw);
                sw.WriteOptimized(NumAnswerClicks);
                sw.WriteOptimized(NumNavClicks);
                sw.WriteOptimized(NumAnswerKeyStrokes);
                sw.WriteOptimized(NumNavKeyStrokes);

                // Writes a presence flag followed by a GUID list even when the tree is absent
                // (then an empty list), matching the constructor's unconditional reads.
                sw.Write(FullProductTree != null);
                SavedState.GuidListSerializer.WriteSerialization(FullProductTree != null
                    ? ItemBusinessLogic.GetUniqueIdentifiers(FullProductTree.ProductTree) : new List<Guid>(), sw);

                sw.Write(CurrentProductTree != null);
                SavedState.GuidListSerializer.WriteSerialization(CurrentProductTree != null
                    ? ItemBusinessLogic.GetUniqueIdentifiers(CurrentProductTree.ProductTree) : new List<Guid>(), sw);

                // Touch quote parameters are written as their string serialization behind a flag.
                if (_configInfo.TouchQuoteParameters != null)
                {
                    sw.Write(true);
                    sw.Write(_configInfo.TouchQuoteParameters.GetSerialization());
                }
                else
                {
                    sw.Write(false);
                }

                _configInfo.OutputLineItemMasters.GetBinarySerialization(sw);


                // Mull group IDs in their current order; the reader pairs them by position with
                // the rebuilt groups.
                if (WindowGroup != null && WindowGroup.aMullWindowGroups != null)
                {
                    sw.Write(true);
                    sw.WriteOptimized(WindowGroup.mullWindowGroups.Count);
                    foreach (AMullWindowGroup aMullWindowGroup in WindowGroup.mullWindowGroups)
                    {
                        sw.Write(aMullWindowGroup.ID);
                    }
                }
                else
                {
                    sw.Write(false);
                }

                // Windowset IDs in order, written only when the group has at least one windowset.
                if (WindowGroup != null && WindowGroup.WindowSets.Count > 0)
                {
                    sw.Write(true);
                    sw.WriteOptimized(WindowGroup.WindowSets.Count);
                    foreach (AWindowset aWindowgroup in WindowGroup.WindowSets)
                    {
                        sw.Write(aWindowgroup.ID);
                    }
                }
                else
                {
                    sw.Write(false);
                }

                // Only the input parameters of the product list selections are written; the
                // constructor reloads the full selections from them.
                if (_configInfo.InitialProductListSelections != null)
                {
                    sw.Write(true);
                    _configInfo.InitialProductListSelections.InputParameters.GetBinarySerialization(sw);
                }
                else
                {
                    sw.Write(false);
                }


                PerformanceInfo.GetBinarySerialization(sw);

                // The favorite used to start the line, written last behind a flag, as read from
                // version 4.
                if (ConfigurationFavorite != null)
                {
                    sw.Write(true);
                    ConfigurationFavorite.GetBinarySerialization(sw);
                }
                else
                {
                    sw.Write(false);
                }
                return sw.ReturnData(false);
            }
        }

        /// <summary>
        /// Setup shared by both constructors. It stores the parameters, creates the empty message
        /// and selection lists, creates the business logic helpers and starts with no
        /// subconfigurator. The helpers are bound to _configInfo's data access and application
        /// objects here.
        /// </summary>
        private void ConstructorShared(ConfigurationSessionParameters configInfo)
        {
            _configInfo = configInfo;
            SubconfiguratorContextInformation = null;
            LimitationMessages = new LimitationList();
            AllMessages = new LimitationList();
            MainDrawingPrimes = new PrimeContainerList();
            ConflictNotificationMessages = new LimitationList();
            QuestionLimitationList = new List<Tuple<QuestionInformation, Limitations>>();
            SelectableUnits = new List<SelectableUnitInformation>();
            CustomerPrice = new CustomerPricingOutput();

            #region business logic objects
            AddFormBusinessLogic = new AddFormBusinessLogic(_configInfo.AllDataAccess, _configInfo.ConfiguratorAppObject, skipDBFieldUpdateCheck: true);
            ItemBusinessLogic = new ItemBusinessLogic(_configInfo.AllDataAccess, _configInfo.ConfiguratorAppConfig, _configInfo.BraberenApplicationObject);
            BusinessLogicLayoutQuestions = new BusinessLogicLayoutQuestions(_configInfo.ConfiguratorAppObject, true);
            BusinessLogicDEC = new BusinessLogicDEC(_configInfo.ConfiguratorAppObject, true);
            BusinessLogicWrapping = new BusinessLogicWrapping(_configInfo.ConfiguratorAppObject, true);
            CustomerPricingBL = new CustomerPricingBusinessLogic(_configInfo.ConfiguratorAppObject);
            #endregion


            // Display units come from the parameters. The backend measurement type is filled in
            // later by SetCurrentConfigurationBrandID.
            NumericDisplayParameters = new NumericDisplayParameters(_configInfo.DisplayMeasurementType, ManufacturerMeasurementTypes.English, _configInfo.FractionTolerance);
            Preferences = configInfo.Preferences;
        }

        /// <summary>
        /// Stores the computed text both as the per-session base (m_strTopInfo) and as the current
        /// display value.
        /// </summary>
        private void InitializeTopInfo()
        {
            m_strTopInfo = ConfigurationSessionHelper.GetTopInfoForConfiguration(InSubconfigurator, _configInfo, Context);
            TopInfo = m_strTopInfo;
        }

        #region For Replay

        /// <summary>
        /// Resolves a replayed question position. With differsIndex 0, index counts through all
        /// questions of all sections in enumeration order. With differsIndex n &gt; 0, it returns
        /// the nth (1-based) sub-question of that question. Example: index 4 and differsIndex 2
        /// return SubQuestions[1] of the fifth question. Positions out of range throw.
        /// </summary>
        private QuestionInformation GetQuestionByIndex(int index, int differsIndex)
        {
            if (differsIndex > 0)
            {
                var rootQuestion = QuestionSectionInformation.EnumerateQuestions(QuestionSections).ElementAt(index);
                if (rootQuestion.SubQuestions != null && rootQuestion.SubQuestions.Count >= differsIndex)
                {
                    return rootQuestion.SubQuestions[differsIndex - 1];
                }
            }
            else
            {
                var allQuestions = QuestionSectionInformation.EnumerateQuestions(QuestionSections);
                if (allQuestions.Count() > index)
                {
                    return allQuestions.ElementAt(index);
                }
            }

            throw new Exception(string.Format("Question not found for index {0}", index));
        }

        /// <summary>
        /// The index counts the answers returned without the unanswered placeholder and without
        /// invisible answers. This is the same list ApplyMultichoiceAnswer hands to the recorder,
        /// so the indexes line up.
        /// </summary>
        private AnswerTag GetAnswerByIndex(QuestionInformation question, int index)
        {
            AnswerTag selected;
            var answers = GetAnswerTagsForQuestion(question, false, false, out selected);

            if (answers.Count() > index)
            {
                return answers.ElementAt(index);
            }

            throw new Exception(string.Format("Answer not found for index {0}", index));
        }
        #endregion

        /// <summary>
        /// Prepares the session for the current Context. It obtains the line item master and the
        /// assessment, builds the initial window group and selects its brand. Then it either starts
        /// product selection (new line, mulled unit or a favorite start) or goes straight into DEC
        /// mode (edit, build from assessment or forced assessment). Both constructors call it, and
        /// so does each finish-and-new or finish-and-next.
        /// </summary>
        private void InitializeConfiguration(bool replaySession = false)
        {
            var forceFavorite = false;
            var forceAssessment = false;
            AWindowGroup originalEditWindowGroup = null;
            var wasBooked = false;
            TormeVex.Quotation.SpecialOrderStatus sos = CommonLibrary.Quotation.SpecialOrderStatus.None;
            var topInfo = string.Empty;

            // Must always be set by this method. The reason this is a function is that an old LIM may be
            //retrieved from the DB, or we might be editing an existing LIM (in which case its not possible to create
            //new LIM Ids
            NextLIM = ConfigurationSessionHelper.InitializeNextLIM(SubconfiguratorContextInformation, Context, _configInfo, NextLIM, out wasBooked, out sos, m_strTopInfo, out topInfo);

            // A non-empty top info from the helper overrides the text from InitializeTopInfo for
            // this line.
            if (!string.IsNullOrEmpty(topInfo))
            {
                TopInfo = topInfo;
            }

            WasBooked = wasBooked;

            SpecialOrderStatus = sos;

            _assessmentWindowGroup = ConfigurationSessionHelper.InitializeAssessment(_configInfo, Context, NextLIM, SubconfiguratorContextInformation);

            //Must always be set by this method unless the method bails out with some sort of error
            AnswerTag cloneOrFavoriteTag = null;
            SetWindowGroup(ConfigurationSessionHelper.InitializeWindowGroup(Context, _configInfo, NextLIM, _assessmentWindowGroup,
                out cloneOrFavoriteTag, out forceAssessment, out forceFavorite, out _originalEditWindowGroup, out originalEditWindowGroup),
                false);

            // Selecting the brand switches MainDataAccess and rebuilds the preference lookups,
            // which read the window group set just above.
            SetCurrentConfigurationBrandID(WindowGroup.DataAccess.CurrentBrandID);

            var hasAssessment = false;

            // && binds tighter than ||, so product selection starts for a new line without forced
            // assessment, for a mulled-unit subconfigurator, or whenever the helper forces a
            // favorite start, whatever the context.
            if (Context == ConfigurationSessionContexts.NewLine && !forceAssessment ||
                Context == ConfigurationSessionContexts.SubconfiguratorForMulledUnit ||
                forceFavorite)
            {
                // Automatic answering of a single-choice selection is skipped during replay,
                // because the replayed log already contains that answer.
                var skipProductSelection = replaySession || _configInfo.SkipTryAnswerProductSelectionWhenNoChoice;
                StartOnProductSelection(quickCodesAvailable: hasAssessment, forChangeProductListTile: false, skipTryAnswerProductSelectionWhenNoChoice: skipProductSelection);
            }

            if (Context == ConfigurationSessionContexts.SubconfiguratorForSelected)
            {
                throw new InvalidOperationException();
            }

            if (Context == ConfigurationSessionContexts.SubconfiguratorForMullWindowGroup)
            {
                throw new InvalidOperationException();
            }
            
            // Edit and build-from-assessment (without a forced favorite) skip product selection
            // and enter DEC with the line's stored initial method. A forced assessment does the
            // same but records the method as Unknown. Neither applies new-line defaults, since
            // forNewLine is false.
            if (Context == ConfigurationSessionContexts.EditLine ||
                (Context == ConfigurationSessionContexts.BuildFromAssessment && !forceFavorite))
            {
                CompletedInitialConfigurationMethod = NextLIM.InitialConfigurationMethod;
                SetInDECMode(false, true, false, false);
            }
            else if (forceAssessment)
            {
                CompletedInitialConfigurationMethod = InitialConfigurationMethods.Unknown;
                SetInDECMode(false, true, false, false);
            }

            // Timing for the line starts here; the restoring constructor overwrites it with the
            // saved start time.
            ConfigurationStartTime = DateTime.Now;
        }

        #region product selection

        /// <summary>
        /// Enters a product selection state and builds the selection section and product tree. A
        /// normal start picks the state from whether this is a mulled-unit subconfigurator. A
        /// product list tile change is only allowed outside subconfigurators, and only from DEC
        /// (which becomes ProductSelectionForChange and marks the unit as changing) or from a
        /// product selection state that already exists.
        /// </summary>
        private void StartOnProductSelection(bool quickCodesAvailable, bool forChangeProductListTile, bool skipTryAnswerProductSelectionWhenNoChoice = false)
        {
            var useExistingTakeoffQuantity = false;

            ProductTreeInfo productTreeInfo;

            if (!forChangeProductListTile)
            {
                CurrentConfiguratorState = Context == ConfigurationSessionContexts.SubconfiguratorForMulledUnit
                    ? CurrentConfiguratorState.ProductSelectionForMulledUnit
                    : CurrentConfiguratorState.ProductSelectionForNewLine;
            }
            else
            {
                if (InSubconfigurator)
                {
                    throw new InvalidOperationException("You cannot change products while in a subconfigurator.");
                }

                if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
                {
                    CurrentConfiguratorState = CurrentConfiguratorState.ProductSelectionForChange;
                    WindowGroup.ChangingUnit = true;
                }
                else if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForChange && CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForNewLine)
                {
                    throw new InvalidOperationException("You cannot change products while in this state.");
                }

                // Any state other than a new line reaching here is ProductSelectionForChange,
                // which reuses the existing takeoff quantity.
                if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForNewLine)
                {
                    useExistingTakeoffQuantity = true;
                }
            }

            ConfigurationSessionHelper.InitializeProductSelection(_configInfo, ItemBusinessLogic, Context, 
                _assessmentWindowGroup, quickCodesAvailable, useExistingTakeoffQuantity, SubconfiguratorContextInformation,
                out productTreeInfo, out _productSelectionSection);

            CurrentProductTree = productTreeInfo;

            // The section is displayed first, so the automatic answer below sees the new section
            // and logs like a user answer.
            RefreshQuestionsDuringProductSelection();
            if (!skipTryAnswerProductSelectionWhenNoChoice)
            {
                TryAnswerProductSelectionWhenNoChoice();
            }
        }

        /// <summary>
        /// If the section has exactly one question, that question has exactly one answer, and that
        /// answer is not already selected, the answer is applied as a user answer (so it is
        /// logged). Returns true only when that answer applied without a message. Several
        /// questions, several answers, or an answer already selected return false.
        /// </summary>
        private bool TryAnswerProductSelectionWhenNoChoice()
        {
            if (_productSelectionSection.SubQuestions.Count == 1)
            {
                var question = _productSelectionSection.SubQuestions[0];

                AnswerTag selected;
                AnswerTag singleAnswerTag = null;
                foreach (var answerTag in GetAnswerTagsForQuestion(question, false, false, out selected))
                {
                    if (singleAnswerTag == null)
                    {
                        singleAnswerTag = answerTag;
                    }
                    else
                    {
                        // A second answer means the user has a real choice, so nothing is applied.
                        return false;
                    }
                }

                if (!ReferenceEquals(singleAnswerTag, selected))
                {
                    var errorOccuredMessage = ApplyMultichoiceAnswer(question, singleAnswerTag, false);
                    return errorOccuredMessage == null;
                }
            }
            return false;
        }

        #endregion

        #region primary logic

        #region Refresh Logic

        /// <summary>
        /// Rebuilds QuestionSections from the current WindowGroup and selection. In order, it
        /// prunes selected units that no longer exist, determines the selected objects and all
        /// objects, rebuilds the product selection section when the selected windowset allows it,
        /// generates DEC questions and steps, and, when conflict tracking is on, compares question
        /// snapshots with the previous refresh. skipConflictNotifications suppresses new
        /// notifications but still updates the snapshots. Valid only in DEC or nomenclature
        /// selection.
        /// </summary>
        private void RefreshAllQuestions(bool skipConflictNotifications)
        {
            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC &&
                CurrentConfiguratorState != CurrentConfiguratorState.NomenclatureSelection)
            {
                throw new InvalidOperationException("Cannot be used during product selection.");
            }

            // Remove the previous conflicting notifications.  They will be added back in if they still exist.
            foreach (var savedNotificationMessage in ConflictNotificationMessages)
            {
                AllMessages.Remove(savedNotificationMessage);
            }
            ConflictNotificationMessages.Clear();

            // Example: selected [A, B, C] with selectable units [A, C] leaves removedIDs as [B]. B
            // is dropped from the selection, and the session returns to common mode if nothing
            // remains.
            if (DisplayingQandAForSelectedUnits())
            {
                /* if units are removed from the selectable list, they need to be removed from the selected list as well */
                var removedIDs = new List<Guid>(CurrentSelectedUnits);
                foreach (var unit in SelectableUnits)
                {
                    removedIDs.Remove(unit.ID);
                }

                if (removedIDs.Count > 0)
                {
                    foreach (var unitID in removedIDs)
                    {
                        CurrentSelectedUnits.Remove(unitID);
                    }

                    SwitchToDisplayQandAForCommonOverAllUnitsIfThereAreNoSelectedUnitsRemaining();
                }
                /* end removal of removed units....*/
            }

            // Selected-unit mode only applies in DEC; in nomenclature selection, questions are
            // generated for everything.
            var selectedQandAForUnits = CurrentConfiguratorState == CurrentConfiguratorState.DEC && DisplayingQandAForSelectedUnits();
            var alternativeCurrentSelectedUnits = selectedQandAForUnits ? CurrentSelectedUnits : null;

            List<Guid> selectedWindowIDs;
            List<Guid> selectedWindowsetIDs;
            WindowList selectedWindows;
            List<Guid> selectedVerticalMullIDs;
            MullList selectedVerticalMulls;
            List<Guid> selectedHorizontalMullIDs;
            MullList selectedHorizontalMulls;
            BusinessLogicQandA.DetermineSelectedObjects(selectedQandAForUnits, WindowGroup, alternativeCurrentSelectedUnits,
                out selectedWindowIDs, out selectedWindowsetIDs, out selectedWindows, out selectedVerticalMullIDs, out selectedVerticalMulls,
                out selectedHorizontalMullIDs, out selectedHorizontalMulls);

            SelectedWindowIDs = selectedWindowIDs;
            SelectedVerticalMullIDs = selectedVerticalMullIDs;
            SelectedHorizontalMullIDs = selectedHorizontalMullIDs;

            List<Guid> allWindowIDs;
            List<Guid> allWindowsetIDs;
            WindowList allWindows;
            List<Guid> allVerticalMullIDs;
            MullList allVerticalMulls;
            List<Guid> allHorizontalMullIDs;
            MullList allHorizontalMulls;
            // A second pass over everything is needed only in selected-unit mode; otherwise the
            // selected sets already cover all units and are reused.
            if (selectedQandAForUnits)
            {
                BusinessLogicQandA.DetermineSelectedObjects(false, WindowGroup, null,
                    out allWindowIDs, out allWindowsetIDs, out allWindows, out allVerticalMullIDs, out allVerticalMulls,
                    out allHorizontalMullIDs, out allHorizontalMulls);
            }
            else
            {
                allWindowIDs = selectedWindowIDs;
                allWindowsetIDs = selectedWindowsetIDs;
                allWindows = selectedWindows;
                allVerticalMulls = selectedVerticalMulls;
                allHorizontalMulls = selectedHorizontalMulls;
            }

            // Also sets _selectedWindowset and its index. Returns whether that windowset offers
            // product selection questions.
            var productSelectionPresent = BusinessLogicDEC.DetermineSelectedWindowset(WindowGroup, selectedQandAForUnits, SelectedWindowIDs, out _selectedWindowset, out _selectedWindowsetIndex);

            // Stacking parameters belong to an in-progress product selection, so they are dropped
            // on every DEC refresh.
            _productSelectionSection = null;
            _sideBySideParams = null;

            bool productSelectionIsForChangeWorkflow, showChangeWorkflowLink;
            BusinessLogicQandA.DetermineIfChangeWorkflowPermitted(WindowGroup, _selectedWindowset, InSubconfigurator, selectedQandAForUnits,
                out productSelectionIsForChangeWorkflow, out showChangeWorkflowLink);

            _productSelectionIsForChangeWorkflow = productSelectionIsForChangeWorkflow;
            ChangeWorkflowProductTree = null;
            if (productSelectionPresent)
            {
                MakeFullProductTree();
                CurrentProductTree = FullProductTree;
                // refreshProps is true here, so the section is built from scratch (null is passed
                // as the existing section) and always replaces _productSelectionSection.
                var refreshProps = true;
                var refreshProductPicking = refreshProps;
                var productSelectionSection = BusinessLogicQandA.RefreshProductSelectionQuestions(refreshProductPicking ? null : _productSelectionSection, FullProductTree.ProductTree, _productSelectionIsForChangeWorkflow,
                    selectedQandAForUnits || InSubconfigurator, _selectedWindowset, _selectedWindowsetIndex, WindowGroup, _configInfo.AllDataAccess,
                    true, 0,0);

                if (refreshProps)
                {
                    _productSelectionSection = productSelectionSection;
                }


                //Remove visible answers that the configurator shouldn't show be for the user to be able to select.
                FilterProductSelectionSection();
            }

            // Nomenclature selection keeps only the product selection part; no DEC questions,
            // steps or conflict tracking are produced.
            if (CurrentConfiguratorState != CurrentConfiguratorState.NomenclatureSelection)
            {
                var conditionalForComparison = false;
                var conditionalForSelectedUnit = false;
                var conditionalForEntireLine = false;

                #region Conditional question refreshing
                // When the window group's web context uses the Web CP API, conditional questions
                // are generated for comparison, for the selected unit and for the entire line.
                if (ItemBusinessLogic.ContextUsesWebCpApi(WindowGroup.WebContext))
                {
                    conditionalForComparison = conditionalForSelectedUnit = conditionalForEntireLine = true;
                }

                // The wrapping index comes from the subconfigurator only in the mull window group
                // context; otherwise it is -1. The question caches are passed in so regenerated
                // questions reuse their IDs.
                var parameters = new GenerateDecModeQandAParams(SelectedWindowIDs,
                    selectedWindows,
                    WindowGroup,
                    DimensionPreferences,
                    NonDimensionPreferences,
                    WindowGroupTipToTipDimensionIDs,
                    selectedQandAForUnits,
                    selectedWindowsetIDs,
                    WindowSetStaticPropIDs,
                    NumericDisplayParameters,
                    WindowSetDimensionCache,
                    ForceDiffersBreakoutsForQuestions,
                    _windowVisualIndicators,
                    _mullVisualIndicators,
                    selectedVerticalMulls,
                    selectedHorizontalMulls,
                    HorizontalMullExtensibleQuestionsCache,
                    VerticalMullExtensibleQuestionsCache,
                    Context == ConfigurationSessionContexts.SubconfiguratorForMullWindowGroup
                    ? SubconfiguratorContextInformation.WrappingIndex : -1,
                    WrappingQuestionCache,
                    WrappingCategoryCache,
                    _configInfo.MainDataAccess.UserObject,
                    OnceSpecialOrderApproved,
                    false, false,
                    conditionalForComparison, conditionalForSelectedUnit,
                    conditionalForEntireLine)
                {
                    AssessmentWindowGroup = _assessmentWindowGroup,
                    ForceCommonQuestions = ForceCommonQuestions
                };

                QuestionSections = BusinessLogicQandA.GenerateDECModeQandA(parameters);

                // Conflict tracking needs both the configurator setting and a web context that
                // ContextUsesConflictNotifications accepts.
                var trackConflicts = _configInfo.ConfiguratorAppConfig.ShowConflictNotificationMessages &&
                                     ContextUsesConflictNotifications(WindowGroup.WebContext);

                List<QuestionSectionInformation> sectionsForSteps = null;
                // Steps-based snapshots need questions for all units. In selected-unit mode with
                // conflict tracking in a steps configurator, the same parameter object is changed
                // to cover everything and regenerated, so it must not be reused afterwards. In
                // other selected-unit cases sectionsForSteps stays null.
                if (selectedQandAForUnits)
                {
                    if (trackConflicts && Parameters.IsStepsConfigurator)
                    {
                        parameters.InSelectedUnitMode = false;
                        parameters.SelectedWindowIDs = allWindowIDs;
                        parameters.SelectedWindows = allWindows;
                        parameters.SelectedWindowSetIDs = allWindowsetIDs;
                        parameters.SelectedHorizontalMulls = allHorizontalMulls;
                        parameters.SelectedVerticalMulls = allVerticalMulls;
                        sectionsForSteps = BusinessLogicQandA.GenerateDECModeQandA(parameters);
                    }
                }
                else
                {
                    sectionsForSteps = QuestionSections;
                }
                
                #endregion Conditional question refreshing

                // When an assessment exists, generated questions are flagged where they match it.
                if (_assessmentWindowGroup != null)
                {
                    BusinessLogicNomenclature.FlagMatchesAssessment(WindowGroup, _assessmentWindowGroup, QuestionSections);
                }

                //Take action after the visible qandA for client is established
                if (_productSelectionSection != null)
                {
                    // The product selection section goes first in both lists. When both names
                    // refer to the same list, the single insert covers both.
                    QuestionSections.Insert(0, _productSelectionSection);
                    if (sectionsForSteps != null && !ReferenceEquals(sectionsForSteps, QuestionSections))
                    {
                        sectionsForSteps.Insert(0, _productSelectionSection);
                    }
                }

                // Passing whether questions cover all units tells the step helper which steps are
                // active.
                if (Parameters.IsStepsConfigurator)
                {
                    StepsForEndUserDisplay = StepHelper.GetActiveStepsFromQandA(
                        QuestionSections, _possibleStepSet, DisplayingQandAForCommonOverAllUnits(), null);
                }
                else
                {
                    StepsForEndUserDisplay = null;
                }

                #region Make sounds and trigger any user facing remenants from any conflict checks

                if (trackConflicts)
                {
                    // Only the question being answered, if any, is snapshotted directly. An empty
                    // list is passed when the refresh is not caused by an answer.
                    var questionSnapshot = new List<QASnapshot>();
                    if (_questionBeingAnswered != null && _questionBeingAnswered.SelectedQuestion != null)
                    {
                        _questionBeingAnswered.SelectedQuestion.BuildQASnapshotList(WindowGroup, null, string.Empty, ref questionSnapshot, false, null, false);
                    }


                    List<QASnapshot> newConflictSnapshots;
                    // Non-steps configurators snapshot the whole window group through the question
                    // caches. Steps configurators snapshot the active steps, recomputing them from
                    // the all-unit sections when the displayed sections cover only selected units.
                    if (!Parameters.IsStepsConfigurator)
                    {
                        newConflictSnapshots = BusinessLogicQandA.BuildSnapshots(WindowGroup, questionSnapshot,
                            WindowGroupTipToTipDimensionIDs,
                            WindowSetStaticPropIDs,
                            NumericDisplayParameters,
                            WindowSetDimensionCache,
                            ForceDiffersBreakoutsForQuestions,
                            HorizontalMullExtensibleQuestionsCache,
                            VerticalMullExtensibleQuestionsCache,
                            WrappingQuestionCache,
                            WrappingCategoryCache);
                    }
                    else
                    {
                        var stepsForQas = StepsForEndUserDisplay;
                        if (!ReferenceEquals(sectionsForSteps, QuestionSections))
                        {
                            stepsForQas = StepHelper.GetActiveStepsFromQandA(
                                sectionsForSteps, _possibleStepSet, true, null);
                        }
                        newConflictSnapshots = BusinessLogicQandA.BuildSnapshotsForSteps(stepsForQas, WindowGroup, questionSnapshot, NumericDisplayParameters, false);
                    }

                    // No notifications come from the first tracked refresh (there are no old
                    // snapshots) or when they are suppressed. Either way, the new snapshots become
                    // the baseline for the next refresh.
                    if (OldQASnapshots != null && !skipConflictNotifications)
                    {
                        var newNotifications = BusinessLogicQandA.GetQADifferenceMessages(WindowGroup, OldQASnapshots, newConflictSnapshots, false);
                        ConflictNotificationMessages.InsertRange(0, newNotifications);
                        AllMessages.InsertRange(0, newNotifications);
                    }

                    OldQASnapshots = newConflictSnapshots;
                }

                #endregion
            }

            // Runs in every state, so question-limitation pairs always match the sections just
            // built.
            BuildQuestionLimitationList();
        }

        /// <summary>
        /// Only these four web contexts get conflict notifications; every other context returns
        /// false.
        /// </summary>
        private static bool ContextUsesConflictNotifications(WebConfiguratorContext context)
        {
            switch (context)
            {
                case WebConfiguratorContext.None:
                case WebConfiguratorContext.WebConfigurator:
                case WebConfiguratorContext.TouchBraberenNomenclatureWebInterface:
                case WebConfiguratorContext.Touch:
                    return true;

                default:
                    return false;
            }
        }

        /// <summary>
        /// The helper also reports, through the out field, which question triggered the current
        /// conflict notifications.
        /// </summary>
        private void BuildQuestionLimitationList()
        {
            ConfigurationSessionHelper.BuildQuestionLimitationList(QuestionLimitationList, 
                out _questionThatTriggeredConflictNotifications, 
                _questionBeingAnswered, WindowGroup, QuestionSections, AllMessages, ConflictNotificationMessages);
        }

        /// <summary>
        /// The helper receives the full tree by ref and may build or replace it; the group count is
        /// carried between calls the same way.
        /// </summary>
        private void MakeFullProductTree()
        {
            ConfigurationSessionHelper.MakeFullProductTree(_configInfo, ItemBusinessLogic, 
                Context, 0, InSubconfigurator, ref FullProductTree, ref _previousQuoteAssociatedProductGroupCount);            
        }


        /// <summary>
        /// During product selection only the selection section is shown, so the selectable units,
        /// the question-limitation pairs and every message list are emptied. Steps are computed as
        /// covering the whole line.
        /// </summary>
        private void RefreshQuestionsDuringProductSelection()
        {
            QuestionSections = new List<QuestionSectionInformation> { _productSelectionSection };
            FilterProductSelectionSection();

            if (Parameters.IsStepsConfigurator)
            {
                StepsForEndUserDisplay = StepHelper.GetActiveStepsFromQandA(
                    QuestionSections, _possibleStepSet, true, null);
            }
            else
            {
                StepsForEndUserDisplay = null;
            }

            SelectableUnits = new List<SelectableUnitInformation>();
            QuestionLimitationList.Clear();
            ConflictNotificationMessages.Clear();
            LimitationMessages.Clear();
            AllMessages.Clear();
        }

        #endregion

        /// <summary>
        /// Indicates that a question should be rendered as a Default Break Out or as a Differs Break Out
        /// </summary>
        /// <param name="question"></param>
        /// <param name="showBreakouts">True - Differ Break Out, false Default Break Out, null reset to question defined state</param>
        public void SetQuestionBreakoutMode(QuestionInformation question, bool? showBreakouts, bool skipQuestionsRefresh)
        {
            ThrowIfEnded();

            try
            {
                // Logged before the change is applied, while QuestionSections still has the order
                // that the recorded question position refers to.
                if (RecordedChanges != null)
                {
                    RecordedChanges.Add(SavedState.RecordedChange.SetQuestionBreakoutMode(QuestionSections, question, showBreakouts));
                }

                // Any earlier forcing is removed first. null returns the question to its defined
                // behavior; true or false put it in exactly one list.
                ForceDiffersBreakoutsForQuestions.Remove(question.UniqueIdentifier);
                ForceCommonQuestions.Remove(question.UniqueIdentifier);

                if (showBreakouts != null)
                {
                    if (showBreakouts.Value)
                    {
                        ForceDiffersBreakoutsForQuestions.Add(question.UniqueIdentifier);
                    }
                    else
                    {
                        ForceCommonQuestions.Add(question.UniqueIdentifier);
                    }
                }

                // The refresh passes true, so switching breakout mode never raises conflict
                // notifications.
                if (!skipQuestionsRefresh)
                {
                    RefreshAllQuestions(true);
                }
            }
            catch (Exception ex)
            {
                // Every public entry point that catches uses this pattern: the session is marked
                // ended with Error, the first exception is kept, and the original exception is
                // rethrown with its stack.
                HandleException(ex);
                throw;
            }
        }

        #region accepting answers

        /// <summary>
        /// Applies typed text to a question. Layout questions go through product selection
        /// handling. Other questions are saved by AttemptSaveTextEntry, and when that reports
        /// output, UpdateTheWorld redraws and refreshes. Returns false only when the save reported
        /// no output; the session is marked Modified in every non-throwing case.
        /// </summary>
        public bool ApplyTextAnswer(QuestionInformation question, string answerText)
        {
            ThrowIfEnded();

            try
            {
                // In selected-unit mode, the selectable units before the change are captured so
                // UpdateTheWorld can add newly created sub-units of fully selected units to the
                // selection.
                List<SelectableUnitInformation> beforeUnitInfo = null;
                if (DisplayingQandAForSelectedUnits())
                {
                    beforeUnitInfo = BusinessLogicQandA.GetSelectableUnits(WindowGroup, CurrentSelectedUnits, false);
                }


                var changeSaved = true;

                if (RecordedChanges != null)
                {
                    RecordedChanges.Add(SavedState.RecordedChange.ApplyTextAnswer(QuestionSections, question, answerText));
                }

                // Remembered for the duration of this call, so the refresh can snapshot this
                // question for conflict tracking; the finally block clears it.
                _questionBeingAnswered = new QuestionInformationForReselection(question, QuestionSections);

                // The disposable times the whole answer under a counter named after the question
                // text.
                using (new ParadigmPerformanceDisposable(_configInfo.MainDataAccess.ParadigmPerformanceList, "AcceptTextEntry:" + question.QuestionText, "How long it took to apply an answer for a question"))
                {
                    var appLogicStart = DateTime.Now;

                    var timedInfoOp = PerformanceData.TimedInfoOperation.Invalid;


                    // History logs are cleared before applying, so afterwards they hold only what
                    // this answer triggered.
                    if (_configInfo.ConfiguratorAppConfig.CanViewQAScriptHistory)
                    {
                        ConfigurationSessionHelper.ClearAllQAHistoryLogs(WindowGroup);
                    }

                    if (question.QuestionClass == QuestionClass.LayoutQuestion)
                    {
                        HandleProductSelectionSelected(null, answerText, false, question);
                    }
                    else
                    {
                        bool ResetGrilleTruncation;
                        string targetDimension;
                        // On output, UpdateTheWorld auto-advances and clears the answer pricing
                        // cache, using the grille reset flag and target dimension reported by the
                        // save.
                        if (AttemptSaveTextEntry(question, answerText, out ResetGrilleTruncation, out targetDimension, ref timedInfoOp))
                        {
                            UpdateTheWorld(ResetGrilleTruncation, true, false, true, targetDimension, null, beforeUnitInfo);
                        }
                        else
                        {
                            changeSaved = false;
                        }
                    }

                    // A timed record is only written when the business logic named an operation to
                    // time.
                    if (CanRecordPerformanceData && (timedInfoOp != PerformanceData.TimedInfoOperation.Invalid))
                    {
                        PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(appLogicStart, DateTime.Now, timedInfoOp,
                            true, ConfiguratorTypes.None, string.Empty, _configInfo.ConfiguratorAppObject.ConfiguratorSessionID, true, question.BrandID);
                    }
                }

                Modified = true;
                return changeSaved;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
            finally
            {
                // Cleared even on failure, so a later refresh does not treat an old question as
                // being answered.
                _questionBeingAnswered = null;
            }
            
        }

        /// <summary>
        /// Tracks the edit for global changes, then applies the text as a normal
        /// (non-product-selection) answer. Returns doOutput, which the business logic sets when the
        /// change needs a redraw. ResetGrilleTruncation and TargetDimension are passed on to
        /// UpdateTheWorld.
        /// </summary>
        private bool AttemptSaveTextEntry(QuestionInformation question, string answerText, out bool ResetGrilleTruncation,
            out string TargetDimension, ref PerformanceData.TimedInfoOperation eTimedInfoOperation)
        {
            TargetDimension = null;

            var doOutput = false;
            var clearAnswerDisplayCache = false;

            ResetGrilleTruncation = false;

            // Edits count as single or multi-unit when inside a subconfigurator or while units are
            // selected, which affects how they are tracked as global changes.
            var inSingleOrMultiUnitMode = InSubconfigurator || DisplayingQandAForSelectedUnits();
            if (question != null)
            {
                ConfigurationSessionHelper.TrackEditsForGlobalChanges(_configInfo.UserConfigurationChanges, _configInfo.AllDataAccess, question,
                    true, answerText, false, null, WindowGroup, inSingleOrMultiUnitMode,
                    false);
            }

            BusinessLogicQandA.ApplyTextNonProductSelectionAnswer(question, answerText, ref doOutput, ref ResetGrilleTruncation, ref eTimedInfoOperation,
                ref TargetDimension, BusinessLogicQandA.GetTipToTipDimensionListForCurrentQuestion(QuestionSections, question), WindowGroup, NumericDisplayParameters, ForceDiffersBreakoutsForQuestions,
                BusinessLogicWrapping, GetWrappingIndexForQuestion(question), ref clearAnswerDisplayCache, AnsweredBy.GUI, ForceCommonQuestions);

            return doOutput;
        }

        /// <summary>
        /// Logs the answer by its position among the question's answers, marks the session modified
        /// and delegates to SelectAnswer. Returns null on success or a message for the user; an
        /// exception ends the session.
        /// </summary>
        public string ApplyMultichoiceAnswer(QuestionInformation question, AnswerTag sourceAnswer, bool alreadySelected)
        {
            ThrowIfEnded();

            try
            {
                if (RecordedChanges != null)
                {
                    AnswerTag selected;
                    // The answer list is fetched only for logging, so the change stores the
                    // answer's position in the same list that GetAnswerByIndex uses during replay.
                    RecordedChanges.Add(SavedState.RecordedChange.ApplyMultichoiceAnswer(QuestionSections, question, GetAnswerTagsForQuestion(question, false, false, out selected), sourceAnswer));
                }

                _questionBeingAnswered = new QuestionInformationForReselection(question, QuestionSections);
                Modified = true;
                return SelectAnswer(sourceAnswer, false, question, alreadySelected);
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
            finally
            {
                _questionBeingAnswered = null;
            }
        }

        /// <summary>
        /// Selects an answer.  In sunroom configuration mode, updates the drawings.
        /// </summary>
        /// <param name="sourceAnswer"></param>
        /// <param name="clearAnswers"></param> used Internally to clear answers when moving between products
        /// <returns>Null upon success, an error message to display to the user on failure.</returns>
        private String SelectAnswer(AnswerTag sourceAnswer, bool clearAnswers, QuestionInformation question, bool alreadySelected)
        {
            // Same capture of the pre-change selectable units as in ApplyTextAnswer, for sub-unit
            // selection after the redraw.
            List<SelectableUnitInformation> beforeUnitInfo = null;
            if (DisplayingQandAForSelectedUnits())
            {
                beforeUnitInfo = BusinessLogicQandA.GetSelectableUnits(WindowGroup, CurrentSelectedUnits, false);
            }

            String messageToReturn = null;

            #region local fields
            ParadigmPerformance performance = null;
            #region PerformanceMonitor
            // A performance counter runs only when a performance list exists, answers are not
            // being cleared, and both question and answer are given.
            if (_configInfo.MainDataAccess.ParadigmPerformanceList != null && !clearAnswers && question != null && sourceAnswer != null)
            {
                string statName = "SelectAnswer:" + question.QuestionText + ":" + sourceAnswer.AnswerText;

                performance = _configInfo.MainDataAccess.ParadigmPerformanceList.AddCounter(statName, "How long it took to apply an answer for a question");
                performance.Start();
            }
            #endregion

            var performanceType = PerformanceData.TimedInfoOperation.Invalid;

            var appLogicStart = DateTime.Now;
 
            DateTime businessLogicEnd = appLogicStart;

            var sendWindowSetRefreshMessage = false;

            var doOutput = false;
            var resetGrilleTruncation = false;

            String targetDimension = null;

            var inSingleOrMultiUnitMode = InSubconfigurator || DisplayingQandAForSelectedUnits();
            
            if (sourceAnswer != null && question != null)
            {
                ConfigurationSessionHelper.TrackEditsForGlobalChanges(_configInfo.UserConfigurationChanges, _configInfo.AllDataAccess, question, false, null, alreadySelected, 
                    sourceAnswer, WindowGroup, inSingleOrMultiUnitMode, false);
            }
            #endregion

            if (_configInfo.ConfiguratorAppConfig.CanViewQAScriptHistory)
            {
                ConfigurationSessionHelper.ClearAllQAHistoryLogs(WindowGroup);
            }

            // The answer kind decides the path. Clearing goes to product selection with clearing.
            // Answers tied to a tree node, a windowset image or layout-type question classes go to
            // product selection. Quick code images run the quick code. Favorites are converted
            // into the window group. Everything else is applied as a normal DEC answer. Only that
            // last path and the custom logic below set doOutput.
            if (clearAnswers)
            {
                performanceType = HandleProductSelectionSelected(sourceAnswer, null, true, question);
            }
            else if (sourceAnswer.TreeNode != null ||
                (sourceAnswer.ProductTreeImageKind.HasValue && sourceAnswer.ProductTreeImageKind.Value == ProductTreeImageType.WindowSet) ||
                question.QuestionClass == QuestionClass.LayoutQuestion || question.QuestionClass == QuestionClass.StackingType ||
                question.QuestionClass == QuestionClass.CenterStacked || question.QuestionClass == QuestionClass.ApplyLineDefaults)
            {
                performanceType = HandleProductSelectionSelected(sourceAnswer, null, false, question);
            }
            else if (sourceAnswer.ProductTreeImageKind != null && sourceAnswer.ProductTreeImageKind.Value == ProductTreeImageType.Quickcode)
            {
                // Quick code and favorite paths return their own messages; their redraws happen
                // inside SetInDECMode, not here.
                var quickCode = (QuickCodeInTree)(sourceAnswer.ProductTreeImage);
                messageToReturn = PerformQuickCode(quickCode.QuickCode);
            }
            else if (question.QuestionClass == QuestionClass.MyFavorite)
            {
                var favoriteId = sourceAnswer.IntID;
                // A missing or non-positive favorite ID does nothing and returns null.
                if (favoriteId != null && favoriteId.Value > 0)
                {
                    var fav = _configInfo.BraberenApplicationObject.DataAccess.GetUserFavorite(favoriteId.Value, true);
                    messageToReturn = ConvertMyFavoriteToWindowGroup(fav);
                }
            }
            else
            {
                BusinessLogicQandA.ApplyMultiChoiceNonProductSelectionAnswer(question, sourceAnswer, ref doOutput, ref resetGrilleTruncation, ref sendWindowSetRefreshMessage,
                    ref performanceType, ref targetDimension, BusinessLogicQandA.GetTipToTipDimensionListForCurrentQuestion(QuestionSections, question), WindowGroup, NumericDisplayParameters, ForceDiffersBreakoutsForQuestions,
                    BusinessLogicWrapping, GetWrappingIndexForQuestion(question), AnsweredBy.GUI, ForceCommonQuestions);
            }

            // Custom per-answer logic runs after the main path and can still request output.
            if (sourceAnswer != null)
            {
                ConfigurationSessionHelper.PerformCustomLogicForAnswerSelection(sourceAnswer, WindowGroup, question, _configInfo, ref doOutput);
            }

            businessLogicEnd = DateTime.Now;

            if (doOutput)
            {
                // Passing !alreadySelected means choosing the current answer again keeps the
                // answer pricing cache.
                UpdateTheWorld(resetGrilleTruncation, true, false, !alreadySelected, targetDimension, null, beforeUnitInfo);
            }

            if (CanRecordPerformanceData && (performanceType != PerformanceData.TimedInfoOperation.Invalid))
            {
                // we don't want to time this info if its at the quote edit stage.
                if (!_configInfo.ConfiguratorAppObject.AppConfig.TimeBusinessLogicOnlyForPerformanceData)
                {
                    // Unless only business logic should be timed, the end time is moved past the
                    // redraw, so the record includes UpdateTheWorld.
                    businessLogicEnd = DateTime.Now;
                }
                PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(appLogicStart, businessLogicEnd, performanceType,
                    true, ConfiguratorTypes.None, string.Empty, _configInfo.ConfiguratorAppObject.ConfiguratorSessionID, true, BusinessLogicQandA.GetAnswerBrandID(question, sourceAnswer));
            }

            if (performance != null)
            {
                performance.Stop();
            }

            return messageToReturn;
        }

        /// <summary>
        /// Only wrapping, room comment and special order notes questions have a wrapping index. In
        /// a mull window group subconfigurator the subconfigurator's index is used; otherwise the
        /// question's own. All other questions get 0.
        /// </summary>
        private int GetWrappingIndexForQuestion(QuestionInformation question)
        {
            var wrappingIndex = 0;
            if (question.QuestionClass == QuestionClass.WrappingQuestion ||
                question.QuestionClass == QuestionClass.RoomComment ||
                question.QuestionClass == QuestionClass.IsSpecialOrderNotes)
            {
                if (Context == ConfigurationSessionContexts.SubconfiguratorForMullWindowGroup)
                {
                    wrappingIndex = SubconfiguratorContextInformation.WrappingIndex;
                }
                else if (question.WrappingIndex != null)
                {
                    wrappingIndex = question.WrappingIndex.Value;
                }
            }
            
            return wrappingIndex;
        }
        #endregion

        #region favorites
        /// <summary>
        /// Only allowed while choosing a product for a new line. Returns null on success and a
        /// message otherwise. A favorite owned by another user gets the same message as a missing
        /// one. Only a favorite that passes these checks is logged.
        /// </summary>
        public string TryInitiateSessionFromMyFavorite(int favoriteId)
        {
            ThrowIfEnded();

            if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForNewLine)
            {
                throw new InvalidOperationException(Resources.Strings.FavoritesCanOnlyBeUsedOnANewLine);
            }

            try
            {
                var unexpectedMessage = string.Empty;

                var favorite = _configInfo.BraberenApplicationObject.DataAccess.GetUserFavorite(favoriteId, true);
                if (favorite != null && favorite.FavoriteID > 0)
                {
                    if (favorite.UserID != _configInfo.BraberenApplicationObject.DataAccess.UserID)
                    {
                        unexpectedMessage = Resources.Strings.TheFavoriteDoesNotExist;
                    }
                    else if (_configInfo.AllDataAccess.ProductSelectionBrands.FirstOrDefault(x => x.CurrentBrandID == favorite.BrandID) == null)
                    {
                        unexpectedMessage = Resources.Strings.TheFavoritesBrandIsNotAvailable;
                    }
                    else
                    {
                        if (RecordedChanges != null)
                        {
                            RecordedChanges.Add(SavedState.RecordedChange.ConvertFavoriteToWindowGroup(favoriteId));
                        }

                        unexpectedMessage = ConvertMyFavoriteToWindowGroup(favorite);
                        // After a start driven by the user, later product selections answer single
                        // choices automatically again.
                        _configInfo.SkipTryAnswerProductSelectionWhenNoChoice = false;
                    }
                }
                else
                {
                    unexpectedMessage = Resources.Strings.TheFavoriteDoesNotExist;
                }


                return unexpectedMessage;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// On success it sets the base number from NextLIM, queues the conversion messages for the
        /// next UpdateTheWorld, switches the window group and brand, and enters DEC as a new line
        /// with favorite handling. Returns null on success, or a message that uses the configured
        /// singular name for favorites.
        /// </summary>
        private string ConvertMyFavoriteToWindowGroup(Favorite favorite)
        {
            var newWindowGroup = WindowGroup;
            var favoritePKUpdateMessage = string.Empty;
            // The helper returns true when conversion failed, and may replace the window group
            // through the ref argument.
            var conversionFailed = AddFormBusinessLogic.ConvertMyFavoriteToWindowGroup(favorite,
                ref newWindowGroup, ref favoritePKUpdateMessage, _configInfo.Token);

            if (!conversionFailed)
            {
                newWindowGroup.BaseNumber = NextLIM.Number;
                BuildLimitationMessageFromPKUpdateMessage(favoritePKUpdateMessage);
                SetWindowGroup(newWindowGroup, false);
                SetCurrentConfigurationBrandID(favorite.BrandID);
                SetInDECMode(true, true, false, true);
                _useMyFavoriteToConfigureLine = true;
                ConfigurationFavorite = favorite;
            }


            if (conversionFailed)
            {
                var myFavoriteText = _configInfo.BraberenApplicationObject.AppConfig.MyFavoritesNameSingular;
                return string.Format(Resources.Strings.ThisFavoriteIsNotValidForTheCurrentQuote, myFavoriteText);
            }
            return null;
        }

        /// <summary>
        /// Parses the serialized conversion error list and turns each entry into a data-level user
        /// restriction message. InvalidQuestion maps to the legacy data source and everything else
        /// to the current one. The messages wait in _myFavoritePKUpdateMessages until
        /// UpdateTheWorld appends them to AllMessages once and clears the list.
        /// </summary>
        private void BuildLimitationMessageFromPKUpdateMessage(string sPKUpdateMessage)
        {
            // Parsing directly from serialized text
            var serializedErrorList = new PKConversionErrorList();
            serializedErrorList.LoadSerialization(sPKUpdateMessage);

            foreach (var pkConversionException in serializedErrorList)
            {
                // Create a new limitation object
                var limitationsMyFavorites = new Limitations();

                // Most fields are the same
                limitationsMyFavorites.Message = pkConversionException.ErrorMessage;
                limitationsMyFavorites.LimitationType = LimitationTypes.UserRestriction;
                limitationsMyFavorites.LimitationLevel = LimitationLevels.DataMessage;

                // Map source
                switch (pkConversionException.PKConversionError)
                {
                    case PKConversionErrorsType.InvalidQuestion:
                        {
                            limitationsMyFavorites.LimitationSource = LimitationSources.LegacyAppDataAccess;
                            break;
                        }
                    case PKConversionErrorsType.QuestionMissing:
                        {
                            limitationsMyFavorites.LimitationSource = LimitationSources.AppDataAccess;
                            break;
                        }
                    default:
                        {
                            limitationsMyFavorites.LimitationSource = LimitationSources.AppDataAccess;
                            break;
                        }
                }

                // The list is created lazily, because UpdateTheWorld sets it to null after
                // consuming it.
                if (_myFavoritePKUpdateMessages == null)
                    _myFavoritePKUpdateMessages = new ArrayList();

                _myFavoritePKUpdateMessages.Add(limitationsMyFavorites);
            }
        }

        /// <summary>
        /// Applies a quick code to the window group. OK succeeds at once. A normal quick code first
        /// applies its layout questions (failing with the invalid message when none result), then
        /// applies the code and resets IDs if a new window group was produced. Any other result
        /// fails with no message. On success the brand is selected and DEC is entered as a new
        /// line; presets use favorite handling.
        /// </summary>
        private string PerformQuickCode(QuickCode c)
        {
            String unexpectedMessage = null;

            var successful = false;

            var oldWindowGroup = WindowGroup;

            bool bNew;
            PerformQuickCodeResult r = AddFormBusinessLogic.PerformQuickCode(c, ref oldWindowGroup, out bNew);
            // The first call may already replace the window group; IDs are not reset for that
            // replacement.
            if (bNew) 
            {
                SetWindowGroup(oldWindowGroup, false);
            }

            switch (r)
            {
                case PerformQuickCodeResult.OK:
                    {
                        successful = true;
                        break;
                    }
                case PerformQuickCodeResult.InvalidQuickCode:
                    {
                        unexpectedMessage = Resources.Strings.ChosenQuickCodeIsInvalidMessage;
                        successful = false;
                        break;
                    }
                case PerformQuickCodeResult.NormalQuickCode:
                    {
                        StandardList StandardsApplied;
                        var ss = AddFormBusinessLogic.ApplyLayoutQuestionsForNormalQuickCode(c, out StandardsApplied);
                        if (ss == null)
                        {
                            unexpectedMessage = Resources.Strings.ChosenQuickCodeIsInvalidMessage;
                            successful = false;
                            break;
                        }

                        if (c.StopAtLayout)
                        {
                            throw new NotImplementedException("Quick codes with the Stop At Layout flag haven't been implemented in this class.");
                        }

                        var bNew2 = false;
                        AddFormBusinessLogic.ApplyQuickCode(c, ref oldWindowGroup, ss, out bNew2);
                        if (bNew2)
                        {
                            SetWindowGroup(oldWindowGroup, true);
                        }

                        successful = true;
                        break;
                    }
            }

            if (successful)
            {
                SetCurrentConfigurationBrandID(c.BrandID);
                if (c.QuickCodeType == QuickCodeTypes.MyPreset)
                {
                    SetInDECMode(true, true, false, true);
                }
                else
                {
                    SetInDECMode(true, true, false, false);
                }
            }

            return unexpectedMessage;
        }

        #endregion

        /// <summary>
        /// Passes one product selection answer (or typed layout text) to ItemBusinessLogic and then
        /// redisplays the selection section. When no next question is pending and a windowset is
        /// ready, it either runs the change workflow or finishes a new line's product selection.
        /// Throws in selected-unit mode. Returns OnQuestionAnswered only when a new line's
        /// selection finishes.
        /// </summary>
        private PerformanceData.TimedInfoOperation HandleProductSelectionSelected(AnswerTag sourceAnswer, string answerText,
            bool clearAnswers, QuestionInformation question)
        {
            if (DisplayingQandAForSelectedUnits())
            {
                throw new InvalidOperationException();
            }

            var performanceType = PerformanceData.TimedInfoOperation.Invalid;
            // IndexOf gives -1 when the question is not in the current selection section.
            var index = _productSelectionSection.SubQuestions.IndexOf(question);

            // Picking a product (not a layout answer) outside subconfigurators marks the line as
            // configured from chosen components once DEC mode is entered.
            if (!InSubconfigurator && question.QuestionClass != QuestionClass.LayoutQuestion)
            {
                TentativeInitialConfigurationMethod = InitialConfigurationMethods.ChosenComponentsProduct;
            }

            var parameters = new SelectProductSelectionAnswerParams(AddFormBusinessLogic, _configInfo.AllDataAccess, showNomenclatureOptions: true,
                 currentConfiguratorState: CurrentConfiguratorState, currentProductTree: CurrentProductTree,
                 questionIndex: index, question: question, businessLogicLayoutQuestions: BusinessLogicLayoutQuestions,
                 numericDisplayParameters: NumericDisplayParameters, productSelectionIsForChangeWorkflow: _productSelectionIsForChangeWorkflow,
                 _productSelectionSection: _productSelectionSection,
                 productSelectionWindowset: ProductSelectionWindowset,
                 autoAdvance: true, sourceAnswer: sourceAnswer, answerText: answerText,
                 selectedWindowset: _selectedWindowset, windowGroup: WindowGroup);

            // Part data is only offered to the main configurator, not to subconfigurators.
            if (SubconfiguratorContextInformation == null)
            {
                parameters.PartDataParams = new ProductSelectionPartDataParams(
                    m_lsAllPartTreeNodesByAdditionalDatabaseID,
                    _configInfo.CanAddParts,
                    _configInfo.PartsDA);
            }

            // Takeoff data is passed only when the touch quote has at least one takeoff entry.
            if (_configInfo.TouchQuoteParameters != null && _configInfo.TouchQuoteParameters.TakeOffData != null && _configInfo.TouchQuoteParameters.TakeOffData.Count > 0)
            {
                parameters.TakeoffData = _configInfo.TouchQuoteParameters.TakeOffData;
            }

            if (Context == ConfigurationSessionContexts.BuildFromAssessment)
            {
                parameters.AssessmentWindowGroup = _assessmentWindowGroup;
            }

            // Clearing answers restores nothing and does not auto-advance. The clear-answers flag
            // stays set until the change workflow completes.
            if (clearAnswers)
            {
                parameters.RestoreProductSelectionAnswers = false;
                parameters.AutoAdvance = false;
                ChangeWorkflowIsForClearAnswers = true;
            }

            parameters.UserConfigurationChanges = _configInfo.UserConfigurationChanges;
            parameters.ChangeWorkflowIsForClearAnswers = ChangeWorkflowIsForClearAnswers;
            if (_sideBySideParams != null)
            {
                parameters.SideBySideParams = _sideBySideParams;
            }

            parameters.ProductListSelections = _configInfo.ProductListSelections;
            parameters.UsingProductList = _configInfo.UsingProductList;

            var selectionResult = ItemBusinessLogic.SelectProductSelectionAnswer(parameters, AnsweredBy.GUI);
            // The business logic may replace the stacking parameters, so the updated object is
            // kept for the next answer and for the mulling methods.
            _sideBySideParams = parameters.SideBySideParams;

            // Answering a selection question from DEC moves the session into the change workflow
            // state.
            if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
            {
                CurrentConfiguratorState = CurrentConfiguratorState.ProductSelectionForChange;
            }

            // The section is redisplayed before deciding whether selection is complete.
            ProductSelectionWindowset = selectionResult.ProductSelectionWindowset;
            RefreshQuestionsDuringProductSelection();

            // A negative NewQuestionIndex means no further selection question is pending.
            if (selectionResult.NewQuestionIndex < 0 && ProductSelectionWindowset != null)
            {
                if (CurrentConfiguratorState == CurrentConfiguratorState.ProductSelectionForChange)
                {
                    PerformChangeWorkflow(selectionResult.ApplyLineDefaults);
                }
                else if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForMulledUnit
                    && CurrentConfiguratorState == CurrentConfiguratorState.ProductSelectionForNewLine)
                {
                    FinishNewProductSelection(selectionResult.ApplyLineDefaults);
                    performanceType = PerformanceData.TimedInfoOperation.OnQuestionAnswered;
                }

            }

            return performanceType;
        }

        /// <summary>
        /// Adds the chosen windowset to the window group, validates mulling, switches brand,
        /// applies takeoff data once and any preset dimensions, then enters DEC as a new line. Only
        /// valid in ProductSelectionForNewLine.
        /// </summary>
        private void FinishNewProductSelection(bool? applyLineDefaults)
        {
            if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForNewLine)
            {
                throw new InvalidOperationException();
            }

            var bNewWindowGroup = false;
            var newWindowGroup = WindowGroup;

            AddFormBusinessLogic.RunLogicForWindowSetAdd(out bNewWindowGroup, ref newWindowGroup, ProductSelectionWindowset, EUnitType.Custom, null, Guid.Empty,
                _originalEditWindowGroup);

            if (bNewWindowGroup)
            {
                SetWindowGroup(newWindowGroup, false);
            }

            AddFormBusinessLogic.PerformMullValidation(WindowGroup, ProductSelectionWindowset);
            SetCurrentConfigurationBrandID(newWindowGroup.DataAccess.CurrentBrandID);

            // Takeoff data is applied to the first windowset and then discarded, so it affects
            // only the first product chosen.
            if (_configInfo.TouchQuoteParameters != null && _configInfo.TouchQuoteParameters.TakeOffData != null)
            {
                var takeoffParameters = new FromTakeoffAfterProductSelectionParameters
                {
                    WindowGroup = newWindowGroup,
                    TakeoffData = _configInfo.TouchQuoteParameters.TakeOffData,
                    WindowSetIndex = 0
                };
                ((AVSALibrary)_configInfo.MainDataAccess.GetLibrary()).FromTakeoffAfterProductSelection(takeoffParameters);

                //Only one time
                _configInfo.TouchQuoteParameters.TakeOffData = null;
            }

            // Preset dimensions are applied whenever presets with configuration dimensions were
            // supplied.
            if (_configInfo.PresetDimensions != null && _configInfo.PresetDimensions.ConfigurationDimensions != null)
            {
                PresetWindowGroupDimensions(newWindowGroup, _configInfo.PresetDimensions);
            }

            SetInDECMode(true, true, false, false, applyLineDefaults);
        }

        /// <summary>
        /// Applies a clone of the preset dimensions, so the stored presets are not modified by the
        /// library. Returns the dimensions that could not be applied.
        /// </summary>
        private DimensionList PresetWindowGroupDimensions(AWindowGroup windowGroup, PresetDimensionParameters dimensionParameters)
        {
            var parameters = new ApplyNomenclatureDimensionsParameters(
                (DimensionList)dimensionParameters.ConfigurationDimensions.Clone(), false, windowGroup,
                dimensionParameters.MeasurementType, dimensionParameters.Role);

            windowGroup.LibraryObject.ApplyNomenclatureDimensions(parameters);

            return parameters.FailedDimensions;
        }

        /// <summary>
        /// Replaces the selected unit with ProductSelectionWindowset. With the same brand, a change
        /// workflow and no clear-answers request, the unit is updated in place (side-by-side or
        /// standard stacking) and data is synced from the old unit. Otherwise a new window group is
        /// created for the new brand and the windowset is added to it. After any change it updates
        /// tracking, promotes the tentative method, returns to common mode and re-enters DEC, as a
        /// new line only after the brand path.
        /// </summary>
        private void PerformChangeWorkflow(bool? applyLineDefaults)
        {
            var hasChanged = false;
            var brandIDChanged = false;
            // A clear-answers change outside subconfigurators always goes through the new window
            // group path, even when the brand is the same.
            var splitProductSelectionBrands = ChangeWorkflowIsForClearAnswers && !InSubconfigurator;
            if (_productSelectionIsForChangeWorkflow && !splitProductSelectionBrands && ProductSelectionWindowset.DataAccess.CurrentBrandID == WindowGroup.DataAccess.CurrentBrandID)
            {
                var changesDone = false;
                if (WindowGroup.MullingWorkflow == MullingWorkflows.SideBySideStacking)
                {
                    if (ConfigurationSessionHelper.PerformSideBySideStackingLogic(ProductSelectionWindowset, existingWindowset: true, existingWindowsetIndex: _selectedWindowsetIndex,
                        mullingSites: CurrentProductTree.SelectedMullingSites, copyingUnit: false,
                        copiedUnit: null, stackingRulesMode: BeforeStackingRulesDisplayedParameters.StackingRulesMode.Standard,
                        addFormBusinessLogic: AddFormBusinessLogic, windowGroup: WindowGroup,
                        configurationSessionParameters: _configInfo, numericDisplayParameters: NumericDisplayParameters))
                    {
                        changesDone = true;
                    }
                }
                else if (PerformChangeLogicForStandardStackingCase())
                {
                    changesDone = true;
                }

                if (changesDone)
                {
                    // Sizes carry over from the old unit only when syncing by call size is allowed
                    // and that dimension can be synced.
                    var syncWidths = _configInfo.ConfiguratorAppConfig.AllowSyncingByCallSize &&
                        SyncWindowSetObjects.CanSyncByCallWidth(WindowGroup, _configInfo.ConfiguratorAppConfig.CustomDimensionNameWidth, false);

                    var syncHeights = _configInfo.ConfiguratorAppConfig.AllowSyncingByCallSize &&
                        SyncWindowSetObjects.CanSyncByCallHeight(_selectedWindowset, _configInfo.ConfiguratorAppConfig.CustomDimensionNameHeight);

                    AWindowset newWindowset = ProductSelectionWindowset;
                    SyncWindowSetObjects.SyncWindowSetData(WindowGroup, _selectedWindowset, ref newWindowset, existingWindowset: false,
                        customDimensionNameWidth: _configInfo.ConfiguratorAppConfig.CustomDimensionNameWidth,
                        customDimensionNameHeight: _configInfo.ConfiguratorAppConfig.CustomDimensionNameHeight,
                        syncWidths: syncWidths,
                        syncHeight: syncHeights,
                        clonePurpose: SynchronizationContext.ChangeSelection);

                    WindowGroup.ChangingUnit = false;
                    hasChanged = true;
                }
            }
            else
            {
                // A new window group for the windowset's brand takes over the existing group's
                // line information, then the windowset is added as for a new line.
                SetWindowGroup(AddFormBusinessLogic.GetNewWindowGroupFromExistingGroup(_configInfo.AllDataAccess.All[ProductSelectionWindowset.DataAccess.CurrentBrandID],
                    WindowGroup), false);
                WindowGroup.CopyLineItemInfoOnBrandChange(_originalEditWindowGroup);

                var cloning = false;
                var newWindowGroup = WindowGroup;
                AddFormBusinessLogic.RunLogicForWindowSetAdd(out cloning, ref newWindowGroup, ProductSelectionWindowset, EUnitType.Custom, null, Guid.Empty, _originalEditWindowGroup);

                if (cloning)
                {
                    SetWindowGroup(newWindowGroup, false);
                }

                AddFormBusinessLogic.PerformMullValidation(WindowGroup, ProductSelectionWindowset);
                SetCurrentConfigurationBrandID(newWindowGroup.DataAccess.CurrentBrandID);
                brandIDChanged = true;
                hasChanged = true;
            }

            if (hasChanged)
            {
                // Product list bookkeeping after selection only runs when the unit was changed
                // within the same brand.
                if (!brandIDChanged)
                {
                    BusinessLogicProductLists.AfterProductSelection(WindowGroup, ProductSelectionWindowset, true);
                }

                // The clear-answers request is consumed by this change.
                if (ChangeWorkflowIsForClearAnswers)
                {
                    ChangeWorkflowIsForClearAnswers = false;
                }

                // The first change workflow is cancelled. When the brand changed, part two
                // tracking is cleared too.
                if (_configInfo.UserConfigurationChanges != null)
                {
                    _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);

                    if (brandIDChanged)
                    {
                        _configInfo.UserConfigurationChanges.ClearTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
                    }
                }

                // An Unknown tentative method leaves the completed method as it was.
                if (TentativeInitialConfigurationMethod != InitialConfigurationMethods.Unknown)
                {
                    CompletedInitialConfigurationMethod = TentativeInitialConfigurationMethod;
                }

                // Unit selections referred to the old unit, so the session returns to common mode.
                SwitchToDisplayQandAForCommonOverAllUnits();

                SetInDECMode(brandIDChanged, false, false, false,applyLineDefaults);
            }
        }

        /// <summary>
        /// Called on the simplest case: nomenclature is obtained via change product selection, and mulling is not in
        /// use.  Contains logic to update the phantom window in the window group as necessary.
        /// </summary>
        /// <returns></returns>
        private bool PerformChangeLogicForStandardStackingCase()
        {
            AWindowset oldPhantomWindowset = null;
            AWindowset newPhantomWindowset = null;

            // The business logic reports the phantom windowsets before and after the change; they
            // are not used further here.
            AddFormBusinessLogic.PerformChangeUnitStart(WindowGroup, _selectedWindowsetIndex, ProductSelectionWindowset,
                out oldPhantomWindowset, out newPhantomWindowset);

            #region logic involving mulling
            if (_selectedWindowsetIndex > 0)
            {
                throw new NotImplementedException();
            }
            #endregion

            AddFormBusinessLogic.PerformChangeUnitNotStacking(ProductSelectionWindowset);

            AddFormBusinessLogic.PerformChangeUnitFinish(WindowGroup, ProductSelectionWindowset,
                _selectedWindowsetIndex);
            // The standard case reports a change whenever it completes without throwing.
            return true;
        }

        /// <summary>
        /// Enters DEC mode. For a new line it first applies product defaults, preferences and
        /// optional line defaults. If that leaves an empty window group that counts as custom
        /// process, it finishes and exits the line instead of entering DEC. Otherwise it resets the
        /// question caches and breakout forcing, clears old snapshots, runs UpdateTheWorld and, for
        /// new lines, records initial question metrics.
        /// </summary>
        private void SetInDECMode(bool forNewLine, bool firstTimeForConfiguration, bool isFinishAndCopy, bool applyingFavorite, bool? applyLineDefaults = null)
        {
            // Steps are calculated from _configInfo.WindowGroup, which SetWindowGroup keeps equal
            // to WindowGroup.
            if (Parameters.IsStepsConfigurator)
            {
                _possibleStepSet = BusinessLogicDEC.GetStepsForConfiguration(_configInfo.WindowGroup, _possibleStepSet, null);
            }
            else
            {
                _possibleStepSet = null;
            }

            // The tentative method becomes final only on the first entry into DEC for a
            // configuration, and is reset every time.
            if (firstTimeForConfiguration && TentativeInitialConfigurationMethod != InitialConfigurationMethods.Unknown)
            {
                CompletedInitialConfigurationMethod = TentativeInitialConfigurationMethod;
            }
            TentativeInitialConfigurationMethod = InitialConfigurationMethods.Unknown;
            
            LimitationList limitations = new LimitationList();

            if (forNewLine)
            {
                AWindowGroup assessment = null;
                var nomenclatureRole = NomenclatureRoles.Parent;
                if (Context == ConfigurationSessionContexts.BuildFromAssessment)
                {
                    assessment = _assessmentWindowGroup;
                    nomenclatureRole = NomenclatureRoles.BuildFromAssessment;
                }

                var moreLineDefaults = new GlobalChangeList();
                // null means the line-defaults choice did not arise, so no metric is recorded.
                // true adds the user's suggested part-two answers for the current brand as
                // defaults that only fill unanswered questions.
                if (applyLineDefaults != null)
                {
                    if (CanRecordPerformanceData)
                    {
                        var opType = applyLineDefaults.Value ?
                            PerformanceData.OperationType.DidApplyCustomerLineDefaults :
                            PerformanceData.OperationType.DidNotApplyCustomerLineDefaults;

                        PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(
                            opType, true, ConfiguratorTypes.None, 1, true, WindowGroup.DataAccess.CurrentBrandID);
                    }

                    if (applyLineDefaults.Value && _configInfo.UserConfigurationChanges != null)
                    {
                        foreach (var change in _configInfo.UserConfigurationChanges.GetSuggestedChanges(UserConfigurationChangeWorkflows.ChangeWorkflowPart2))
                        {
                            if (WindowGroup.DataAccess.CurrentBrandID == change.BrandID)
                            {
                                moreLineDefaults.Add(new GlobalChange {MatchUnanswered = true, Name=change.Question, ReplacementValue=change.Answer });
                            }
                        }
                    }
                }
            
                BusinessLogicDEC.BetweenInitialProductSelectionAndDEC(WindowGroup, assessment, out limitations,
                    _configInfo.SpecialOrderUnitByDefault,
                    ref _windowPreferencesUsed, ref _grillePreferencesUsed, nomenclatureRole, moreLineDefaults, 
                    Preferences, applyingFavorite);

                // FinishLine runs first. Then every mull window group, with one created if none
                // exists, is flagged as custom process and as chosen by the user. The method
                // returns without entering DEC.
                if (_configInfo.ConfiguratorAppConfig.EmptyWindowGroupsAreCustomProcess &&
                    WeltaRia.WindowGroup.IsWindowGroupEmpty(WindowGroup))
                {
                    FinishLine(FinishTypes.FinishAndExit);

                    if (WindowGroup.mullWindowGroups.Count == 0)
                    {
                        var newWindowsetGroup = new MullWindowGroups
                        {
                            CommonDLL = new VSACommon(),
                            WrappingDLL = new VSAWrapping
                            {
                                QuestionGroups = new QuestionGroupList()
                            }
                        };
                        WindowGroup.mullWindowGroups.Add(newWindowsetGroup);
                    }

                    foreach (AMullWindowGroup mwg in WindowGroup.mullWindowGroups)
                    {
                        mwg.CommonDLL.CustomProcess = true;
                        mwg.CommonDLL.UserSelectedCustomProcess = true;
                    }

                    return;
                }
            }

            // Failure messages from a product change are used once, replacing the limitations
            // computed above, and cleared.
            if (_configInfo.ChangeProductFailureMessages != null)
            {
                limitations = _configInfo.ChangeProductFailureMessages;
                _configInfo.ChangeProductFailureMessages = null;
            }

            // From here on the session is in DEC mode with empty question caches, so question IDs
            // are assigned afresh.
            CurrentConfiguratorState = CurrentConfiguratorState.DEC;
            WindowGroupTipToTipDimensionIDs = new Dictionary<int, Guid>();
            WindowSetStaticPropIDs = new Dictionary<Guid, Dictionary<int, Guid>>();
            WindowSetDimensionCache = new Dictionary<Guid, Dictionary<Guid, Guid>>();
            HorizontalMullExtensibleQuestionsCache = new Dictionary<int, Guid>();
            VerticalMullExtensibleQuestionsCache = new Dictionary<int, Guid>();
            WrappingQuestionCache = new Dictionary<Guid, Dictionary<Guid, Guid>>();
            WrappingCategoryCache = new Dictionary<Guid, Dictionary<Guid, Guid>>();
            ClearDiffersBreakoutQuestions();

            if (OldQASnapshots != null)
            {
                OldQASnapshots.Clear();
            }

            // First-time entries recompute special order approval; new questions do not
            // auto-advance.
            UpdateTheWorld(false, false, firstTimeForConfiguration, true, null, limitations, null);

            if (forNewLine)
            {
                // Counts the brand's preferences and the product selection questions answered, for
                // the initial question metrics.
                var prefCountForBrand = WindowGroup.DataAccess.GetPreferences(new List<int> { WindowGroup.DataAccess.CurrentBrandID }).Count;
                int? firstQuestionCount = null;
                if (_productSelectionSection != null && _productSelectionSection.SubQuestions != null)
                {
                    firstQuestionCount = _productSelectionSection.SubQuestions.Count;
                }

                BusinessLogicDEC.CalculateInitalQuestionMetrics(WindowGroup.DataAccess.CurrentBrandID, firstQuestionCount, QuestionSections, prefCountForBrand > 0);
            }
        }

        /// <summary>
        /// Central recalculation after any change. It processes unit removal and window addition,
        /// applies layout question changes, recalculates positions, mull groups, drawing, grilles
        /// and limitations, rebuilds AllMessages and the drawing primes, decides completeness,
        /// recomputes selectable units and visual indicators, refreshes the pricing snapshot and
        /// ends with RefreshAllQuestions. That last call needs DEC or nomenclature selection state.
        /// </summary>
        private void UpdateTheWorld(bool ResetGrilleTruncation, bool AutoAdvance, bool FirstTimeForConfiguration,
                    bool clearAnswerPricingCache, string TargetDimension, LimitationList nomenclatureMessages, List<SelectableUnitInformation> beforeUnitInfo)
        {
            #region common AdvanceParadigmPlus resets with no "optimized" variable

            // parts cache
            _currentWindowGroupCloneSnapshot = null;
            _availableDrawings = null;

            #endregion

            // Pass #1 of DEC Init
            BusinessLogicDEC.ProcessWindowsetRequestRemoval(WindowGroup);

            // The logic below prepares a clean start by resetting all dimensions to 0
            // (the onus of validating values has been moved to the QnA initialization).
            // Therefore performing this before the initial vars are loaded is harmless.
            // to avoid loading invalid data between window additions.
            ConfigurationSessionHelper.ProcessWindowsetAddWindow(WindowGroup, _configInfo,
                AddFormBusinessLogic, NumericDisplayParameters);

            // Layout question changes run after windows are added and before positions are
            // computed.
            BusinessLogicQandA.AttemptLayoutQuestionChangeUpdate(WindowGroup, AddFormBusinessLogic,
                _configInfo.ConfiguratorAppObject, _configInfo.ConfiguratorAppConfig);

            if (!WindowGroup.DrawMeUpdatesStartYs)
            {
                // logically this has to be here or stacking distances cannot be calculated
                // as a WindowSet in the middle has a dependency on its previous WindowSet
                // to calculate it Y distance.
                WindowGroup.CalculateStartYs();
            }

            // Mull window groups are recalculated before drawing, since the special order check
            // below reads the first one.
            WindowGroup.CalcMullWindowGroups(false);

            // On the first run for a configuration, special order approval is true if the line was
            // approved, or if the first mull group's custom process is approved and complete, or
            // if it was already approved once. When true, it is stored back on the group and its
            // parent.
            if (FirstTimeForConfiguration)
            {
                OnceSpecialOrderApproved = false;
                if (SpecialOrderStatus == CommonLibrary.Quotation.SpecialOrderStatus.Approved)
                {
                    OnceSpecialOrderApproved = true;
                }
                else
                {
                    // Requires at least one mull window group when the line is not already
                    // approved.
                    var firstMwg = WindowGroup.mullWindowGroups[0];
                    OnceSpecialOrderApproved = (firstMwg.CommonDLL.CustomProcessApproved && firstMwg.CommonDLL.CustomProcessComplete) ||
                                                firstMwg.ParentWindowGroup.OnceSpecialOrderApproved ||
                                                firstMwg.OnceSpecialOrderApproved;
                }

                if (OnceSpecialOrderApproved)
                {
                    WindowGroup.mullWindowGroups[0].ParentWindowGroup.OnceSpecialOrderApproved = true;
                    WindowGroup.mullWindowGroups[0].OnceSpecialOrderApproved = true;
                }
            }

            // The first DrawMe precedes grille application; a second DrawMe follows the
            // limitations, and the primes below are taken from it.
            WindowGroup.DrawMe();

            WindowGroup.GrilleEngine.ApplyGrilles();
            WindowGroup.LoadGrillesTruncations(ResetGrilleTruncation);

            // AdvanceParadigmPlus Pass #3 of Counselor Init
            LimitationMessages.Clear();
            LimitationMessages.AddRange(WindowGroup.CalcAllLimitations(false, false, ForEdit));

            // AllMessages is rebuilt from scratch and conflict notifications are cleared.
            // RefreshAllQuestions at the end adds fresh notifications at the front.
            AllMessages.Clear();
            ConflictNotificationMessages.Clear();
            AllMessages.AddRange(LimitationMessages);
            if (nomenclatureMessages != null)
            {
                AllMessages.AddRange(nomenclatureMessages);
            }

            WindowGroup.DrawMe();
            MainDrawingPrimes.Clear();
            MainDrawingPrimes.AddRange(WindowGroup.GetPrimeContainers(false));

            // Completeness depends on the limitations just calculated and on the current state.
            IsUnitComplete = WeltaRia.BusinessLogic.BusinessLogicDEC.DetermineIfUnitComplete(LimitationMessages, CurrentConfiguratorState, WindowGroup);

            // In touch version, this behavior has changed.  The "no unanswered indications" menu item has been combined here with the
            // display unanswered workflow, so controlling this behavior with that setting no longer makes sense for nomenclature.
            // Nomenclature hence requires a second configurator setting to control this behavior now.  "no unanswered indications" 
            // now behave the same as touch's display unanswered workflow normally, but can be overridden by the new nomenclature setting.
            var nomenclatureMessageUnanswered = _configInfo.ConfiguratorAppConfig.NoUnAnsweredIndication;
            // The completion message appears only with the Default or PreventionOfClickArrows
            // setting.
            var displayCompletedMessageUnanswered = nomenclatureMessageUnanswered == NoUnAnsweredIndications.PreventionOfClickArrows || nomenclatureMessageUnanswered == NoUnAnsweredIndications.Default;

            if (IsUnitComplete && displayCompletedMessageUnanswered)
            {
                var unitIsCompleteNotification = new Limitations
                {
                    LimitationType = LimitationTypes.InformationalMessage,
                    LimitationLevel = LimitationLevels.Informational,
                    Message = Resources.Strings.UnitIsComplete,
                    ReferenceToSource = string.Empty
                };

                AllMessages.Insert(0, unitIsCompleteNotification);
            }

            // Selectable units are computed for the whole group, independent of the current
            // selection.
            SelectableUnits = BusinessLogicQandA.GetSelectableUnits(WindowGroup, null, true);
            BusinessLogicQandA.DetermineVisualIndicators(out _mullVisualIndicators, out _windowVisualIndicators, out _windowsetVisualIndicators, SelectableUnits);

            // Limitations are also located at windowset level only for the web configurator and
            // touch contexts.
            var relevantAtAWindowsetLevel = WindowGroup.WebContext == WebConfiguratorContext.WebConfigurator ||
                WindowGroup.WebContext == WebConfiguratorContext.Touch;

            BusinessLogicDEC.CalculateLimitationLocation(AllMessages, WindowGroup, relevantAtAWindowsetLevel, ref _mullVisualIndicators, ref _windowVisualIndicators, ref _windowsetVisualIndicators);

            // Favorite conversion messages are shown once and then discarded.
            if (_myFavoritePKUpdateMessages != null && _myFavoritePKUpdateMessages.Count > 0)
            {
                AllMessages.AddRange(_myFavoritePKUpdateMessages);
                _myFavoritePKUpdateMessages = null;
            }

            // The pricing snapshot is refreshed only when customer pricing is on;
            // CalculateCustomerPrice and predictive pricing read it.
            if (IsCustomerPricingEnabled)
            {
                RefreshWindowGroupCloneSnapshot();
            }

            // Sub-units created under units that were fully selected before the change become
            // selected too.
            if (beforeUnitInfo != null)
            {
                BusinessLogicQandA.AddNewSubUnitsAsSelectedIfChildrenOfPreviouslyFullySelectedUnits(beforeUnitInfo, SelectableUnits, CurrentSelectedUnits);
            }

            // false lets this refresh raise conflict notifications for the change just processed.
            RefreshAllQuestions(false);
        }

        /// <summary>
        /// Both breakout lists are replaced, not cleared, so any outside references keep the old
        /// contents.
        /// </summary>
        private void ClearDiffersBreakoutQuestions()
        {
            ForceDiffersBreakoutsForQuestions = new List<Guid>();
            ForceCommonQuestions = new List<Guid>();
        }

        /// <summary>
        /// Recording needs the parameters, the application object with recording enabled, and the
        /// static performance data object.
        /// </summary>
        private bool CanRecordPerformanceData
        {
            get { return _configInfo != null && _configInfo.ConfiguratorAppObject != null && _configInfo.ConfiguratorAppObject.RecordPerformanceData && PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject != null; }
        }

        /// <summary>
        /// Switches the main data access to the brand. When the brand really changed and a token is
        /// configured, the token node ID is looked up in the new brand's data. Preference lookups
        /// and the backend measurement type are refreshed on every call, even when the brand is the
        /// same.
        /// </summary>
        private void SetCurrentConfigurationBrandID(int BrandID)
        {
            var changedBrand = BrandID != _configInfo.MainDataAccess.CurrentBrandID;
            _configInfo.MainDataAccess = _configInfo.AllDataAccess.All[BrandID];
            // always do this if brand changed
            // only do this after the first pass of SetCurrentConfigurationBrandID
            // after we know that the DataAccess has the Token set.
            if (changedBrand && !string.IsNullOrEmpty(_configInfo.Token))
            {
                _configInfo.TokenID = _configInfo.MainDataAccess.GetTokenNodeID(_configInfo.Token);
            }

            // rehook prefs from dataAccess object.
            ComputePreferenceLookupDictionaries();

            // This is the first time we know this value as dataaccess can only be matched up with the WindowGroup
            // at this stage via BrandID.
            NumericDisplayParameters.BackendMeasurementType = _configInfo.MainDataAccess.BackendMeasurementType;
        }

        /// <summary>
        /// When editing directly, or in a subconfigurator whose main context is an edit,
        /// preferences come from the quote's saved configurator preferences for the window group's
        /// brand (a null list when there is no quote). Otherwise they come from the current data
        /// access.
        /// </summary>
        private void ComputePreferenceLookupDictionaries()
        {
            IDictionary<string, clsPreferences> dimensionPreferences, nonDimensionPreferences;

            if (Context == ConfigurationSessionContexts.EditLine || (SubconfiguratorContextInformation != null && SubconfiguratorContextInformation.MainConfiguratorContext == ConfigurationSessionContexts.EditLine))
            {
                clsPreferencesList configuratorPreferences = null;
                if (_configInfo.Quote != null)
                {
                    configuratorPreferences = _configInfo.Quote.ConfiguratorPreferences;
                }

                AttributeDisplayData.GetPreferenceLookupDictionary(configuratorPreferences, out dimensionPreferences, out nonDimensionPreferences, WindowGroup.DataAccess.CurrentBrandID);
            }
            else
            {
                _configInfo.MainDataAccess.GetPreferenceLookupDictionary(out dimensionPreferences, out nonDimensionPreferences);
            }

            DimensionPreferences = dimensionPreferences;
            NonDimensionPreferences = nonDimensionPreferences;
        }

        /// <summary>
        /// The parameter hides the property, so this. is needed to reach the property.
        /// </summary>
        private void SetWindowGroup(AWindowGroup WindowGroup, bool ResetIDs)
        {
            this.WindowGroup = WindowGroup;

            _configInfo.WindowGroup = WindowGroup;

            if (ResetIDs)
            {
                this.WindowGroup.ResetIDs(null, null);
            }
        }

        #endregion

        #region mulling / multiple units
        /// <summary>
        /// Only allowed in DEC and common mode. Logs the deletion, deletes through the business
        /// logic, always clears the DeletingUnit flag even on failure, and then refreshes with
        /// grille truncation reset.
        /// </summary>
        public void DeleteUnit(AWindowset unit)
        {
            ThrowIfEnded();

            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
            {
                throw new InvalidOperationException("Cannot delete a unit during product selection.");
            }

            if (DisplayingQandAForSelectedUnits())
            {
                throw new InvalidOperationException("Cannot delete a unit while units are selected.");
            }

            try
            {
                try
                {
                    if (RecordedChanges != null)
                    {
                        RecordedChanges.Add(SavedState.RecordedChange.DeleteUnit(WindowGroup, unit));
                    }

                    BusinessLogicDEC.DeleteUnit(WindowGroup, unit);
                    Modified = true;
                }
                finally
                {
                    WindowGroup.DeletingUnit = false;
                }
                // Runs only if deletion succeeded; a failure goes to the outer catch without a
                // redraw.
                UpdateTheWorld(true, false, false, true, null, null, null);
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Mulls a copy of an existing unit at the given sites. Argument and state checks throw
        /// before anything is logged or changed. Change tracking is paused during stacking and
        /// afterwards resumed or cancelled depending on whether the group changed.
        /// StackingInProgress is always cleared in finally, and failures are wrapped in a new
        /// exception after ending the session.
        /// </summary>
        public void CopyAndMullUnit(AWindowset unitToCopy, MullingSiteList sites, MullingSiteList allSites, bool autoSelectNewlyAddedUnits)
        {
            ThrowIfEnded();

            if (unitToCopy == null)
            {
                throw new ArgumentNullException("unitToCopy");
            }

            if (sites == null || sites.Count == 0)
            {
                throw new ArgumentException("Must provide a mulling site.");
            }

            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
            {
                throw new InvalidOperationException("Cannot copy and mull a unit during product selection.");
            }

            if (DisplayingQandAForSelectedUnits())
            {
                throw new InvalidOperationException("Cannot copy and mull a unit while units are selected.");
            }

            // Logged before the work runs, so a failure after this point still leaves the entry in
            // the log.
            if (RecordedChanges != null)
            {
                RecordedChanges.Add(SavedState.RecordedChange.CopyAndMullUnit(WindowGroup, unitToCopy, allSites, sites, autoSelectNewlyAddedUnits));
            }

            try
            {
                // IDs that exist before the copy, so the new ones can be selected afterwards.
                var existingUnitIDs = autoSelectNewlyAddedUnits ? GetAllCurrentConfigurationUnitIDs() : null;

                WindowGroup.StackingInProgress = true;

                if (_configInfo.UserConfigurationChanges != null)
                {
                    _configInfo.UserConfigurationChanges.PauseTracking();
                }

                // A fresh windowset object is loaded by the unit's WSID, to become the copy.
                var windowsetToCopy = AddFormBusinessLogic.RetrieveChosenWindowsetObject(unitToCopy.WSID, WindowGroup.DataAccess.CurrentBrandID, WindowGroup, GatherWSIDOnly: false, AddingStackable: true);
                var modified = ConfigurationSessionHelper.PerformSideBySideStackingLogic(windowsetToCopy,
                    false, -1, sites, true,
                    unitToCopy, BeforeStackingRulesDisplayedParameters.StackingRulesMode.Mull,
                    AddFormBusinessLogic, WindowGroup,
                    _configInfo, NumericDisplayParameters);

                if (modified)
                {
                    Modified = true;

                    // Copies data from the original unit into the new copy, including both widths
                    // and heights, and updates its price.
                    SyncWindowSetObjects.SyncWindowSetData(WindowGroup, unitToCopy, ref windowsetToCopy, existingWindowset: false,
                        customDimensionNameWidth: WindowGroup.ParadigmPlusAppConfig.CustomDimensionNameWidth,
                        customDimensionNameHeight: WindowGroup.ParadigmPlusAppConfig.CustomDimensionNameHeight,
                        syncWidths: true, syncHeight: true,
                        clonePurpose: SynchronizationContext.SyncCloned, updatePrice: true);

                    var parameters = new MullCopyWindowsetParameters(WindowGroup, sites, unitToCopy, windowsetToCopy);
                    WindowGroup.LibraryObject.MullCopyWindowsetSetup(parameters);

                    WindowGroup.StackingInProgress = false;

                    if (autoSelectNewlyAddedUnits)
                    {
                        SelectNewUnits(existingUnitIDs);
                    }

                    // Re-enters DEC as an existing line that is not being configured for the first
                    // time.
                    SetInDECMode(false, false, false, false);
                }

                // Part two tracking always resumes. The first change workflow is cancelled when
                // the group changed and resumed when it did not.
                if (_configInfo.UserConfigurationChanges != null)
                {
                    _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
                    if (modified)
                    {
                        _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);
                    }
                    else
                    {
                        _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);
                    }
                }

            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw new Exception("An error has occurred during the copy and mull unit work flow", ex);
            }
            finally
            {
                WindowGroup.StackingInProgress = false;
            }
        }

        /// <summary>
        /// No mulling actions inside a subconfigurator or in selected-unit mode; otherwise only the
        /// side-by-side stacking workflow is considered. A non-zero rotation angle is passed as a
        /// flag.
        /// </summary>
        public List<MullingActions> DetermineAllowedMullingActions(bool longCheck)
        {
            if (SubconfiguratorContextInformation != null || DisplayingQandAForSelectedUnits())
            {
                return new List<MullingActions>();
            }

            var allowedMullingWorkflows = new[] { MullingWorkflows.SideBySideStacking };

            return BusinessLogicDEC.DetermineAllowedMullingActions(WindowGroup, WasBooked, _configInfo.AddingStandard,
                _configInfo.AddingWindowSetStandard, WindowGroup.RotationAngle != 0, longCheck: longCheck,
                allowedMullingWorkflows: allowedMullingWorkflows, tokenID: _configInfo.TokenID);
        }

        /// <summary>
        /// Lists stacking points on the lower windowset for custom alignment and reports which are
        /// selected. Throws unless RequireStackingPoints is true. A valid selection has exactly
        /// GetNewWindowsetNumberWide + 1 points; for example, if that returns 2, exactly three
        /// points must be selected.
        /// </summary>
        public ItemSelectionResults<StackingPoint> StackingPointSelection(List<int> selectedIndexes, out int RequiredStackingPointCount)
        {
            ThrowIfEnded();

            if (!RequireStackingPoints())
            {
                throw new InvalidOperationException(Resources.Strings.StackingPointsAreNotUsedForThisMullingWorkflow);
            }

            var r = _sideBySideParams.BeforeStackingRulesDisplayed;
            PrimeContainerList pcs;
            List<StackingPoint> availableStackingPoints;
            BusinessLogicStacking.GetAvailableStackingPointInfo(r.LowerWindowset, selectedIndexes, false, out pcs, out availableStackingPoints);

            var selectedIndexes2 = new List<int>();
            var selectedIds = new List<Guid>();
            var selectedItems = new List<StackingPoint>();


            var position = 0;
            bool isSelectionValid;
            string invalidSelectionMessage;
            // The business logic marks the points that selectedIndexes chose; positions, IDs and
            // items are rebuilt here from the returned list order.
            foreach (StackingPoint sp in availableStackingPoints)
            {
                if (sp.Status == StackingPointStatus.Selected)
                {
                    selectedIndexes2.Add(position);
                    selectedIds.Add(sp.PC.ID);
                    selectedItems.Add(sp);
                }

                position++;
            }

            RequiredStackingPointCount = BusinessLogicStacking.GetNewWindowsetNumberWide(r) + 1;
            isSelectionValid = selectedIndexes2.Count == RequiredStackingPointCount;
            invalidSelectionMessage = isSelectionValid ? null :
                string.Format(Resources.Strings.NumberStackingPointsAreRequired, RequiredStackingPointCount);

            return new ItemSelectionResults<StackingPoint>()
            {
                AvailableItems = availableStackingPoints,
                DrawingPrimes = pcs,
                SelectedIndexes = selectedIndexes2,
                SelectedIds = selectedIds,
                SelectedItems = selectedItems,
                AllowMultiSelect = true,
                IsSelectionValid = isSelectionValid,
                InvalidSelectionMessage = invalidSelectionMessage
            };
        }

        /// <summary>
        /// Builds the mulling sites for the window group and checks a proposed selection. With no
        /// indexes given, the current site, if any, is preselected. Indexes out of range or
        /// repeated are dropped silently. For copy actions the sites must also accept the copied
        /// unit; otherwise the result becomes a hard error with a dedicated message.
        /// </summary>
        public ItemSelectionResults<MullingSite> MullingSiteSelection(MullingActions action, List<int> selectedIndexes, AWindowset windowsetToCopy, AWindow windowToCopy)
        {
            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
            {
                throw new InvalidOperationException("Cannot mull during product selection.");
            }

            switch (action)
            {
                case MullingActions.AddCopyOfUnit:
                {
                    if (windowsetToCopy == null)
                    {
                        throw new ArgumentNullException("windowsetToCopy", "This action requires a windowset to be selected before selecting a site.");
                    }

                    break;
                }
                case MullingActions.AddCopyOfPartialUnit:
                {
                    if (windowToCopy == null)
                    {
                        throw new ArgumentNullException("windowToCopy", "This action requires a window to be selected before selecting a site.");
                    }

                    break;
                }
                case MullingActions.AddUnit:
                    break;
                default:
                {
                    throw new ArgumentException("Invalid action for mulling site selection.");
                }
            }

            MullingSiteList mullingSites;
            MullingSite currentSite;
            bool canSplitMull;
            PrimeContainerList pcs;
            bool allowMultiSelect;
            BusinessLogicStacking.GenerateSites(WindowGroup, out mullingSites, out currentSite, out canSplitMull, out pcs, out allowMultiSelect);

            // If the current site is not in the list, IndexOf gives -1, which the range check
            // below discards.
            if (selectedIndexes == null && currentSite != null)
            {
                selectedIndexes = new List<int> { mullingSites.IndexOf(currentSite) };
            }

            var indexes = new List<int>();
            var selectedMullingSiteIDs = new List<Guid>();
            var selectedMullingSites = new List<MullingSite>();

            if (selectedIndexes != null)
            {
                foreach (var x in selectedIndexes)
                {
                    // Example: indexes [2, 2, 9] with four sites keep only [2].
                    if (x >= 0 && x < mullingSites.Count
                        && !indexes.Contains(x))
                    {
                        indexes.Add(x);
                        selectedMullingSiteIDs.Add(mullingSites[x].ID);
                        selectedMullingSites.Add(mullingSites[x]);
                    }
                }
            }


            MullingSiteList selectedMullingSites2;
            string messageToHostUser;
            // The validation also returns the site objects it accepted, which the copy check uses.
            var mullingValidation =
                BusinessLogicStacking.ValidateStacking(WindowGroup, mullingSites, selectedMullingSiteIDs, out selectedMullingSites2, out messageToHostUser);

            if (mullingValidation == StackingValidation.OK)
            {
                if (action == MullingActions.AddCopyOfPartialUnit || action == MullingActions.AddCopyOfUnit)
                {

                    // Only copy actions need this extra check on the unit being copied.
                    if (!BusinessLogicDEC.CanMullThisUnit(true, true, windowsetToCopy, windowToCopy, selectedMullingSites2, WindowGroup, _configInfo.TokenID))
                    {
                        mullingValidation = StackingValidation.HardError;
                        messageToHostUser = Resources.Strings.InvalidMullSiteForCopiedUnit;
                    }
                }
            }

            var message = new ItemSelectionResults<MullingSite>
            {
                AvailableItems = mullingSites,
                DrawingPrimes = pcs,
                SelectedIndexes = indexes,
                SelectedIds = selectedMullingSiteIDs,
                SelectedItems = selectedMullingSites,
                AllowMultiSelect = allowMultiSelect,
                IsSelectionValid = mullingValidation == StackingValidation.OK,
                InvalidSelectionMessage = messageToHostUser
            };

            return message;
        }

        /// <summary>
        /// Lists all windowsets for copy, edit or remove and checks the choice. By default the
        /// first unit is selected for copy and the last for edit or remove. Exactly one unit must
        /// be chosen. For removal, a unit that forbids deletion, or fails the delete check, gets a
        /// message.
        /// </summary>
        public ItemSelectionResults<AWindowset> WindowsetSelection(MullingActions action, List<int> selectedIndexes)
        {
            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
            {
                throw new InvalidOperationException("Cannot mull during product selection.");
            }

            switch (action)
            {
                case MullingActions.AddCopyOfUnit:
                case MullingActions.EditUnit:
                case MullingActions.RemoveUnit:
                    break;
                default:
                {
                    throw new ArgumentException("Invalid action for windowset selection.");
                }
            }

            var availableItems = new List<AWindowset>();

            foreach (AWindowset ws in WindowGroup.WindowSets)
            {
                availableItems.Add(ws);
            }

            if (selectedIndexes == null && availableItems.Count > 0)
            {
                if (action == MullingActions.AddCopyOfUnit)
                {
                    selectedIndexes = new List<int> { 0 };
                }
                else
                {
                    selectedIndexes = new List<int> { availableItems.Count - 1 };
                }
            }

            var indexes = new List<int>();
            var selectedIds = new List<Guid>();
            var selectedItems = new List<AWindowset>();

            if (selectedIndexes != null)
            {
                foreach (var x in selectedIndexes)
                {
                    // Same filtering as for mulling sites: out-of-range and repeated indexes are
                    // ignored.
                    if (x >= 0 && x < availableItems.Count
                        && !indexes.Contains(x))
                    {
                        indexes.Add(x);
                        selectedIds.Add(availableItems[x].ID);
                        selectedItems.Add(availableItems[x]);
                    }
                }
            }


            var allowMultiSelect = false; //During a mull operation, the state is always a new line.
            var invalidSelectionMessage = default(string);

            if (selectedItems.Count == 0)
            {
                invalidSelectionMessage = Resources.Strings.InvalidSelectionNoUnitSelected;
            }
            else if (!allowMultiSelect && selectedItems.Count != 1)
            {
                invalidSelectionMessage = Resources.Strings.InvalidSelectionMultipleUnitsSelected;
            }
            else if (action == MullingActions.RemoveUnit)
            {
                foreach (AWindowset ws in selectedItems)
                {
                    if (ws.AllowUserDelete == false)
                    {
                        invalidSelectionMessage = Resources.Strings.InvalidSelectionMayNotDelete;
                    }
                    else
                    {
                        // The delete check writes its own message, which is null when the unit can
                        // be deleted.
                        BusinessLogicDEC.CanDeleteWindowset(WindowGroup, ws, out invalidSelectionMessage);
                    }
                }
            }

            // The drawing shows all windowsets, so the user can pick among them.
            var drawingPrimes = BusinessLogicStacking.GenerateDrawingForSelectingWindowsets(availableItems);

            var message = new ItemSelectionResults<AWindowset>
            {
                AvailableItems = availableItems,
                DrawingPrimes = drawingPrimes,
                SelectedIndexes = indexes,
                SelectedIds = selectedIds,
                SelectedItems = selectedItems,
                AllowMultiSelect = allowMultiSelect,
                IsSelectionValid = invalidSelectionMessage == null,
                InvalidSelectionMessage = invalidSelectionMessage
            };

            return message;
        }

        /// <summary>
        /// True only while choosing a product for a mulled unit, when stacking parameters with
        /// rules exist, custom alignment is allowed and the stacking type is custom alignment.
        /// </summary>
        public bool RequireStackingPoints()
        {
            if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForMulledUnit)
            {
                return false;
            }
            if (_sideBySideParams == null)
            {
                return false;
            }

            var r = _sideBySideParams.BeforeStackingRulesDisplayed;
            if (r == null)
            {
                return false;
            }

            if (!BusinessLogicStacking.AllowCustomAlignment(r))
            {
                return false;
            }

            return r.StackingType == StackingTypes.CustomAlignment;
        }

        /// <summary>
        /// Returns true if all product selection questions have been answered while in product selection.
        /// </summary>
        /// <returns></returns>
        public Boolean HasAnsweredAllProductSelection()
        {
            switch (CurrentConfiguratorState)
            {
                case CurrentConfiguratorState.ProductSelectionForNewLine:
                case CurrentConfiguratorState.ProductSelectionForMulledUnit:
                case CurrentConfiguratorState.ProductSelectionForChange:
                    
                    // In product selection, "answered" means a windowset has been produced and
                    // every question in the section is answered.
                    if (ProductSelectionWindowset == null)
                    {
                        return false;
                    }
                    return BusinessLogicQandA.AllQuestionsInSectionAnswered(_productSelectionSection);
                
                // DEC has already finished product selection.
                case CurrentConfiguratorState.DEC:
                    return true;
                
                case CurrentConfiguratorState.NomenclatureSelection:
                case CurrentConfiguratorState.SelectPart:
                default:
                    throw new NotImplementedException();
            }
        }


        /// <summary>
        /// When the state is DEC mode, starts mulling by pushing mode to be a product selection state.
        /// </summary>
        public void StartProductSelectionForMullUnit(MullingSiteList allMullingSites, MullingSiteList selectedMullingSites)
        {
            ThrowIfEnded();

            if (InSubconfigurator)
            {
                throw new InvalidOperationException("A subconfigurator is already open.");
            }

            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
            {
                throw new InvalidOperationException("Cannot begin mulling when not in DEC mode.");
            }

            if (DisplayingQandAForSelectedUnits())
            {
                throw new InvalidOperationException("Cannot begin mulling while units are selected.");
            }

            if (selectedMullingSites == null)
            {
                throw new ArgumentNullException();
            }

            if (selectedMullingSites.Count < 1)
            {
                throw new ArgumentException("Must provide at least one mulling site.");
            }

            // Logged before the subsession starts, with both site lists.
            if (RecordedChanges != null)
            {
                RecordedChanges.Add(SavedState.RecordedChange.StartProductSelectionForMullUnit(allMullingSites, selectedMullingSites));
            }

            try
            {
                // Stacking stays marked in progress, and tracking paused, until the subsession is
                // finished or cancelled; OnCloseUnitConfigurator then decides whether tracking
                // resumes.
                WindowGroup.StackingInProgress = true;

                if (_configInfo.UserConfigurationChanges != null)
                {
                    _configInfo.UserConfigurationChanges.PauseTracking();
                }

                // all of the WindowSets should be part of the same tree
                var beforeSideTokenID = 0;
                // The first windowset with a positive token ID supplies the token used to filter
                // the product tree; it is 0 when none has one.
                foreach (AWindowset ws in WindowGroup.WindowSets)
                {
                    if (ws.TokenID > 0)
                    {
                        beforeSideTokenID = ws.TokenID;
                        break;
                    }
                }

                var contextInfo = new SubsessionContextInformation();
                // The new unit's product tree is limited by the inclusion filters of the selected
                // sites.
                var includedItems = ItemBusinessLogic.GetProductTreeFromInclusionFilters(WindowGroup.DataAccess, selectedMullingSites.GetInclusionFilters(), false, beforeSideTokenID, null);

                // Unique identifiers are assigned except in the None and touch nomenclature web
                // contexts.
                switch (WindowGroup.WebContext)
                {
                    case WebConfiguratorContext.None:
                    case WebConfiguratorContext.TouchBraberenNomenclatureWebInterface:
                        break;
                    default:
                        includedItems.AssignUniqueIdentifiers();
                        break;
                }

                contextInfo.ProductTreeForStackingOrMulling = ProductTreeInfo.CreateForAddingSideBySide(
                    includedItems, null, selectedMullingSites);

                // Switches this session into the mulled-unit subconfigurator, which starts product
                // selection.
                OnOpenUnitConfigurator(contextInfo, ConfigurationSessionContexts.SubconfiguratorForMulledUnit);
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Saves the main context, the next line item master and the full product tree in the
        /// subsession info, switches Context to the subconfigurator, and gives the subsession its
        /// own copy of the full tree. A mulled unit starts product selection; the other
        /// subconfigurator contexts throw. OnCloseUnitConfigurator reverses these steps.
        /// </summary>
        private void OnOpenUnitConfigurator(SubsessionContextInformation contextInfo, ConfigurationSessionContexts context)
        {
            contextInfo.MainConfiguratorContext = Context;
            contextInfo.OriginalContext = context;
            contextInfo.NextLIM = NextLIM;
            contextInfo.MainConfiguratorFullProductTree = FullProductTree;
            Context = context;
            SubconfiguratorContextInformation = contextInfo;
            
            // The copy keeps the main tree untouched for when the subsession closes.
            if (FullProductTree != null)
            {
                FullProductTree = ProductTreeInfo.CopyDecModeForUnitConfigurator(FullProductTree, WindowGroup.DataAccess.CurrentBrandID);
            }

            switch (context)
            {
                case ConfigurationSessionContexts.SubconfiguratorForMulledUnit:
                {
                    StartOnProductSelection(false, false, false);
                    break;
                }

                case ConfigurationSessionContexts.SubconfiguratorForSelected:
                case ConfigurationSessionContexts.SubconfiguratorForMullWindowGroup:
                {
                    throw new InvalidOperationException();
                }
            }
        }

        /// <summary>
        /// Restores the main context and the main full product tree, returns to DEC, resumes or
        /// cancels change tracking for mulling, clears snapshots so closing does not raise conflict
        /// notifications, and refreshes everything.
        /// </summary>
        private void OnCloseUnitConfigurator()
        {
            if (!InSubconfigurator)
            {
                throw new InvalidOperationException("The subconfigurator has already been closed.");
            }

            var subconfigInfo = SubconfiguratorContextInformation;
            var priorContext = Context;

            Context = subconfigInfo.MainConfiguratorContext;
            SubconfiguratorContextInformation = null;
            CurrentConfiguratorState = CurrentConfiguratorState.DEC;
            FullProductTree = subconfigInfo.MainConfiguratorFullProductTree;

            if (_configInfo.UserConfigurationChanges != null && _configInfo.UserConfigurationChanges.TrackingIsPaused(UserConfigurationChangeWorkflows.MullConfiguration)
                && subconfigInfo.OriginalContext == ConfigurationSessionContexts.SubconfiguratorForMulledUnit)
            {
                _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
                // If the context was changed away from the mulled unit
                // (PerformMullingWorkflowForNewWindowset sets SubconfiguratorForSelected), the
                // first change workflow is cancelled instead of resumed.
                if (priorContext == ConfigurationSessionContexts.SubconfiguratorForMulledUnit)
                {
                    _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);
                }
                else
                {
                    _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);
                }
            }
            
            if (priorContext == ConfigurationSessionContexts.SubconfiguratorForMulledUnit)
            {
                WindowGroup.StackingInProgress = false;
            }

            // Clearing the snapshots means the first refresh after closing sets a new baseline
            // instead of reporting differences.
            if (OldQASnapshots != null)
            {
                OldQASnapshots.Clear();
            }

            UpdateTheWorld(false, false, false, true, null, null, null);
        }

        /// <summary>
        /// An alternative to using FinishLine in mulling workflows that have stackingPoints.  After the
        /// mullingworkflow is finished, the user will be returned to the unit that they were in before they started mulling.  The mulling workflow was
        /// either canceled, or successfully applied - fails of any sort can trigger an exception (otherwise something would probably get screwed up...)
        /// </summary>
        /// <param name="autoSelectNewlyAddedUnits">If true then newly mulled units are subsequently selected, and if false they are not.</param>
        /// <returns>A message that the user should see as having gone wrong.  Null if the mull operation succeeded.</returns>
        public string FinishMullingSubsession(bool autoSelectNewlyAddedUnits, List<int> stackingPointIndexes)
        {
            ThrowIfEnded();

            if (Context != ConfigurationSessionContexts.SubconfiguratorForMulledUnit)
            {
                throw new InvalidOperationException("Cannot finish mulling without first starting mulling.");
            }

            // Stacking point indexes are deduplicated and sorted. Example: [3, 0, 3, 1] becomes
            // [0, 1, 3], a count of 3.
            var stackingCount = 0;
            if (stackingPointIndexes != null)
            {
                stackingPointIndexes = stackingPointIndexes.Distinct().ToList();
                stackingPointIndexes.Sort();
                stackingCount = stackingPointIndexes.Count;
            }

            try
            {
                // Unit IDs before the stack, for selecting the new units afterwards.
                var existingUnitIDs = autoSelectNewlyAddedUnits ? GetAllCurrentConfigurationUnitIDs() : null;

                // Reset before the check, so it is true only after a custom alignment in this call
                // succeeds.
                _sideBySideParams.DidCustomAlignment = false;

                // The custom alignment path requires a stacking point selection; the other paths
                // must receive none.
                if (AddFormBusinessLogic.PerformSideBySideStackCheckCustom(_sideBySideParams))
                {
                    //time to do our custom work

                    var r = _sideBySideParams.BeforeStackingRulesDisplayed;

                    var numberWide = BusinessLogicStacking.GetNewWindowsetNumberWide(r) + 1;

                    #region stacking list modifications and/or validations on the number of selected stacking indexes.
                    // A wrong count returns a message and keeps the subsession open for another
                    // try.
                    if (stackingCount != numberWide)
                    {
                        return string.Format(Resources.Strings.NumberStackingPointsAreRequired, numberWide);
                    }
                    #endregion
                    #region stacking point selection application and border checks on the selected stacking indexes
                    var allConnectionPoints = r.LowerWindowset.StackingConnectionPoints;
                    var selectedPoints = new PointList();
                    var pointMakers = new PointMakerList();
                    // The first and last chosen points get plain point makers; every point in
                    // between gets a new mull. For a split mull, the cloned point's X moves left
                    // by half the mull value. Example: with points [0, 1, 3] only point 1 gets a
                    // mull; with mull value 2 and X 30, its X becomes 29.
                    var rearIndex = stackingCount - 1;                    
                    var count = allConnectionPoints.Count;
                    for (var i = 0; i < stackingCount; i++)
                    {
                        var realIndex = stackingPointIndexes[i];

                        if (realIndex < 0 || realIndex >= count)
                        {
                            return Resources.Strings.TheSelectedStackingPointsAreNotValidTryAgain;
                        }

                        var pointMaster = allConnectionPoints[realIndex];
                        var clonedPointMaster = pointMaster.CloneMe();
                        selectedPoints.Add(pointMaster);
                        PointMaker pointMakerFinal;
                        if (i == rearIndex || i == 0)
                        {
                            pointMakerFinal = new PointMaker(clonedPointMaster);
                        }
                        else
                        {
                            pointMakerFinal = new PointMaker(clonedPointMaster, AddFormBusinessLogic.CreateMullForStacking(r.WindowGroup, r.NewWindowSet), true);
                            if (pointMakerFinal.SplitMull)
                            {
                                pointMakerFinal.Point.X = Convert.ToSingle(pointMakerFinal.Point.X - (pointMakerFinal.Mull.Value / 2f));
                            }
                        }
                        pointMakers.Add(pointMakerFinal);
                    }
                    #endregion

                    // Make sure the mull is in the proper place before we close the line
                    var mullingResult = BusinessLogicStacking.TryMullUsingCustomStackingPoints(r.WindowGroup, r, selectedPoints, pointMakers, AddFormBusinessLogic, true);
                    // An empty result means the mull was applied; any text is returned to the user
                    // and the subsession stays open.
                    if (string.IsNullOrEmpty(mullingResult))
                    {
                        _sideBySideParams.DidCustomAlignment = true;
                    }
                    else
                    {
                        return mullingResult;
                    }
                }
                else if (stackingCount > 0)
                {
                    // Stacking points passed to a workflow that does not use them are rejected
                    // with a message.
                    return Resources.Strings.StackingPointsAreNotUsedForThisMullingWorkflow;
                }

                // Completes the stack and then clears the in-progress flag.
                AddFormBusinessLogic.PerformBeforeSideBySideStackFinish(_sideBySideParams, true);

                WindowGroup.StackingInProgress = false;
                Modified = true;

                // New units are selected before closing, so the closing refresh shows their
                // questions.
                if (autoSelectNewlyAddedUnits)
                {
                    SelectNewUnits(existingUnitIDs);
                }

                OnCloseUnitConfigurator();

                // Logged only after success, after the subsession closes, with the normalized
                // sorted indexes.
                if (RecordedChanges != null)
                {
                    RecordedChanges.Add(SavedState.RecordedChange.FinishMullingSubsession(autoSelectNewlyAddedUnits, stackingPointIndexes));
                }

                return null;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Adds a new windowset at the given sites directly, without a subsession, and can force
        /// its number-wide answer. It throws if any visible layout question other than number wide
        /// is present. On success it clears stacking, sets Context to SubconfiguratorForSelected
        /// and re-enters DEC.
        /// </summary>
        public bool PerformMullingWorkflowForNewWindowset(MullingSiteList mullingSites, AWindowset newWindowset,
            int? numberWide, bool autoSelectNewlyAddedUnits)
        {
            // The first change workflow is cancelled before anything else.
            if (_configInfo.UserConfigurationChanges != null)
            {
                _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);
            }

            var existingUnitIDs = autoSelectNewlyAddedUnits ? GetAllCurrentConfigurationUnitIDs() : null;

            if (newWindowset.ShowLayoutQuestions && newWindowset.VisibleLayoutQuestions(false) > 0)
            {
                throw new Exception("There are layout questions other than number wide that need to be answered; however, we do not support answering these questions as part of mulling currently");
            }

            var modified = PerformSideBySideStackingLogic(newWindowset,
                mullingSites, numberWide);

            if (modified)
            {
                WindowGroup.StackingInProgress = false;
                Context = ConfigurationSessionContexts.SubconfiguratorForSelected;
                SetInDECMode(false, false, false, false);

                if (autoSelectNewlyAddedUnits)
                {
                    SelectNewUnits(existingUnitIDs);
                }
            }

            return modified;
        }

        /// <summary>
        /// Returns false when there are no sites. With numberWide, each number-wide layout question
        /// gets the answer whose float value equals it; for example 3 picks the answer with
        /// FloatValue 3.0. The stacking type is then determined and center stacking turned off.
        /// Custom alignment throws, because this path has no point selection.
        /// </summary>
        private bool PerformSideBySideStackingLogic(AWindowset newWindowset, MullingSiteList mullingSites, int? numberWide)
        {
            if (mullingSites.Count == 0)
            {
                return false;
            }

            var parameters = new SideBySideStackingParams(WindowGroup, newWindowset, mullingSites, copyingUnit: false);

            AddFormBusinessLogic.PerformSideBySideInitialLogic(parameters);
            AddFormBusinessLogic.PerformBeforeSideBySideStackStart(parameters);

            if (numberWide != null)
            {
                foreach (Question q in newWindowset.LayoutQuestions)
                {
                    if (q.LayoutQuestionType == LayoutQuestionTypes.NumberWide)
                    {
                        foreach (Answer a in q.Answers)
                        {
                            if (a.FloatValue == numberWide.Value)
                            {
                                BusinessLogicLayoutQuestions.SetAnswer(q, a.ID, newWindowset, AnsweredBy.Code);
                                break;
                            }
                        }
                    }
                }
            }

            var stackingType = BusinessLogicStacking.DetermineSideBySideStackingType(parameters.BeforeStackingRulesDisplayed, false);
            parameters.BeforeStackingRulesDisplayed.NewWindowSet.CenterStacked = false;
            parameters.BeforeStackingRulesDisplayed.NewWindowSet.StackingType = stackingType;
            var customAlignment = AddFormBusinessLogic.PerformSideBySideStackCheckCustom(parameters);

            if (customAlignment)
            {
                throw new Exception("Custom alignment is not supported - we should not have gotten here");
            }

            AddFormBusinessLogic.PerformBeforeSideBySideStackFinish(parameters, preserveUserChangesToCenterStacked: true);

            return true;
        }

        /// <summary>
        /// Collects the IDs of all selectable units in the current window group.
        /// </summary>
        private HashSet<Guid> GetAllCurrentConfigurationUnitIDs()
        {
            var retVal = new HashSet<Guid>();

            foreach (var x in BusinessLogicQandA.GetSelectableUnits(WindowGroup, null, false))
            {
                retVal.Add(x.ID);
            }

            return retVal;
        }

        /// <summary>
        /// Selects units whose IDs did not exist before the operation, and returns to common mode
        /// when none are new. Example: before {A, B}, after {A, B, C, D} selects [C, D].
        /// </summary>
        private void SelectNewUnits(HashSet<Guid> existingUnitIDs)
        {
            var newUnitIDs = new List<Guid>();

            foreach (var x in BusinessLogicQandA.GetSelectableUnits(WindowGroup, null, false))
            {
                var y = x.ID;
                if (!existingUnitIDs.Contains(y))
                {
                    newUnitIDs.Add(y);
                }
            }

            if (newUnitIDs.Count > 0)
            {
                CurrentSelectedUnits = newUnitIDs;
            }
            else
            {
                SwitchToDisplayQandAForCommonOverAllUnits();
            }
        }

        /// <summary>
        /// Only valid inside the mulled-unit subconfigurator. The side-by-side stack is undone only
        /// if a new windowset was created; then stacking is cleared and the subsession closed.
        /// </summary>
        public void CancelMullingSubsession()
        {
            ThrowIfEnded();

            if (Context != ConfigurationSessionContexts.SubconfiguratorForMulledUnit)
            {
                throw new InvalidOperationException("You must begin product selection before cancelling the new mulled unit.");
            }

            try
            {
                if (_sideBySideParams != null && _sideBySideParams.NewWindowset != null)
                {
                    AddFormBusinessLogic.PerformUserCanceledSideBySideStack(_sideBySideParams);
                }

                WindowGroup.StackingInProgress = false;

                OnCloseUnitConfigurator();
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }
        #endregion

        #region termination

        /// <summary>
        /// Updates OutputLII (as necessary) and then ends the configuration session.
        /// </summary>
        /// <param name="finishType"></param>
        /// <returns>Can be null or contain an error message displayed to the user as to why finishing failed.</returns>
        public string FinishLine(FinishTypes finishType)
        {
            // Both guards run outside the try, so a call on an ended session or inside a
            // subconfigurator throws without marking an error.
            ThrowIfEnded();
            ThrowIfSubConfigurator();

            try
            {
                switch (finishType)
                {
                    case FinishTypes.FinishAndExit:
                        {
                            // Exit generates the output line, stamps the finish time and brand,
                            // sets the return code and ends the session.
                            PerformUnitFinish(FinishTypes.FinishAndExit);
                            _configInfo.ConfigurationSessionPerformanceInfo.ConfigurationFinishedTime = DateTime.Now;
                            _configInfo.ConfigurationSessionPerformanceInfo.BrandID = WindowGroup.DataAccess.CurrentBrandID;
                            Parameters.ReturnCode = ConfiguratorReturnCode.Finished;
                            HasEnded = true;

                            return null;
                        }

                    case FinishTypes.FinishAndNew:
                    case FinishTypes.FinishAndNext:
                        {
                            // New and next generate the output line and reinitialize this same
                            // session for another line.
                            DoFinishAndNewOrNext(finishType);
                            return null;
                        }
                    case FinishTypes.FinishAndCopy:
                        {
                            // Copy returns the conversion message from building the copied line,
                            // which may be null.
                            return DoFinishAndCopy();
                        }

                    default:
                        {
                            throw new NotImplementedException();
                        }
                }
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Ends the session as cancelled without producing output. The performance records span
        /// from ConfigurationStartTime to now, with an extra edit-completed record for edited
        /// lines.
        /// </summary>
        public void CancelLine()
        {
            ThrowIfEnded();
            ThrowIfSubConfigurator();

            try
            {
                #region PerformanceCode
                if (CanRecordPerformanceData)
                {
                    var cancelTime = DateTime.Now;

                    // MinValue means no start time was set, so no timing is recorded.
                    if (ConfigurationStartTime != DateTime.MinValue)
                    {
                        // This creates a NEW (small) timing for the elapsed time since the last save, which accounts for the
                        // finished time not matching up with the accepted time.
                        PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(ConfigurationStartTime, cancelTime,
                            PerformanceData.TimedInfoOperation.OnConfiguratorCancelled, true, ConfiguratorTypes.None, Windowset.GetIdentifierForWindowSetList(WindowGroup.WindowSets),
                                _configInfo.ConfiguratorAppObject.ConfiguratorSessionID, true, WindowGroup.DataAccess.CurrentBrandID);

                        // These edit times will overlap with a possible save in the case of a Save and Cancel. For these types of lines,
                        // the save actual has the NEW editing time.
                        if (Context == ConfigurationSessionContexts.EditLine)
                        {
                            PerformanceData.AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(ConfigurationStartTime, cancelTime,
                                PerformanceData.TimedInfoOperation.OnEditCompleted, true, ConfiguratorTypes.None, Windowset.GetIdentifierForWindowSetList(WindowGroup.WindowSets),
                                _configInfo.ConfiguratorAppObject.ConfiguratorSessionID, true, WindowGroup.DataAccess.CurrentBrandID);
                        }
                    }
                }
                #endregion

                Parameters.ReturnCode = ConfiguratorReturnCode.Cancelled;
                HasEnded = true;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// With an error return code, the recorded exception is attached so callers can see the
        /// original failure.
        /// </summary>
        private void ThrowIfEnded()
        {
            if (HasEnded)
            {
                if (Parameters.ReturnCode == ConfiguratorReturnCode.Error)
                {
                    throw new InvalidOperationException("This configuration session has encountered an error and may no longer be used. Close it and try again.", Exception);
                }

                throw new InvalidOperationException("This session has ended and may no longer be used.");
            }
        }

        /// <summary>
        /// Finishing and build-more require the main configurator; subsessions must be finished or
        /// cancelled first.
        /// </summary>
        private void ThrowIfSubConfigurator()
        {
            if (InSubconfigurator)
            {
                throw new InvalidOperationException("This operation cannot be performed while in a subconfigurator (during mulling, while editing a subset of units, etc).");
            }
        }

        /// <summary>
        /// Ends the session with an Error return code. The first exception is kept and later ones
        /// are dropped.
        /// </summary>
        private void HandleException(Exception ex)
        {
            Parameters.ReturnCode = ConfiguratorReturnCode.Error;
            
            if (Exception == null)
            {
                Exception = ex;
            }

            HasEnded = true;
        }

        #region summary sub methods from finish:

        /// <summary>
        /// Generates the output line, resets per-line state, logs the finish as the first entry of
        /// the fresh log and reinitializes for the next line. Finish-and-next keeps the current
        /// Context (ResetForNextLine leaves it); finish-and-new restarts as NewLine.
        /// </summary>
        private void DoFinishAndNewOrNext(FinishTypes finishType)
        {
            switch (finishType)
            {
                case FinishTypes.FinishAndNew:
                case FinishTypes.FinishAndNext:
                    PerformUnitFinish(finishType);
                    ResetForNextLine(finishType);
                    _configInfo.WindowGroup = null; //used for cuurrent LIM ID number - does not transfer across lines.

                    if (RecordedChanges != null)
                    {
                        if (finishType == FinishTypes.FinishAndNext)
                        {
                            RecordedChanges.Add(SavedState.RecordedChange.FinishAndNext());
                        }
                        else
                        {
                            RecordedChanges.Add(SavedState.RecordedChange.FinishAndNew());
                        }
                    }

                    // Runs the full initialization again, obtaining a new line item master and
                    // window group.
                    InitializeConfiguration();
                    break;
                default:
                    throw new ArgumentException("finishType");
            }
        }

        /// <summary>
        /// The line just generated is the last output line item master, and it seeds the copy.
        /// </summary>
        private string DoFinishAndCopy()
        {
            PerformUnitFinish(FinishTypes.FinishAndCopy);

            //get copy of the line we just modified = we use this to create the next window group.
            var completedLim = _configInfo.OutputLineItemMasters[_configInfo.OutputLineItemMasters.Count - 1];

            return DoFinishAndCopy(completedLim);
        }

        /// <summary>
        /// Starts a new line as a clone of completedLim with a new base number, copy-related fields
        /// reset and overridden dealer and customer pricing removed. It then converts the clone to
        /// a window group and enters DEC. Used by finish-and-copy and by replay, which passes the
        /// line found by ID. Returns the conversion message, which may be null.
        /// </summary>
        private string DoFinishAndCopy(CommonLibrary.Quotation.clsLineItemMaster completedLim)
        {
            ResetForNextLine(FinishTypes.FinishAndCopy);

            var newLim = completedLim.SmartClone(ConfigurationSessionHelper.GetBaseNumberForNewLine(_configInfo));

            newLim.ResetFieldsForCopy(/* isFinishCopy= */true, false, false, true, true);
            newLim.RemoveOverriddenDealerPricing();
            newLim.RemoveOverriddenCustomerPricing();
            
            string pkUpdateMessage = null;

            // Logged after the reset, so the fresh log of the copied line starts with this entry.
            if (RecordedChanges != null)
            {
                RecordedChanges.Add(SavedState.RecordedChange.FinishAndCopy(completedLim.LineItemMasterID));
            }

            var newWg = ConfigurationSessionHelper.ConvertExistingLIMToWG(_configInfo, newLim, true, out pkUpdateMessage);

            var wasBooked = false;
            TormeVex.Quotation.SpecialOrderStatus sos = CommonLibrary.Quotation.SpecialOrderStatus.None;
            // The helper also reports whether the copied line was booked and its special order
            // status; a non-blank status replaces TopInfo.
            string topStatusForSpecialLine = ConfigurationSessionHelper.SetNextLIM(newLim, true, out wasBooked, out sos, SubconfiguratorContextInformation != null, m_strTopInfo);

            if (!string.IsNullOrWhiteSpace(topStatusForSpecialLine))
            {
                TopInfo = topStatusForSpecialLine;
            }

            WasBooked = wasBooked;
            SpecialOrderStatus = sos;

            NextLIM = newLim;

            SetWindowGroup(newWg, false);

            SetInDECMode(false, true, true, false);

            return pkUpdateMessage;
        }

        /// <summary>
        /// Clears per-line state. Copy keeps the product list selections, the full product tree and
        /// the initial method; finish-and-next keeps Context. The change log is replaced, so each
        /// line has its own restore history.
        /// </summary>
        private void ResetForNextLine(FinishTypes finishType)
        {
            if (finishType != FinishTypes.FinishAndCopy)
            {
                _configInfo.InitialProductListSelections = null;
                FullProductTree = null;
                CompletedInitialConfigurationMethod = InitialConfigurationMethods.Unknown;
            }

            IsAcceptAndCopyLine = (finishType == FinishTypes.FinishAndCopy);
            _productSelectionIsForChangeWorkflow = false;
            ChangeWorkflowProductTree = null;
            _assessmentWindowGroup = null;
            _questionBeingAnswered = null;
            _questionThatTriggeredConflictNotifications = null;
            QuestionLimitationList.Clear();
            ConflictNotificationMessages.Clear();
            LimitationMessages.Clear();
            AllMessages.Clear();
            CustomerPrice = null;
            _mullVisualIndicators = null;
            _windowVisualIndicators = null;
            _windowsetVisualIndicators = null;
            SelectableUnits = new List<SelectableUnitInformation>();
            ConfigurationFavorite = null;

            if (finishType != FinishTypes.FinishAndNext)
                Context = ConfigurationSessionContexts.NewLine;
            IsUnitComplete = false;
            _configInfo.EditedLIM = null;
            RecordedChanges = new SavedState.RecordedChanges();
            Modified = false;
        }

        /// <summary>
        /// Converts the window group into a line item master and appends it to
        /// OutputLineItemMasters. Exit processes all change tracking; other finishes cancel the
        /// first change workflow and process and restart part two. Sunroom sessions only record
        /// metrics. New lines take NextLIM's ID and preference counts; edited lines pass forced
        /// special order approval back to the parameters.
        /// </summary>
        private void PerformUnitFinish(FinishTypes finishType)
        {
            _originalEditWindowGroup = null;

            if (_configInfo.UserConfigurationChanges != null)
            {
                if (FinishTypes.FinishAndExit == finishType)
                {
                    _configInfo.UserConfigurationChanges.FinishAndProcessTracking();
                }
                else
                {
                    _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.ChangeWorkflow);
                    _configInfo.UserConfigurationChanges.FinishAndProcessTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
                    _configInfo.UserConfigurationChanges.StartTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
                }
            }

            if (CurrentConfiguratorState == CurrentConfiguratorState.SelectPart)
            {
                throw new NotImplementedException();
            }

            #region Finish with Sunroom configurator

            if (_configInfo.MainDataAccess.InSunRoomConfigurator)
            {
                if (finishType != FinishTypes.FinishAndExit)
                {
                    throw new NotImplementedException("Attempting to finish a sunroom configuration with action " + finishType.ToString() + ".");
                }

                // Update these in output line item master regardless of NoUI
                PerformUnitFinishMetrics(finishType);

                return; //We don't support sunrooms here - we are done
            }

            #endregion

            // Soft stops are cleared before conversion, so they are not carried into the saved
            // line.
            BusinessLogicDEC.ClearSoftStops(WindowGroup);

            CommonLibrary.Quotation.clsLineItemMaster generatedLim;
            if (Context == ConfigurationSessionContexts.NewLine)
            {
                #region Finish the new line/unit/item
                var convertor = GetConvertor();

                generatedLim = convertor.ConvertWGToLIMForNewLine(NextLIM, WindowGroup, ConfigurationStatus.Configured,
                    _configInfo.BraberenAppConfig, _configInfo.IsDealerQuoteLine, _configInfo.KeepOverrideDealerPricing, _configInfo.KeepOverrideCustomerPricing,
                    _configInfo.VersionInfo, _configInfo.ShowSpecialOrderForm, Resources.Strings.SpecialDescription, _configInfo.NextMinorLineNumber, CompletedInitialConfigurationMethod, true);

                // The generated line keeps the ID reserved in NextLIM, so that ID stays valid for
                // the saved line.
                generatedLim.LineItemMasterID = NextLIM.LineItemMasterID;

                convertor.SaveAssessmentToConfiguredLine(generatedLim, _assessmentWindowGroup, _configInfo.VersionInfo, WindowGroup, _configInfo.UpdateAssessmentBasedOnConfiguration);
                convertor.SaveTouchQuoteGridToConfiguredLine(generatedLim, WindowGroup, NumericDisplayParameters);

                generatedLim.GrillePrefsUsed = _grillePreferencesUsed;
                generatedLim.WindowPrefsUsed = _windowPreferencesUsed;

                #endregion
            }
            else if (Context == ConfigurationSessionContexts.EditLine || Context == ConfigurationSessionContexts.ChangeToSimilarProduct || Context == ConfigurationSessionContexts.BuildFromAssessment)
            {
                #region Maintenance on a line being edited
                var convertor = GetConvertor();

                generatedLim = convertor.ConvertWGToLIMForEditLine(NextLIM, WindowGroup, ConfigurationStatus.Configured,
                    _configInfo.BraberenAppConfig, _configInfo.KeepOverrideDealerPricing, _configInfo.KeepOverrideCustomerPricing,
                    _configInfo.VersionInfo, _configInfo.ShowSpecialOrderForm, Resources.Strings.SpecialDescription,
                    _configInfo.NextMinorLineNumber,
                    CompletedInitialConfigurationMethod, _configInfo.DisplayWarrantyInfo);

                convertor.SaveAssessmentToConfiguredLine(generatedLim, _assessmentWindowGroup, _configInfo.VersionInfo, WindowGroup, _configInfo.UpdateAssessmentBasedOnConfiguration);
                convertor.SaveTouchQuoteGridToConfiguredLine(generatedLim, WindowGroup, NumericDisplayParameters);
                _configInfo.ForceQuoteSpecialOrderApproval = WindowGroup.ForceQuoteSpecialOrderApproval;
                #endregion
            }
            else
            {
                throw new NotImplementedException("Attempting to finish a configuration under context " + Context.ToString() + ".");
            }

            // Preference counts apply to one line and start again from zero.
            _grillePreferencesUsed = 0;
            _windowPreferencesUsed = 0;

            // IsAcceptAndCopyLine was set by the reset for the previous copy, so it applies to a
            // line that began as a copy.
            if (IsAcceptAndCopyLine)
            {
                generatedLim.ResetPOID();
            }

            // The minor line number advances from the generated line before it is stored.
            ConfigurationSessionHelper.UpdateNextMinorLineNumber(_configInfo, generatedLim);

            _configInfo.OutputLineItemMasters.Add(generatedLim);

            PerformUnitFinishFilteringUpdates(generatedLim);
            PerformUnitFinishPreferenceUpdates(finishType);
            PerformUnitFinishMetrics(finishType);
        }

        /// <summary>
        /// Does nothing unless performance data can be recorded. After a non-exit finish, a new
        /// session ID and start time begin timing for the next line.
        /// </summary>
        private void PerformUnitFinishMetrics(FinishTypes finishType)
        {
            if (!CanRecordPerformanceData)
            {
                return;
            }

            var fromEdit = false;
            var wasNew = false;
            var forFinish = false;

            ConfigurationSessionHelper.PerformUnitFinishMetrics(finishType, WindowGroup, ConfigurationStartTime, Context, _configInfo,
                NumAnswerClicks, NumNavClicks, NumAnswerKeyStrokes, NumNavKeyStrokes, CompletedInitialConfigurationMethod, 
                ref _useMyFavoriteToConfigureLine, ref fromEdit, ref wasNew, ref forFinish);

            if (finishType != FinishTypes.FinishAndExit)
            {
                _configInfo.ConfiguratorAppObject.ConfiguratorSessionID = _configInfo.ConfigurationSessionPerformanceInfo.ConfigurationSessionID = Guid.NewGuid();
                ConfigurationStartTime = DateTime.Now;
            }
        }

        /// <summary>
        /// For non-exit finishes of an edited line, quote preferences are made available (once per
        /// session) for the lines that follow.
        /// </summary>
        private void PerformUnitFinishPreferenceUpdates(FinishTypes finishType)
        {
            if (finishType != FinishTypes.FinishAndExit && Context == ConfigurationSessionContexts.EditLine)
            {
                MakeQuotePreferencesAvailable();
            }

            var UpdateConfigurationPreferences = false;
            _configInfo.ConfiguratorAppObject.UpdateConfigurationPreferences = _configInfo.ConfiguratorAppObject.UpdateConfigurationPreferences || UpdateConfigurationPreferences;
        }

        private void MakeQuotePreferencesAvailable()
        {
            if (m_bDataAccessHasPreferences == false)
            {
                m_bDataAccessHasPreferences = true;

                ConfigurationSessionHelper.MakeQuotePreferencesAvailable(_configInfo);
            }
        }
        
        /// <summary>
        /// Drops FullProductTree when the helper reports that filtering requires it.
        /// </summary>
        private void PerformUnitFinishFilteringUpdates(CommonLibrary.Quotation.clsLineItemMaster completedLIM)
        {
            var clear = false;
            ConfigurationSessionHelper.PerformUnitFinishFilteringUpdates(_configInfo, completedLIM, out clear);

            if (clear)
            {
                FullProductTree = null;
            }
        }

        /// <summary>
        /// A new converter is created for each finish.
        /// </summary>
        private Convertor GetConvertor()
        {
            return new Convertor(_configInfo.NoClientStockUnits, _configInfo.ConfiguratorAppObject, true);
        }

        /// <summary>
        /// Returns the first reason finishing is blocked, or null. Checks run in this order:
        /// read-only, not in DEC, units selected, custom mulled units without permission, windowset
        /// standard rules, required special order notes, limitations above data-message level
        /// without permission on a non-custom line, and finally hard stops without permission.
        /// </summary>
        public string PassesFinishValidationChecks(FinishTypes finishType)
        {
            ThrowIfEnded();
            ThrowIfSubConfigurator();

            try
            {
                if (Parameters.ReadOnly)
                {
                    return Resources.Strings.ViewOnlyLineMessage;
                }

                if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
                {
                    return Resources.Strings.ProductSelectionIncompleteMessage;
                }

                if (DisplayingQandAForSelectedUnits())
                {
                    return Resources.Strings.CannotFinishWhileUnitsAreSelected;
                }

                // Custom mulled units are only blocked for users who may not create them, and
                // never in debug mode.
                if (!BusinessLogicDEC.CanCreateCustomMulledUnit(_configInfo.MainDataAccess, _configInfo.MainDataAccess.UserObject, _configInfo.MainDataAccess.DebugMode))
                {
                    if (!_configInfo.MainDataAccess.DebugMode && WindowGroup.HasCustomMullUnits())
                    {
                        return Resources.Strings.ConfigurationHasCustomMulledUnitsMessage;
                    }
                }

                // In a windowset standard, every window in the first windowset must itself be a
                // standard and all must share wrapping questions.
                if (_configInfo.AddingWindowSetStandard)
                {
                    //AdvanceParadigmPlus: the following block of checks were popups directly on the DEC asp form - they can be merged into the next block if desired
                    foreach (AWindow w in WindowGroup.WindowSets[0].Windows)
                    {
                        if (w.WhatIsTheStandardStatus() == "Custom")
                        {
                            return Resources.Strings.AllUnitsInAWindowsetStandardMustBeWindowStandards;
                        }
                    }

                    if (!BusinessLogicDEC.AllStandardsHaveSameWrapping(_configInfo.MainDataAccess, WindowGroup))
                    {
                        return Resources.Strings.AllWindowStandardsInAWindowsetStandardMustHaveTheSameWrappingQuestionsDefined;
                    }
                }

                var pageIsValid = true;
                // Custom lines are exempt from the limitation and hard stop checks below.
                var customLine = BusinessLogicDEC.HaveCustomLine(WindowGroup);
                
                // A special order notes question still marked as a finishing stop blocks
                // finishing.
                if (BusinessLogicQandA.ContextShowsSpecialOrderNotesQuestion(WindowGroup.WebContext))
                {
                    var specialOrderNotesQuestion = BusinessLogicQandA.CheckForQuestion(QuestionSections, QuestionClass.IsSpecialOrderNotes);
                    if (specialOrderNotesQuestion != null && specialOrderNotesQuestion.StopType == StopTypeEnum.FinishingStop)
                    {
                        return Resources.Strings.SpecialOrderNotesAreRequired;
                    }
                }

                if (LimitationMessages.Count > 0)
                {
                    var specialOrderQuestion = BusinessLogicQandA.CheckForSpecialOrderQuestion(QuestionSections);
                    var specialOrderWasSelected = specialOrderQuestion == null ? WindowGroup.mullWindowGroups[0].CommonDLL.CustomProcess : specialOrderQuestion.IsSpecialOrder.Value;

                    // Any limitation above data-message level makes the page invalid.
                    foreach (Limitations item in LimitationMessages)
                    {
                        if (item.LimitationLevel != LimitationLevels.DataMessage)
                        {
                            pageIsValid = false;
                        }
                    }


                    if (_configInfo.MainDataAccess.UserObject == null ||
                        !UserSecurityParser.ValidateSecurity(_configInfo.MainDataAccess.UserObject.SecurityXML, "AllowHardLimitations"))
                    {
                        //if we have any Critical Limitations but no hard limitations, inform the user that they can select the SpecialOrder radio button to resolve it or select another product
                        if (!pageIsValid && !customLine)
                        {
                            if (specialOrderQuestion == null)
                            {
                                return Resources.Strings.MustResolveHardLimitationsMessage;
                            }
                            else
                            {
                                return Resources.Strings.MustResolveHardLimitationsOrSpecialOrderMessage;
                            }
                        }
                    }

                }

                if (_configInfo.MainDataAccess.UserObject == null ||
                    !_configInfo.MainDataAccess.UserObject.ValidateSecurity("AllowHardLimitations"))
                {
                    bool isSunroomLimitation;
                    if (!customLine && BusinessLogicDEC.CheckForHardStop(WindowGroup, false, out isSunroomLimitation))
                    {
                        return Resources.Strings.HardStopNonSunroomConfigurator;
                    }
                }

                return null;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Result of the selection helpers: the full list, the chosen positions, IDs and items (all
        /// in the same order), a drawing of the choices, and whether the selection is valid, with a
        /// message when it is not.
        /// </summary>
        public class ItemSelectionResults<T>
        {
            public List<T> AvailableItems { get; set; }
            public List<int> SelectedIndexes { get; set; }
            public List<Guid> SelectedIds { get; set; }
            public List<T> SelectedItems { get; set; }
            public PrimeContainerList DrawingPrimes { get; set; }
            public bool AllowMultiSelect { get; set; }
            public bool IsSelectionValid { get; set; }
            public string InvalidSelectionMessage { get; set; }


        }

        #endregion

        #endregion

        /// <summary>
        /// Starts a new line directly from a windowset ID instead of product selection answers. It
        /// checks the brand, the windowset type and that the windowset appears in the product tree.
        /// It may answer layout questions (forcing number wide and/or defaults). Then it either
        /// finishes product selection or, when the user still has layout choices, shows a selection
        /// section for the windowset. Only a successful call is logged; each failure returns its
        /// own result code.
        /// </summary>
        public InitiateSessionFromWindowSetIDResult TryInitiateSessionFromWindowSetID(int windowSetId, int brandId,
            InitiateSessionFromWindowSetWhenToEnterConfigurationMode whenToEnterConfigurationMode, 
            bool autoDefaultLayoutQuestions,
            int? numberWide)
        {
            ThrowIfEnded();

            try
            {
                if (CurrentConfiguratorState != CurrentConfiguratorState.ProductSelectionForNewLine)
                {
                    throw new InvalidOperationException();
                }

                // The brand must be one offered for product selection.
                if (_configInfo.AllDataAccess.ProductSelectionBrands.FirstOrDefault(x => x.CurrentBrandID == brandId) == null)
                {
                    return InitiateSessionFromWindowSetIDResult.InvalidBrand;
                }

                var newWindowSet = AddFormBusinessLogic.RetrieveChosenWindowsetObject(windowSetId, brandId, WindowGroup, false, false);
                if (newWindowSet == null)
                {
                    return InitiateSessionFromWindowSetIDResult.InvalidWindowSet;
                }

                if (newWindowSet.ObjectType != WindowObjectTypes.WindowSet)
                {
                    return InitiateSessionFromWindowSetIDResult.InvalidWindowSet;
                }

                // A windowset the product tree cannot reach is refused, even if it loads.
                if (!WindowsetIsAccessibleInTree(newWindowSet))
                {
                    return InitiateSessionFromWindowSetIDResult.WindowSetNotPresentInProductTree;
                }

                // Each pass answers at most one question and then scans again, since an answer can
                // change which questions are visible; at most ten passes run. Example: three
                // unanswered visible questions with defaults take three passes, and the fourth
                // finds nothing and stops.
                const int tryAtMostThisManyTimes = 10;

                var hasNumberWide = numberWide != null;
                var intNumberWide = numberWide ?? Int32.MinValue;

                if (hasNumberWide || autoDefaultLayoutQuestions)
                {
                    var layoutQuestionIndex = 0;
                    do
                    {
                        Answer selectivnessAnswer = null;
                        Question questionToAnswer = null;

                        foreach (Question q in newWindowSet.LayoutQuestions)
                        {
                            var type = q.QuestionType;

                            if (q.Visible && !q.Locked)
                            {
                                if (type == QuestionTypes.Multichoice || type == QuestionTypes.Hardcoded)
                                {
                                    var forceTheNumberWide = hasNumberWide &&
                                        q.LayoutQuestionType == LayoutQuestionTypes.NumberWide;

                                    // A number-wide question already holding the requested value
                                    // is skipped.
                                    if (forceTheNumberWide && q.CurrentAnswer != null && q.CurrentAnswer.FloatValue == intNumberWide)
                                    {
                                        continue;
                                    }

                                    if (forceTheNumberWide || (autoDefaultLayoutQuestions && q.IsNotAnswered()))
                                    {
                                        var isForcedAnswer = false;

                                        // Among visible answers, the requested number wide wins;
                                        // otherwise the default answer. When auto-defaulting and
                                        // no default has been found yet, a non-blank answer is
                                        // kept as a fallback while the scan continues. A forced
                                        // match ends the scan. When forcing number wide, only an
                                        // exact match is used.
                                        foreach (Answer a in q.Answers)
                                        {
                                            if (a.Visible)
                                            {
                                                var doTheAnswer = false;
                                                if (forceTheNumberWide)
                                                {
                                                    if (a.FloatValue == intNumberWide)
                                                    {
                                                        doTheAnswer = isForcedAnswer = true;
                                                    }
                                                }
                                                else if (a.IsDefaultAnswer(q.DefaultAnswer, type))
                                                {
                                                    doTheAnswer = isForcedAnswer = true;
                                                }
                                                else if (selectivnessAnswer == null)
                                                {
                                                    doTheAnswer = !a.IsBlankAnswer();
                                                }

                                                if (doTheAnswer)
                                                {
                                                    selectivnessAnswer = a;
                                                }

                                                if (isForcedAnswer)
                                                {
                                                    break;
                                                }
                                            }
                                        }
                                    }

                                    if (selectivnessAnswer != null)
                                    {
                                        questionToAnswer = q;
                                        break;
                                    }
                                }
                            }
                        }

                        // No answerable question remains, so the passes stop early.
                        if (selectivnessAnswer == null)
                        {
                            break;
                        }

                        BusinessLogicLayoutQuestions.SetAnswer(questionToAnswer, selectivnessAnswer.ID, newWindowSet, AnsweredBy.Code);

                        layoutQuestionIndex++;

                    } while (layoutQuestionIndex < tryAtMostThisManyTimes);
                }

                // widthAsExpected ends true only if a number-wide question now holds the requested
                // value. layoutQuestionsAnswered becomes true when the user still has something to
                // decide. In NoUnansweredLayoutQuestions mode, that means any unlocked visible
                // question left unanswered. In NoUserChoicesForLayoutQuestions mode, it means any
                // unlocked visible choice question with more than one visible answer or no answer,
                // or any unlocked visible non-choice question.
                var widthAsExpected = false;
                var layoutQuestionsAnswered = false;
                foreach (Question q in newWindowSet.LayoutQuestions)
                {
                    if (q.Visible)
                    {
                        var type = q.QuestionType;
                        var isLayoutQuestion = type == QuestionTypes.Multichoice || type == QuestionTypes.Hardcoded;
                        if (isLayoutQuestion && hasNumberWide && q.LayoutQuestionType == LayoutQuestionTypes.NumberWide)
                        {
                            widthAsExpected = q.CurrentAnswer != null && q.CurrentAnswer.FloatValue == intNumberWide;
                        }

                        if (!q.Locked)
                        {
                            var unanswered = q.IsNotAnswered();
                            if (autoDefaultLayoutQuestions && isLayoutQuestion && unanswered)
                            {
                                // When defaults were requested, every visible, unlocked choice
                                // question must have ended up answered.
                                return InitiateSessionFromWindowSetIDResult.CouldNotAnswerAllLayoutQuestions;
                            }

                            if (whenToEnterConfigurationMode == InitiateSessionFromWindowSetWhenToEnterConfigurationMode.NoUnansweredLayoutQuestions)
                            {
                                if (unanswered)
                                {
                                    layoutQuestionsAnswered = true;
                                }
                            }
                            else if (whenToEnterConfigurationMode == InitiateSessionFromWindowSetWhenToEnterConfigurationMode.NoUserChoicesForLayoutQuestions)
                            {
                                if (isLayoutQuestion)
                                {
                                    layoutQuestionsAnswered |= q.VisibleAnswerCount() > 1 || unanswered;
                                }
                                else
                                {
                                    layoutQuestionsAnswered = true;
                                }
                            }
                        }
                    }
                }

                // A requested number wide that could not be set fails after the other checks,
                // before anything is changed.
                if (hasNumberWide && !widthAsExpected)
                {
                    return InitiateSessionFromWindowSetIDResult.CouldNotSetSpecifiedNumberWide;
                }

                //Success
                ProductSelectionWindowset = newWindowSet;
                
                // When choices remain, the session stays in product selection with a section built
                // for this windowset; otherwise the windowset is added and DEC is entered.
                if (layoutQuestionsAnswered)
                {
                    _productSelectionSection = ItemBusinessLogic.ConstructProductSelectionSectionForWindowSet(CurrentProductTree, ProductSelectionWindowset, WindowGroup,
                        _configInfo.AllDataAccess, AddFormBusinessLogic, CurrentConfiguratorState, BusinessLogicLayoutQuestions, NumericDisplayParameters);
                    RefreshQuestionsDuringProductSelection();
                }
                else
                {
                    FinishNewProductSelection(null);
                }

                if (RecordedChanges != null)
                {
                    RecordedChanges.Add(SavedState.RecordedChange.TryInitiateSessionFromWindowSetID(brandId, windowSetId, whenToEnterConfigurationMode, autoDefaultLayoutQuestions, numberWide));
                }

                // After a user-driven start, later product selections answer single choices
                // automatically again.
                _configInfo.SkipTryAnswerProductSelectionWhenNoChoice = false;

                return InitiateSessionFromWindowSetIDResult.Success;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        public AWindowset RetrieveChosenWindowsetObject(int WSID, int BrandID, AWindowGroup windowGroup,
            bool GatherWSIDOnly, bool AddingStackable)
        {
            return AddFormBusinessLogic.RetrieveChosenWindowsetObject(WSID, BrandID, windowGroup, GatherWSIDOnly, AddingStackable);
        }

        /// <summary>
        /// Walks the brand's product tree from the top along the windowset's TreeParentIDs, read
        /// from the last element to the first, requiring a category with each ID at each level.
        /// Then it checks that the category TreeParentIDs[0] lists this windowset. Example: IDs [7,
        /// 3, 1] mean root category 1, then child 3, then child 7, which must contain the
        /// windowset.
        /// </summary>
        internal bool WindowsetIsAccessibleInTree(AWindowset oWS)
        {
            var dataAccess = oWS == null ? null : oWS.DataAccess as IAppDataAccess;
            if (null == oWS || null == dataAccess)
            {
                return false;
            }
            // No parent IDs means no path to check, so the windowset counts as not reachable.
            if ((null == oWS.TreeParentIDs) || (0 == oWS.TreeParentIDs.Length))
            {
                return false;
            }
            var trim = false; //whenever the resulting product tree has to be edited for later use - this should not be needed currently because the configurator accepts the full tree.
            // A separate helper is built for the windowset's own data access, so the tree is the
            // windowset's brand tree.
            var test = new ItemBusinessLogic(new MultiBrandDataAccess(dataAccess), dataAccess.ParadigmPlusAppConfig, null);
            var productTree = test.GetProductTree(_configInfo.Token, false, false, false, CurrentProductTree.RestrictToWindowsets, false, trim, 0);
            var myPath = new ArrayList(productTree);

            // A category with no children list ends the walk as not found.
            for (var iWS = oWS.TreeParentIDs.Length - 1; iWS >= 0; iWS--)
            {
                if (null == myPath)
                {
                    return false;
                }
                NormalTreeNode targetCategory = null;
                foreach (TreeNode wnWalker in myPath)
                {
                    if (wnWalker.ID == oWS.TreeParentIDs[iWS] && wnWalker.NodeType == TreeNodeType.Category)
                    {
                        targetCategory = (NormalTreeNode)wnWalker;
                        break;
                    }
                }

                if (null == targetCategory)
                {
                    return false;
                }
                myPath = targetCategory.Children;
            }

            // Tree images are fetched for the windowset's immediate parent category and searched
            // for this windowset's ID.
            var desired = new TreeNodeData
            {
                BrandID = dataAccess.CurrentBrandID,
                ID = oWS.TreeParentIDs[0]
            };
            var productTreeInfo = ProductTreeInfo.CreateForMainConfiguratorDecMode(productTree, CurrentProductTree.RestrictToWindowsets);
            var foundIt = false;
            foreach (var wnWalker in AddFormBusinessLogic.GetProductTreeImagesForTreeNode(desired, productTreeInfo, new List<QuickCode>()))
            {
                if (ProductTreeImageType.WindowSet == wnWalker.Type
                    && ((WindowSetImages)wnWalker).WindowSetID == oWS.WSID)
                {
                    foundIt = true;
                    break;
                }
            }

            return foundIt;
        }

        /// <summary>
        /// Gets the list of answers for a question.
        /// </summary>
        /// <param name="questionInfo"></param>
        /// <param name="displayUnansweredAnswer"> If true, set selected to the unanswered
        /// tag. Unanswered tags always appear at the top.</param>
        /// <param name="includeInvisibleAnswers"></param>
        /// <param name="selectedAnswer">If DisplayUnansweredAnswer is false, this
        /// tells you which item has been selected.  Can still be null if nothing has been selected.</param>
        /// <returns></returns>
        public IEnumerable<AnswerTag> GetAnswerTagsForQuestion(QuestionInformation questionInfo,
            bool displayUnansweredAnswer, bool includeInvisibleAnswers, out AnswerTag selectedAnswer)
        {
            ThrowIfEnded();

            try
            {
                selectedAnswer = null;

                var quickcodesThatSetProperties = new List<QuickCode>();

                // The answers depend on Context, the change workflow flag, the product selection
                // section and CurrentProductTree, so the same question can list different answers
                // in different phases.
                return ConfigurationSessionHelper.GetAnswerTagsForQuestion(questionInfo, displayUnansweredAnswer, includeInvisibleAnswers, out selectedAnswer, _configInfo, Context,
                        _productSelectionIsForChangeWorkflow, _productSelectionSection, NumericDisplayParameters, CurrentProductTree, quickcodesThatSetProperties);
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// If the Quantity configurator setting is enabled, sets the Quantity.
        /// </summary>
        /// <param name="quantity"></param>
        /// <param name="errorMessage"></param>
        /// <returns></returns>
        public bool TrySetQuantity(float quantity, bool EnforceHardcodedMaxQuantity, out string errorMessage, bool alwaysAllowQuantity)
        {
            ThrowIfEnded();

            try
            {
                // alwaysAllowQuantity bypasses the visibility setting; replay and build-more pass
                // true.
                if (!alwaysAllowQuantity && !WindowGroup.ParadigmPlusAppConfig.QtyVisible)
                {
                    errorMessage = "Quantity cannot be changed as it's not supposed to be visible.";
                    return false;
                }

                if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
                {
                    errorMessage = "Invalid action during product selection.";
                    return false;
                }

                // The checks run in order, and the first failing rule sets the message: negative,
                // NaN or infinite, over 999999 when enforced, fractional, then zero. Example: -0.5
                // is reported as negative, not as fractional; 2.5 gets the whole-number message;
                // 1000000 is rejected only when EnforceHardcodedMaxQuantity is true.
                if (quantity < 0)
                {
                    errorMessage = "Quantity must be a positive number.";
                    return false;
                }

                if (float.IsNaN(quantity) || float.IsInfinity(quantity))
                {
                    errorMessage = "Quantity must be a valid number.";
                    return false;
                }

                if (EnforceHardcodedMaxQuantity && quantity > 999999)
                {
                    errorMessage = "Quantity must be less than 1000000.";
                    return false;
                }
                if ((quantity % 1) != 0)
                {
                    errorMessage = Resources.Strings.QuantityMustBeAWholeNumber;
                    return false;
                }
                 
                if (quantity == 0)
                {
                    errorMessage = "Zero quantity is not allowed. Cancel or delete the line instead.";
                    return false;
                }

                // Logged only after the value passes every check.
                if (RecordedChanges != null)
                {
                    RecordedChanges.Add(SavedState.RecordedChange.TrySetQuantity(quantity));
                }

                // The new quantity is applied and everything refreshed, including the answer
                // pricing cache.
                WindowGroup.Quantity = quantity;
                UpdateTheWorld(false, false, false, true, null, null, null);

                errorMessage = null;
                Modified = true;
                return true;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }
        public void GetProductPhotos(out DrawingSectionList ProductPhotos, out string Disclaimer)
        {
            // The out values are set before the guard, so they are assigned even when it throws.
            // Outside DEC both stay null; the disclaimer is set only when photos exist.
            ProductPhotos = null;
            Disclaimer = null;
            ThrowIfEnded();

            try
            {
                if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
                {
                    ProductPhotos = BusinessLogicDEC.GetProductPhotos(WindowGroup);

                    if ((ProductPhotos != null) && (ProductPhotos.Count > 0))
                    {
                        Disclaimer = WindowGroup.ParadigmPlusAppConfig.VisualizationText;
                    }
                }
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Cached by GetAvailableDrawingsForDEC and cleared by UpdateTheWorld, so it is rebuilt
        /// after any change.
        /// </summary>
        private DrawingSectionList _availableDrawings = null;

        /// <summary>
        /// Computes the drawings once per change and returns the cached list until the next
        /// UpdateTheWorld.
        /// </summary>
        public DrawingSectionList GetAvailableDrawingsForDEC()
        {
            ThrowIfEnded();

            try
            {
                if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
                {
                    if (null == _availableDrawings)
                    {
                        _availableDrawings = BusinessLogicDEC.GetAvailableDrawingsForDEC(WindowGroup, null, true);
                    }
                    return _availableDrawings;
                }
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }

            // Outside DEC an empty list is returned.
            return new DrawingSectionList();
        }

        public AvailableStepSetInformation GetStepsForConfiguration(AvailableStepSetInformation CurrentSteps)
        {
            ThrowIfEnded();

            try
            {
                return BusinessLogicDEC.GetStepsForConfiguration(WindowGroup, CurrentSteps, null);
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Does nothing outside DEC; pricing is shown through the supplied display function.
        /// </summary>
        public void ComputePricingForDisplayLogic(BusinessLogicDEC.ComputePricingForDisplayDisplayLogic displayFunction, object state)
        {
            if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
            {
                BusinessLogicDEC.ComputePricingForDisplayLogic(WindowGroup, WindowGroup.ParadigmPlusAppConfig, _configInfo.ConfiguratorAppObject,
                   true, displayFunction, state);
            }
        }

        /// <summary>
        /// Retrieves the unit or WG level (depending on Question constraints) windowset Ids that a question applies to during DEC mode.
        /// </summary>
        /// <param name="question"></param>
        /// <returns></returns>
        public List<Guid> GetSelectedUnitIdsForQuestion(QuestionInformation question)
        {
            // count is the number of selected windows from the last refresh, or 0 when there are
            // none.
            var count = 0;
            if (SelectedWindowIDs != null && SelectedWindowIDs.Count > 0)
            {
                count = SelectedWindowIDs.Count;
            }

            return BusinessLogicQandA.GetUnitIDsForQuestionInformation(question, WindowGroup, SelectedHorizontalMullIDs, SelectedVerticalMullIDs, count);
        }

        /// <summary>
        /// The library fills the build-more questions for the current window group into the
        /// parameters it returns.
        /// </summary>
        public BuildMoreParameters GetBuildMoreInfo()
        {
            var parameters = new BuildMoreParameters(WindowGroup);
            WindowGroup.LibraryObject.GetBuildMoreInfo(parameters);
            return parameters;
        }

        /// <summary>
        /// For each question and answer pair, finds the DEC question with the same common
        /// descriptor among the common, window and dimension classes, and applies the answer only
        /// if it differs from the current one. Stops at the first failure and returns its message;
        /// returns null when all pairs applied.
        /// </summary>
        private string ApplyBuildMoreAnswersToQuestionSections(List<Tuple<BuildMoreQuestion, BuildMoreAnswer>> questionAnswerList)
        {
            String errorOccured = null;

            foreach (var question in questionAnswerList)
            {

                var breakIt = false;
                QuestionInformation questionInfo = null;
                foreach (var section in QuestionSections)
                {
                    foreach (var questionX in section.EnumerateQuestions())
                    {
                        if (questionX.QuestionClass == QuestionClass.CommonQuestion
                         || questionX.QuestionClass == QuestionClass.WindowQuestion
                         || questionX.QuestionClass == QuestionClass.WindowCommonQuestion
                         || questionX.QuestionClass == QuestionClass.CommonDimension
                         || questionX.QuestionClass == QuestionClass.WindowDimension
                         || questionX.QuestionClass == QuestionClass.WindowCommonDimension)
                        {
                            if ((questionX.Question != null && questionX.Question.CommonDescriptor == question.Item1.CommonDescriptor) ||
                                (questionX.Dimension != null && questionX.Dimension.CommonDescriptor == question.Item1.CommonDescriptor))
                            {
                                questionInfo = questionX;
                                break;
                            }
                        }
                    }
                }

                if (questionInfo == null)
                {
                    errorOccured = string.Format(Resources.Strings.BuildMoreFailedToFindQuestion, question.Item1.DisplayName);
                    breakIt = true;
                    break;
                }

                switch (questionInfo.QuestionType)
                {
                    case QuestionTypes.Comment:
                        {
                            // For text answers both names are the same string
                            // (ValidateBuildMoreLine builds them that way), so comparing the
                            // backend name and applying the display name agree.
                            if (questionInfo.Question != null
                                    && questionInfo.Question.CurrentStringValue != question.Item2.BackendName)
                            {

                                if (questionInfo.IsLocked)
                                {
                                    errorOccured = string.Format(Resources.Strings.BuildMoreFailedToAnswerLockedQuestion, question.Item1.DisplayName);
                                    breakIt = true;
                                }
                                else
                                {
                                    breakIt = !ApplyTextAnswer(questionInfo, question.Item2.DisplayName);

                                    if (breakIt)
                                    {
                                        errorOccured = string.Format(Resources.Strings.BuildMoreFailedToApplyAnswer, question.Item1.DisplayName, question.Item2.DisplayName);
                                    }
                                }
                            }

                            break;
                        }
                    case QuestionTypes.TextBox:
                        {
                            // Numbers are compared as floats against the question's value or the
                            // dimension's value. Example: "36" against a current 36.0 applies
                            // nothing.
                            float testfloat = 0;
                            if (!float.TryParse(question.Item2.BackendName, out testfloat))
                            {
                                errorOccured = string.Format(Resources.Strings.BuildMoreFailedToAnswerLockedQuestion, question.Item1.DisplayName);
                                breakIt = true;
                            }
                            else if ((questionInfo.Question != null && questionInfo.Question.CurrentFloatValue != testfloat) ||
                                (questionInfo.Dimension != null && questionInfo.Dimension.Value != testfloat))
                            {
                                if (questionInfo.IsLocked)
                                {
                                    errorOccured = string.Format(Resources.Strings.BuildMoreFailedToAnswerLockedQuestion, question.Item1.DisplayName);
                                    breakIt = true;
                                }
                                else
                                {
                                    breakIt = !ApplyTextAnswer(questionInfo, question.Item2.DisplayName);

                                    if (breakIt)
                                    {
                                        errorOccured = string.Format(Resources.Strings.BuildMoreFailedToApplyAnswer, question.Item1.DisplayName, question.Item2.DisplayName);
                                    }
                                }
                            }

                            break;
                        }
                    default:
                        {
                            // Choice answers are matched by backend name. An answer that is
                            // already selected is left alone; a different one is applied as a user
                            // answer.
                            AnswerTag selectedAnswer = null;
                            AnswerTag appliedAnswer = null;
                            foreach (var answer in GetAnswerTagsForQuestion(questionInfo, false, false, out selectedAnswer))
                            {
                                if (answer.Answer != null && answer.Answer.BackendName == question.Item2.BackendName)
                                {
                                    appliedAnswer = answer;
                                    break;
                                }
                            }

                            if (appliedAnswer == null)
                            {
                                errorOccured = string.Format(Resources.Strings.BuildMoreFailedToApplyAnswer, question.Item1.DisplayName, question.Item2.DisplayName);
                                breakIt = true;
                            }
                            else if (!ReferenceEquals(appliedAnswer, selectedAnswer))
                            {
                                if (questionInfo.IsLocked)
                                {
                                    errorOccured = string.Format(Resources.Strings.BuildMoreFailedToAnswerLockedQuestion, question.Item1.DisplayName);
                                    breakIt = true;
                                }
                                else
                                {
                                    var resultant = ApplyMultichoiceAnswer(questionInfo, appliedAnswer, false);

                                    if (!string.IsNullOrWhiteSpace(resultant))
                                    {
                                        errorOccured = resultant;
                                        breakIt = true;
                                    }
                                }
                            }
                            break;
                        }
                }

                if (breakIt)
                {
                    break;
                }
            }

            return errorOccured;
        }

        /// <summary>
        /// Creates several copies of an unmodified edited line, one per BuildMoreLine. Pass one
        /// validates every line before anything changes, so one invalid line stops everything with
        /// no output. Pass two finishes the edited line with copy, then for each line applies its
        /// answers and quantity and finishes with copy, or with exit for the last line. Failed
        /// lines are counted, and the first message is reported together with the count.
        /// </summary>
        public string CreateLinesForBuildMore(List<BuildMoreLine> lines)
        {
            ThrowIfEnded();
            ThrowIfSubConfigurator();

            try
            {
                // Build-more only runs from an edited line the user has not changed in this
                // session.
                if (Context != ConfigurationSessionContexts.EditLine || Modified)
                {
                    return Resources.Strings.CannotBuildMoreAfterModifications;
                }

                var parameters = GetBuildMoreInfo();
                var questionAnwerLists = new List<List<Tuple<BuildMoreQuestion, BuildMoreAnswer>>>();

                #region Pass One: Build the list of answers and questions prior to touching the DECStuff


                foreach (var line in lines)
                {
                    List<Tuple<BuildMoreQuestion, BuildMoreAnswer>> questionAnswerList;
                    var validationResult = ValidateBuildMoreLine(line, parameters, out questionAnswerList);

                    if (!String.IsNullOrEmpty(validationResult))
                    {
                        return validationResult;
                    }
                    questionAnwerLists.Add(questionAnswerList);
                }

                #endregion

                // An empty list returns null without finishing anything.
                if (lines.Count == 0)
                {
                    return null;
                }

                // The edited line is finished first, and the session continues on a copy of it.
                FinishLine(FinishTypes.FinishAndCopy);

                #region Pass Two: Apply the modified answers and the quantity, and also set the Room Comment (both questions and actual WG variable)

                string errorOccured = null;
                var errorCount = 0;

                for (var i = 0; i < lines.Count; i++)
                {
                    var line = lines[i];
                    string errorOccuredInner = null;
                    errorOccuredInner = ApplyBuildMoreAnswersToQuestionSections(questionAnwerLists[i]);

                    if (string.IsNullOrEmpty(errorOccuredInner))
                    {
                        TrySetQuantity(line.Quantity, true, out errorOccuredInner, true);
                    }

                    if (string.IsNullOrEmpty(errorOccuredInner))
                    {
                        // Example: with three lines, the first two finish with copy and the third
                        // with exit, which ends the session.
                        var currentEndType = (i + 1) >= lines.Count ? FinishTypes.FinishAndExit : FinishTypes.FinishAndCopy;
                        FinishLine(currentEndType);

                        // The line just finished is the last output line item master; it gets the
                        // room comment and the BuildMore method.
                        var addedLIM = Parameters.OutputLineItemMasters[Parameters.OutputLineItemMasters.Count - 1];
                        addedLIM.SetAllRoom(line.RoomComment ?? string.Empty);
                        addedLIM.InitialConfigurationMethod = InitialConfigurationMethods.BuildMore;
                    }
                    else
                    {
                        errorCount++;
                        if (string.IsNullOrEmpty(errorOccured))
                        {
                            errorOccured = errorOccuredInner;
                        }
                    }

                }
                #endregion

                if (!string.IsNullOrEmpty(errorOccured))
                {
                    return string.Format(Resources.Strings.BuildMoreLinesFailedMessage, errorCount, errorOccured);
                }

                return null;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Maps each supplied answer to a build-more question by display type and descriptor,
        /// rejecting unknown or repeated questions and invalid answers. Then it requires every
        /// question to have an answer and sorts the pairs into the parameters' question order.
        /// Returns an empty string on success and a message otherwise. It may replace qa.Answer on
        /// the inputs.
        /// </summary>
        private string ValidateBuildMoreLine(BuildMoreLine line, BuildMoreParameters parameters, out List<Tuple<BuildMoreQuestion, BuildMoreAnswer>> questionAnswerList)
        {
            questionAnswerList = new List<Tuple<BuildMoreQuestion, BuildMoreAnswer>>();

            #region Generate Backend - Frontend answer list and verify against the parameters list.
            foreach (var qa in line.QuestionAnswers)
            {
                var question = parameters.Questions.FirstOrDefault(x => x.QuestionDisplayType == qa.QuestionDisplayType && x.CommonDescriptor == qa.CommonDescriptor);

                if (question == null)
                {
                    return string.Format(Resources.Strings.BuildMoreExtraQuestion, qa.CommonDescriptor, qa.QuestionDisplayType);
                }

                // A question supplied twice is rejected with the same message as an unknown one.
                if (questionAnswerList.Any(x => ReferenceEquals(x.Item1, question)))
                {
                    return string.Format(Resources.Strings.BuildMoreExtraQuestion, qa.CommonDescriptor, qa.QuestionDisplayType);
                }

                BuildMoreAnswer answer = null;


                if (qa.Answer == null)
                {
                    // A null answer is treated as empty text.
                    qa.Answer = string.Empty;
                }

                switch (question.QuestionDisplayType)
                {
                    case BuildMoreQuestionDisplayType.Dropdown:
                    case BuildMoreQuestionDisplayType.Radio:
                        {
                            answer = question.Answers.FirstOrDefault(x => x.BackendName == qa.Answer);
                            if (answer == null)
                            {
                                return string.Format(Resources.Strings.BuildMoreFailedToApplyAnswer, question.DisplayName, qa.Answer);
                            }
                            break;
                        }
                    case BuildMoreQuestionDisplayType.Text:
                        {
                            answer = new BuildMoreAnswer(qa.Answer, qa.Answer);
                            if (question.Required && string.IsNullOrWhiteSpace(qa.Answer))
                            {
                                return string.Format(Resources.Strings.BuildMoreMissingRequiredAnswer, question.DisplayName);
                            }
                            break;
                        }
                    case BuildMoreQuestionDisplayType.FloatText:
                        {
                            float result;
                            // Blank numeric input becomes -1, which counts as missing for required
                            // questions. Example: blank on a required question fails as missing;
                            // blank on an optional one is applied as -1; an explicit "-1" on a
                            // required question also fails.
                            if (string.IsNullOrWhiteSpace(qa.Answer))
                            {
                                qa.Answer = (-1).ToString();
                            }

                            if (!float.TryParse(qa.Answer, out result))
                            {
                                return string.Format(Resources.Strings.BuildMoreFailedToApplyAnswer, question.DisplayName, qa.Answer);
                            }

                            if (question.Required && result == -1)
                            {
                                return string.Format(Resources.Strings.BuildMoreMissingRequiredAnswer, question.DisplayName);
                            }
                            answer = new BuildMoreAnswer(qa.Answer, qa.Answer);
                            break;
                        }
                    default:
                        {
                            throw new InvalidOperationException(string.Format("Invalid question display type {0}.", question.QuestionDisplayType));
                        }
                }

                questionAnswerList.Add(new Tuple<BuildMoreQuestion, BuildMoreAnswer>(question, answer));
            }

            #endregion

            #region Verify Answers not with Backend - Frontend answer list against the parameters list - i.e. Fully complete.
            // Every question of these display types must appear in the line, whether or not it is
            // marked required.
            foreach (var question in parameters.Questions)
            {
                switch (question.QuestionDisplayType)
                {
                    case BuildMoreQuestionDisplayType.Dropdown:
                    case BuildMoreQuestionDisplayType.Radio:
                    case BuildMoreQuestionDisplayType.Text:
                    case BuildMoreQuestionDisplayType.FloatText:
                        {
                            if (!questionAnswerList.Any(x => ReferenceEquals(x.Item1, question)))
                            {
                                return string.Format(Resources.Strings.BuildMoreMissingRequiredAnswer, question.CommonDescriptor, question.QuestionDisplayType);
                            }
                            break;
                        }
                }
            }
            #endregion

            // Sorting makes the answers apply in the order the questions were listed.
            questionAnswerList.Sort((x, y) => parameters.Questions.IndexOf(x.Item1).CompareTo(parameters.Questions.IndexOf(y.Item1)));

            return string.Empty;
        }

        /// <summary>
        /// Switches to another product list tile. It drops the full product tree, loads the
        /// selections, checks permission and that the tile exists, leaves selected-unit mode, logs
        /// the change and restarts product selection in change-tile mode. Returns false with a
        /// message when the switch is not allowed or the tile is not found.
        /// </summary>
        public bool SelectNewProductListTile(ProductListSelectionParameters productListParams, out string errorMessage)
        {
            ThrowIfEnded();

            try
            {
                FullProductTree = null;
                var productListSelections = BusinessLogicProductLists.LoadProductListSelections(productListParams, Parameters.AllDataAccess);

                if (!MaySelectNewProductListTile())
                {
                    errorMessage = Resources.Strings.MayNotSwitchProducts;
                    return false;
                }

                if (productListSelections == null)
                {
                    errorMessage = Resources.Strings.ProductListTileNotFound;
                    return false;
                }

                // Unit selections are cleared through the normal method, which logs its own entry
                // and refreshes.
                if (DisplayingQandAForSelectedUnits())
                {
                    ChangeSpecifiedUnitSelectionState(Guid.Empty, SelectionChangeType.RemoveAll);
                }

                if (RecordedChanges != null)
                {
                    RecordedChanges.Add(SavedState.RecordedChange.ApplyNewProductListTile(productListParams));
                }

                _configInfo.ProductListSelections = productListSelections;

                // Restarts product selection as a tile change, which keeps the existing takeoff
                // quantity unless the line is still new.
                StartOnProductSelection(false, true);

                errorMessage = null;
                Modified = true;
                return true;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// No switching after the session ends or inside a subconfigurator. Product selection
        /// states always allow it; DEC allows it only when the window group allows the change
        /// workflow.
        /// </summary>
        public bool MaySelectNewProductListTile()
        {
            try
            {

                if (HasEnded)
                {
                    return false;
                }

                if (InSubconfigurator)
                {
                    return false;
                }

                switch (CurrentConfiguratorState)
                {
                    case CurrentConfiguratorState.ProductSelectionForNewLine:
                        return true;
                    case CurrentConfiguratorState.ProductSelectionForChange:
                        return true;
                    case CurrentConfiguratorState.DEC:
                        return BusinessLogicDEC.AllowChangeWorkflow(WindowGroup);
                    default:
                        return false;
                }
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Explicit tile selections take priority; otherwise the selections are derived from the
        /// window group.
        /// </summary>
        public ProductListSelectionParameters GetProductListSelections()
        {
            ThrowIfEnded();

            try
            {
                if (_configInfo.ProductListSelections != null)
                {
                    return _configInfo.ProductListSelections.InputParameters;
                }

                return BusinessLogicProductLists.GetCurrentSelections(WindowGroup);
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates which units the questions apply to, then refreshes questions without conflict
        /// notifications. Returns false when nothing changes: removing while in common mode, fewer
        /// than two selectable units, an unknown unit, replacing with the same set, adding only
        /// units already selected, or removing an unselected unit. Toggle is first resolved to Add
        /// or Remove.
        /// </summary>
        public bool ChangeSpecifiedUnitSelectionState(Guid unitID, SelectionChangeType changeType)
        {
            ThrowIfEnded();

            #region input validation
            if (CurrentConfiguratorState != CurrentConfiguratorState.DEC)
            {
                throw new InvalidOperationException("Cannot change unit selections during product selection.");
            }
            #endregion

            try
            {
                // Removing is meaningless when no units are selected.
                if (changeType == SelectionChangeType.Remove || changeType == SelectionChangeType.RemoveAll)
                {
                    if (DisplayingQandAForCommonOverAllUnits())
                    {
                        return false;
                    }
                }

                if (changeType == SelectionChangeType.RemoveAll)
                {
                    #region all unit removal case
                    // RemoveAll logs a placeholder index of 0; replay ignores the index for this
                    // type.
                    if (RecordedChanges != null)
                    {
                        RecordedChanges.Add(SavedState.RecordedChange.ChangeUnitSelection(0, changeType));
                    }

                    SwitchToDisplayQandAForCommonOverAllUnits();
                    #endregion all unit removal case
                }
                else
                {
                    #region other removal cases

                    // With fewer than two selectable units, selecting a subset would be the same
                    // as the whole line.
                    if (SelectableUnits.Count < 2)
                    {
                        return false;
                    }

                    int? unitIndex = null;
                    int counter = 0;
                    AWindow window = null;
                    foreach (var unitInfo in SelectableUnits)
                    {
                        if (unitInfo.ID == unitID)
                        {
                            unitIndex = counter;
                            if (!unitInfo.IsWindow)
                            {
                                break;
                            }
                            window = unitInfo.Window;
                            break;
                        }
                        counter++;
                    }

                    if (unitIndex == null)
                    {
                        return false;
                    }

                    // Toggle adds when in common mode or when the unit is not selected, and
                    // removes otherwise.
                    if (changeType == SelectionChangeType.Toggle)
                    {
                        if (DisplayingQandAForCommonOverAllUnits() || !CurrentSelectedUnits.Contains(unitID))
                        {
                            changeType = SelectionChangeType.Add;
                        }
                        else
                        {
                            changeType = SelectionChangeType.Remove;
                        }
                    }

                    // Logged after Toggle is resolved, so replay sees Add or Remove. It is also
                    // logged before the no-change checks below, so such entries replay as no-ops.
                    if (RecordedChanges != null)
                    {
                        RecordedChanges.Add(SavedState.RecordedChange.ChangeUnitSelection(unitIndex.Value, changeType));
                    }

                    var newCollection = new List<Guid> { unitID };

                    // Selecting a window also selects its sub-units when adding or replacing.
                    if (window != null)
                    {
                        if (changeType == SelectionChangeType.Replace || changeType == SelectionChangeType.Add)
                        {
                            newCollection.AddRange(BusinessLogicQandA.GetSubUnitIDs(window));
                        }
                    }

                    if (changeType == SelectionChangeType.Replace)
                    {
                        // Example: current {W, S1} and new {W, S1} have equal counts and the same
                        // members, so no change is made.
                        if (DisplayingQandAForSelectedUnits() && CurrentSelectedUnits.Count == newCollection.Count)
                        {
                            //Make sure they selected something different - otherwise ignore request
                            var match = true;
                            foreach (var x in CurrentSelectedUnits)
                            {
                                if (!newCollection.Contains(x))
                                {
                                    match = false;
                                    break;
                                }
                            }

                            if (match)
                            {
                                return false;
                            }
                        }
                        CurrentSelectedUnits = newCollection;
                    }
                    else if (changeType == SelectionChangeType.Add)
                    {
                        // Adding from common mode starts a selection made only of the new units.
                        if (DisplayingQandAForCommonOverAllUnits())
                        {
                            CurrentSelectedUnits = newCollection;
                        }
                        else
                        {
                            var changed = false;
                            foreach (var x in newCollection)
                            {
                                if (!CurrentSelectedUnits.Contains(x))
                                {
                                    changed = true;
                                    CurrentSelectedUnits.Add(x);
                                }
                            }

                            if (!changed)
                            {
                                return false;
                            }
                        }
                    }
                    else if (changeType == SelectionChangeType.Remove)
                    {
                        if (CurrentSelectedUnits.Contains(unitID))
                        {
                            CurrentSelectedUnits.Remove(unitID);
                            SwitchToDisplayQandAForCommonOverAllUnitsIfThereAreNoSelectedUnitsRemaining();
                        }
                        else
                        {
                            return false;
                        }
                    }
                    else
                    {
                        throw new InvalidOperationException();
                    }

                    #endregion other removal cases
                }

                // Unit selection changes never raise conflict notifications.
                RefreshAllQuestions(true);

                return true;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        /// <summary>
        /// Filters the product selection section in place, removing answers the user should not be
        /// able to pick.
        /// </summary>
        private void FilterProductSelectionSection()
        {
            var quickcodesThatSetProperties = new List<QuickCode>();
            ConfigurationSessionHelper.FilterProductSelectionSection(_configInfo, Context, _productSelectionIsForChangeWorkflow, 
                CurrentConfiguratorState, _productSelectionSection, NumericDisplayParameters, CurrentProductTree, quickcodesThatSetProperties);
        }

        /// <summary>
        /// Fills the drawing with the latest primitives, but only in DEC.
        /// </summary>
        public void GetLatestPrimes(DCDrawing dcd)
        {
            ThrowIfEnded();

            try
            {
                if (CurrentConfiguratorState == CurrentConfiguratorState.DEC)
                {
                    BusinessLogicDEC.GetLatestPrimes(dcd, _configInfo.WindowGroup);
                }
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        #region new user facing things

        /// <summary>
        /// Depends on the user and the configurator settings only.
        /// </summary>
        public bool IsCustomerPricingEnabled
        {
            get { return BusinessLogicDEC.IsCustomerPricingEnabled(_configInfo.User, _configInfo.ConfiguratorAppConfig); }
        }

        /// <summary>
        /// Snapshot of the window group and a cloned data access used by customer and predictive
        /// pricing. UpdateTheWorld clears the snapshot, and it is taken again only when customer
        /// pricing is enabled; the data access clone is replaced each time it is refreshed.
        /// </summary>
        private WindowGroupCloneSnapshot _currentWindowGroupCloneSnapshot = null;
        private IAppDataAccess _dataAccessClone = null;
        private CommonLibrary.Quotation.clsQuotation _customerPriceWorkerQuote = null;

        /// <summary>
        /// Last computed customer price. It starts empty, is set to null by ResetForNextLine, and
        /// is filled by CalculateCustomerPrice.
        /// </summary>
        public CustomerPricingOutput CustomerPrice;

        /// <summary>
        /// The snapshot is taken only when missing, but the data access is cloned again on every
        /// call.
        /// </summary>
        private void RefreshWindowGroupCloneSnapshot()
        {
            if (_currentWindowGroupCloneSnapshot == null)
            {
                _currentWindowGroupCloneSnapshot = WindowGroup.GetSnapshotForClone();
            }

            _dataAccessClone = (IAppDataAccess)((ICloneable)WindowGroup.DataAccess).Clone();
        }

        /// <summary>
        /// Outside DEC, or without customer pricing, the price is marked as to be determined.
        /// Otherwise it is computed from the snapshot, reusing the worker quote across calls
        /// through the ref argument.
        /// </summary>
        public CustomerPricingOutput CalculateCustomerPrice()
        {
            ThrowIfEnded();

            try
            {
                if (CurrentConfiguratorState != CurrentConfiguratorState.DEC || IsCustomerPricingEnabled == false)
                {
                    CustomerPrice = new CustomerPricingOutput { IsTBDPrice = true };
                }
                else
                {
                    CustomerPrice = BusinessLogicDEC.CalculateCustomerPrice(_configInfo, null, ref _customerPriceWorkerQuote, _dataAccessClone, _currentWindowGroupCloneSnapshot);
                }

                return CustomerPrice;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        public bool IsPredictivePricingEnabled
        {
            get { return CustomerPricingBusinessLogic.IsPredictivePricingEnabled(_configInfo.User, _configInfo.ConfiguratorAppConfig); }
        }

        private CommonLibrary.Quotation.clsQuotation _answerPredictionWorkerQuote = null;

        /// <summary>
        /// Estimates pricing for a prospective answer from the snapshot of the last refresh, so the
        /// answer itself has not been applied. Only the section containing the question is passed;
        /// when none contains it, an empty section is used. Conflict prediction runs only when both
        /// conflict settings are on.
        /// </summary>
        public AnswerPricing CalculatePredictivePricing(QuestionInformation answeredQuestion, AnswerTag selectedAnswerTag)
        {
            ThrowIfEnded();

            try
            {
                AnswerPricing retVal;
                var tempQAList = new QuestionSectionInformation();

                // Outside DEC, or without predictive pricing, the result is marked not valid.
                if (CurrentConfiguratorState == CurrentConfiguratorState.DEC && IsPredictivePricingEnabled)
                {
                    foreach (var sec in QuestionSections)
                    {
                        if (sec.SubQuestions != null && sec.SubQuestions.Count > 0 && sec.SubQuestions.Contains(answeredQuestion))
                        {
                            tempQAList = sec;
                            break;
                        }
                    }

                    var enablePricing = IsPredictivePricingEnabled;
                    var enableConflict = (_configInfo.ConfiguratorAppConfig.ShowConflictNotificationMessages
                                          && _configInfo.ConfiguratorAppConfig.PredictConflictNotificationMessages);

                    var parameters = new AnswerPredictionParameters
                    {
                        CurrentAnswerPricing = CustomerPrice,
                        AnswerList = new List<AnswerTag>(),
                        Question = answeredQuestion,
                        QuestionSection = tempQAList,
                        TipToTipDimensions = new DimensionList(),
                        WindowGroupSnapShot = _currentWindowGroupCloneSnapshot,
                        DataAccess = _dataAccessClone,
                        DoCustomerPricingDifferences = enablePricing,
                        DoQADifferences = enableConflict,
                        AnswerTag = selectedAnswerTag,
                        DoDrawingPreview = false,
                        DoMinMaxPreview = false
                    };

                    CustomerPricingBusinessLogic.CalculatePredictivePricing(null, parameters, _configInfo, NumericDisplayParameters, 
                        ref _answerPredictionWorkerQuote, out retVal);
                }
                else
                {
                    retVal = new AnswerPricing { PricingValid = false };
                }

                return retVal;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }
        }

        public bool EndSessionForLogging()
        {
            ThrowIfEnded();

            var aok = false;
            try
            {
                var blah = new[] { "Hello", "World" };
                blah[4] = "For testing";
                aok = true;
            }
            catch (Exception ex)
            {
                HandleException(ex);
                throw;
            }


            return aok;
        }

        /// <summary>
        /// Returns null unless the session is in DEC, the user may view the BOM and the window
        /// group has windows.
        /// </summary>
        public string GenerateBOMXml()
        {
            string retVal = null;
            ThrowIfEnded();

            if ((CurrentConfiguratorState == CurrentConfiguratorState.DEC) && MayViewBOM() && (WindowGroup != null) && (WindowGroup.WindowCount() > 0))
            {
                retVal = BusinessLogicDEC.GetMultiBOMXML(WindowGroup);
            }

            return retVal;
        }

        /// <summary>
        /// During product selection, the brand of the windowset being built is used when there is
        /// one; otherwise the window group's brand, or null when there is no window group or data
        /// access.
        /// </summary>
        public int? BrandID
        {
            get
            {
                switch (CurrentConfiguratorState)
                {
                    case CurrentConfiguratorState.ProductSelectionForNewLine:
                    case CurrentConfiguratorState.ProductSelectionForMulledUnit:
                    case CurrentConfiguratorState.ProductSelectionForChange:
                        if (ProductSelectionWindowset != null)
                        {
                            return ProductSelectionWindowset.DataAccess.CurrentBrandID;
                        }
                        break;

                    default:
                        break;
                }

                return WindowGroup?.DataAccess?.CurrentBrandID;
            }
        }


        /// <summary>
        /// Looks up the display name of BrandID in the configured brands; null when either is
        /// missing or no brand matches.
        /// </summary>
        public string BrandDisplayName
        {
            get
            {
                var brandID = BrandID;

                if (WindowGroup?.ParadigmPlusAppConfig?.Brands != null && brandID.HasValue)
                {
                    return WindowGroup.ParadigmPlusAppConfig.Brands.FirstOrDefault(b => b.BrandID == brandID.Value)?.DisplayName;
                }

                return null;
            }
        }

        /// <summary>
        /// Only available in DEC, and only the first windowset's name is returned.
        /// </summary>
        public string WindowSetName
        {
            get
            {
                if (CurrentConfiguratorState == CurrentConfiguratorState.DEC
                    && WindowGroup != null
                    && WindowGroup.WindowSets.Count > 0)
                {
                    return WindowGroup.WindowSets[0].Name;
                }

                return null;
            }
        }

        /// <summary>
        /// True if the user is authenticated and has permissions to view the BOM, false otherwise.
        /// </summary>
        /// <returns></returns>
        public bool MayViewBOM()
        {
            // Requires a user who has ViewBOM and does not have HideBOMInWindowConfigurator; no
            // user means false.
            var retVal = (true);

            if ((_configInfo.MainDataAccess.UserObject == null) || (false == _configInfo.MainDataAccess.UserObject.ValidateSecurity("ViewBOM")) || (_configInfo.MainDataAccess.UserObject.ValidateSecurity("HideBOMInWindowConfigurator")))
            {
                retVal = (false);
            }
            return retVal;
        }

        #endregion new user facing things

        #endregion
    }
}
