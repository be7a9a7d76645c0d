/*
 * These tests check the rule builder's action controls by loading a rule into each control,
 * reading the widgets it sets, editing one widget and saving back into the rule. Most tests give
 * the control a RealProxy for IEditorDataAccess that answers every call with an empty value, so no
 * lookup list has entries and a control sees only what the test adds. Each control is placed on a
 * Form that is shown before loading. Every test then calls LoadRuleDetails with a fresh load error
 * manager, finds child widgets by name, changes one value, calls SaveDetailsToRule and asserts on
 * the rule. The tests check only the boolean results of load and save, not the error managers.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class ActionControlTests
    {
        /// <summary>The editor's data access with no lookup tables: each list it is asked for is empty.</summary>
        internal class NoLookupsDataAccess : RealProxy
        {
            /// <summary>
            /// Passing the interface type lets GetTransparentProxy return an object that can be
            /// cast to IEditorDataAccess, with every member call on it sent to Invoke.
            /// </summary>
            public NoLookupsDataAccess() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var method = (MethodInfo)call.MethodBase;
                // The argument array is cloned so out parameters can be filled without writing
                // into the message's own array.
                var args = (object[])call.Args.Clone();
                foreach (var parameter in method.GetParameters())
                    if (parameter.IsOut) args[parameter.Position] = Empty(parameter.ParameterType.GetElementType());
                // The return value comes from the same Empty rule, and the filled argument copy is
                // handed back as the out arguments.
                return new ReturnMessage(Empty(method.ReturnType), args, args.Length, call.LogicalCallContext, call);
            }

            /// <summary>
            /// Void and string give null, and an array type gives a zero-length array of its
            /// element type. Any other type goes to Activator.CreateInstance, so a value type gets
            /// its zero value and a class gets an instance from its public parameterless
            /// constructor. A type without one, such as an interface, makes CreateInstance throw.
            /// </summary>
            private static object Empty(Type type)
            {
                if (type == typeof(void) || type == typeof(string)) return null;
                return type.IsArray ? Array.CreateInstance(type.GetElementType(), 0) : Activator.CreateInstance(type);
            }
        }

        /// <summary>
        /// Builds the visibility control on the empty data access and adds two custom functions,
        /// IDs 4 and 9, which the custom-function test switches between. It then shows the control
        /// on the caller's form, and the caller's using block disposes that form.
        /// </summary>
        private static ShowEnableHideDisableActionControl VisibilityAction(Form form)
        {
            var control = new ShowEnableHideDisableActionControl();
            control.Initialize((IEditorDataAccess)new NoLookupsDataAccess().GetTransparentProxy());
            control.AvailableCustomFunctions.Add(new KeyValuePair<string, int>("HideOnSmallUnits", 4));
            control.AvailableCustomFunctions.Add(new KeyValuePair<string, int>("ShowForDealers", 9));
            form.Controls.Add(control);
            form.Show();
            return control;
        }

        [Fact]
        public void AQuestionVisibilityRuleHidingItsQuestionIsSavedAsTheHideActionTheDescriptionsRead()
        {
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowQuestionVisibility, ActionInformation = new ActionInformation { Action = SRActions.QAHide } };
            using (var form = new Form())
            {
                var control = VisibilityAction(form);
                // This test sets the target filtering flags before loading; the custom-function
                // test loads without calling this.
                control.UpdateFilteringOptionsForTarget(true, false);
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                Assert.True(((CheckBox)control.Controls.Find("chkHide", true)[0]).Checked);
                // Action is cleared before saving, so the next assertion passes only if saving
                // writes QAHide from the checked box rather than leaving the loaded value in
                // place.
                rule.ActionInformation.Action = SRActions.None;
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.QAHide, rule.ActionInformation.Action);
            }
        }

        [Fact]
        public void AQuestionVisibilityRuleRunningACustomFunctionShowsItAndSavesTheOneChosen()
        {
            // CustomActionFunctionID 4 matches the HideOnSmallUnits entry that VisibilityAction
            // adds.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowQuestionVisibility, ActionInformation = new ActionInformation { Action = SRActions.QAExecuteCutomCode, CustomActionFunctionID = 4 } };
            using (var form = new Form())
            {
                var control = VisibilityAction(form);
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                var functions = (ComboBox)control.Controls.Find("cbxCustomFunction", true)[0];
                Assert.Equal(4, functions.SelectedValue);
                // Switching to 9 means the saved ID and name must come from the combo box. The
                // name assertion expects ShowForDealers, the text paired with 9 in
                // AvailableCustomFunctions.
                functions.SelectedValue = 9;
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.QAExecuteCutomCode, rule.ActionInformation.Action);
                Assert.Equal(9, rule.ActionInformation.CustomActionFunctionID);
                Assert.Equal("ShowForDealers", rule.ActionInformation.CustomAction.Name);
            }
        }
    
        [Fact]
        public void AnNFRCRuleAppendingToItsFieldLoadsAndSavesAsTheAppendActionTheDescriptionsRead()
        {
            // The rule starts as an append action whose target answer value is "-A", and the test
            // expects the append radio button and the text box to reflect it.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.NFRC, ActionInformation = new ActionInformation { Action = SRActions.QANFRCAppendLookup, TargetQuestion = new SimpleRuleQuestion { AnswerValue = "-A" } } };
            using (var form = new Form())
            {
                var control = new NFRCActionControl();
                control.Initialize((IEditorDataAccess)new NoLookupsDataAccess().GetTransparentProxy());
                form.Controls.Add(control);
                form.Show();
                // The NFRC field is set to FT_Assembly with an empty array of configuration values
                // before the rule is loaded.
                control.OnNFRCFieldChange(TormeVex.NFRCFields.FT_Assembly, new NFRCConfigurationValue[0]);
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                Assert.True(((RadioButton)control.Controls.Find("rbAppend", true)[0]).Checked);
                var value = (TextBox)control.Controls.Find("txtAnswerValue", true)[0];
                Assert.Equal("-A", value.Text);
                value.Text = "-B";
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.QANFRCAppendLookup, rule.ActionInformation.Action);
                Assert.Equal("-B", rule.ActionInformation.TargetQuestion.AnswerValue);
                // The data access has no lookup tables to choose from, and the saved lookup table
                // ID is expected to be 0.
                Assert.Equal(0, rule.ActionInformation.RuleLookupTableID);
            }
        }
    
        [Fact]
        public void ABOMValueRuleAppendingItsStandardValueLoadsAndSavesAsTheConcatenationTheBOMRulesUse()
        {
            // This rule's ActionInformation is the BOMRuleAction subtype, which carries
            // StandardValue; the save assertions cast back to it.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowPartValue, ActionInformation = new BOMRuleAction { Action = SRActions.ConcatenateA2B, StandardValue = "-X" } };
            using (var form = new Form())
            {
                var control = new BOMValueActionControl();
                control.Initialize((IEditorDataAccess)new NoLookupsDataAccess().GetTransparentProxy());
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                var modification = (ComboBox)control.Controls.Find("cbValueModificationType", true)[0];
                var value = (ComboBox)control.Controls.Find("cbxStandardValue", true)[0];
                // The modification combo's selected item is compared by its string form with the
                // ValueModificationTypes entry for the same concatenation.
                Assert.Equal(ValueModificationTypes.ConcatenateA2B, modification.SelectedItem.ToString());
                Assert.Equal("-X", value.Text);
                value.Text = "-Y";
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.ConcatenateA2B, rule.ActionInformation.Action);
                Assert.Equal("-Y", ((BOMRuleAction)rule.ActionInformation).StandardValue);
            }
        }
    
        [Fact]
        public void ABOMValueRuleRunningAFunctionLookupShowsEachArgumentInTheGridAndSavesTheValueTyped()
        {
            // This test uses a different data access whose Answers are keyed by method name. It
            // holds three name/options pairs for GetBOMVirtualFunctionParameters: Width and Height
            // with no options, and Side with Left and Right.
            var data = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            data.Answers["GetBOMVirtualFunctionParameters"] = new[] { new KeyValuePair<string, string[]>("Width", new string[0]), new KeyValuePair<string, string[]>("Height", new string[0]), new KeyValuePair<string, string[]>("Side", new[] { "Left", "Right" }) };
            // VirtualFunctionID 3 matches the "Mull size" lookup added below, whose value is the
            // string "3".
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowPartValue, ActionInformation = new BOMRuleAction { Action = SRActions.ConcatenateA2B, VirtualFunctionID = 3 } };
            using (var form = new Form())
            {
                var control = new BOMValueActionControl();
                control.Initialize((IEditorDataAccess)data.GetTransparentProxy());
                control.AvailableFunctionLookups.Add(new KeyValuePair<string, string>("Mull size", "3"));
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                var grid = (DataGridView)control.Controls.Find("dgvLookupFunctionArguments", true)[0];
                // There are three rows, one for each parameter pair: Width, Height and Side in
                // that order.
                Assert.Equal(3, grid.Rows.Count);
                // The argument rows lie inside the part of the grid its panel shows.
                Assert.True(grid.Top + grid.GetRowDisplayRectangle(2, false).Bottom <= grid.Parent.ClientSize.Height);
                // Row 1 is Height. The saved VirtualFunctionArgs is expected to use the same index
                // as the grid row, so "30" lands at [1].
                grid.Rows[1].Cells["clmArgumentValue"].Value = "30";
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal("30", ((BOMRuleAction)rule.ActionInformation).VirtualFunctionArgs[1]);
            }
        }
    
        [Fact]
        public void ADrawingParameterRuleIncreasingItsNumericValueLoadsAndSavesAsTheIncreaseTheDescriptionsRead()
        {
            // The action starts as an increase with FloatValue 2.5, which the text box is expected
            // to show as "2.5".
            var action = new SetParameterValueDrawingRuleAction { Action = SRActions.DrawingParameterIncrease, FloatValue = 2.5f };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.SetDrawingParameterValue, ActionInformation = action };
            using (var form = new Form())
            {
                var control = new DrawingParameterValueActionControl();
                control.Initialize((IEditorDataAccess)new NoLookupsDataAccess().GetTransparentProxy());
                // The source parameter is set to a Number value type before loading.
                control.SourceParameter = new DrawingParametricParameter { ValueType = ParametricParameterValueTypes.Number };
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                Assert.True(((RadioButton)control.Controls.Find("optIncreaseValue", true)[0]).Checked);
                var value = (TextBox)control.Controls.Find("tbxStandardValue", true)[0];
                Assert.Equal("2.5", value.Text);
                value.Text = "4";
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.DrawingParameterIncrease, action.Action);
                // The typed text "4" is expected to come back as the float 4.
                Assert.Equal(4f, action.FloatValue);
            }
        }
    
        [Fact]
        public void AnAnswerPropertyOverrideRuleShowsItsValueAndSavesTheOneTypedAsTheSetActionItsDescriptionReads()
        {
            // The rule sets property Color to Red on the answer named Frame. The standard-answer
            // radio button and the value box are expected to show this.
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.WindowAnswersDisplayPropertyOverride, ActionInformation = new ActionInformation { Action = SRActions.QABOMSet, TargetPropertyName = "Color", TargetPropertyValue = "Red", TargetQuestion = new SimpleRuleQuestion { AnswerName = "Frame" } } };
            using (var form = new Form())
            {
                var control = new QnASettingActionControl();
                control.Initialize((IEditorDataAccess)new NoLookupsDataAccess().GetTransparentProxy());
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                Assert.True(((RadioButton)control.Controls.Find("radStandardAnswerSetting", true)[0]).Checked);
                var value = (TextBox)control.Controls.Find("tbxAnswerValue", true)[0];
                Assert.Equal("Red", value.Text);
                value.Text = "Blue";
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.QABOMSet, rule.ActionInformation.Action);
                Assert.Equal("Blue", rule.ActionInformation.TargetPropertyValue);
            }
        }
    
        [Fact]
        public void APricingRuleIncreasingItsQuantityByAStandardValueLoadsAndSavesAsTheQuantityIncrease()
        {
            // The price mod, lookup and variable IDs are -1 and the standard variable is NotSet.
            // The test checks only that the Adder of 2 round-trips as an increase in quantity.
            var action = new PricingRuleAction { Action = SRActions.PlusQuantity, Adder = 2, ValuePriceModID = -1, ValuePricingLookupID = -1, ValuePricingVariableID = -1, ValueStandardPricingVariable = StandardCalculations.NotSet };
            var rule = new RuleDefinition { RuleType = SimpleRuleTypes.Pricing, ActionInformation = action };
            using (var form = new Form())
            {
                var control = new PricingValueActionControl();
                // The pricing control's Initialize takes an extra leading argument, given 0 here,
                // before the data access.
                control.Initialize(0, (IEditorDataAccess)new NoLookupsDataAccess().GetTransparentProxy());
                form.Controls.Add(control);
                form.Show();
                var loadErrors = new RuleDetailLoadErrorManager();

                Assert.True(control.LoadRuleDetails(rule, ref loadErrors));
                Assert.Equal(ValueModificationTypes.PlusQuantity, ((ComboBox)control.Controls.Find("cbModificationType", true)[0]).SelectedItem.ToString());
                var value = (TextBox)control.Controls.Find("tbxStandardValue", true)[0];
                Assert.Equal("2", value.Text);
                value.Text = "3";
                var saveErrors = new RuleDetailSaveErrorManager();
                Assert.True(control.SaveDetailsToRule(rule, ref saveErrors));
                Assert.Equal(SRActions.PlusQuantity, action.Action);
                // TargetPriceModProperty is not set when the action is built, yet after saving it
                // is expected to be Quantity.
                Assert.Equal(PriceModProperties.Quantity, action.TargetPriceModProperty);
                Assert.Equal(3, action.Adder);
            }
        }
    }
}
