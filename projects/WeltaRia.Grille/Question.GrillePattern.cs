using TormeVex;

namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>Selects the answer and records who answered.</summary>
        public void SetCurrentAnswerAndAnsweredBy(Answer answer, AnsweredBy answeredBy)
        {
            // The setter also gives the question the value a named answer names; no answer clears the text.
            CurrentAnswer = answer;
            CurrentStringValue = answer == null ? "" : answer.BackendName;
            AnsweredBy = answeredBy;
        }

        /// <summary>Selects the answer, as answered by default (coded).</summary>
        public void SetCurrentAnswerAndAnsweredBy(Answer answer)
        {
            SetCurrentAnswerAndAnsweredBy(answer, AnsweredBy.Default);
        }

        /// <summary>Sets the text value and records who answered.</summary>
        public void SetCurrentStringValueAndAnsweredBy(string Value, AnsweredBy answeredBy)
        {
            CurrentStringValue = Value;
            AnsweredBy = answeredBy;
        }
    }
}
