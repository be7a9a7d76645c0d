/*
 * Applies a list of named global changes to a window group's questions in three passes: the
 * windows' ordinary questions, their grille questions, and the wrapping questions on each mulled
 * group's common object. The window pass leaves out questions whose names are among the window's
 * grille names, and the grille pass takes only those. All three passes go through one shared Apply
 * step, which raises two ref flags; recalculationRequired becomes the caller's madeAnyChanges.
 * With doSideEffects false the matching still runs and the flags are still set, but no answer is
 * tracked on any owner.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.BusinessLogic
{
    /// <summary>What applying global changes to a window group came to.</summary>
    public class GlobalChangesWindowGroupResult
    {
        /// <summary>
        /// True once all three passes have run; left false when the group or the change list is
        /// null.
        /// </summary>
        public bool Success { get; set; }

        /// <summary>True when the changes chose another product, so a new group stands for the line.</summary>
        public bool ProductChanged { get; set; }
    }

    /// <summary>
    /// Applies global changes (or preferences) to a window group's questions: the window questions
    /// whose question group is ordered within a range, the grille questions and the wrapping
    /// questions. A change answers a question of its name whose answer it replaces (or that is
    /// unanswered, when it says so); invisible questions take part only when the app config says so.
    /// Without side effects the questions a change would answer are found but left as they are.
    /// </summary>
    public static class BusinessLogicGlobalChanges
    {
        public static GlobalChangesWindowGroupResult ApplyGlobalChangesToWindowGroup(AWindowGroup windowGroup, StopTypeEnum unansweredStopType,
            GlobalChangeList globalChanges, bool doSideEffects, List<Guid> lineIDs, bool allLines, out bool wasSuccessful, out bool madeAnyChanges,
            GlobalChangesResultInfoList results, string unit, bool ignoreLimitations, bool applyToInvisibleQandA, out AWindowGroup newWindowGroup)
        {
            // Starting from null makes the overload below compare against null, so ProductChanged
            // here means a new group was produced at all.
            newWindowGroup = null;
            // Delegates with AnsweredBy.GlobalChanges and no data access, application objects or
            // product item.
            return ApplyGlobalChangesToWindowGroup(windowGroup, unansweredStopType, globalChanges, doSideEffects, lineIDs, allLines, out wasSuccessful,
                out madeAnyChanges, results, unit, ignoreLimitations, applyToInvisibleQandA, ref newWindowGroup, AnsweredBy.GlobalChanges, null, null, null, null);
        }

        public static GlobalChangesWindowGroupResult ApplyGlobalChangesToWindowGroup(AWindowGroup windowGroup, StopTypeEnum unansweredStopType,
            GlobalChangeList globalChanges, bool doSideEffects, List<Guid> lineIDs, bool allLines, out bool wasSuccessful, out bool madeAnyChanges,
            GlobalChangesResultInfoList results, string unit, bool ignoreLimitations, bool applyToInvisibleQandA, ref AWindowGroup newWindowGroup,
            AnsweredBy answeredBy, MultiBrandDataAccess dataAccess, clsApplicationObject applicationObject, ConfiguratorAppObject configAppObject, int? productItemID)
        {
            // The out values are reset first so an early return reports no success and no change.
            wasSuccessful = false;
            madeAnyChanges = false;
            if (windowGroup == null || globalChanges == null)
            {
                // A default result has Success and ProductChanged both false.
                return new GlobalChangesWindowGroupResult();
            }

            bool recalculationRequired = false, foundVisibleQuestions = false;
            // Keeps the group passed in by ref, so a group the caller already holds does not count
            // as a product change.
            var windowGroupBefore = newWindowGroup;
            // The int.MinValue to int.MaxValue range takes the question groups of every order
            // except one ordered exactly int.MaxValue, since the upper bound is exclusive.
            ApplyGlobalChangesToWindowQuestions(windowGroup, globalChanges, null, true, true, true, ref recalculationRequired, ref foundVisibleQuestions,
                results, doSideEffects, int.MinValue, int.MaxValue, unit, applyToInvisibleQandA, ref newWindowGroup, answeredBy);
            // Grille questions are answered after the window questions and before the wrapping
            // questions, all sharing the same two flags.
            ApplyGlobalChangesToGrilles(windowGroup, globalChanges, null, true, true, ref recalculationRequired, ref foundVisibleQuestions,
                results, doSideEffects, unit, applyToInvisibleQandA, answeredBy);
            ApplyGlobalChangesToWrappingQuestions(windowGroup, globalChanges, null, true, true, true, ref recalculationRequired, ref foundVisibleQuestions,
                results, doSideEffects, unit, applyToInvisibleQandA, ref newWindowGroup, answeredBy);

            // This reflects matches, not tracked answers: a dry run with doSideEffects false still
            // reports true when any question would change.
            madeAnyChanges = recalculationRequired;
            wasSuccessful = true;
            // ProductChanged is true only when the ref group ends non-null and is not the same
            // object as on entry.
            return new GlobalChangesWindowGroupResult { Success = true, ProductChanged = newWindowGroup != null && newWindowGroup != windowGroupBefore };
        }

        /// <summary>The window questions (not grille questions) of the question groups ordered from minOrder up to, not including, maxOrder.</summary>
        public static void ApplyGlobalChangesToWindowQuestions(AWindowGroup windowGroup, GlobalChangeList globalChanges, List<int> wrappingDefinitionIDList,
            bool applyToWindowGroupQuestions, bool applyToAssemblyQuestions, bool isBetterGood, ref bool recalculationRequired, ref bool foundVisibleQuestions,
            GlobalChangesResultInfoList results, bool doSideEffects, int minOrder, int maxOrder, string unit, bool applyToInvisibleQandA,
            ref AWindowGroup windowGroupAfterRecalculation, AnsweredBy answeredBy = AnsweredBy.GlobalChanges)
        {
            foreach (var window in Windows(windowGroup))
            {
                var grilleNames = GrilleNames(window);
                // A window without question groups contributes no questions. For example, minOrder
                // 10 and maxOrder 20 take groups ordered 10 to 19.
                var questions = window.QuestionGroups == null ? Enumerable.Empty<Question>()
                    : window.QuestionGroups.Where(g => (g.GroupOrder >= minOrder || minOrder == int.MinValue) && g.GroupOrder < maxOrder)
                        .SelectMany(g => g.Questions).Where(q => !grilleNames.Contains(q.BackendName));
                // Each window owns its questions, so any tracked change is reported to that
                // window.
                Apply(window, questions, globalChanges, doSideEffects, applyToInvisibleQandA, answeredBy, ref recalculationRequired, ref foundVisibleQuestions);
            }
        }

        /// <summary>The windows' questions that stand for their grille questions.</summary>
        public static void ApplyGlobalChangesToGrilles(AWindowGroup windowGroup, GlobalChangeList globalChanges, List<int> wrappingDefinitionIDList,
            bool applyToGlobalQuestions, bool applyToGrilleQuestions, ref bool recalculationRequired, ref bool foundVisibleQuestions,
            GlobalChangesResultInfoList results, bool doSideEffects, string unit, bool applyToInvisibleQandA, AnsweredBy answeredBy = AnsweredBy.GlobalChanges)
        {
            foreach (var window in Windows(windowGroup))
            {
                var grilleNames = GrilleNames(window);
                // The complement of the window pass: only questions named as grilles.
                var questions = BusinessLogicDEC.Questions(window).Where(q => grilleNames.Contains(q.BackendName));
                Apply(window, questions, globalChanges, doSideEffects, applyToInvisibleQandA, answeredBy, ref recalculationRequired, ref foundVisibleQuestions);
            }
        }

        /// <summary>The wrapping questions of the group's mulled units.</summary>
        public static void ApplyGlobalChangesToWrappingQuestions(AWindowGroup windowGroup, GlobalChangeList globalChanges, List<int> wrappingDefinitionIDList,
            bool applyToWindowGroupQuestions, bool applyToWrappingQuestions, bool isBetterGood, ref bool recalculationRequired, ref bool foundVisibleQuestions,
            GlobalChangesResultInfoList results, bool doSideEffects, string unit, bool applyToInvisibleQandA, ref AWindowGroup windowGroupAfterRecalculation,
            AnsweredBy answeredBy = AnsweredBy.GlobalChanges)
        {
            if (windowGroup == null)
            {
                return;
            }

            // Mulled groups without a common object, or whose common object has no wrapping
            // question groups, are passed over.
            foreach (var common in windowGroup.mullWindowGroups.Select(m => m.CommonDLL).Where(c => c != null && c.WrappingQuestionGroups != null))
            {
                // Here the common object, not a window, is the owner that tracks the change.
                Apply(common, common.WrappingQuestionGroups.SelectMany(g => g.Questions), globalChanges, doSideEffects, applyToInvisibleQandA, answeredBy,
                    ref recalculationRequired, ref foundVisibleQuestions);
            }
        }

        private static IEnumerable<AWindow> Windows(AWindowGroup windowGroup)
        {
            return windowGroup == null ? Enumerable.Empty<AWindow>() : windowGroup.GetAllWindows().Cast<AWindow>();
        }

        private static HashSet<string> GrilleNames(AWindow window)
        {
            // Names are kept trimmed and compared ignoring case; grille questions with a null name
            // are skipped.
            var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            if (window.GrilleQuestionGroup != null && window.GrilleQuestionGroup.GrilleQuestions != null)
            {
                names.UnionWith(window.GrilleQuestionGroup.GrilleQuestions.Where(g => g.BackendName != null).Select(g => g.BackendName.Trim()));
            }

            return names;
        }

        private static void Apply(AVSAObject owner, IEnumerable<Question> questions, GlobalChangeList globalChanges, bool doSideEffects,
            bool applyToInvisibleQandA, AnsweredBy answeredBy, ref bool recalculationRequired, ref bool foundVisibleQuestions)
        {
            if (globalChanges == null)
            {
                return;
            }

            // The lazy query is evaluated once up front, so changes tracked during the loop do not
            // alter which questions are visited.
            foreach (var question in questions.ToList())
            {
                // Invisible questions are skipped unless the caller opts in.
                if (!question.Visible && !applyToInvisibleQandA)
                {
                    continue;
                }

                // A change applies to a question of the same name, trimmed and ignoring case; a
                // change or question with a null name never matches.
                foreach (var change in globalChanges.Where(c => c.Name != null && question.BackendName != null
                    && string.Equals(c.Name.Trim(), question.BackendName.Trim(), StringComparison.OrdinalIgnoreCase)))
                {
                    // A question counts as unanswered when marked UnAnswered, or when it has
                    // neither an answer nor a text value.
                    var unanswered = question.AnsweredBy == AnsweredBy.UnAnswered || (question.CurrentAnswer == null && string.IsNullOrEmpty(question.CurrentStringValue));
                    // An answered question matches when its answer's backend name is among
                    // MatchValues; a question holding only text has no answer to match and is left
                    // alone. For example, an answer named WHITE matches MatchValues WHITE and TAN.
                    var matches = unanswered ? change.MatchUnanswered
                        : change.MatchValues != null && question.CurrentAnswer != null && change.MatchValues.Contains(question.CurrentAnswer.BackendName);
                    // ReplacementValue is used when the question offers an answer of that backend
                    // name or when no fallback is given; otherwise ReplacementAnswerValue. For
                    // example, ReplacementValue BRONZE on a question without BRONZE, with fallback
                    // DARK, yields DARK.
                    var value = question.Answers.Any(a => a.BackendName == change.ReplacementValue) || string.IsNullOrEmpty(change.ReplacementAnswerValue)
                        ? change.ReplacementValue : change.ReplacementAnswerValue;
                    // A change that does not fit, or has nothing to set, lets the next change of
                    // the same name be tried.
                    if (!matches || string.IsNullOrEmpty(value))
                    {
                        continue;
                    }

                    // Only visible questions raise this flag; the or keeps a true from an earlier
                    // question.
                    foundVisibleQuestions |= question.Visible;
                    // Set even without side effects, so a dry run can report what would change.
                    recalculationRequired = true;
                    if (doSideEffects)
                    {
                        owner.TrackQuestionChange(question, value, answeredBy);
                    }

                    // The first change that fits wins; later changes of the same name are not
                    // tried on this question.
                    break;
                }
            }
        }
    }
}
