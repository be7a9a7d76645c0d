/*
 * Exercises three rule-builder controls: GroupNameControl for price modifier groups,
 * TransformActionControl and NFRCTargetControl. Each test places a control on a shown Form, loads
 * a RuleDefinition, changes child controls found by name and saves back into the rule. The group
 * tests cover which price modifier types the combo box offers, the rule that a group with
 * conditions needs a type, and a type not offered that survives a save. The transform test
 * switches from a shape target to a product type target. The NFRC test checks the field-changed
 * event and the question condition type written on save.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class TargetActionControlTests
    {
        /// <summary>
        /// Builds a price modifier group named Mulls with the given type and an empty
        /// PricingRuleAction.
        /// </summary>
        private static RuleDefinition PriceModifierGroup(PriceModTypes type)
        {
            return new RuleDefinition { RuleType = SimpleRuleTypes.PriceModifier, GroupName = "Mulls", PriceModType = type, ActionInformation = new PricingRuleAction() };
        }

        [Fact]
        public void APriceModifierGroupShowsItsNameAndTypeAndSavesThoseChosen()
        {
            var rule = PriceModifierGroup(PriceModTypes.PerMull);
            using (var form = new Form())
            {
                var control = new GroupNameControl();
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                // Loading is expected to fill the name box and select the rule's type.
                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                // Find with searchAllChildren true looks through nested containers. Indexing [0]
                // throws if no control has that name.
                var name = (TextBox)control.Controls.Find("txtGroupName", true)[0];
                var types = (ComboBox)control.Controls.Find("cboModType", true)[0];
                Assert.Equal("Mulls", name.Text);
                // Combo items are EnumUIWrapper values, cast explicitly back to the enum.
                Assert.Equal(PriceModTypes.PerMull, (PriceModTypes)(TormeVex.EnumUIWrapper<PriceModTypes>)types.SelectedItem);
                // SumOfItems is not among the offered types.
                Assert.DoesNotContain(types.Items.Cast<TormeVex.EnumUIWrapper<PriceModTypes>>(), w => w.Value == PriceModTypes.SumOfItems);
                // Each type once, though the generator's names for some are aliases of theirs.
                Assert.Equal(types.Items.Cast<TormeVex.EnumUIWrapper<PriceModTypes>>().Select(w => w.Value).Distinct().Count(), types.Items.Count);

                name.Text = "Glass";
                // The item is chosen by its wrapped value, since the items are wrappers rather
                // than enum values.
                types.SelectedItem = types.Items.Cast<TormeVex.EnumUIWrapper<PriceModTypes>>().First(w => w.Value == PriceModTypes.PerGlass);
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal("Glass", rule.GroupName);
                Assert.Equal(PriceModTypes.PerGlass, rule.PriceModType);
            }
        }

        [Fact]
        public void APriceModifierGroupWithConditionsAndNoTypeIsRefused()
        {
            var rule = PriceModifierGroup(PriceModTypes.NotSet);
            using (var form = new Form())
            {
                // With conditions, validation requires a price modifier type.
                var control = new GroupNameControl { RuleHasConditions = true };
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();
                control.LoadRuleDetails(rule, ref loadErrors);
                var validationErrors = new RuleDetailValidationErrorManager();

                Assert.False(control.AreRuleDetailsValid(rule, ref validationErrors));
                Assert.Equal(new[] { "Price mode type required for pricing groups" }, validationErrors.ErrorMessages);
                // The same NotSet rule passes once it has no conditions, so the type is required
                // only for groups with conditions.
                control.RuleHasConditions = false;
                validationErrors = new RuleDetailValidationErrorManager();
                Assert.True(control.AreRuleDetailsValid(rule, ref validationErrors));
            }
        }

        [Fact]
        public void APriceModifierGroupWithATypeNotOfferedKeepsItWhenSavedWithoutConditions()
        {
            // SumOfItems cannot be selected in the combo box because it is not offered.
            var rule = PriceModifierGroup(PriceModTypes.SumOfItems);
            using (var form = new Form())
            {
                var control = new GroupNameControl();
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();
                control.LoadRuleDetails(rule, ref loadErrors);
                var saveErrors = new RuleDetailSaveErrorManager();

                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                // Saving without conditions keeps the type that was never offered.
                Assert.Equal(PriceModTypes.SumOfItems, rule.PriceModType);
            }
        }

        [Fact]
        public void ATransformRuleShowsItsShapeTargetAndSavesTheProductTypeChosenInItsPlace()
        {
            // Both product types are NotSpecified and only the shape is set, so the control is
            // expected to load this rule as a shape change.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowTransform, ActionInformation = new ActionInformation() };
            rule.ActionInformation.TargetProductType = ProductTypes.NotSpecified;
            rule.ActionInformation.TargetBaseProductType = ProductTypes.NotSpecified;
            rule.ActionInformation.TargetShape = WindowTypes.Octagon;
            using (var form = new Form())
            {
                var control = new TransformActionControl();
                control.AvailableProductTypes.Add(new KeyValuePair<string, ProductTypes>("Casement", ProductTypes.Casement));
                control.AvailableProductTypes.Add(new KeyValuePair<string, ProductTypes>("Awning", ProductTypes.Awning));
                control.AvailableShapes.Add(new KeyValuePair<string, WindowTypes>("Circle", WindowTypes.FullCircle));
                control.AvailableShapes.Add(new KeyValuePair<string, WindowTypes>("Octagon", WindowTypes.Octagon));
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                var changeType = (ComboBox)control.Controls.Find("cbxChangeType", true)[0];
                // The change type shows Shape, and the shape combo box shows Octagon.
                Assert.Equal(TemplateTypes.Shape, changeType.SelectedValue);
                Assert.Equal(WindowTypes.Octagon, ((ComboBox)control.Controls.Find("cbxShape", true)[0]).SelectedValue);

                // Switching the target to product type is expected to clear the shape on save.
                changeType.SelectedValue = TemplateTypes.ProductType;
                ((ComboBox)control.Controls.Find("cbxProductType", true)[0]).SelectedValue = ProductTypes.Awning;
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(ProductTypes.Awning, rule.ActionInformation.TargetProductType);
                // Only the chosen kind of target is kept.
                Assert.Equal(WindowTypes.NotSet, rule.ActionInformation.TargetShape);
            }
        }
    
        [Fact]
        public void AnNFRCRuleShowsItsTargetFieldAndSavesTheOneChosenTellingTheActionOfIt()
        {
            // The rule's target question holds the GapFill2 field as its integer ID.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.NFRC, ActionInformation = new ActionInformation { TargetQuestion = new SimpleRuleQuestion { GenericIntID = (int)TormeVex.NFRCFields.GapFill2 } } };
            using (var form = new Form())
            {
                var control = new NFRCTargetControl();
                // The control is initialized with the data access proxy from ActionControlTests.
                control.Initialize((WeltaRiaEditor.Data.IEditorDataAccess)new ActionControlTests.NoLookupsDataAccess().GetTransparentProxy());
                // Each field is offered as its integer value paired with its enum name.
                foreach (var field in new[] { TormeVex.NFRCFields.GapFill1, TormeVex.NFRCFields.GapFill2, TormeVex.NFRCFields.FT_Assembly })
                    control.NFRCFields.Add(new KeyValuePair<int, string>((int)field, field.ToString()));
                var told = new List<TormeVex.NFRCFields>();
                // Records the field from every SelectedNFRCFieldChanged event; the values argument
                // is ignored.
                control.SelectedNFRCFieldChanged += (field, values) => told.Add(field);
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                var fields = (ComboBox)control.Controls.Find("cboNFRCField", true)[0];
                // Loading selects the rule's field by its integer value.
                Assert.Equal((int)TormeVex.NFRCFields.GapFill2, fields.SelectedValue);
                fields.SelectedValue = (int)TormeVex.NFRCFields.FT_Assembly;
                // Changing the selection raises the event with the new field.
                Assert.Equal(TormeVex.NFRCFields.FT_Assembly, told.Last());
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal((int)TormeVex.NFRCFields.FT_Assembly, rule.ActionInformation.TargetQuestion.GenericIntID);
                // Saving also sets the question's condition type, not just its field ID.
                Assert.Equal(QuestionConditionTypes.NonRestConfigurationOption, rule.ActionInformation.TargetQuestion.QuestionConditionType);
            }
        }
    }
}
