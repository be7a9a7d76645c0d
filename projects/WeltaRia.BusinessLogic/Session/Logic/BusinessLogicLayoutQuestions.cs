using System;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The layout questions' business logic of a configurator (how many wide, high...).</summary>
    public partial class BusinessLogicLayoutQuestions
    {
        public BusinessLogicLayoutQuestions(ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck)
        {
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }

        /// <summary>
        /// Selects the answer of that ID on the window set's own layout question (the one of the
        /// question's ID; the question itself when the window set holds no such question) and records who answered; as
        /// Question.SetCurrentAnswer, an ID the question doesn't offer leaves it unchanged.
        /// </summary>
        public void SetAnswer(Question question, Guid answerID, AWindowset windowset, AnsweredBy answeredBy)
        {
            var target = windowset.LayoutQuestions.Find(x => x.QuestionID == question.QuestionID) ?? question;
            var answer = target.Answers.Find(x => x.ID == answerID);
            if (answer != null)
            {
                target.CurrentAnswer = answer;
                target.AnsweredBy = answeredBy;
            }
        }
    }
}
