using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The steps of a step set that are active for the configuration, each with its questions, as the user is shown them.</summary>
    public class StepSetInformation
    {
        public int ID { get; set; }
        public string DisplayName { get; set; }
        public List<StepInformation> Steps { get; } = new List<StepInformation>();
    }

    /// <summary>An active step and the questions it shows.</summary>
    public partial class StepInformation
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public List<Question> Questions { get; } = new List<Question>();
    }
}
