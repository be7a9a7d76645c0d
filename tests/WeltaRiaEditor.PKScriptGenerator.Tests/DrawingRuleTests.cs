/*
 * Generates drawing rule code, compiles it as the PK library's drawing entry 150, and calls the
 * compiled NonCS_DrawingLogic to check parametric names, glass image placement and parameter
 * values on White and Bronze units. The first test drives DrawingScriptGenerator directly and
 * loads the result through the TelvoTia class factory from a temporary client folder. The others
 * go through ScriptGenerator and RulesInMemory via DrawingEntry and load the assembly themselves.
 * Each rule starts from ScriptGeneratorTests' White-condition helper with its type and action
 * replaced.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using WeltaRia;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>A switch drawing parametric rule written by the drawing generator into the PK library's drawing logic.</summary>
    public class DrawingRuleTests
    {
        private static T Call<T>(string name, params object[] args)
        {
            return (T)typeof(ScriptGeneratorTests).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
        }

        [Fact]
        public void ASwitchParametricRuleCompiledAndLoadedThroughTheClassFactoryNamesItsParametricWhereItsConditionHolds()
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            rule.RuleType = SimpleRuleTypes.SwitchDrawingParametric;
            // The action names the Casement parametric, to be chosen where the White condition
            // holds.
            rule.ActionInformation = new SetParametricDrawingRuleAction { RuleActionID = 1, DrawingParametric = new DrawingParametric { BackendName = "Casement" } };
            var generator = new DrawingScriptGenerator(new GenerateScriptOptions(), (WeltaRiaEditor.Data.IEditorDataAccess)new ScriptGeneratorTests.RulesInMemory().GetTransparentProxy());
            // Only the switch rules are passed and the other rule lists are empty; the compile
            // unit is built for version 1038.0.0.0 and then written out as script text.
            string script = generator.GenerateDrawingScript(generator.GenerateGeneratedDrawingScriptCompileUnit(new RuleDefinitionList { rule }, new List<RuleDefinitionList>(), new RuleDefinitionList(), new Version(1038, 0, 0, 0)));

            // The drawing entry (PK library 150) in a client folder's library folder, where the class factory looks for PK<ID>.dll.
            string client = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(Path.Combine(client, "library"));
            File.Copy(ScriptGeneratorTests.CompiledLibrary(script, "WeltaRia.PKLibrary", "PK150"), Path.Combine(client, "library", "PK150.dll"));
            // The factory is initialized on the temporary folder and then asked for
            // GeneratedScript_Drawing from pklibrary 150, which it takes from the copied DLL.
            var factory = new TelvoTia();
            factory.Initialize(false, null, client, "Company", client, null, (int)CompiledPKDLLTypes.VBNET, null, null, -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            var drawing = (WeltaRia.PKLibrary.NonCS_DrawingLogic)factory.GetObject("pklibrary", "150", "GeneratedScript_Drawing", 0);

            AWindow white = Call<AWindow>("Unit", "White"), bronze = Call<AWindow>("Unit", "Bronze");
            var info = new WeltaRia.PKLibrary.DrawingInformation();
            // GetParametricName fills info by ref; Bronze gets a new DrawingInformation so White's
            // name can't carry over, and its null name means no name was set.
            drawing.GetParametricName(white, ref info);
            Assert.Equal("Casement", info.ParametricName);
            info = new WeltaRia.PKLibrary.DrawingInformation();
            drawing.GetParametricName(bronze, ref info);
            Assert.Null(info.ParametricName);
        }

        /// <summary>The drawing entry (150) the orchestrator writes of these rules for that standard PK version, compiled as the PK library's.</summary>
        private static WeltaRia.PKLibrary.NonCS_DrawingLogic DrawingEntry(string standardPKVersion, Action<ScriptGeneratorTests.RulesInMemory> rules)
        {
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = standardPKVersion };
            rules(data);
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllDrawing = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);
            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            // A GUID in the assembly name gives each call its own DLL, so several entries can be
            // loaded in one test run.
            string library = ScriptGeneratorTests.CompiledLibrary(data.Scripts[150], "WeltaRia.PKLibrary", "PK150" + Guid.NewGuid().ToString("N"));
            return (WeltaRia.PKLibrary.NonCS_DrawingLogic)Activator.CreateInstance(Assembly.LoadFile(library).GetType("WeltaRia.PKLibrary.GeneratedScript_Drawing"));
        }

        private static RuleDefinition WhereWhite(SimpleRuleTypes type, ActionInformation action)
        {
            var rule = Call<RuleDefinition>("HideColonialWhereWhite");
            // The rule and its condition get the same type.
            rule.RuleType = rule.ConditionInformation.RuleType = type;
            rule.ActionInformation = action;
            return rule;
        }

        [Fact]
        public void AnEntryDoorGlassImageLocationRuleCompilesIntoTheDrawingEntryAndDrawsTheGlassBehindTheSlabWhereItsConditionHolds()
        {
            var drawing = DrawingEntry("1038.0.0.0", data => data.Rules[SimpleRuleTypes.GlassImageLocation] = new RuleDefinitionList {
                WhereWhite(SimpleRuleTypes.GlassImageLocation, new EntryDoorRuleAction { RuleActionID = 1, GlassLocation = GlassImageLocation.BottomGA }) });

            // BottomGA on a White unit draws the glass behind the slab; Bronze gets false.
            Assert.True(drawing.DrawGlassImageBehindSlab(Call<AWindow>("Unit", "White")));
            Assert.False(drawing.DrawGlassImageBehindSlab(Call<AWindow>("Unit", "Bronze")));
        }

        [Fact]
        public void AParameterRuleOfAnEarlierStandardPKCompilesAndSetsItsParameterWhenTheUnitIsDrawn()
        {
            var drawing = DrawingEntry("3.5.1020.0", data =>
            {
                var label = new DrawingParametricParameter { BackendName = "Label", ValueType = ParametricParameterValueTypes.String };
                var rules = new RuleDefinitionList { WhereWhite(SimpleRuleTypes.SetDrawingParameterValue, new SetParameterValueDrawingRuleAction { RuleActionID = 1, DrawingParameter = label, StringValue = "Oak" }) };
                // The list is tied to the Casement parametric, and both infos below name Casement
                // so that the rule reaches them.
                rules.DrawingParametricName = "Casement";
                // For this standard PK version, the parameter rules are handed over in the
                // BomRules slot of the Drawing type.
                data.BomRules[SimpleRuleTypes.Drawing] = new List<RuleDefinitionList> { rules };
            });
            var white = new WeltaRia.PKLibrary.DrawingInformation { ParametricName = "Casement" };
            var bronze = new WeltaRia.PKLibrary.DrawingInformation { ParametricName = "Casement" };

            drawing.GetParameters(Call<AWindow>("Unit", "White"), ref white, 0);
            drawing.GetParameters(Call<AWindow>("Unit", "Bronze"), ref bronze, 0);

            Assert.Equal("Oak", white.Parameters.GetStringValue("Label"));
            // Bronze fails the condition, so no Label parameter is added at all.
            Assert.False(bronze.Parameters.Contains("Label"));
        }

        [Fact]
        public void TheDrawingEntryOfAStandardPKVersionOfFivePartsInTheVisualizationRangeTakesTheDetailDrawingID()
        {
            // A five-part version string, which System.Version cannot parse; the generated entry
            // is still expected to carry the DetailDrawingID parameter.
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = "1037.2.1.114.5" };
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllDrawing = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);
            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            Assert.Contains("ByVal DetailDrawingID As Integer", data.Scripts[150]);
        }
    }
}
