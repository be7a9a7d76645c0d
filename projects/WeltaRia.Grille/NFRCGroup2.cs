using TormeVex;

namespace WeltaRia
{
    /// <summary>An NFRC group of a brand and the questions and answers it holds.</summary>
    public class NFRCGroup2
    {
        public int GroupID { get; set; }
        public NFRCQAList QandAs { get; set; } = new NFRCQAList();

        /// <summary>True when every question of the group is answered in the window with the group's answer.</summary>
        public bool MatchesWindowsCurrentAnswers(QuestionGroupList questionGroups)
        {
            foreach (NFRCQandA2 qa in QandAs)
            {
                bool found = false;
                foreach (QuestionGroup group in questionGroups)
                {
                    Question question = group.Questions.Find(q => q.BackendName == qa.Question);
                    if (question != null)
                    {
                        found = question.CurrentAnswer != null && question.CurrentAnswer.BackendName == qa.Answer;
                        break;
                    }
                }
                if (!found)
                {
                    return false;
                }
            }
            return true;
        }
    }
}
