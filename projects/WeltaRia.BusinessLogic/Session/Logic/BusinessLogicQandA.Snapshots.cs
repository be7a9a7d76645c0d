using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The session's conflict tracking: the answers before and after a change, and what changed without the user.</summary>
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// The answers of every window's shown questions and every window set's layout questions,
        /// but for the question being answered (the user changes that one). The caches only spare
        /// the session work; every question is read from the group itself.
        /// </summary>
        public static List<QASnapshot> BuildSnapshots(AWindowGroup windowGroup, List<QASnapshot> questionSnapshot,
            Dictionary<int, Guid> windowGroupTipToTipDimensionIDs, Dictionary<Guid, Dictionary<int, Guid>> windowSetStaticPropIDs,
            NumericDisplayParameters numericDisplayParameters, Dictionary<Guid, Dictionary<Guid, Guid>> windowSetDimensionCache,
            List<Guid> forceDiffersBreakoutsForQuestions, Dictionary<int, Guid> horizontalMullExtensibleQuestionsCache,
            Dictionary<int, Guid> verticalMullExtensibleQuestionsCache, Dictionary<Guid, Dictionary<Guid, Guid>> wrappingQuestionCache,
            Dictionary<Guid, Dictionary<Guid, Guid>> wrappingCategoryCache)
        {
            var snapshots = new List<QASnapshot>();
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (Question question in windowset.LayoutQuestions)
                {
                    question.BuildQASnapshotList(windowGroup, windowset, windowset.DisplayName, ref snapshots, false, null, false);
                }

                foreach (AWindow window in windowset.Windows)
                {
                    foreach (var question in BusinessLogicDEC.Questions(window))
                    {
                        question.BuildQASnapshotList(windowGroup, windowset, window.VisualIndicator, ref snapshots, false, window, false);
                    }
                }
            }

            return WithoutQuestionBeingAnswered(snapshots, questionSnapshot);
        }

        /// <summary>The answers of the questions the active steps show, on each window that holds them.</summary>
        public static List<QASnapshot> BuildSnapshotsForSteps(StepSetInformation steps, AWindowGroup windowGroup, List<QASnapshot> questionSnapshot,
            NumericDisplayParameters numericDisplayParameters, bool includeHidden)
        {
            var snapshots = new List<QASnapshot>();
            if (steps == null)
            {
                return snapshots;
            }

            var names = new HashSet<string>(steps.Steps.SelectMany(s => s.Questions).Select(q => q.BackendName), StringComparer.OrdinalIgnoreCase);
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (AWindow window in windowset.Windows)
                {
                    foreach (var question in BusinessLogicDEC.Questions(window).Where(q => names.Contains(q.BackendName)))
                    {
                        question.BuildQASnapshotList(windowGroup, windowset, window.VisualIndicator, ref snapshots, includeHidden, window, false);
                    }
                }
            }

            return WithoutQuestionBeingAnswered(snapshots, questionSnapshot);
        }

        /// <summary>
        /// A note for each question whose answer changed between the two snapshots without the user
        /// answering it (a rule or a conflict changed it); a hidden one only when asked for.
        /// </summary>
        public static LimitationList GetQADifferenceMessages(AWindowGroup windowGroup, List<QASnapshot> oldSnapshots, List<QASnapshot> newSnapshots, bool includeHidden)
        {
            var messages = new LimitationList();
            var before = new Dictionary<Tuple<Guid, Guid>, QASnapshot>();
            foreach (var snapshot in oldSnapshots)
            {
                before[Tuple.Create(snapshot.ObjectID, snapshot.QuestionID)] = snapshot;
            }

            foreach (var snapshot in newSnapshots)
            {
                QASnapshot old;
                if ((!snapshot.Visible && !includeHidden) || !before.TryGetValue(Tuple.Create(snapshot.ObjectID, snapshot.QuestionID), out old))
                {
                    continue;
                }

                if (old.AnswerName != snapshot.AnswerName || (snapshot.AnswerName == null && old.Value != snapshot.Value))
                {
                    messages.Add(new Limitations
                    {
                        LimitationLevel = LimitationLevels.Note, LimitationType = LimitationTypes.Window, ReferenceToSource = windowGroup,
                        Message = string.Format(Resources.Strings.AnswerChangedByConflict, snapshot.QuestionDisplayName, snapshot.ObjectName,
                            old.AnswerDisplayName ?? old.Value, snapshot.AnswerDisplayName ?? snapshot.Value)
                    });
                }
            }

            return messages;
        }

        private static List<QASnapshot> WithoutQuestionBeingAnswered(List<QASnapshot> snapshots, List<QASnapshot> questionSnapshot)
        {
            var answering = new HashSet<Guid>((questionSnapshot ?? new List<QASnapshot>()).Select(s => s.QuestionID));
            return snapshots.Where(s => !answering.Contains(s.QuestionID)).ToList();
        }
    }
}
