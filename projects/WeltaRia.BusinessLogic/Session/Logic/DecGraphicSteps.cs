using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    // Members WeltaRia.DECGraphic.Steps's DEC graphic steps call on the business logic and the session's types.

    /// <summary>The cultures of the thread that starts background work, for the worker thread to take.</summary>
    public class ThreadCultureParameters
    {
        public CultureInfo ThreadCulture { get; set; }
        public CultureInfo ThreadUICulture { get; set; }
    }

    public static partial class ConfigurationSessionHelper
    {
        /// <summary>The worker thread formats and reads resources as the thread that started it.</summary>
        public static void SetWorkerThreadCultureInfo(ThreadCultureParameters parameters)
        {
            if (parameters == null)
            {
                return;
            }

            Thread.CurrentThread.CurrentCulture = parameters.ThreadCulture ?? Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentUICulture = parameters.ThreadUICulture ?? Thread.CurrentThread.CurrentUICulture;
        }
    }

    public partial class BusinessLogicQandA
    {
        /// <summary>The IDs of the group's units (its windows, sub units included) and of its mulls.</summary>
        public static List<Guid> GetUnitAndMullIDs(AWindowGroup windowGroup)
        {
            return GetSelectableUnits(windowGroup, null, true).Select(u => u.ID).ToList();
        }
    }

    public partial class BusinessLogicDEC
    {
        /// <summary>How the group's units are mulled: the group's own mulling workflow (the user and debug mode change nothing).</summary>
        /// <summary>
        /// The mulling actions of the DEC steps (their mulling options dialog's): a new unit mulled
        /// on, a copy of a unit synced to it, a copy of one window when a unit holds several, and a
        /// whole copy of a unit.
        /// </summary>
        private static List<MullingActions> DetermineDecStepsMullingActions(AWindowGroup windowGroup)
        {
            var actions = new List<MullingActions> { MullingActions.MullItAll, MullingActions.SyncAndMullWindowSetToThis };
            if (windowGroup.WindowSets.Any(ws => ws.Windows.Count > 1))
            {
                actions.Add(MullingActions.MullAndCopySingleUnit);
            }

            actions.Add(MullingActions.MullAndCopyWindowSetWhole);
            return actions;
        }

        public static MullingWorkflows GetMullingWorkflow(AWindowGroup windowGroup, ZALDETIA.User.clsUser user, bool debug)
        {
            return windowGroup.MullingWorkflow;
        }
    }

    public static partial class StepHelper
    {
        /// <summary>The first question with a hard stop, in step order, and its step; null when none.</summary>
        public static QuestionInformation FindFirstQuestionWithHardStop(StepSetInformation steps, out StepInformation step)
        {
            step = null;
            if (steps == null)
            {
                return null;
            }

            foreach (var candidate in steps.Steps)
            {
                var question = candidate.Questions.FirstOrDefault(q => q.StopType == StopTypeEnum.e_HardStop);
                if (question != null)
                {
                    step = candidate;
                    return new QuestionInformation { Question = question, QuestionText = question.BackendName };
                }
            }

            return null;
        }
    }

    public partial class StepInformation
    {
        /// <summary>The name the step is shown under.</summary>
        public string DisplayName { get { return Name; } }
    }

    public partial class SideBySideStackingParams
    {
        /// <summary>Whether the user chooses how many units wide before the stacking type.</summary>
        public bool ChooseNumberWideBeforeStackingType { get; set; }
    }

    public partial class QuestionInformation
    {
        /// <summary>Whether the question is broken out into one question a unit.</summary>
        public bool HasDiffersBreakoutQuestions { get { return SubQuestions != null && SubQuestions.Count > 0; } }

        /// <summary>On a breakout question: the marker of the unit it is for.</summary>
        public string DiffersVisualIndicator { get; set; }
    }

    public partial class AnswerTag
    {
        /// <summary>The info link shown for the answer: the product image's, which overrides the answer's own.</summary>
        public string InfoLinkURLRespectingOverrides
        {
            get
            {
                var image = ProductTreeImage as IInfoLinkEntity;
                if (image != null && !string.IsNullOrEmpty(image.InfoLinkURL))
                {
                    return image.InfoLinkURL;
                }

                return Answer == null ? null : Answer.InfoLinkURL;
            }
        }

        public bool InfoLinkDefinedRespectingOverrides()
        {
            return !string.IsNullOrEmpty(InfoLinkURLRespectingOverrides);
        }
    }

    public partial class MultiBrandDataAccess
    {
        /// <summary>The brand of the first data access that offers products; 0 when none does.</summary>
        public int FirstProductSelectionBrandID
        {
            get
            {
                var first = ProductSelectionBrands.FirstOrDefault();
                return first == null ? 0 : first.CurrentBrandID;
            }
        }
    }

    public partial class ConfigurationSessionParameters
    {
        /// <summary>Whether the configurator runs in debug mode (the main data access's).</summary>
        public bool Debug { get { return MainDataAccess.DebugMode; } }
    }

    public partial class AnswerPredictionParameters
    {
        /// <summary>The units (window IDs) the answers are priced for.</summary>
        public List<Guid> SelectedImageIDs { get; set; }
    }
}
