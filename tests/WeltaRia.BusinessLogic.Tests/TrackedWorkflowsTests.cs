/*
 * Follows one answer from an edit into both the quote's configurator preferences and the global
 * change suggestions, using change tracking set up for those two workflows.
 */
using System.Linq;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.GlobalChanges;

namespace WeltaRia.BusinessLogic.Tests
{
    public class TrackedWorkflowsTests
    {
        [Fact]
        public void AnAnswerInAnEditBecomesTheQuotesPreferenceAndAGlobalChangeSuggestion()
        {
            // As ZALDETIA.UpdatePK's edit sets the changes up, WeltaRia.Client starts tracking its configuration and the session keeps the answer.
            var changes = UserConfigurationChangesSessionData.InitializeUserConfigurationChanges(
                UserConfigurationChangeWorkflows.PreferenceUpdates | UserConfigurationChangeWorkflows.GlobalChanges, null, null);
            changes.StartTracking();
            var question = new QuestionInformation { BrandID = 3, Question = new Question { BackendName = "Color" } };
            ConfigurationSessionHelper.TrackEditsForGlobalChanges(changes, null, question, false, null, false, new AnswerTag(new Answer { BackendName = "Tan" }), null, false, false);

            var quote = new clsQuotation();
            // Processing writes the tracked answer to the quote as one preference holding its
            // question name, answer name and brand. The GlobalChanges suggestion stays in place
            // afterwards.
            UserConfigurationChangesSessionData.ProcessUserConfigurationChanges(changes, null, quote);
            Assert.Equal(("Color", "Tan", 3), quote.ConfiguratorPreferences.Select(p => (p.Name, p.AnswerName, p.BrandID)).Single());
            Assert.True(changes.HasSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChanges));
        }
    }
}
