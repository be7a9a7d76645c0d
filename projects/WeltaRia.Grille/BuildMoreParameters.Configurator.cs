namespace WeltaRia.BusinessLogic
{
    public partial class BuildMoreParameters
    {
        /// <summary>Whether the unit may be built more times (the PK library's GetBuildMoreInfo says).</summary>
        public bool AllowBuildMore { get; set; }

        /// <summary>
        /// Whether every question can be asked: it names the descriptor the session finds it by,
        /// and a dropdown or radio question offers answers. The problems found, one a line.
        /// </summary>
        public bool ValidateQuestions(out string aggregateMessage)
        {
            var problems = new System.Collections.Generic.List<string>();
            foreach (BuildMoreQuestion question in Questions)
            {
                if (string.IsNullOrEmpty(question.CommonDescriptor))
                    problems.Add(question.DisplayName + ": the question names no descriptor.");
                if ((question.QuestionDisplayType == BuildMoreQuestionDisplayType.Dropdown || question.QuestionDisplayType == BuildMoreQuestionDisplayType.Radio)
                    && (question.Answers == null || question.Answers.Count == 0))
                    problems.Add(question.DisplayName + ": the question offers no answers.");
            }
            aggregateMessage = string.Join(System.Environment.NewLine, problems);
            return problems.Count == 0;
        }
    }
}
