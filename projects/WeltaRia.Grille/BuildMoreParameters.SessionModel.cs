using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>How a build-more question is asked, and so how its answer is read.</summary>
    public enum BuildMoreQuestionDisplayType
    {
        Dropdown,
        Radio,
        Text,
        FloatText,
    }

    /// <summary>
    /// What more lines may be built from an edited line: the questions the PK library lets differ
    /// between the lines (it fills them in through its GetBuildMoreInfo).
    /// </summary>
    public partial class BuildMoreParameters
    {
        public BuildMoreParameters(AWindowGroup windowGroup)
        {
            WindowGroup = windowGroup;
            Questions = new List<BuildMoreQuestion>();
        }

        public AWindowGroup WindowGroup { get; private set; }
        public List<BuildMoreQuestion> Questions { get; private set; }
    }

    /// <summary>A question that may be answered differently for each line built, found in the session by its common descriptor.</summary>
    public class BuildMoreQuestion
    {
        public string CommonDescriptor { get; set; }
        public string DisplayName { get; set; }
        public BuildMoreQuestionDisplayType QuestionDisplayType { get; set; }
        public bool Required { get; set; }
        /// <summary>The answers offered, for a dropdown or radio question.</summary>
        public List<BuildMoreAnswer> Answers { get; set; }
    }

    public class BuildMoreAnswer
    {
        public BuildMoreAnswer(string backendName, string displayName)
        {
            BackendName = backendName;
            DisplayName = displayName;
        }

        public string BackendName { get; private set; }
        public string DisplayName { get; private set; }
    }
}
