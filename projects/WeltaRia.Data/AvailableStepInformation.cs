/*
 * Describes one step by an ID and name fixed at construction, a settable display order, and a
 * question list that starts empty.
 */
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A step of a step set.</summary>
    public class AvailableStepInformation
    {
        public AvailableStepInformation(int id, string name)
        {
            ID = id;
            Name = name;
        }

        public int ID { get; }
        public string Name { get; }

        public int DisplayOrder { get; set; }

        /// <summary>
        /// The list cannot be replaced, only added to;
        /// AvailableStepSetInformation.AddQuestionToStep fills it.
        /// </summary>
        public List<AvailableStepQuestion> Questions { get; } = new List<AvailableStepQuestion>();
    }
}
