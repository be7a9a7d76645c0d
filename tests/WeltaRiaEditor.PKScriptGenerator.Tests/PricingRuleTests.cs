using System;
using System.Collections.Generic;
using System.Reflection;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>A price book's rule written by the orchestrator into the PK library's pricing entry.</summary>
    public class PricingRuleTests
    {
        [Fact]
        public void APriceRuleWithoutAStandardVariableIsWrittenFromItsAdderWhereItsConditionHolds()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Unit, MaxValue = 1000 };
            var rule = (RuleDefinition)typeof(ScriptGeneratorTests).GetMethod("HideColonialWhereWhite", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            rule.RuleType = SimpleRuleTypes.Pricing;
            rule.ActionInformation = new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.Set, Adder = 25 };
            var data = new ScriptGeneratorTests.RulesInMemory();
            data.Support.PriceMods.Add(labor);
            data.Rules[SimpleRuleTypes.Pricing] = new RuleDefinitionList { rule };
            data.Scripts[135] = "Imports WeltaRia.PKLibrary\nPublic Class Pricing\n    Inherits NonCS_Pricing\nEnd Class\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllPricing = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);

            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));

            string script = data.Scripts[135];
            Assert.Contains("tmpCondition = winProps.iPType = ProductTypes.DirectSet AndAlso winProps.QV2_Options_ColorAnswer = \"White\"", script);
            Assert.Contains("fVal = 0.0F", script);
            Assert.Contains("fVal = fVal + 25", script);
        }
    }
}
