using System.Collections.Generic;

namespace WeltaRia.CommonQAManagement
{
    /// <summary>The extra questions of several mulls asked once for all of them.</summary>
    public interface IInterrogator2Q
    {
        ExtensibleMullQuestionList MakeCommonMullQuestions(MullList Mulls, bool ShowQuestionsEvenIfNotCommon, Dictionary<ExtensibleMullQuestion, AffectedMullQuestionList> AffectedMulls);
    }

    /// <summary>The mulls' own questions that a common question stands for.</summary>
    public class AffectedMullQuestionList : List<ExtensibleMullQuestion>
    {
    }

    /// <summary>Makes the common questions of a window group's selected mulls.</summary>
    public partial class Interrogator2Q : IInterrogator2Q
    {
        public Interrogator2Q(AWindowGroup WindowGroup)
        {
        }

        /// <summary>
        /// One question for each backend name among the questions of the mulls' selected options
        /// (the first mull's question of that name stands for it), kept when every mull has the
        /// question or when ShowQuestionsEvenIfNotCommon; AffectedMulls gets, for each, the mulls'
        /// own questions of that name.
        /// </summary>
        ExtensibleMullQuestionList IInterrogator2Q.MakeCommonMullQuestions(MullList Mulls, bool ShowQuestionsEvenIfNotCommon, Dictionary<ExtensibleMullQuestion, AffectedMullQuestionList> AffectedMulls)
        {
            ExtensibleMullQuestionList common = new ExtensibleMullQuestionList();
            List<AffectedMullQuestionList> affected = new List<AffectedMullQuestionList>();
            foreach (Mull mull in Mulls)
            {
                foreach (ExtensibleMullQuestion question in mull.QuestionsForSelectedOption)
                {
                    ExtensibleMullQuestion shared = common[question.BackendName];
                    if (shared == null)
                    {
                        common.Add(question);
                        affected.Add(new AffectedMullQuestionList { question });
                    }
                    else
                    {
                        affected[common.IndexOf(shared)].Add(question);
                    }
                }
            }
            for (int i = common.Count - 1; i >= 0; i--)
            {
                if (!ShowQuestionsEvenIfNotCommon && affected[i].Count < Mulls.Count)
                {
                    common.RemoveAt(i);
                }
                else if (AffectedMulls != null)
                {
                    AffectedMulls[common[i]] = affected[i];
                }
            }
            return common;
        }
    }
}
