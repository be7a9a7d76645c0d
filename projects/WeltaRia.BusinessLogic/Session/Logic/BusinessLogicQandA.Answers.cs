using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.PerformanceData;
using WeltaRia.CommonQAManagement;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The Q&amp;A logic the configuration session (WeltaRia.BusinessLogic) calls to apply a typed or chosen answer
    /// and to list the units the user can select.
    /// </summary>
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// Applies a typed answer (a number or text) to the question or dimension shown: a group
        /// tip-to-tip dimension through the tip-to-tip change, any other dimension or question on
        /// every window that holds it. doOutput is set when something changed.
        /// </summary>
        public static void ApplyTextNonProductSelectionAnswer(QuestionInformation question, string answerText, ref bool doOutput,
            ref bool resetGrilleTruncation, ref TimedInfoOperation performanceType, ref string targetDimension, DimensionList tipToTipDimensions,
            AWindowGroup windowGroup, NumericDisplayParameters numericDisplayParameters, List<Guid> forceDiffersBreakoutsForQuestions,
            BusinessLogicWrapping businessLogicWrapping, int wrappingIndex, ref bool clearAnswerDisplayCache, AnsweredBy answeredBy,
            List<Guid> forceCommonQuestions)
        {
            WindowList windows;
            List<Guid> windowIDs;
            GetWindowsForQuestion(question, windowGroup, out windows, out windowIDs);

            var changed = false;
            if (question.Dimension != null)
            {
                targetDimension = question.Dimension.BackendName;
                changed = tipToTipDimensions != null && tipToTipDimensions.Contains(question.Dimension)
                    ? OnTipToTipDimensionChange(answerText, question.Dimension, windowGroup, tipToTipDimensions, numericDisplayParameters, answeredBy)
                    : ApplyDimensionToWS(windowGroup, question.Dimension, windows, windowIDs, -1, answerText, numericDisplayParameters, answeredBy);
            }
            else if (question.Question != null)
            {
                if (question.QuestionClass == QuestionClass.WindowGrillePatternQuestion || question.QuestionClass == QuestionClass.CommonGrillePatternQuestion)
                {
                    changed = ApplyGrillePatternQuestionToWS(windowGroup, question.Question, windows, windowIDs, -1, answerText, numericDisplayParameters, answeredBy);
                    resetGrilleTruncation = resetGrilleTruncation || changed;
                }
                else
                {
                    changed = ApplyQuestionToWS(windowGroup, null, question.Question, windows, -1, answerText, numericDisplayParameters, answeredBy);
                }
            }

            if (changed)
            {
                doOutput = true;
                clearAnswerDisplayCache = true;
                performanceType = TimedInfoOperation.OnQuestionAnswered;
            }
        }

        /// <summary>
        /// Applies a chosen answer to the question or dimension shown, on every window that holds
        /// it (a group dimension on the group, a grille app question through the windows' grille
        /// apps). doOutput is set when
        /// something changed; a dimension's change asks for the window sets to be refreshed.
        /// </summary>
        public static void ApplyMultiChoiceNonProductSelectionAnswer(QuestionInformation question, AnswerTag sourceAnswer, ref bool doOutput,
            ref bool resetGrilleTruncation, ref bool sendWindowSetRefreshMessage, ref TimedInfoOperation performanceType, ref string targetDimension,
            DimensionList tipToTipDimensions, AWindowGroup windowGroup, NumericDisplayParameters numericDisplayParameters,
            List<Guid> forceDiffersBreakoutsForQuestions, BusinessLogicWrapping businessLogicWrapping, int wrappingIndex, AnsweredBy answeredBy,
            List<Guid> forceCommonQuestions)
        {
            if (sourceAnswer == null || sourceAnswer.Answer == null)
            {
                return;
            }

            WindowList windows;
            List<Guid> windowIDs;
            GetWindowsForQuestion(question, windowGroup, out windows, out windowIDs);

            var answerID = sourceAnswer.Answer.ID;
            var changed = false;
            if (question.Dimension != null)
            {
                targetDimension = question.Dimension.BackendName;
                changed = question.QuestionClass == QuestionClass.CommonDimension
                    ? new Applicator(windowGroup).ApplyDimensionToWindowList(question.Dimension, answerID, windows, null, answeredBy)
                    : ApplyDimensionToWS(windowGroup, question.Dimension, windows, windowIDs, -1, answerID, answeredBy);
                sendWindowSetRefreshMessage = sendWindowSetRefreshMessage || changed;
            }
            else if (question.Question != null)
            {
                if (IsGrilleAppQuestion(question.Question, windows))
                {
                    changed = ApplyGrilleAppQuestionToWS(windowGroup, question.Question, windows, windowIDs, -1, answerID, answeredBy);
                    resetGrilleTruncation = resetGrilleTruncation || changed;
                }
                else
                {
                    changed = ApplyQuestionToWS(windowGroup, null, question.Question, windows, -1, answerID, answeredBy);
                }
            }

            if (changed)
            {
                doOutput = true;
                performanceType = TimedInfoOperation.OnQuestionAnswered;
            }
        }

        /// <summary>The group dimensions of the shown sections that are entered tip to tip (the group's common dimensions).</summary>
        public static DimensionList GetTipToTipDimensionListForCurrentQuestion(List<QuestionSectionInformation> sections, QuestionInformation question)
        {
            var dimensions = new DimensionList();
            if (sections == null)
            {
                return dimensions;
            }

            foreach (var shown in QuestionSectionInformation.EnumerateQuestions(sections))
            {
                if (shown.QuestionClass == QuestionClass.CommonDimension && shown.Dimension != null)
                {
                    dimensions.Add(shown.Dimension);
                }
            }

            return dimensions;
        }

        /// <summary>The brand of the answered question: its own, else that of the answer's question.</summary>
        public static int GetAnswerBrandID(QuestionInformation question, AnswerTag answer)
        {
            return question != null ? question.BrandID : 0;
        }

        /// <summary>
        /// The units the user can select: every window and sub unit of the group's window sets
        /// (only the selected ones when a selection is given), and, when asked, the mulls.
        /// </summary>
        public static List<SelectableUnitInformation> GetSelectableUnits(AWindowGroup windowGroup, List<Guid> selectedUnits, bool includeMulls)
        {
            var units = new List<SelectableUnitInformation>();
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (var window in EnumerateThroughUnits(windowset, true))
                {
                    if (selectedUnits == null || selectedUnits.Contains(window.ID))
                    {
                        units.Add(new SelectableUnitInformation { ID = window.ID, IsWindow = true, Window = window });
                    }
                }
            }

            if (includeMulls)
            {
                foreach (var mull in AllMulls(windowGroup))
                {
                    if (selectedUnits == null || selectedUnits.Contains(mull.MullID))
                    {
                        units.Add(new SelectableUnitInformation { ID = mull.MullID });
                    }
                }
            }

            return units;
        }

        /// <summary>
        /// The marker each unit shows: a window's and a mull's own marker where the product gives
        /// one, else the next letter (windows) or number (mulls), which is a default marker; a
        /// window set shows the markers of its windows.
        /// </summary>
        public static void DetermineVisualIndicators(out Dictionary<Guid, VisualIndicator> mullIndicators,
            out Dictionary<AWindow, VisualIndicator> windowIndicators, out Dictionary<AWindowset, VisualIndicator> windowsetIndicators,
            List<SelectableUnitInformation> selectableUnits)
        {
            mullIndicators = new Dictionary<Guid, VisualIndicator>();
            windowIndicators = new Dictionary<AWindow, VisualIndicator>();
            windowsetIndicators = new Dictionary<AWindowset, VisualIndicator>();

            var letter = 0;
            var number = 0;
            foreach (var unit in selectableUnits)
            {
                if (unit.IsWindow)
                {
                    var own = unit.Window.VisualIndicator;
                    var indicator = string.IsNullOrEmpty(own) ? new VisualIndicator(LetterFor(letter), true) : new VisualIndicator(own);
                    letter++;
                    windowIndicators[unit.Window] = indicator;

                    var windowset = unit.Window.ParentWindowset;
                    if (windowset != null)
                    {
                        VisualIndicator setIndicator;
                        if (windowsetIndicators.TryGetValue(windowset, out setIndicator))
                        {
                            setIndicator.Indicator += indicator.Indicator;
                        }
                        else
                        {
                            windowsetIndicators[windowset] = new VisualIndicator(indicator.Indicator, indicator.IsDefault);
                        }
                    }
                }
                else
                {
                    number++;
                    mullIndicators[unit.ID] = new VisualIndicator(number.ToString(), true);
                }
            }
        }

        private static string LetterFor(int index)
        {
            var text = string.Empty;
            do
            {
                text = (char)('A' + index % 26) + text;
                index = index / 26 - 1;
            } while (index >= 0);

            return text;
        }

        /// <summary>
        /// Selects the new sub units of a window that was selected before the change (a sub unit
        /// the change added belongs to it).
        /// </summary>
        public static void AddNewSubUnitsAsSelectedIfChildrenOfPreviouslyFullySelectedUnits(List<SelectableUnitInformation> beforeUnits,
            List<SelectableUnitInformation> afterUnits, List<Guid> currentSelectedUnits)
        {
            var before = new HashSet<Guid>(beforeUnits.Select(x => x.ID));
            foreach (var unit in beforeUnits.Where(x => x.IsWindow && currentSelectedUnits.Contains(x.ID)))
            {
                foreach (var subUnitID in GetSubUnitIDs(unit.Window))
                {
                    if (!before.Contains(subUnitID) && afterUnits.Exists(x => x.ID == subUnitID) && !currentSelectedUnits.Contains(subUnitID))
                    {
                        currentSelectedUnits.Add(subUnitID);
                    }
                }
            }
        }

        /// <summary>Whether every question of the section has an answer (a chosen answer, or a typed value).</summary>
        public static bool AllQuestionsInSectionAnswered(QuestionSectionInformation section)
        {
            foreach (var question in QuestionSectionInformation.EnumerateQuestions(new[] { section }))
            {
                if (question.Question != null && question.Question.QuestionType == QuestionTypes.Answer && question.Question.CurrentAnswer == null)
                {
                    return false;
                }

                if (question.Dimension != null && question.Dimension.QuestionType == QuestionTypes.Answer && question.Dimension.CurrentAnswer == null)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>The IDs of the units a question is shown for: those it was generated for, else the windows that hold it, or the selected mulls for a mull question.</summary>
        public static List<Guid> GetUnitIDsForQuestionInformation(QuestionInformation question, AWindowGroup windowGroup,
            List<Guid> selectedHorizontalMullIDs, List<Guid> selectedVerticalMullIDs, int count)
        {
            if (question.ExtensibleMullQuestion != null)
            {
                var mullIDs = new List<Guid>();
                mullIDs.AddRange(selectedVerticalMullIDs ?? new List<Guid>());
                mullIDs.AddRange(selectedHorizontalMullIDs ?? new List<Guid>());
                return mullIDs;
            }

            if (question.UnitIDs != null)
            {
                return question.UnitIDs;
            }

            WindowList windows;
            List<Guid> windowIDs;
            GetWindowsForQuestion(question, windowGroup, out windows, out windowIDs);
            return windowIDs;
        }

        /// <summary>
        /// Product selection in DEC mode changes the product of the one selected window set; that
        /// is not done in a subconfigurator. The change link is offered on the same terms.
        /// </summary>
        public static void DetermineIfChangeWorkflowPermitted(AWindowGroup windowGroup, AWindowset selectedWindowset, bool inSubconfigurator,
            bool selectedQandAForUnits, out bool productSelectionIsForChangeWorkflow, out bool showChangeWorkflowLink)
        {
            productSelectionIsForChangeWorkflow = selectedWindowset != null && !inSubconfigurator;
            showChangeWorkflowLink = productSelectionIsForChangeWorkflow;
        }

        /// <summary>The windows of the group (sub units included) the question is shown for that hold it (by backend name).</summary>
        private static void GetWindowsForQuestion(QuestionInformation question, AWindowGroup windowGroup, out WindowList windows, out List<Guid> windowIDs)
        {
            windows = new WindowList();
            windowIDs = new List<Guid>();
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (var window in EnumerateThroughUnits(windowset, true))
                {
                    if (question.UnitIDs != null && !question.UnitIDs.Contains(window.ID))
                    {
                        continue;
                    }

                    var holds = question.Dimension != null
                        ? window.Dimensions != null && window.Dimensions[question.Dimension.BackendName] != null
                          || windowset.Dimensions[question.Dimension.BackendName] != null
                        : question.Question != null && (window.QuestionGroups.FindQuestion(question.Question.BackendName) != null
                          || IsGrilleAppQuestion(question.Question, new WindowList { window }));
                    if (holds)
                    {
                        windows.Add(window);
                        windowIDs.Add(window.ID);
                    }
                }
            }
        }

        private static bool IsGrilleAppQuestion(Question question, WindowList windows)
        {
            foreach (AWindow window in windows)
            {
                if (window.Grilleapp != null && window.Grilleapp.Questions.Cast<Question>().Any(q => q.DisplayName == question.DisplayName))
                {
                    return true;
                }
            }

            return false;
        }

        private static IEnumerable<Mull> AllMulls(AWindowGroup windowGroup)
        {
            foreach (Mull mull in windowGroup.mulls)
            {
                yield return mull;
            }

            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (Mull mull in windowset.mulls)
                {
                    yield return mull;
                }
            }
        }
    }
}
