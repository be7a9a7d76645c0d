using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class RuleDetailsHostTests
    {
        private static TargetActionConditionRuleDetailsControl Host(WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess data, Form form)
        {
            var host = new TargetActionConditionRuleDetailsControl();
            host.Initialize(WeltaRiaEditor.Tests.EditorMemory.Editor(data));
            form.Controls.Add(host);
            form.Show();
            return host;
        }

        [Fact]
        public void ALimitationRuleOpensWithItsCustomFunctionChosenAndSavesIt()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetCustomFunctions"] = new[] { new KeyValuePair<string, int>("Max width", 7) };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowApplicationLimitation, ActionInformation = new LimitationRuleAction { CustomActionFunctionID = 7, DisplayMessage = "Too wide" } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(host.LoadRuleDetails(rule, ref loadErrors), string.Join(", ", loadErrors.ErrorMessages));
                Assert.Equal(7, ((ComboBox)form.Controls.Find("cboCustomFunction", true).Single()).SelectedValue);
                ((LimitationRuleAction)rule.ActionInformation).CustomActionFunctionID = 0;
                var saveErrors = new RuleDetailSaveErrorManager();
                host.SaveDetailsToRule(rule, ref saveErrors);
                Assert.Equal(7, ((LimitationRuleAction)rule.ActionInformation).CustomActionFunctionID);
            }
        }

        [Fact]
        public void ADetailDrawingRuleTellsItsActionTheDrawingChosen()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetAllDetailDrawings"] = new List<DetailDrawing> { new DetailDrawing { ID = 4, Name = "Sill", Type = DetailDrawingType.Drawing } };
            data.Answers["GetEDMLModels"] = new[] { new KeyValuePair<int, string>(1, "SillModel") };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.DetailDrawing, ActionInformation = new DetailDrawingDrawingRuleAction { DetailDrawing = new DetailDrawing { ID = 4 }, EDMLModelName = "SillModel" } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                ((ComboBox)form.Controls.Find("cbxEDMLModelNames", true).Single()).SelectedIndex = -1;

                // With no model chosen for a drawing, the check names the missing model.
                var errors = new RuleDetailValidationErrorManager();
                Assert.False(host.AreRuleDetailsValid(rule, ref errors));
                Assert.Contains(Strings.EDMLmodelNeeded, errors.ErrorMessages);
            }
        }

        [Fact]
        public void TheConditionsOfferTheCustomConditionFunctionsOfTheRuleTypeOnly()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetCustomFunctions"] = new[] { new KeyValuePair<string, int>("Max width", 7) };
            var limitation = new RuleDefinition { RuleType = SimpleRuleTypes.WindowApplicationLimitation, ActionInformation = new LimitationRuleAction() };
            var transform = new RuleDefinition { RuleType = SimpleRuleTypes.WindowTransform, ActionInformation = new ActionInformation() };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(limitation, ref loadErrors);
                Assert.Single(((TreeView)form.Controls.Find("tvAvailableFields", true).Single()).Nodes.Find("CustomFunctions", false));
                Assert.Contains(data.Calls, c => c.MethodName == "GetCustomFunctions" && Equals(c.Args[0], CustomFunctionTypes.LimitationCondition));

                host.LoadRuleDetails(transform, ref loadErrors);
                Assert.Empty(((TreeView)form.Controls.Find("tvAvailableFields", true).Single()).Nodes.Find("CustomFunctions", false));
            }
        }
    }
}
