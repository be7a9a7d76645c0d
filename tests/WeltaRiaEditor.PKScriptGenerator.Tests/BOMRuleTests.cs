/*
 * Builds bill-of-materials rules in memory, lets ScriptGenerator write them into the PK library's
 * entry 140, then compiles that entry and calls the compiled class to check part values and part
 * exclusions. Each test starts from the rule of ScriptGeneratorTests' HideColonialWhereWhite
 * helper, reached through reflection like Unit, and changes only its ID, type and action. The
 * generator reads the rules and writes the script through the same RulesInMemory proxy, so
 * data.Scripts[140] holds the base class before GenerateScript and the generated text after it.
 * Where the Color condition is kept, White units meet it and Bronze units don't.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>BOM rules written by the orchestrator into the PK library's bill of materials entry (140), compiled and run.</summary>
    public class BOMRuleTests
    {
        /// <summary>Part 12's rule of that ID, type and action on a window whose Color is White.</summary>
        private static RuleDefinition PartRuleWhereWhite(int ruleID, SimpleRuleTypes type, SRActions action, string value = null, RuleLookup lookup = null)
        {
            // Calls the non-public static HideColonialWhereWhite of ScriptGeneratorTests for its
            // rule and keeps that rule's condition; only the ID, type and action are replaced
            // below.
            var rule = (RuleDefinition)typeof(ScriptGeneratorTests).GetMethod("HideColonialWhereWhite", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            rule.RuleID = ruleID;
            // The chained assignment gives the rule and its condition the same type, so the two
            // never disagree.
            rule.RuleType = rule.ConditionInformation.RuleType = type;
            // Every action targets part 12, the ID also set as BOMTargetID on the lists and passed
            // as the part argument of GetPartValue and CSAssemblyPartFiltering; value and lookup
            // are both optional, so a rule carries whichever it needs.
            rule.ActionInformation = new BOMRuleAction { RuleActionID = 1, Action = action, StandardValue = value, LookupTable = lookup, TargetPartID = 12 };
            return rule;
        }

        [Fact]
        public void AStandardPK1015BillOfMaterialsCompilesAndItsPartValueAndExclusionRulesHoldWhereTheirConditionsDo()
        {
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = "3.5.1020.0" };
            // An attribute lookup of group 4: at run time the compiled rule asks the data access
            // for it, and SillTable answers "10" only for group "4".
            var sills = new RuleLookup { ID = 3, GroupID = 4, Name = "Sills", BOMLookupType = BOMRuleLookupTypes.Attribute };
            // Both value rules hold on a White unit and apply in list order: rule 7 replaces the
            // value with the looked-up "10", then rule 8 multiplies it by 2.5, giving the "25"
            // asserted below; in the other order the result would be "10".
            var values = new RuleDefinitionList { PartRuleWhereWhite(7, SimpleRuleTypes.WindowPartValue, SRActions.ReplaceValue, lookup: sills),
                PartRuleWhereWhite(8, SimpleRuleTypes.WindowPartValue, SRActions.MultiplyValue, "2.5") };
            // One hide rule on the same part, in its own list under the exclusion type.
            var exclusions = new RuleDefinitionList { PartRuleWhereWhite(9, SimpleRuleTypes.WindowPartExclusion, SRActions.Hide) };
            // Both lists target part 12, matching each action's TargetPartID.
            values.BOMTargetID = exclusions.BOMTargetID = 12;
            data.BomRules[SimpleRuleTypes.WindowPartValue] = new List<RuleDefinitionList> { values };
            data.BomRules[SimpleRuleTypes.WindowPartExclusion] = new List<RuleDefinitionList> { exclusions };
            // The entry's starting text is an empty generated class over NonCS_BillOfMaterials;
            // the generator fills it with the rule code and writes it back under the same key.
            data.Scripts[140] = "Imports WeltaRia\nImports TormeVex\nImports WeltaRia.PKLibrary\nPublic Class GeneratedScript_BillOfMaterials\n    Inherits NonCS_BillOfMaterials\nEnd Class\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllBOM = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            // Status messages are gathered so that a failed generation shows them as the
            // assertion's message.
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);

            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            string script = data.Scripts[140];
            // The lookup's ID, group and name are written as literals into the generated code.
            Assert.Contains("oRule.SetLookupProperties(3, 4, \"Sills\")", script);
            Assert.Contains("If FormatAsSingle(rc, fRC) Then", script);
            // Compiles the generated entry on its own into namespace PKSample and creates the
            // generated class itself, as no PK class is layered over it in this test.
            var bom = (WeltaRia.PKLibrary.NonCS_BillOfMaterials)Activator.CreateInstance(Assembly.LoadFile(ScriptGeneratorTests.CompiledLibrary(script, "PKSample", "PKSampleBOM")).GetType("PKSample.GeneratedScript_BillOfMaterials"));
            // The lookup rule reads its value through DataAccess at run time; SillTable is what
            // supplies the "10" it replaces with.
            bom.DataAccess = (WeltaRia.Data.IDataAccess)new SillTable().GetTransparentProxy();
            bom.DebugMode = true;

            // White: the lookup's "10" times 2.5 is "25". Bronze: neither value rule holds, so the
            // value stays empty.
            Assert.Equal("25", bom.GetPartValue(Unit("White"), 3, 12));
            Assert.Equal("", bom.GetPartValue(Unit("Bronze"), 3, 12));
            // False means the part is filtered out: the hide rule holds for White only, so Bronze
            // keeps the part.
            Assert.False(bom.CSAssemblyPartFiltering(Unit("White"), 3, 12));
            Assert.True(bom.CSAssemblyPartFiltering(Unit("Bronze"), 3, 12));
        }

        [Fact]
        public void AStandardPK1015BillOfMaterialsCompilesItsCustomAndVirtualFunctionValueRulesAndRunsThemWithTheUnitAndAssembly()
        {
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = "3.5.1020.0" };
            // Rule 7 replaces the value with the result of the PK's custom BOM value function
            // SillLength.
            var custom = PartRuleWhereWhite(7, SimpleRuleTypes.WindowPartValue, SRActions.ReplaceValue);
            ((BOMRuleAction)custom.ActionInformation).CustomValueFunction = new CustomFunction(5, "SillLength", CustomFunctionTypes.BOMValue);
            // Rule 8 appends the result of VF_Times, called with "x" and "2" after the rule
            // attributes.
            var vf = PartRuleWhereWhite(8, SimpleRuleTypes.WindowPartValue, SRActions.SuffixValue);
            ((BOMRuleAction)vf.ActionInformation).VirtualFunction = new BOMVirtualFunction(6, "Times", "VF_Times");
            ((BOMRuleAction)vf.ActionInformation).VirtualFunctionArgs = new[] { "x", "2" };
            var values = new RuleDefinitionList { custom, vf };
            values.BOMTargetID = 12;
            data.BomRules[SimpleRuleTypes.WindowPartValue] = new List<RuleDefinitionList> { values };
            // The PK's own class over the generated one, as WeltaRia.PKLibrary's BillOfMaterials, with its custom BOM value (by the unit and assembly), and a virtual function.
            data.Scripts[140] = "Imports WeltaRia\nImports TormeVex\nImports WeltaRia.PKLibrary\nPublic Class GeneratedScript_BillOfMaterials\n    Inherits NonCS_BillOfMaterials\nEnd Class\n";
            // CustomBOMValue returns the function name, the window's Color answer and
            // ParentAssemblyID; VF_Times returns its first argument followed by ParentAssemblyID
            // times its second.
            const string pk = "Public Class BillOfMaterials\n    Inherits GeneratedScript_BillOfMaterials\n"
                + "    Protected Overrides Function CustomBOMValue(FunctionName As String, Params As CustomBOMValueParam) As String\n"
                + "        Return FunctionName & \" \" & Params.Attributes.ReferenceWindow.QuestionGroups(\"Options\").Questions(\"Color\").CurrentAnswer.BackendName & \" \" & Params.Attributes.ParentAssemblyID\n    End Function\nEnd Class\n"
                + "Public Module VirtualFunctions\n    Public Function VF_Times(oAttributes As NonCS_BillOfMaterials.BOMLookupRoutineAttributes, Sep As String, Factor As String) As String\n"
                + "        Return Sep & (oAttributes.ParentAssemblyID * CInt(Factor))\n    End Function\nEnd Module\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllBOM = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);

            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            string script = data.Scripts[140];
            // The virtual function call is written with the rule attributes first and each
            // argument as a string literal.
            Assert.Contains("sVal = VF_Times(oAttributes, \"x\", \"2\")", script);
            // Compiles the generated entry with the PK text appended and creates
            // PKSample.BillOfMaterials, the derived class, so its CustomBOMValue override is the
            // one reached; no DataAccess is set because no rule looks anything up.
            var bom = (WeltaRia.PKLibrary.NonCS_BillOfMaterials)Activator.CreateInstance(Assembly.LoadFile(ScriptGeneratorTests.CompiledLibrary(script + pk, "PKSample", "PKSampleBOMFunctions")).GetType("PKSample.BillOfMaterials"));
            bom.DebugMode = true;

            // With ParentAssemblyID 3, rule 7 gives "SillLength White 3" and rule 8 appends "x" &
            // 3 * 2 = "x6", so the whole value is "SillLength White 3x6".
            Assert.Equal("SillLength White 3x6", bom.GetPartValue(Unit("White"), 3, 12));
            Assert.Equal("", bom.GetPartValue(Unit("Bronze"), 3, 12));
        }

        [Fact]
        public void ExclusionRulesWithACustomConditionCompileAndExcludeThePartWhereThePKsConditionHolds()
        {
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = "3.5.1020.0" };
            // The same custom-condition hide rule is generated for window, wrapping and mull part
            // exclusions, each in its own list; only the window exclusion is run below, the other
            // two need only compile.
            foreach (SimpleRuleTypes type in new[] { SimpleRuleTypes.WindowPartExclusion, SimpleRuleTypes.WrappingPartExclusion, SimpleRuleTypes.MullPartExclusion })
            {
                RuleDefinition rule = PartRuleWhereWhite(9, type, SRActions.Hide);
                // The condition asks the PK's CustomCondition for IsTall and compares its result
                // with Equal.
                rule.ConditionInformation.CustomConditionFunction = new CustomFunction(5, "IsTall", CustomFunctionTypes.CustomCondition);
                rule.ConditionInformation.ConditionTypes.CustomConditionCondition = ConditionTypes.Equal;
                var exclusions = new RuleDefinitionList { rule };
                exclusions.BOMTargetID = 12;
                data.BomRules[type] = new List<RuleDefinitionList> { exclusions };
            }
            data.Scripts[140] = "Imports WeltaRia\nImports TormeVex\nImports WeltaRia.PKLibrary\nPublic Class GeneratedScript_BillOfMaterials\n    Inherits NonCS_BillOfMaterials\nEnd Class\n";
            // The PK's own class over the generated one, as WeltaRia.PKLibrary's BillOfMaterials, answering the window's custom condition.
            const string pk = "Public Class BillOfMaterials\n    Inherits GeneratedScript_BillOfMaterials\n"
                + "    Protected Overrides Function CustomCondition(FunctionName As String, Params As CustomWindowBOMExclusionConditionParam) As Boolean\n"
                + "        Return FunctionName = \"IsTall\" AndAlso Params.SourceWindow.EntryDoorGroupID = 0\n    End Function\nEnd Class\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllBOM = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);

            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            // Creates the PK's derived class so the generated exclusion code reaches its
            // CustomCondition override.
            var bom = (WeltaRia.PKLibrary.NonCS_BillOfMaterials)Activator.CreateInstance(Assembly.LoadFile(ScriptGeneratorTests.CompiledLibrary(data.Scripts[140] + pk, "PKSample", "PKSampleBOMCustomExclusions")).GetType("PKSample.BillOfMaterials"));
            WeltaRia.AWindow low = Unit("White");
            // EntryDoorGroupID 1 makes IsTall false, so this White unit keeps the part.
            low.EntryDoorGroupID = 1;

            // A plain White unit meets both the Color and the custom condition, so the part is
            // filtered out; Bronze fails the Color condition and keeps it.
            Assert.False(bom.CSAssemblyPartFiltering(Unit("White"), 3, 12));
            Assert.True(bom.CSAssemblyPartFiltering(low, 3, 12));
            Assert.True(bom.CSAssemblyPartFiltering(Unit("Bronze"), 3, 12));
        }

        [Fact]
        public void AMullPartExclusionOnTheMullsLengthCompilesAndExcludesThePartOfALongMull()
        {
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = "3.5.1020.0" };
            RuleDefinition rule = PartRuleWhereWhite(9, SimpleRuleTypes.MullPartExclusion, SRActions.Hide);
            // Clearing the Source drops the Color condition, leaving the mull's length as the only
            // condition.
            rule.ConditionInformation.Source = null;
            // The condition holds where the mull's length is greater than 30.
            rule.ConditionInformation.MullLength = 30;
            rule.ConditionInformation.ConditionTypes.MullLengthCondition = ConditionTypes.GreaterThan;
            var exclusions = new RuleDefinitionList { rule };
            exclusions.BOMTargetID = 12;
            data.BomRules[SimpleRuleTypes.MullPartExclusion] = new List<RuleDefinitionList> { exclusions };
            data.Scripts[140] = "Imports WeltaRia\nImports TormeVex\nImports WeltaRia.PKLibrary\nPublic Class GeneratedScript_BillOfMaterials\n    Inherits NonCS_BillOfMaterials\nEnd Class\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllBOM = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);

            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            // The generated condition picks the mull's measure by its orientation.
            Assert.Contains("IIf(mull.MullOrientation", data.Scripts[140]);
            var bom = (WeltaRia.PKLibrary.NonCS_BillOfMaterials)Activator.CreateInstance(Assembly.LoadFile(ScriptGeneratorTests.CompiledLibrary(data.Scripts[140], "PKSample", "PKSampleBOMMull")).GetType("PKSample.GeneratedScript_BillOfMaterials"));
            // A vertical mull 2 wide and 40 high: the test expects its height, 40 > 30, to meet
            // the condition, not its width of 2.
            var mull = new WeltaRia.Mull(WeltaRia.MullOrientations.Vertical) { Width = 2, Height = 40 };
            var common = new WeltaRia.VSACommon();
            // The mull filter takes the shared VSACommon as well; here it holds one White window.
            common.Windows.Add(Unit("White"));

            // At 40 > 30 the part is excluded (False); at 20 the condition fails and the part is
            // kept (True).
            Assert.False(bom.CSMullAssemblyPartFiltering(mull, common, 3, 12));
            mull.Height = 20;
            Assert.True(bom.CSMullAssemblyPartFiltering(mull, common, 3, 12));
        }

        /// <summary>A data access whose attribute table of group 4 holds "10".</summary>
        private class SillTable : System.Runtime.Remoting.Proxies.RealProxy
        {
            public SillTable() : base(typeof(WeltaRia.Data.IAppDataAccess)) { }
            public override System.Runtime.Remoting.Messaging.IMessage Invoke(System.Runtime.Remoting.Messaging.IMessage msg)
            {
                var call = (System.Runtime.Remoting.Messaging.IMethodCallMessage)msg;
                // Every member other than LookupAttribute, and any lookup whose fourth argument
                // isn't "4", gets null.
                object result = call.MethodName == "LookupAttribute" && (string)call.Args[3] == "4" ? "10" : null;
                // Hands back the call's own arguments unchanged alongside the result.
                return new System.Runtime.Remoting.Messaging.ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// Builds a unit whose Color answer is the given name, through the non-public Unit helper
        /// of ScriptGeneratorTests.
        /// </summary>
        private static WeltaRia.AWindow Unit(string color) => (WeltaRia.AWindow)typeof(ScriptGeneratorTests).GetMethod("Unit", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { color });
    }
}
