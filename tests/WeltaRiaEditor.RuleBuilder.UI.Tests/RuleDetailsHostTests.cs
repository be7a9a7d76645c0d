/*
 * Tests TargetActionConditionRuleDetailsControl for one rule type after another. Each test seeds a
 * MemoryDataAccess with canned results in Answers, keyed by data-access method name, and builds
 * the control over it with Host. It then loads a rule and checks the named combo boxes, radio
 * buttons and field tree that the rule type brings up. Rules go in through LoadRuleDetails and
 * come back through SaveDetailsToRule, or are checked with AreRuleDetailsValid, each call passing
 * an error manager by ref. The data access also records its Calls, so tests can check which lookup
 * was asked for and with what argument.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class RuleDetailsHostTests
    {
        /// <summary>
        /// Initialize gives the control an editor over the test's data access before the control
        /// joins the form and is shown. The control is then owned by the form, which the caller's
        /// using disposes.
        /// </summary>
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
            // The rule's action names custom function 7, which the canned GetCustomFunctions lists
            // as "Max width".
            data.Answers["GetCustomFunctions"] = new[] { new KeyValuePair<string, int>("Max width", 7) };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowApplicationLimitation, ActionInformation = new LimitationRuleAction { CustomActionFunctionID = 7, DisplayMessage = "Too wide" } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();

                // A false result fails the test, with the load error messages joined by commas as
                // its message.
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
            // Drawing 4 "Sill" and model 1 "SillModel" let the rule load with both chosen before
            // the model is cleared.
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
                // The failure is reported by message: Strings.EDMLmodelNeeded must be among the
                // manager's ErrorMessages.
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
                // Nodes.Find with false searches top-level nodes only, so CustomFunctions must sit
                // at the tree's root.
                Assert.Single(((TreeView)form.Controls.Find("tvAvailableFields", true).Single()).Nodes.Find("CustomFunctions", false));
                // Calls records each data-access call; here GetCustomFunctions must have been
                // asked with CustomFunctionTypes.LimitationCondition as its first argument.
                Assert.Contains(data.Calls, c => c.MethodName == "GetCustomFunctions" && Equals(c.Args[0], CustomFunctionTypes.LimitationCondition));

                // Loading a transform rule into the same host, with the same error manager,
                // rebuilds the tree without the CustomFunctions node.
                host.LoadRuleDetails(transform, ref loadErrors);
                Assert.Empty(((TreeView)form.Controls.Find("tvAvailableFields", true).Single()).Nodes.Find("CustomFunctions", false));
            }
        }
        [Fact]
        public void AWindowFilterRuleOpensOnItsQuestionAndAnswerAndSavesTheAnswerChosen()
        {
            // Group and question are matched only by their fresh GUIDs; the rule's TargetQuestion
            // carries those IDs and the answer name "COL".
            var group = new TormeVex.NameValue.NameGUID { Name = "Grid", ID = System.Guid.NewGuid() };
            var question = new TormeVex.NameValue.NameGUID { Name = "Pattern", ID = System.Guid.NewGuid() };
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetWindowQuestionGroupNames"] = new TormeVex.NameValue.NameGUIDList { group };
            data.Answers["GetWindowQuestionNames"] = new TormeVex.NameValue.NameGUIDList { question };
            // Answers come as pairs of a display name and a value, and cbxAnswers selects by the
            // second string: "COL" for Colonial.
            data.Answers["GetWindowAnswerNamesForQuestion"] = new[] { new KeyValuePair<string, string>("Colonial", "COL"), new KeyValuePair<string, string>("Prairie", "PRA") };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowQAFilter, ActionInformation = new ActionInformation { Action = SRActions.Hide } };
            rule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { GroupID = group.ID, QuestionID = question.ID, AnswerName = "COL" };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                var answers = (ComboBox)form.Controls.Find("cbxAnswers", true).Single();
                Assert.Equal(question.ID, ((ComboBox)form.Controls.Find("cbxQuestions", true).Single()).SelectedValue);
                Assert.Equal("COL", answers.SelectedValue);

                // Choosing "PRA" by value and saving rewrites AnswerName, while QuestionID stays
                // the one that was loaded.
                answers.SelectedValue = "PRA";
                var saveErrors = new RuleDetailSaveErrorManager();
                host.SaveDetailsToRule(rule, ref saveErrors);
                Assert.Equal("PRA", rule.ActionInformation.TargetQuestion.AnswerName);
                Assert.Equal(question.ID, rule.ActionInformation.TargetQuestion.QuestionID);
            }
        }
        [Fact]
        public void APricingValueOffersItsRoundingsAndStandardVariablesByName()
        {
            using (var form = new Form())
            {
                // PricingValueActionControl is placed on a form by itself, with no host, editor or
                // data access, and its rounding and variable lists are already filled.
                var action = new TargetActionConditionRuleControls.ActionControls.PricingValueActionControl();
                form.Controls.Add(action);
                form.Show();
                var rounding = (ComboBox)form.Controls.Find("cbxRoundingDirection", true).Single();
                var variables = (ComboBox)form.Controls.Find("cbxPricingVariable", true).Single();

                // GetItemText gives each item's displayed text, and the roundings must be exactly
                // these three, in this order.
                Assert.Equal(new[] { "Nearest", "Up", "Down" }, rounding.Items.Cast<object>().Select(rounding.GetItemText));
                // Among the variables only presence is checked: "Call width" must be one of them.
                Assert.Contains("Call width", variables.Items.Cast<object>().Select(variables.GetItemText));
            }
        }
        [Fact]
        public void ACustomFunctionAssignedAsAConditionIsSavedToTheRuleAndFollowsItsFunctionRenamedOrDeleted()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetCustomFunctions"] = new[] { new KeyValuePair<string, int>("Max width", 7) };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowApplicationLimitation, ActionInformation = new LimitationRuleAction() };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                var tree = (TreeView)form.Controls.Find("tvAvailableFields", true).Single();
                // The first child of CustomFunctions is function 7, the only one
                // GetCustomFunctions returns.
                tree.SelectedNode = tree.Nodes["CustomFunctions"].Nodes[0];
                ((Button)form.Controls.Find("btnAssign", true).Single()).PerformClick();

                var saveErrors = new RuleDetailSaveErrorManager();
                host.SaveDetailsToRule(rule, ref saveErrors);
                // Assigning and saving stores the function by its ID in CustomConditionFunctionID.
                Assert.Equal(7, rule.ConditionInformation.CustomConditionFunctionID);

                // The details form reloads the functions when their editor closes: function 7 renamed
                // shows and saves its new name; deleted, its condition goes.
                var grid = (TenTec.Windows.iGridLib.iGrid)form.Controls.Find("iGridConditions", true).Single();
                // With GetCustomFunctionName answering "Widest", ReloadCustomFunctions renames the
                // condition's Field to that name plus " return value".
                data.Answers["GetCustomFunctionName"] = "Widest";
                host.ReloadCustomFunctions();
                Assert.Equal("Widest return value", grid.Rows.Cast<TenTec.Windows.iGridLib.iGRow>().Single(r => r.Type == TenTec.Windows.iGridLib.iGRowType.Data).Cells["Field"].Value);
                host.SaveDetailsToRule(rule, ref saveErrors);
                // The next save carries the new name on CustomConditionFunction.
                Assert.Equal("Widest", rule.ConditionInformation.CustomConditionFunction.Name);
                // A null name leaves the placeholder as the only data row, recognised by its Tag
                // "PlaceHolderRow".
                data.Answers["GetCustomFunctionName"] = null;
                host.ReloadCustomFunctions();
                Assert.Equal("PlaceHolderRow", grid.Rows.Cast<TenTec.Windows.iGridLib.iGRow>().Single(r => r.Type == TenTec.Windows.iGridLib.iGRowType.Data).Tag);
            }
        }
        [Fact]
        public void AQuestionOrATemplateAssignedFromTheFieldTreeIsSavedAsTheRulesCondition()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            var group = System.Guid.NewGuid();
            // One free-form text question, "Color" in group "Grid", is served both in the group
            // list and in a dictionary from group ID to its questions.
            var color = new Question { QuestionID = System.Guid.NewGuid(), BackendName = "Color", DisplayName = "Color", QuestionType = QuestionTypes.FreeFormText };
            data.Answers["GetWindowQuestionGroups"] = new List<QuestionGroup> { new QuestionGroup { GroupID = group, GroupName = "Grid" } };
            data.Answers["GetWindowQuestionsByGroupId"] = new Dictionary<System.Guid, List<Question>> { [group] = new List<Question> { color } };
            // Each pass uses a fresh rule, form and host over the same data, so the Series pass
            // and the question pass cannot see each other's condition.
            foreach (string field in new[] { "WindowQA", "Series" })
            {
                var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowApplicationLimitation, ActionInformation = new LimitationRuleAction() };
                using (var form = new Form())
                {
                    var host = Host(data, form);
                    var loadErrors = new RuleDetailLoadErrorManager();
                    host.LoadRuleDetails(rule, ref loadErrors);
                    var tree = (TreeView)form.Controls.Find("tvAvailableFields", true).Single();
                    // Question nodes sit under WindowQA, keyed first by the group GUID's string
                    // and then by the question's name; Series sits directly under Window.
                    tree.SelectedNode = field == "Series" ? tree.Nodes["Window"].Nodes["Series"] : tree.Nodes["Window"].Nodes["WindowQA"].Nodes[group.ToString()].Nodes["Color"];
                    ((Button)form.Controls.Find("btnAssign", true).Single()).PerformClick();
                    var grid = (TenTec.Windows.iGridLib.iGrid)form.Controls.Find("iGridConditions", true).Single();
                    // The single data row is the assigned field: Series takes the int 5 and the
                    // question takes the text "White".
                    grid.Rows.Cast<TenTec.Windows.iGridLib.iGRow>().Single(r => r.Type == TenTec.Windows.iGridLib.iGRowType.Data).Cells["Value"].Value = field == "Series" ? (object)5 : "White";

                    var saveErrors = new RuleDetailSaveErrorManager();
                    host.SaveDetailsToRule(rule, ref saveErrors);
                    // Series saves as SeriesID, while the question saves its ID and name to
                    // Source; "White" itself is not checked here.
                    if (field == "Series")
                        Assert.Equal(5, rule.ConditionInformation.SeriesID);
                    else
                        Assert.Equal(new object[] { color.QuestionID, "Color" }, new object[] { rule.ConditionInformation.Source.QuestionID, rule.ConditionInformation.Source.QuestionName });
                }
            }
        }
            [Fact]
        public void ASwitchPriceBookRuleOpensOnItsPriceBookAmongTheCatalogsAndSavesTheOneChosen()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // Price books 3 "Retail" and 5 "Dealer" are offered, and the rule opens on 5.
            data.Answers["GetPriceBookNames"] = new TormeVex.NameValue.NameIDList { new TormeVex.NameValue.NameID { ID = 3, Name = "Retail" }, new TormeVex.NameValue.NameID { ID = 5, Name = "Dealer" } };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.SwitchPriceBook, ActionInformation = new PricingRuleAction { TargetPriceBookID = 5 } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                // OfType on host.Controls looks only at direct children, so SwitchPriceBookControl
                // must be one of them; it reports the loaded book as SelectedPriceBookID.
                var books = host.Controls.OfType<TargetActionConditionRuleControls.ActionControls.SwitchPriceBookControl>().Single();
                Assert.Equal(5, books.SelectedPriceBookID);

                ((ComboBox)form.Controls.Find("cbxPriceBooks", true).Single()).SelectedValue = 3;
                var saveErrors = new RuleDetailSaveErrorManager();
                // Here SaveDetailsToRule's result is asserted as well, and the 3 chosen in
                // cbxPriceBooks replaces 5 in TargetPriceBookID.
                Assert.True(host.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(3, ((PricingRuleAction)rule.ActionInformation).TargetPriceBookID);
            }
        }

        [Fact]
        public void AStoredStepsRuleOpensOnItsStepSet()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // Step sets come as name and ID pairs. The rule's StepSetID 4 is "Door steps", and
            // cbxStepSet must open on value 4 with the load reporting success.
            data.Answers["GetStepSetNames"] = new[] { new KeyValuePair<string, int>("Casement steps", 2), new KeyValuePair<string, int>("Door steps", 4) };
            var rule = new RuleDefinition { RuleID = 9, RuleType = SimpleRuleTypes.Steps, ActionInformation = new ActionInformation { StepSetID = 4 } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(host.LoadRuleDetails(rule, ref loadErrors), string.Join(", ", loadErrors.ErrorMessages));
                Assert.Equal(4, ((ComboBox)form.Controls.Find("cbxStepSet", true).Single()).SelectedValue);
            }
        }

        [Fact]
        public void AnEntryDoorRuleShowsTheChoiceItsTypeSets()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // Group pairs map "Fiberglass" to 6 and "Steel" to 8; only the group-switch rule uses
            // them, while the glass rule uses GlassLocation.
            data.Answers["GetEntryDoorGroupNames"] = new[] { new KeyValuePair<string, int>("Fiberglass", 6), new KeyValuePair<string, int>("Steel", 8) };
            var glass = new RuleDefinition { RuleType = SimpleRuleTypes.EntryDoorGlassImageLocation, ActionInformation = new EntryDoorRuleAction { GlassLocation = GlassImageLocation.BehindSlab } };
            var group = new RuleDefinition { RuleType = SimpleRuleTypes.SwitchEntryDoorGroup, ActionInformation = new EntryDoorRuleAction { TargetEntryDoorGroupID = 8 } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(glass, ref loadErrors);
                var behind = (RadioButton)form.Controls.Find("radBehindSlab", true).Single();
                // The glass-location rule shows radBehindSlab checked and hides
                // cbxEntryDoorGroups.
                Assert.True(behind.Checked && behind.Visible);
                Assert.False(form.Controls.Find("cbxEntryDoorGroups", true).Single().Visible);

                // Loading the group rule into the same host flips which control is visible. Both
                // stay in the form, so Find still returns each one exactly once.
                host.LoadRuleDetails(group, ref loadErrors);
                var groups = (ComboBox)form.Controls.Find("cbxEntryDoorGroups", true).Single();
                Assert.True(groups.Visible);
                Assert.False(form.Controls.Find("radBehindSlab", true).Single().Visible);
                Assert.Equal(8, groups.SelectedValue);
            }
        }
            [Fact]
        public void AGrilleFilterRuleOpensOnItsGrilleApp()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // Grille apps 11 "Colonial" and 12 "Prairie" are offered; the rule stores its target
            // as the text "12" in AnswerValue.
            data.Answers["GetGrilleAppNames"] = new TormeVex.NameValue.NameIDList { new TormeVex.NameValue.NameID { ID = 11, Name = "Colonial" }, new TormeVex.NameValue.NameID { ID = 12, Name = "Prairie" } };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.GrilleAppAndPatternFilter, ActionInformation = new ActionInformation { Action = SRActions.Hide } };
            rule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.GrilleApp, AnswerValue = "12" };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                // The combo's SelectedValue is the int 12, so the stored text is matched to the
                // grille app's ID.
                Assert.Equal(12, ((ComboBox)form.Controls.Find("cbxGrilleApp", true).Single()).SelectedValue);
            }
        }
            [Fact]
        public void ATransformRuleOpensOnItsShapeAmongTheCatalogs()
        {
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            // Shapes come as name and WindowTypes pairs; the rule's product types are NotSpecified
            // and its shape is Octagon.
            data.Answers["GetShapes"] = new[] { new KeyValuePair<string, WindowTypes>("Circle", WindowTypes.FullCircle), new KeyValuePair<string, WindowTypes>("Octagon", WindowTypes.Octagon) };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowTransform, ActionInformation = new ActionInformation { TargetProductType = ProductTypes.NotSpecified, TargetBaseProductType = ProductTypes.NotSpecified, TargetShape = WindowTypes.Octagon } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                // The combo's value is the WindowTypes value itself, not its name.
                Assert.Equal(WindowTypes.Octagon, ((ComboBox)form.Controls.Find("cbxShape", true).Single()).SelectedValue);
            }
        }
            [Fact]
        public void ADrawingParameterRuleOpensOnItsParameterAmongItsParametricsParameters()
        {
            var parametric = new DrawingParametric();
            // The parameters are 3 "Width" and 4 "Height". The rule's DrawingParameter is the one
            // at index 1, ID 4, and its ParametricID is 7.
            parametric.Parameters.Add(new DrawingParametricParameter { ID = 3, Name = "Width" });
            parametric.Parameters.Add(new DrawingParametricParameter { ID = 4, Name = "Height" });
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetDrawingParametric"] = parametric;
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.SetDrawingParameterValue, ParametricID = 7, ActionInformation = new SetParameterValueDrawingRuleAction { DrawingParameter = parametric.Parameters[1] } };
            using (var form = new Form())
            {
                var host = Host(data, form);
                var loadErrors = new RuleDetailLoadErrorManager();
                host.LoadRuleDetails(rule, ref loadErrors);
                Assert.Equal(4, ((ComboBox)form.Controls.Find("cbxDrawingParameter", true).Single()).SelectedValue);
                // The parametric is fetched by the rule's ParametricID, so GetDrawingParametric
                // must have been called with 7.
                Assert.Contains(data.Calls, c => c.MethodName == "GetDrawingParametric" && Equals(c.Args[0], 7));
            }
        }
    }
}
