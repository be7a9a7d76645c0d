using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// A section of the configurator's questions.
    /// </summary>
    public partial class QuestionSectionInformation
    {
        public List<QuestionInformation> SubQuestions { get; set; }

        /// <summary>
        /// The questions of all sections in display order; breakout questions are not included.
        /// </summary>
        public static IEnumerable<QuestionInformation> EnumerateQuestions(IEnumerable<QuestionSectionInformation> sections)
        {
            foreach (QuestionSectionInformation section in sections)
            {
                if (section.SubQuestions == null)
                    continue;
                foreach (QuestionInformation question in section.SubQuestions)
                    yield return question;
            }
        }
    }
}
