/*
 * Builds the question sections the configuration session shows in DEC mode for the selected units.
 * GenerateDECModeQandA first gathers one section of line questions: the group's dimensions, then
 * the layout questions and dimensions of each selected window set. It then adds one section per
 * question group name found on the selected windows. WindowQuestion merges the same question
 * across every selected window holding it and may split it into breakout sub questions, one per
 * window. NewQuestionInformation fills each entry, with the brand and wrapping index shared from
 * the parameters.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The questions the configuration session (WeltaRia.BusinessLogic) shows in DEC mode.</summary>
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// The sections of questions for the selected units: first the group's dimensions, the
        /// selected window sets' layout questions and dimensions, then one section for each
        /// question group of the selected windows with the visible questions they hold. A question
        /// that several windows hold is one common question; when its answers differ and a
        /// breakout is asked for (and not overruled by forcing it common) it holds one breakout
        /// question a window.
        /// </summary>
        public static List<QuestionSectionInformation> GenerateDECModeQandA(GenerateDecModeQandAParams parameters)
        {
            var windowGroup = parameters.WindowGroup;
            // With no data access every question is tagged with brand 0.
            var brandID = windowGroup.DataAccess == null ? 0 : windowGroup.DataAccess.CurrentBrandID;
            var sections = new List<QuestionSectionInformation>();
            var windowIDs = parameters.SelectedWindows.Cast<AWindow>().Select(w => w.ID).ToList();

            var lineQuestions = new List<QuestionInformation>();
            // In selected unit mode the group's own dimensions are left out and only window set
            // questions remain in the line section.
            if (!parameters.InSelectedUnitMode)
            {
                foreach (Dimension dimension in windowGroup.Dimensions.Where(d => d.Visible))
                {
                    lineQuestions.Add(NewQuestionInformation(QuestionClass.CommonDimension, null, dimension, dimension.DimensionID, brandID, windowIDs, parameters));
                }
            }

            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                if (!parameters.SelectedWindowSetIDs.Contains(windowset.ID))
                {
                    continue;
                }

                // Only the set's units whose IDs are among the selected windows are kept, so the
                // set's questions point at those windows alone; a set with none of them still adds
                // its questions, with an empty unit list.
                var setWindowIDs = EnumerateThroughUnits(windowset, true).Select(w => w.ID).Where(windowIDs.Contains).ToList();
                foreach (Question question in windowset.LayoutQuestions.Where(q => q.Visible))
                {
                    lineQuestions.Add(NewQuestionInformation(QuestionClass.LayoutQuestion, question, null, question.QuestionID, brandID, setWindowIDs, parameters));
                }

                foreach (Dimension dimension in windowset.Dimensions.Where(d => d.Visible))
                {
                    lineQuestions.Add(NewQuestionInformation(QuestionClass.WindowDimension, null, dimension, dimension.DimensionID, brandID, setWindowIDs, parameters));
                }
            }

            // With no line questions no empty section is added, so the first section may be a
            // question group.
            if (lineQuestions.Count > 0)
            {
                sections.Add(new QuestionSectionInformation { SubQuestions = lineQuestions });
            }

            // Group names already shown are skipped, so each group name yields at most one
            // section, placed where a selected window first shows it; WindowQuestion still reads
            // that group on every selected window.
            var shownGroups = new List<string>();
            foreach (AWindow window in parameters.SelectedWindows)
            {
                foreach (QuestionGroup group in window.QuestionGroups)
                {
                    if (shownGroups.Contains(group.BackendName))
                    {
                        continue;
                    }

                    shownGroups.Add(group.BackendName);
                    var questions = new List<QuestionInformation>();
                    foreach (Question question in group.Questions.Where(q => q.Visible))
                    {
                        // A backend name repeated within one group is shown once, with its first
                        // visible question.
                        if (questions.Exists(q => q.Question.BackendName == question.BackendName))
                        {
                            continue;
                        }

                        questions.Add(WindowQuestion(question, group.BackendName, brandID, parameters));
                    }

                    if (questions.Count > 0)
                    {
                        sections.Add(new QuestionSectionInformation { SubQuestions = questions });
                    }
                }
            }

            return sections;
        }

        /// <summary>The question as the selected windows holding it show it, with a breakout a window where asked for and answers differ.</summary>
        private static QuestionInformation WindowQuestion(Question question, string groupName, int brandID, GenerateDecModeQandAParams parameters)
        {
            // Holders are the selected windows whose group of this name has a visible question of
            // this backend name; the code treats a null from either lookup as absent.
            var holders = new List<KeyValuePair<AWindow, Question>>();
            foreach (AWindow window in parameters.SelectedWindows)
            {
                var group = window.QuestionGroups[groupName];
                var held = group == null ? null : group.Questions[question.BackendName];
                if (held != null && held.Visible)
                {
                    holders.Add(new KeyValuePair<AWindow, Question>(window, held));
                }
            }

            var ids = holders.Select(h => h.Key.ID).ToList();
            // One holder gives a plain window question; two or more, say three windows, give one
            // common question carrying all three window IDs.
            var questionClass = holders.Count > 1 ? QuestionClass.WindowCommonQuestion : QuestionClass.WindowQuestion;
            var info = NewQuestionInformation(questionClass, question, null, question.QuestionID, brandID, ids, parameters);

            // Each holder is compared with the first, so one window that differs from it is enough
            // to mark the question as differing.
            var differs = holders.Skip(1).Any(h => !SameAnswer(holders[0].Value, h.Value));
            // A breakout needs differing answers and the ID in the force-differs list, and is
            // cancelled by the force-common list; a null list counts as not holding the ID.
            var breakout = differs && Contains(parameters.ForceDiffersBreakoutsForQuestions, info.UniqueIdentifier) &&
                !Contains(parameters.ForceCommonQuestions, info.UniqueIdentifier);
            if (breakout)
            {
                info.SubQuestions = new List<QuestionInformation>();
                foreach (var holder in holders)
                {
                    var sub = NewQuestionInformation(QuestionClass.WindowQuestion, holder.Value, null, holder.Value.QuestionID, brandID,
                        new List<Guid> { holder.Key.ID }, parameters);
                    sub.IsDiffersBreakoutQuestion = true;
                    // Breakouts are numbered 0, 1, 2 in holder order, which follows the order of
                    // the selected windows.
                    sub.DiffersBreakoutIndex = info.SubQuestions.Count;
                    VisualIndicator indicator;
                    if (parameters.WindowVisualIndicators != null && parameters.WindowVisualIndicators.TryGetValue(holder.Key, out indicator))
                    {
                        // With a visual indicator, say "A", a breakout's text becomes "A: "
                        // followed by the question's text.
                        sub.QuestionText = indicator.Indicator + ": " + sub.QuestionText;
                        sub.DiffersVisualIndicator = indicator.Indicator;
                    }

                    info.SubQuestions.Add(sub);
                }
            }

            return info;
        }

        private static bool SameAnswer(Question first, Question other)
        {
            // Answer backend name, float value and string value must all match; two unanswered
            // questions compare equal on the answer.
            return (first.CurrentAnswer == null ? null : first.CurrentAnswer.BackendName) == (other.CurrentAnswer == null ? null : other.CurrentAnswer.BackendName)
                && first.CurrentFloatValue == other.CurrentFloatValue && first.CurrentStringValue == other.CurrentStringValue;
        }

        private static bool Contains(List<Guid> ids, Guid id)
        {
            return ids != null && ids.Contains(id);
        }

        private static QuestionInformation NewQuestionInformation(QuestionClass questionClass, Question question, Dimension dimension, Guid id,
            int brandID, List<Guid> unitIDs, GenerateDecModeQandAParams parameters)
        {
            // A dimension, when given, supplies the text and type; otherwise the question does, so
            // callers pass at least one of them, as every call here does.
            var shown = (Question)dimension ?? question;
            // A negative wrapping index in the parameters means no wrapping and is stored as null.
            return new QuestionInformation
            {
                QuestionClass = questionClass,
                Question = question,
                Dimension = dimension,
                UniqueIdentifier = id,
                QuestionText = shown.DisplayName,
                QuestionType = shown.QuestionType,
                BrandID = brandID,
                UnitIDs = unitIDs,
                WrappingIndex = parameters.WrappingIndex >= 0 ? parameters.WrappingIndex : (int?)null,
            };
        }
    }
}
