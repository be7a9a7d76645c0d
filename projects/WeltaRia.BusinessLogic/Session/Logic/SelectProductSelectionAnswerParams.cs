/*
 * Carries one product selection answer and the session state around it into
 * ItemBusinessLogic.SelectProductSelectionAnswer, and carries that method's outcome back. The
 * method reads the section, the answered index, the source answer and the current window set from
 * the parameters. It edits the section in place and returns the chosen window set, with the index
 * of the next unanswered question, in the result.
 */
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>A product selection answer the session hands its item business logic, with the session's state around it.</summary>
    public class SelectProductSelectionAnswerParams
    {
        public SelectProductSelectionAnswerParams(AddFormBusinessLogic addFormBusinessLogic, MultiBrandDataAccess allDataAccess, bool showNomenclatureOptions,
            CurrentConfiguratorState currentConfiguratorState, ProductTreeInfo currentProductTree, int questionIndex, QuestionInformation question,
            BusinessLogicLayoutQuestions businessLogicLayoutQuestions, NumericDisplayParameters numericDisplayParameters,
            bool productSelectionIsForChangeWorkflow, QuestionSectionInformation _productSelectionSection, AWindowset productSelectionWindowset,
            bool autoAdvance, AnswerTag sourceAnswer, string answerText, AWindowset selectedWindowset, AWindowGroup windowGroup)
        {
            AddFormBusinessLogic = addFormBusinessLogic;
            AllDataAccess = allDataAccess;
            ShowNomenclatureOptions = showNomenclatureOptions;
            CurrentConfiguratorState = currentConfiguratorState;
            CurrentProductTree = currentProductTree;
            // When a tree node or a window set is chosen, SelectProductSelectionAnswer removes the
            // section's questions after this index, so the index must be below the section's
            // question count. For example, index 2 in a section of five drops the questions at 3
            // and 4.
            QuestionIndex = questionIndex;
            Question = question;
            BusinessLogicLayoutQuestions = businessLogicLayoutQuestions;
            NumericDisplayParameters = numericDisplayParameters;
            ProductSelectionIsForChangeWorkflow = productSelectionIsForChangeWorkflow;
            // The section object is shared, not copied: answering removes and appends its
            // questions, and the caller sees those edits.
            ProductSelectionSection = _productSelectionSection;
            ProductSelectionWindowset = productSelectionWindowset;
            AutoAdvance = autoAdvance;
            SourceAnswer = sourceAnswer;
            AnswerText = answerText;
            SelectedWindowset = selectedWindowset;
            WindowGroup = windowGroup;
            // Answers are restored unless a caller sets this to false after construction.
            RestoreProductSelectionAnswers = true;
        }

        public AddFormBusinessLogic AddFormBusinessLogic { get; private set; }
        public MultiBrandDataAccess AllDataAccess { get; private set; }
        public bool ShowNomenclatureOptions { get; private set; }
        public CurrentConfiguratorState CurrentConfiguratorState { get; private set; }
        public ProductTreeInfo CurrentProductTree { get; private set; }
        /// <summary>The answered question's place in the product selection section.</summary>
        public int QuestionIndex { get; private set; }
        public QuestionInformation Question { get; private set; }
        public BusinessLogicLayoutQuestions BusinessLogicLayoutQuestions { get; private set; }
        public NumericDisplayParameters NumericDisplayParameters { get; private set; }
        public bool ProductSelectionIsForChangeWorkflow { get; private set; }
        public QuestionSectionInformation ProductSelectionSection { get; private set; }
        /// <summary>The window set chosen so far; null before one is.</summary>
        public AWindowset ProductSelectionWindowset { get; private set; }
        public bool AutoAdvance { get; set; }
        public AnswerTag SourceAnswer { get; private set; }
        public string AnswerText { get; private set; }
        public AWindowset SelectedWindowset { get; private set; }
        public AWindowGroup WindowGroup { get; private set; }

        /// <summary>
        /// This and the properties below are not set by the constructor, so they hold null or false
        /// until assigned.
        /// </summary>
        public ProductSelectionPartDataParams PartDataParams { get; set; }
        public List<UnitTakeoffData> TakeoffData { get; set; }
        public AWindowGroup AssessmentWindowGroup { get; set; }
        public bool RestoreProductSelectionAnswers { get; set; }
        public UserConfigurationChangeManager UserConfigurationChanges { get; set; }
        public bool ChangeWorkflowIsForClearAnswers { get; set; }
        public SideBySideStackingParams SideBySideParams { get; set; }
        public ProductListSelections ProductListSelections { get; set; }
        public bool UsingProductList { get; set; }
    }

    /// <summary>What applying a product selection answer leaves: the window set chosen and the question to ask next (-1: none).</summary>
    public class SelectProductSelectionAnswerResult
    {
        /// <summary>
        /// After a window set answer this is the newly loaded window set, and after a plain tree
        /// node answer it is null. Otherwise it is the window set that was passed in.
        /// </summary>
        public AWindowset ProductSelectionWindowset { get; set; }
        /// <summary>
        /// Example: a tree node answered at index 1 of three questions drops the question at 2 and
        /// appends the node's pick list question. That question's Question is null, so this becomes
        /// 2.
        /// </summary>
        public int NewQuestionIndex { get; set; }
        /// <summary>Whether the line defaults are applied to the chosen unit; null leaves it to the session.</summary>
        public bool? ApplyLineDefaults { get; set; }
    }
}
