using System;
using TormeVex;

namespace WeltaRia.CommonQAManagement
{
    /// <summary>
    /// Applies an answer chosen on the configurator's common screen to the matching question or
    /// dimension of each selected window (or of the selected window set), through the owner's
    /// Track hooks, so that a PK class reacts to the change.
    /// </summary>
    public class Applicator
    {
        private readonly AWindowGroup windowGroup;

        public Applicator(AWindowGroup windowGroup)
        {
            this.windowGroup = windowGroup;
        }

        /// <summary>Sets the answer with that ID on each window's question; true when one changed.</summary>
        public bool ApplyQuestionToWindowList(QuestionGroup questionGroup, Question question, Guid AnswerID, WindowList windows, AnsweredBy answeredBy)
        {
            return Apply(questionGroup, question, windows, (window, q) =>
            {
                Answer answer = q.Answers.Find(a => a.ID == AnswerID);
                if (answer == null || q.CurrentAnswer == answer)
                    return false;
                window.TrackQuestionChange(q, answer, answeredBy);
                return true;
            });
        }

        /// <summary>Sets the text on each window's question; true when one changed.</summary>
        public bool ApplyQuestionToWindowList(QuestionGroup questionGroup, Question question, string value, WindowList windows, AnsweredBy answeredBy)
        {
            return Apply(questionGroup, question, windows, (window, q) =>
            {
                if (q.CurrentStringValue == value)
                    return false;
                q.CurrentStringValue = value;
                q.AnsweredBy = answeredBy;
                window.TrackQuestionChange();
                return true;
            });
        }

        /// <summary>Sets the number on each window's question; true when one changed.</summary>
        public bool ApplyQuestionToWindowList(QuestionGroup questionGroup, Question question, float value, WindowList windows, AnsweredBy answeredBy)
        {
            return Apply(questionGroup, question, windows, (window, q) =>
            {
                if (q.CurrentFloatValue == value)
                    return false;
                window.TrackQuestionChange(q, value, answeredBy);
                return true;
            });
        }

        /// <summary>
        /// Sets the answer with that ID on the window set's dimension of that name (the group's
        /// when no set is given), or else on each window's; true when one changed.
        /// </summary>
        public bool ApplyDimensionToWindowList(Dimension dimension, Guid AnswerID, WindowList windows, AWindowset windowset, AnsweredBy answeredBy)
        {
            return ApplyDimension(dimension, windows, windowset, (owner, d) =>
            {
                Answer answer = d.Answers.Find(a => a.ID == AnswerID);
                if (answer == null || d.CurrentAnswer == answer)
                    return false;
                owner.TrackDimensionChange(d, answer, answeredBy);
                return true;
            });
        }

        /// <summary>
        /// Sets the value on the window set's dimension of that name (the group's when no set is
        /// given), or else on each window's; true when one changed.
        /// </summary>
        public bool ApplyDimensionToWindowList(Dimension dimension, float value, WindowList windows, AWindowset windowset, AnsweredBy answeredBy)
        {
            return ApplyDimension(dimension, windows, windowset, (owner, d) =>
            {
                if (d.Value == value)
                    return false;
                owner.TrackDimensionChange(d, value, answeredBy);
                return true;
            });
        }

        private static bool Apply(QuestionGroup questionGroup, Question question, WindowList windows, Func<AWindow, Question, bool> set)
        {
            bool changed = false;
            foreach (AWindow window in windows)
            {
                QuestionGroup group = questionGroup == null ? null : window.QuestionGroups[questionGroup.BackendName];
                Question target = group != null ? group.Questions[question.BackendName] : window.QuestionGroups.FindQuestion(question.BackendName);
                if (target != null && set(window, target))
                {
                    changed = true;
                }
            }
            return changed;
        }

        private bool ApplyDimension(Dimension dimension, WindowList windows, AWindowset windowset, Func<AVSAObject, Dimension, bool> set)
        {
            AVSAObject owner = windowset != null ? (AVSAObject)windowset : windowGroup;
            Dimension ownDimension = windowset != null ? windowset.Dimensions[dimension.BackendName] : windowGroup.Dimensions[dimension.BackendName];
            if (ownDimension != null)
            {
                return set(owner, ownDimension);
            }
            bool changed = false;
            foreach (AWindow window in windows)
            {
                Dimension target = window.Dimensions == null ? null : window.Dimensions[dimension.BackendName];
                if (target != null && set(window, target))
                {
                    changed = true;
                }
            }
            return changed;
        }
    }
}
