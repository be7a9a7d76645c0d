/*
 * Shows Forms.RuleDetailsForm switching its controls with the rule type. An NFRC rule gets
 * cboNFRCField and rbAppend; a price-modifier rule loaded into the same form then drops
 * cboNFRCField and edits its group name, which Save writes back.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class RuleDetailsControlTests
    {
        [Fact]
        public void ARuleOpenedInTheDetailsFormShowsTheControlsItsTypeCallsForAndSavesThroughThem()
        {
            // The editor's app object over a data access with no lookups, without its database start.
            var appObject = WeltaRiaEditor.Tests.EditorMemory.Editor();
            var group = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction() };
            var nfrc = new RuleDefinition { RuleType = SimpleRuleTypes.NFRC, ActionInformation = new ActionInformation { Action = SRActions.Set, TargetQuestion = new SimpleRuleQuestion { AnswerValue = "0.30" } } };
            var form = new Forms.RuleDetailsForm(false, appObject);
            form.Show();

            form.SourceRuleDefinition = nfrc;
            Assert.Single(form.Controls.Find("cboNFRCField", true));
            Assert.Single(form.Controls.Find("rbAppend", true));

            form.SourceRuleDefinition = group;
            // Loading the second rule removes the first rule's NFRC field control, so Find no
            // longer returns it.
            Assert.Empty(form.Controls.Find("cboNFRCField", true));
            var name = (TextBox)form.Controls.Find("txtGroupName", true).Single();
            Assert.Equal("Mulls", name.Text);
            name.Text = "Glass";
            ((Button)form.Controls.Find("btnSave", true).Single()).PerformClick();
            Assert.Equal(DialogResult.OK, form.DialogResult);
            // Save also disposes the form, and the text edited in txtGroupName reaches
            // group.GroupName.
            Assert.True(form.IsDisposed);
            Assert.Equal("Glass", group.GroupName);
        }
    }
}
