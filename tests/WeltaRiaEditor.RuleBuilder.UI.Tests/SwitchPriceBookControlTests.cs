/*
 * Checks that SwitchPriceBookControl loads a pricing rule's target price book as its selection and
 * writes the chosen one back. It also checks that, with no price books offered, the control fails
 * validation and save and leaves the rule's price book unchanged. Each control is placed on a
 * shown Form before use.
 */
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class SwitchPriceBookControlTests
    {
        [Fact]
        public void ASwitchPriceBookRuleShowsItsPriceBookAndSavesTheOneChosen()
        {
            var rule = new RuleDefinition { ActionInformation = new PricingRuleAction { TargetPriceBookID = 5 } };
            using (var form = new Form())
            {
                var control = new SwitchPriceBookControl();
                // Two price books are offered, and the rule's 5 is one of them.
                control.AvailablePriceBookIDs.Add(new NameID { ID = 3, Name = "Retail" });
                control.AvailablePriceBookIDs.Add(new NameID { ID = 5, Name = "Dealer" });
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                // Loading is expected to succeed and select the rule's price book 5.
                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                Assert.Equal(5, control.SelectedPriceBookID);

                ((ComboBox)control.Controls[0].Controls[0]).SelectedValue = 3;
                // The selection was just changed to 3 through the control's first nested combo
                // box.
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(3, ((PricingRuleAction)rule.ActionInformation).TargetPriceBookID);
            }
        }

        [Fact]
        public void ARuleWithoutAPriceBookIsRefusedAndKeepsItsOwn()
        {
            var rule = new RuleDefinition { ActionInformation = new PricingRuleAction { TargetPriceBookID = 5 } };
            using (var form = new Form())
            {
                // No price books are added, so nothing can be selected even though the rule holds
                // 5.
                var control = new SwitchPriceBookControl();
                form.Controls.Add(control);
                form.Show();
                var validationErrors = new RuleDetailValidationErrorManager();
                var saveErrors = new RuleDetailSaveErrorManager();

                Assert.False(control.AreRuleDetailsValid(rule, ref validationErrors));
                Assert.Equal(new[] { "No price book selected" }, validationErrors.ErrorMessages);
                Assert.False(control.SaveDetailsToRule(rule, ref saveErrors));
                // The refused save left the rule's price book at 5.
                Assert.Equal(5, ((PricingRuleAction)rule.ActionInformation).TargetPriceBookID);
            }
        }
    }
}
