using System.Linq;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class SessionModelTests
    {
        /// <summary>
        /// The changes a user made, handed to the next configurator as the manager's text, are what the
        /// session offers again as that workflow's line defaults; another workflow's changes are not, and
        /// clearing a workflow drops only its own.
        /// </summary>
        [Fact]
        public void SuggestedChangesSurviveTheManagersTextPerWorkflow()
        {
            var before = new UserConfigurationChangeManager();
            before.SuggestedChanges.Add(new UserConfigurationChange { Workflow = UserConfigurationChangeWorkflows.ChangeWorkflowPart2, BrandID = 3, Question = "Color", Answer = "White" });
            before.SuggestedChanges.Add(new UserConfigurationChange { Workflow = UserConfigurationChangeWorkflows.GlobalChanges, BrandID = 3, Question = "Glass", Answer = "Low E" });

            var after = new UserConfigurationChangeManager();
            after.LoadSerialization(before.GetSerialization());

            var change = Assert.Single(after.GetSuggestedChanges(UserConfigurationChangeWorkflows.ChangeWorkflowPart2));
            Assert.Equal(new object[] { 3, "Color", "White" }, new object[] { change.BrandID, change.Question, change.Answer });

            after.ClearTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
            Assert.False(after.HasSuggestedChanges(UserConfigurationChangeWorkflows.ChangeWorkflowPart2));
            Assert.Equal("Glass", after.GetSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChanges).Single().Question);
        }

        /// <summary>A paused change tracking (a mull being configured) is seen as paused until a workflow resumes it.</summary>
        [Fact]
        public void PausedTrackingResumesUnderTheNamedWorkflow()
        {
            var manager = new UserConfigurationChangeManager();
            manager.StartTracking();
            manager.PauseTracking();
            Assert.True(manager.TrackingIsPaused(UserConfigurationChangeWorkflows.MullConfiguration));

            manager.ResumeTracking(UserConfigurationChangeWorkflows.ChangeWorkflowPart2);
            Assert.False(manager.TrackingIsPaused(UserConfigurationChangeWorkflows.MullConfiguration));
            Assert.Equal(UserConfigurationChangeWorkflows.ChangeWorkflow | UserConfigurationChangeWorkflows.ChangeWorkflowPart2, manager.TrackedWorkflow);
        }
    }
}
