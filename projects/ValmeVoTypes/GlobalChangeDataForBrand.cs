using System.Collections.Generic;
using System.Linq;

namespace ValmeVoTypes
{
    /// <summary>A brand's global change questions, as the configurator's global changes list them.</summary>
    public class GlobalChangeDataForBrand
    {
        public string Name { get; set; }
        public string ID { get; set; }
        public List<GlobalChangeDataQuestionGroup> QuestionGroups { get; set; }

        /// <summary>
        /// The answer combinations the brand's rows are made for: the product of the selected
        /// answers of each question that has one; 1 when none is selected.
        /// </summary>
        public int GetNumCombos()
        {
            int combos = 1;
            foreach (GlobalChangeDataQuestion question in QuestionGroups.SelectMany(g => g.Questions))
            {
                int selected = question.Answers.Count(a => a.IsSelected);
                if (selected > 0)
                {
                    combos *= selected;
                }
            }
            return combos;
        }
    }
}
