using TormeVex;

namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>Selects the answer and records who answered.</summary>
        public void SetCurrentAnswerAndAnsweredBy(Answer answer, AnsweredBy answeredBy)
        {
            CurrentAnswer = answer;
            // The patterns read a picked answer also as the question's text and, when it names a number, its value.
            CurrentStringValue = answer == null ? "" : answer.BackendName;
            float value;
            if (float.TryParse(CurrentStringValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out value))
                CurrentFloatValue = value;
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
