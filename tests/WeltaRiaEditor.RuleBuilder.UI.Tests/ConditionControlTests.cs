/*
 * Drives Forms.RuleDetailsForm's condition editing through its child controls, each found by name,
 * and checks what reaches the rule when Save is clicked. Every test builds a price-modifier rule
 * for group "Mulls", creates the form over WeltaRiaEditor.Tests.EditorMemory.Editor(), shows it,
 * and only then sets SourceRuleDefinition. By that point the grid, the field tree and the Assign
 * and Save buttons already exist when the rule loads. Conditions are read from iGridConditions by
 * row type, which skips the case header row. Saves run inside MessageBoxCloser.Run, and success is
 * read from DialogResult.OK and then from the rule's ConditionInformation.
 */
using System.Linq;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class ConditionControlTests
    {
        [Fact]
        public void AConditionAssignedFromTheFieldTreeIsSavedToTheRuleThroughTheDetailsForm()
        {
            // This rule has no ConditionInformation, so after Assign the Single below needs
            // exactly one data row: the one Assign created.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction() };
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;
            // Controls.Find with true also searches nested containers, and Single fails the test
            // if no control has the name or if several do.
            var tree = (TreeView)form.Controls.Find("tvAvailableFields", true).Single();
            var grid = (iGrid)form.Controls.Find("iGridConditions", true).Single();

            // Nodes are picked by key, and the Field cell later shows their display text, "Window
            // group width".
            tree.SelectedNode = tree.Nodes["WindowGroup"].Nodes["WindowGroupWidth"];
            ((Button)form.Controls.Find("btnAssign", true).Single()).PerformClick();
            // The case's group row, then the condition: the field, an equal relationship and a value to enter.
            iGRow condition = grid.Rows.Single(row => row.Type == iGRowType.Data);
            // Field holds display text, while Relationship holds the ConditionTypes value itself;
            // ConditionTextsTests reads the relationship's Text instead.
            Assert.Equal("Window group width", condition.Cells["Field"].Value);
            Assert.Equal(ConditionTypes.Equal, condition.Cells["Relationship"].Value);
            // The value goes in as the int 48 and is checked on the rule as 48f after the save.
            condition.Cells["Value"].Value = 48;

            // The click runs inside MessageBoxCloser.Run, and its result must be null for the test
            // to go on.
            Assert.Null(MessageBoxCloser.Run(() => ((Button)form.Controls.Find("btnSave", true).Single()).PerformClick()));
            Assert.Equal(DialogResult.OK, form.DialogResult);
            Assert.Equal(48f, rule.ConditionInformation.WindowGroupWidth);
        }

        [Fact]
        public void AssignIsOfferedOnlyOnceAFieldIsChosenInTheTree()
        {
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction() };
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;
            var tree = (TreeView)form.Controls.Find("tvAvailableFields", true).Single();
            var assign = (Button)form.Controls.Find("btnAssign", true).Single();

            // Assign adds the chosen field's condition: with none chosen it has nothing to add.
            Assert.Null(tree.SelectedNode);
            Assert.False(assign.Enabled);
            // Setting SelectedNode in code is enough to enable Assign; nothing is clicked in
            // between.
            tree.SelectedNode = tree.Nodes["WindowGroup"].Nodes["WindowGroupWidth"];
            Assert.True(assign.Enabled);
        }

        [Fact]
        public void AStoredRuleWithOneConditionOpensWithThatConditionAloneAndSavesIt()
        {
            // As the data access loads it: product configuration and sub-unit type left unset.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction(),
                ConditionInformation = new SimpleRule { WindowLocation = StandardWindowLocations.LeftFlank } };
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;
            var grid = (iGrid)form.Controls.Find("iGridConditions", true).Single();

            // Only data rows are listed, which leaves out the case header. A single "Window
            // location" row means the stored SimpleRule's unset fields bring no rows of their own.
            Assert.Equal(new object[] { "Window location" }, grid.Rows.Cast<iGRow>().Where(row => row.Type == iGRowType.Data).Select(row => row.Cells["Field"].Value));
            Assert.Null(MessageBoxCloser.Run(() => ((Button)form.Controls.Find("btnSave", true).Single()).PerformClick()));
            Assert.Equal(DialogResult.OK, form.DialogResult);
            // After the save the location is kept, and ProductConfiguration and SubUnitType hold
            // SimpleRule.PCONF_NULL and SimpleRule.SUTYPE_NULL; all three are compared as one
            // array.
            Assert.Equal(new object[] { StandardWindowLocations.LeftFlank, SimpleRule.PCONF_NULL, SimpleRule.SUTYPE_NULL },
                new object[] { rule.ConditionInformation.WindowLocation, rule.ConditionInformation.ProductConfiguration, rule.ConditionInformation.SubUnitType });
        }

        [Fact]
        public void AStoredRulesConditionsOpenUnderTheirCaseHeaderAfterTheFieldSort()
        {
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction(),
                ConditionInformation = new SimpleRule { WindowLocation = StandardWindowLocations.LeftFlank } };
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;
            var grid = (iGrid)form.Controls.Find("iGridConditions", true).Single();

            // These are the row types in grid order: exactly two rows, the first not data (the
            // case header) and the second the condition.
            Assert.Equal(new[] { false, true }, grid.Rows.Cast<iGRow>().Select(row => row.Type == iGRowType.Data));
        }

        [Fact]
        public void AWindowLocationChosenInTheConditionsValueCellIsSavedAsThatLocation()
        {
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction(),
                ConditionInformation = new SimpleRule { WindowLocation = StandardWindowLocations.LeftFlank } };
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;
            var grid = (iGrid)form.Controls.Find("iGridConditions", true).Single();
            iGRow condition = grid.Rows.Single(row => row.Type == iGRowType.Data);
            // Text gives the location's display name, checked before the edit to show that the
            // cell starts on the stored LeftFlank.
            Assert.Equal("Left flank", condition.Cells["Value"].Text);

            // The user picks Center from the cell's drop-down: its text is what the cell takes.
            var cells = (DataGridView)grid.Controls[0];
            // condition.Index is used directly as the DataGridView row index, with the header row
            // counted in both.
            cells.CurrentCell = cells.Rows[condition.Index].Cells["Value"];
            cells.BeginEdit(true);
            cells.EditingControl.Text = "Center";
            // EndEdit commits the typed text to the cell, so the save below sees "Center" rather
            // than an edit still in progress.
            cells.EndEdit();

            Assert.Null(MessageBoxCloser.Run(() => ((Button)form.Controls.Find("btnSave", true).Single()).PerformClick()));
            Assert.Equal(DialogResult.OK, form.DialogResult);
            // Only text was entered, yet the rule holds StandardWindowLocations.Center, so the
            // name is turned back into the location on save.
            Assert.Equal(StandardWindowLocations.Center, rule.ConditionInformation.WindowLocation);
        }

        [Fact]
        public void AFreeTextQuestionLikeRowKeepsItsPatternAsTheAnswerTheGeneratorReads()
        {
            // The stored condition's Source is a free-text window question, "Color" in group
            // "Window". The pattern "Bl*" is both its AnswerValue and the rule's
            // RuleConditionSearchString.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction(),
                ConditionInformation = new SimpleRule { RuleConditionSearchString = "Bl*", Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.Window, QuestionConditionType = QuestionConditionTypes.FreeText,
                    QuestionID = System.Guid.NewGuid(), GroupName = "Window", QuestionName = "Color", AnswerValue = "Bl*" } } };
            // The relation is set to Like on the ConditionTypes object after the SimpleRule is
            // built.
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.Like;
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;

            // No control is touched, so the form is saved exactly as it opened the rule.
            Assert.Null(MessageBoxCloser.Run(() => ((Button)form.Controls.Find("btnSave", true).Single()).PerformClick()));
            Assert.Equal(DialogResult.OK, form.DialogResult);
            var source = rule.ConditionInformation.Source;
            // After the save, the question type, the pattern in both places and the Like relation
            // all come back unchanged.
            Assert.Equal(new object[] { QuestionConditionTypes.FreeText, "Bl*", "Bl*", ConditionTypes.Like },
                new object[] { source.QuestionConditionType, source.AnswerValue, rule.ConditionInformation.RuleConditionSearchString, rule.ConditionInformation.ConditionTypes.SourceQuestionCondition });
        }

        [Fact]
        public void TheConditionGridKeepsItsCaseAndFieldColumnsInPlaceWhenScrolledSideways()
        {
            // This rule has no conditions, so the columns are checked on an empty grid.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = PriceModTypes.PerMull, ActionInformation = new PricingRuleAction() };
            var form = new Forms.RuleDetailsForm(false, WeltaRiaEditor.Tests.EditorMemory.Editor());
            form.Show();
            form.SourceRuleDefinition = rule;
            var grid = (iGrid)form.Controls.Find("iGridConditions", true).Single();

            // The control freezes two columns before it adds them.
            Assert.Equal(new[] { true, true, false }, grid.Controls.OfType<DataGridView>().Single().Columns.Cast<DataGridViewColumn>().Take(3).Select(column => column.Frozen));
        }
    }
}
