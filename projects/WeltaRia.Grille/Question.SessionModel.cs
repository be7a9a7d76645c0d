using System;
using System.Collections.Generic;
using System.Globalization;

namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>The name the question goes by across brands (build-more questions are matched by it).</summary>
        public string CommonDescriptor { get; set; }

        /// <summary>Whether the question has neither a chosen nor a typed answer.</summary>
        public bool IsNotAnswered()
        {
            return CurrentAnswer == null && string.IsNullOrEmpty(CurrentStringValue);
        }

        /// <summary>
        /// Adds the question's snapshot to the list: its answer on the window, else the window
        /// set, else the group. A hidden question is left out unless asked for; an unanswered
        /// one is left out when only answered ones are.
        /// </summary>
        public void BuildQASnapshotList(AWindowGroup windowGroup, AWindowset windowset, string objectName, ref List<QASnapshot> snapshots,
            bool includeHidden, AWindow window, bool onlyAnswered)
        {
            if ((!Visible && !includeHidden) || (onlyAnswered && IsNotAnswered()))
                return;
            if (snapshots == null)
                snapshots = new List<QASnapshot>();
            snapshots.Add(new QASnapshot
            {
                ObjectID = window != null ? window.ID : windowset != null ? windowset.ID : windowGroup.ID,
                ObjectName = objectName,
                QuestionID = QuestionID,
                QuestionName = BackendName,
                QuestionDisplayName = DisplayName,
                AnswerName = CurrentAnswer == null ? null : CurrentAnswer.BackendName,
                AnswerDisplayName = CurrentAnswer == null ? null : CurrentAnswer.DisplayName,
                AnswerID = CurrentAnswer == null ? (Guid?)null : CurrentAnswer.ID,
                QuestionType = QuestionType,
                WindowSetID = windowset != null ? windowset.ID : Guid.Empty,
                Value = string.IsNullOrEmpty(CurrentStringValue) ? CurrentFloatValue.ToString(CultureInfo.InvariantCulture) : CurrentStringValue,
                Visible = Visible,
            });
        }
    }
}
