/*
 * Groups a brand's step set with its steps keyed by step ID; questions are attached to a step
 * through AddQuestionToStep.
 */
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A step set and its steps.</summary>
    public class AvailableStepSetInformation
    {

        public int BrandID { get; set; }

        public int ID { get; set; }

        public string DisplayName { get; set; }

        public Dictionary<int, AvailableStepInformation> Steps { get; } = new Dictionary<int, AvailableStepInformation>();

        public void AddQuestionToStep(AvailableStepQuestion question, int stepID)
        {
            // The step must already be in Steps under stepID, or the indexer throws
            // KeyNotFoundException.
            Steps[stepID].Questions.Add(question);
        }
    }
}
