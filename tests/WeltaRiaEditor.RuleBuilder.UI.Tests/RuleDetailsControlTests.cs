using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class RuleDetailsControlTests
    {
        [Fact]
        public void ARuleOpenedInTheDetailsShowsTheControlsItsTypeCallsForAndSavesThroughThem()
        {
            // The editor's app object over a data access with no lookups, without its database start.
            var appObject = (EditorAppObject)FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetField("m_oEditorDA", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(appObject, (IEditorDataAccess)new ActionControlTests.NoLookupsDataAccess().GetTransparentProxy());
            var group = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction() };
            var nfrc = new RuleDefinition { RuleType = SimpleRuleTypes.NFRC, ActionInformation = new ActionInformation { Action = SRActions.Set, TargetQuestion = new SimpleRuleQuestion { AnswerValue = "0.30" } } };
            using (var form = new Form())
            {
                var details = new RuleDetailsControl();
                details.Initialize(appObject);
                form.Controls.Add(details);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(details.LoadRuleDetails(nfrc, ref loadErrors));
                Assert.Single(details.Controls.Find("cboNFRCField", true));
                Assert.Single(details.Controls.Find("rbAppend", true));

                Assert.True(details.LoadRuleDetails(group, ref loadErrors));
                Assert.Empty(details.Controls.Find("cboNFRCField", true));
                var name = (TextBox)details.Controls.Find("txtGroupName", true).Single();
                Assert.Equal("Mulls", name.Text);
                name.Text = "Glass";
                var validationErrors = new RuleDetailValidationErrorManager();
                Assert.True(details.AreRuleDetailsValid(group, ref validationErrors));
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(details.SaveDetailsToRule(group, ref saveErrors));
                Assert.Equal("Glass", group.GroupName);
            }
        }
    }
}
