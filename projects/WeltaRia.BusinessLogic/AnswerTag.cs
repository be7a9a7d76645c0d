using System;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// An answer as the configurator offers it for a question.
    /// </summary>
    public partial class AnswerTag
    {
        private readonly Answer _answer;

        public AnswerTag(Answer answer)
        {
            _answer = answer;
        }

        public string AnswerText
        {
            get { return _answer == null ? null : _answer.DisplayName; }
        }

        /// <summary>The answer's ID; empty when the tag holds no answer.</summary>
        public Guid GetWebGuidIdentifier()
        {
            return _answer == null ? Guid.Empty : _answer.ID;
        }
    }
}
