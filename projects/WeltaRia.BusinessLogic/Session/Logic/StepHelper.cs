using System;
using System.Linq;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The steps a steps configurator walks the user through.</summary>
    public static partial class StepHelper
    {
        /// <summary>
        /// The steps of the step set, in their display order, each with the shown questions it names
        /// (by question ID, as the step set's members name them, in the step's order); a step none of whose questions is shown is left
        /// out. None without a step set.
        /// </summary>
        public static StepSetInformation GetActiveStepsFromQandA(System.Collections.Generic.List<QuestionSectionInformation> sections,
            AvailableStepSetInformation stepSet, bool commonOverAllUnits, object state)
        {
            if (stepSet == null)
            {
                return null;
            }

            var shown = QuestionSectionInformation.EnumerateQuestions(sections).Where(q => q.Question != null).Select(q => q.Question).ToList();
            var result = new StepSetInformation { ID = stepSet.ID, DisplayName = stepSet.DisplayName };
            foreach (var step in stepSet.Steps.Values.OrderBy(s => s.DisplayOrder))
            {
                var active = new StepInformation { ID = step.ID, Name = step.Name };
                foreach (var stepQuestion in step.Questions.OrderBy(q => q.DisplayOrder))
                {
                    active.Questions.AddRange(shown.Where(q => string.Equals(q.QuestionID.ToString(), stepQuestion.QuestionID, StringComparison.OrdinalIgnoreCase)));
                }

                if (active.Questions.Count > 0)
                {
                    result.Steps.Add(active);
                }
            }

            return result;
        }
    }
}
