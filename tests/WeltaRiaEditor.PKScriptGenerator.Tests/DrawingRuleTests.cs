using System;
using System.Reflection;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>A switch drawing parametric rule written by the drawing generator into the PK library's drawing logic.</summary>
    public class DrawingRuleTests
    {
        private static T Call<T>(string name, params object[] args)
        {
            return (T)typeof(ScriptGeneratorTests).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static, null, Array.ConvertAll(args, a => a.GetType()), null).Invoke(null, args);
        }

        [Fact]
        public void ASwitchParametricRuleNamesItsParametricWhereItsConditionHolds()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.RuleType = SimpleRuleTypes.SwitchDrawingParametric;
            rule.ActionInformation = new SetParametricDrawingRuleAction { RuleActionID = 1, DrawingParametric = new DrawingParametric { BackendName = "Casement" } };
            var generator = new DrawingScriptGenerator(new GenerateScriptOptions(), (WeltaRiaEditor.Data.IEditorDataAccess)new ScriptGeneratorTests.RulesInMemory().GetTransparentProxy());
            string script = generator.GenerateDrawingScript(generator.GenerateGeneratedDrawingScriptCompileUnit(new RuleDefinitionList { rule }, new System.Collections.Generic.List<RuleDefinitionList>(), new RuleDefinitionList(), new Version(1038, 0, 0, 0)));

            var drawing = (WeltaRia.PKLibrary.NonCS_DrawingLogic)Call<object>("Compiled", script, "WeltaRia.PKLibrary", "GeneratedScript_Drawing");
            WeltaRia.AWindow white = Call<WeltaRia.AWindow>("Unit", "White"), bronze = Call<WeltaRia.AWindow>("Unit", "Bronze");
            var info = new WeltaRia.PKLibrary.DrawingInformation();
            drawing.GetParametricName(white, ref info);
            Assert.Equal("Casement", info.ParametricName);
            info = new WeltaRia.PKLibrary.DrawingInformation();
            drawing.GetParametricName(bronze, ref info);
            Assert.Null(info.ParametricName);
        }
    }
}
