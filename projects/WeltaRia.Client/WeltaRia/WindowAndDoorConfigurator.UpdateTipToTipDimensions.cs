using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Brands;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace WeltaRia
{
    /// <summary>
    /// This contains the main interface for configuring window and door products
    /// </summary>
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, IConfiguratorNoDomain
    {
        #region Attributes
        static string m_oLockObject = "locker";
        static Dictionary<string, PKDLLInfoByVersionList> m_alDataCachedByBrandAndPKVersion = new Dictionary<string, PKDLLInfoByVersionList>(); //this cache will just stay around until we change the brand and PKs    
        #endregion Attributes

        /// <summary>
        /// Builds one tip-to-tip question per visible textbox dimension of the window set. Each is
        /// a clone with its answers removed and its display name prefixed by the tip-to-tip type
        /// name, for example "&lt;type name&gt; Width". The window set's own dimensions are left
        /// unchanged.
        /// </summary>
        private DimensionList UpdateTipToTipDimensions(AWindowset windowSet, TipToTipTypes tipToTipType, bool displayOnly)
        {
            DimensionList displayName = new DimensionList();
            DimensionList listToFill = new DimensionList();

            foreach (Dimension dim in windowSet.Dimensions)
            {
                if (dim.Visible == true && dim.QuestionType == QuestionTypes.textbox)
                {
                    displayName.Add(dim);
                }
            }

            // Cloning keeps the prefixed names and cleared answers off the window set's
            // dimensions; only the copies in listToFill carry them.
            foreach (Dimension dim in displayName)
            {
                Dimension temp1 = (Dimension)dim.Clone();
                temp1.QuestionType = QuestionTypes.textbox;
                temp1.Answers.Clear();
                temp1.DisplayName = windowSet.ParadigmPlusAppConfig.TipToTipTypesWrapper.GetName(tipToTipType) + " " + temp1.DisplayName;
                // Display-only copies are locked and have their DimensionID replaced, so they do
                // not keep the source dimension's ID.
                if (displayOnly == true)
                {
                    temp1.DimensionID = Guid.NewGuid();
                    temp1.Locked = true;
                }
                listToFill.Add(temp1);
            }

            if (windowgroup != null)
            {
                // Both lists are passed, the visible originals and their copies, built in the same
                // order by the two loops above.
                windowSet.ParentWindowGroup.mullWindowGroups[0].CommonDLL.GetTipToTipFromFrame(displayName, listToFill, tipToTipType, windowSet);
            }

            foreach (Dimension dim in listToFill)
            {
                WindowSetQuestionTag tempTag = new WindowSetQuestionTag();
                if (displayOnly == true)
                {
                    tempTag.eType = WindowSetQuestionEnum.TipToTipDistanceUpdateTextboxDropdown;
                }
                else
                {
                    tempTag.eType = WindowSetQuestionEnum.TipToTipDimension;
                }
                tempTag.oD = dim;
                tempTag.oWS = windowSet;
            }
            return listToFill;
        }

        /// <summary>
        /// The UI nav tree uses this to stuff an answer in a windowset question.
        /// </summary>
        /// <param name="windowSetDim"></param>
        /// <param name="windowSetDimType"></param>
        /// <param name="answer"></param>
        public void SelectWindowSetDimension(Dimension windowSetDim, String windowSetDimType, object answer)
        {
            // windowSetDimType is matched to a WindowSetQuestionEnum name ignoring case. An
            // unknown name throws ArgumentException before anything is changed.
            WindowSetQuestionEnum eType = (WindowSetQuestionEnum)Enum.Parse(typeof(WindowSetQuestionEnum), windowSetDimType, true);

            WindowsetPropChangedParams oParam;

            // Dropdown and checkbox answers must be an Answer object, or the cast throws. Every
            // other case, including a null dimension, sends the answer as text, and a null answer
            // stays null.
            if (windowSetDim != null && (windowSetDim.QuestionType == QuestionTypes.dropdown || windowSetDim.QuestionType == QuestionTypes.checkbox))
            {
                PropChangedAnswer oAnswer = new PropChangedAnswer((Answer)answer);
                // Always targets the first window set of the current group.
                oParam = new WindowsetPropChangedParams(windowSetDim, oAnswer, eType, Windowgroup.WindowSets[0], Windowgroup, false, Windowgroup.WindowSets[0].TipToTipDimensions);
            }
            else
            {
                oParam = new WindowsetPropChangedParams(windowSetDim, new PropChangedAnswer(((answer != null) ? answer.ToString() : null)), eType, Windowgroup.WindowSets[0], Windowgroup, false, Windowgroup.WindowSets[0].TipToTipDimensions);
            }

            // A tip-to-tip answer is given a newly generated tip-to-tip list in place of the one
            // stored on the window set.
            if (eType == WindowSetQuestionEnum.TipToTipDimension)
            {
                oParam.TipToTipDimensions = GenerateTipToTipDimensions(Windowgroup.WindowSets[0]);
            }

            // The backend measurement type is given as both display and backend type, so the
            // answer is read in backend units.
            BusinessLogicQandA.WindowsetPropChanged(oParam, new NumericDisplayParameters(NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.FractionTolerance), AnsweredBy.Default);
        }

        /// <summary>
        /// This actually sets an answer in a wrapping question
        /// </summary>
        /// <param name="wrapQuestion"></param>
        /// <param name="answer"></param>
        public void SelectWrappingAnswer(int indexMullWG, Question wrapQuestion, object answer)
        {
            // Text and numeric answers must arrive as strings. Dropdown and checkbox answers must
            // be an Answer, and only its ID is passed on. Any other question type is ignored
            // without error.
            BusinessLogicWrapping oBizLogic = new BusinessLogicWrapping(m_ConfigAppObject);

            switch (wrapQuestion.QuestionType)
            {
                case QuestionTypes.textbox: //window numeric question or text box question
                case QuestionTypes.Numeric_Answers_With_Text_Input:  //window numeric question or text box question
                    oBizLogic.SetAnswer(Windowgroup, indexMullWG, wrapQuestion, (string)answer, false, NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.BackendMeasurementType);
                    break;
                case QuestionTypes.dropdown:
                case QuestionTypes.checkbox:  //Special checkboxes require answerId 
                    oBizLogic.SetAnswer(windowgroup, indexMullWG, wrapQuestion, ((Answer)answer).ID);
                    break;
                default:
                    break;
            }
        }


        /// <summary>
        /// This pulls the business logic out of the configurator.  It's used for web apps that need their own configurator object.
        /// </summary>
        /// <param name="DisplayMeasurementType"></param>
        /// <param name="DataAccessDictionary"></param>
        /// <param name="AddFormBusinessLogic"></param>
        /// <param name="BusinessLogicDEC"></param>
        /// <param name="BusinessLogicLayoutQuestions"></param>
        /// <param name="NumDisplayParams"></param>
        /// <param name="BusinessLogicWrapping"></param>
        /// <param name="ItemBusinessLogic"></param>
        public void GetWebConfigurationBusinessLogicObjects(ManufacturerMeasurementTypes DisplayMeasurementType,
            out MultiBrandDataAccess DataAccessDictionary, out AddFormBusinessLogic AddFormBusinessLogic, out BusinessLogicDEC BusinessLogicDEC,
            out BusinessLogicLayoutQuestions BusinessLogicLayoutQuestions, out NumericDisplayParameters NumDisplayParams,
            out BusinessLogicWrapping BusinessLogicWrapping, out ItemBusinessLogic ItemBusinessLogic)
        {
            // Each call builds new objects. AddFormBusinessLogic and ItemBusinessLogic share the
            // one MultiBrandDataAccess made here.
            DataAccessDictionary = new MultiBrandDataAccess(oDA);
            AddFormBusinessLogic = new AddFormBusinessLogic(DataAccessDictionary, m_ConfigAppObject, true);
            BusinessLogicDEC = new BusinessLogicDEC(m_ConfigAppObject, true);
            BusinessLogicLayoutQuestions = new BusinessLogicLayoutQuestions(m_ConfigAppObject, true);
            // Numbers are converted between the caller's display type and the backend type of the
            // data access.
            NumDisplayParams = new NumericDisplayParameters(DisplayMeasurementType, oDA.BackendMeasurementType, NumericDisplayParameters.FractionTolerance);
            BusinessLogicWrapping = new BusinessLogicWrapping(m_ConfigAppObject, true);
            ItemBusinessLogic = new ItemBusinessLogic(DataAccessDictionary, oDA.ParadigmPlusAppConfig);
        }

        /// <summary>
        /// This pulls the LogicImp.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowGroup() out of the 
        /// WindowAndDoorConfigurator. It is for web apps that need to call the configurator object.
        /// </summary>
        /// <returns>
        /// True if apply global changes succeeds; otherwise false. 
        /// Testing wasSuccessful is the important part, the return value is just a convenience.
        /// </returns>
        public bool ApplyGlobalChangesToCurrentWindowGroup(StopTypeEnum UnansweredStopType, GlobalChangeList GlobalChanges, bool DoSideEffects, List<Guid> liIDs, bool AllLines, out bool wasSuccessful, out bool madeAnyChanges, GlobalChangesResultInfoList Results, string Unit, bool ignoreLimitations)
        {
            AWindowGroup newWindowGroup = null;

            // Whether invisible questions and answers take part comes from the group's app config,
            // not from the caller.
            return BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowGroup(Windowgroup, UnansweredStopType, GlobalChanges, DoSideEffects, liIDs, AllLines, out wasSuccessful, out madeAnyChanges, Results, Unit, ignoreLimitations, Windowgroup.ParadigmPlusAppConfig.ApplyGlobalChangesToInvisibleQandA, out newWindowGroup).Success;
        }

        #region Inner Classes
        /// <summary>
        /// Class to store AB Test.
        /// </summary>
        private class ABTestStateForDataAccess
        {
            #region Properties
            /// <summary>
            /// Get - The AQuERy Broker.
            /// </summary>
            public ConfiguratorDataBroker Broker { get; private set; }

            /// <summary>
            /// Get - The AB Testing Evaluator.
            /// </summary>
            public ABTestEvaluator Evaluator { get; private set; }
            #endregion Properties

            #region Public
            /// <summary>
            /// Basic Constructor.
            /// </summary>
            /// <param name="broker">AQuERY Broker for this state.</param>
            /// <param name="evaluator">ABTest evaluator for this state.</param>
            public ABTestStateForDataAccess(ConfiguratorDataBroker broker, ABTestEvaluator evaluator)
            {
                //Paramater validation.
                if (broker == null)
                {
                    throw new ArgumentNullException("broker");
                }

                if (evaluator == null)
                {
                    throw new ArgumentNullException("evaluator");
                }

                // Both parts are checked above and set only here, so a state never holds a null
                // broker or evaluator.
                this.Broker = broker;
                this.Evaluator = evaluator;
            }
            #endregion Public
        }

        // These next 5 classes are those required for FormClosingEvent Bug 226372                                                               
        internal class ExternDll
        {//Native methods holding class constants.
            public const string User32 = "User32.dll";
            public const string Kernel32 = "Kernel32.dll";

            public ExternDll()
            {
            }
        }

        internal class SafeNativeMethods
        { //needed by WinFormHelpers class

            [DllImport(ExternDll.Kernel32, ExactSpelling = true, CharSet = CharSet.Auto)]
            public static extern int GetCurrentThreadId();
        }

        internal class UnsafeNativeMethods
        {  //needed by WinFormHelpers class
            [DllImport(ExternDll.User32, ExactSpelling = true, CharSet = CharSet.Auto)]
            public static extern bool EnumThreadWindows(int dwThreadId, NativeMethods.EnumThreadWindowsCallback lpfn, HandleRef lParam);

            [DllImport(ExternDll.User32, ExactSpelling = true, CharSet = CharSet.Auto)]
            public static extern bool IsWindow(HandleRef hWnd);
        }

        internal class NativeMethods
        {
            public NativeMethods() { }

            /// <summary>
            /// Passed as lParam to EnumThreadWindows; the callback ignores it.
            /// </summary>
            public static HandleRef NullHandleRef = new HandleRef(null, IntPtr.Zero);

            public delegate bool EnumThreadWindowsCallback(IntPtr hWnd, IntPtr lParam); //must be public to work
        }

        internal class WinFormsHelper
        {

            /// <summary>
            /// Returning true keeps the enumeration going, so every window of the thread is
            /// visited. Handles with no managed Control are skipped.
            /// </summary>
            static bool Callback(IntPtr hWnd, IntPtr lparam)
            {
                Control ctrl = Control.FromHandle(hWnd);

                if (null != ctrl)
                {
                    ctrl.Dispose();
                }
                return true;
            }

            /// <summary>
            /// Only top-level windows owned by the calling thread are enumerated, so this has to
            /// run on the thread that created the forms to be disposed. EnumThreadWindows returns
            /// only after the last callback, so the inline delegate stays alive for the whole
            /// enumeration.
            /// </summary>
            public static void Cleanup()
            {
                // Mono has no kernel32/user32 thread window enumeration: there the open forms this thread made are disposed.
                if (Environment.OSVersion.Platform != PlatformID.Win32NT)
                {
                    foreach (Form form in new List<Form>(System.Linq.Enumerable.Cast<Form>(Application.OpenForms)))
                        if (!form.InvokeRequired) form.Dispose();
                    return;
                }
                UnsafeNativeMethods.EnumThreadWindows(
                    SafeNativeMethods.GetCurrentThreadId(),
                    new NativeMethods.EnumThreadWindowsCallback(Callback),
                    NativeMethods.NullHandleRef
                );
            }
        }

        #endregion Inner Classes
    }
}
