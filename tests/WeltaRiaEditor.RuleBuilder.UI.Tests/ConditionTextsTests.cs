/*
 * Opens a rule whose only condition is a left-flank window location in Forms.RuleDetailsForm. It
 * checks that the condition row's Relationship and Value cells show names through their Text:
 * "Equal to" and "Left flank".
 */
using System.Linq;
using TenTec.Windows.iGridLib;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class ConditionTextsTests
    {
        [Fact]
        public void ARuleConditionOpenedInTheDetailsFormShowsItsRelationAndValueByName()
        {
            var appObject = WeltaRiaEditor.Tests.EditorMemory.Editor();
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction(),
                ConditionInformation = new SimpleRule { WindowLocation = StandardWindowLocations.LeftFlank } };
            var form = new Forms.RuleDetailsForm(false, appObject);
            form.Show();
            form.SourceRuleDefinition = rule;

            var grid = (iGrid)form.Controls.Find("iGridConditions", true).Single();
            // The row is found by its Field value, so Single fails if no row, or more than one
            // row, is named "Window location".
            var row = grid.Rows.Cast<iGRow>().Single(r => Equals(r.Cells["Field"].Value, "Window location"));
            Assert.Equal("Equal to", row.Cells["Relationship"].Text);
            Assert.Equal("Left flank", row.Cells["Value"].Text);
            form.Close();
        }
    }
}
