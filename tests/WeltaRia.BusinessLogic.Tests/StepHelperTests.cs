using System.Collections.Generic;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class StepHelperTests
    {
        /// <summary>A step shows the questions it names that the Q&amp;A holds; a step with none of them is left out.</summary>
        [Fact]
        public void OnlyStepsWithShownQuestionsAreActive()
        {
            var stepSet = new AvailableStepSetInformation { ID = 4, DisplayName = "Walk" };
            stepSet.Steps[1] = new AvailableStepInformation(1, "Glass") { DisplayOrder = 2 };
            stepSet.Steps[2] = new AvailableStepInformation(2, "Color") { DisplayOrder = 1 };
            stepSet.AddQuestionToStep(new AvailableStepQuestion("q1", default(AvailableStepQuestionTypes), "glass", 1), 1);
            stepSet.AddQuestionToStep(new AvailableStepQuestion("q2", default(AvailableStepQuestionTypes), "Color", 1), 2);
            var glass = new Question { BackendName = "Glass" };
            var sections = new List<QuestionSectionInformation>
            {
                new QuestionSectionInformation { SubQuestions = new List<QuestionInformation> { new QuestionInformation { Question = glass } } }
            };

            var steps = StepHelper.GetActiveStepsFromQandA(sections, stepSet, true, null);

            var step = Assert.Single(steps.Steps);
            Assert.Equal("Glass", step.Name);
            Assert.Same(glass, Assert.Single(step.Questions));
        }
    }
}
