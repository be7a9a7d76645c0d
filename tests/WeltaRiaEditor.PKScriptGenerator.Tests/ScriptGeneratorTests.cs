/*
 * Checks that simple rules become VB.NET script entries which compile and then act on units. Some
 * tests call SimpleRuleScriptGenerator for one rule type, wrap its components in FilterHead and
 * compile them. Others run the ScriptGenerator orchestrator over stored entries (105 for window
 * filters, 110 for wrapping), and that orchestrator rewrites them through RulesInMemory.
 * RulesInMemory answers the editor data access by method name, from dictionaries the test fills
 * and that saved scripts update. HideColonialWhereWhite is the base rule each test reshapes. Unit
 * builds the white or bronze direct set the compiled script is run on, and CompiledLibrary is also
 * used by PricingRuleTests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    public class ScriptGeneratorTests
    {
        /// <summary>The editor's data access handing the generator its rules of one type from memory.</summary>
        internal class RulesInMemory : RealProxy
        {
            /// <summary>
            /// This is keyed by rule type and read by the GetFullRules overload that returns a
            /// single RuleDefinitionList.
            /// </summary>
            public readonly Dictionary<SimpleRuleTypes, RuleDefinitionList> Rules = new Dictionary<SimpleRuleTypes, RuleDefinitionList>();
            /// <summary>
            /// This is keyed by PK library ID. GetPKLibraryScript reads it and SavePKLibraryScript
            /// writes it, so after generation it holds what the generator saved.
            /// </summary>
            public readonly Dictionary<int, string> Scripts = new Dictionary<int, string>();
            /// <summary>
            /// These are returned only by the GetFullRules overload that returns a list of lists.
            /// </summary>
            public readonly Dictionary<SimpleRuleTypes, List<RuleDefinitionList>> BomRules = new Dictionary<SimpleRuleTypes, List<RuleDefinitionList>>();
            public RuleSupportRecords Support = new RuleSupportRecords { PriceMods = new PriceModList() };
            /// <summary>
            /// Tests raise this to switch on version-dependent output, such as the Q&amp;A history
            /// at 1038.0.0.0.
            /// </summary>
            public string StandardPKVersion = "3.5.1020.0";
            public TemplateSettings Template = new TemplateSettings();

            public RulesInMemory() : base(typeof(IEditorDataAccess)) { }

            /// <summary>
            /// The call's arguments are copied so by-ref values can be set before returning. Any
            /// method not listed returns null.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                object[] args = call.Args.ToArray();
                object result = null;
                switch (call.MethodName)
                {
                    case "get_DBAppVersion": result = "3.5.1020.0"; break;
                    case "get_StandardPKVersion": result = StandardPKVersion; break;
                    // This sets both the by-ref argument and the return value to false.
                    case "UseDynamicNFRCRatings": args[0] = false; result = false; break;
                    case "GetTemplateSettings": result = Template; break;
                    // Both GetFullRules overloads share a name. The guarded case, tried first,
                    // catches the one whose return type is a list of lists.
                    case "GetFullRules" when ((System.Reflection.MethodInfo)call.MethodBase).ReturnType == typeof(List<RuleDefinitionList>):
                        result = BomRules.TryGetValue((SimpleRuleTypes)args[0], out List<RuleDefinitionList> bom) ? bom : new List<RuleDefinitionList>();
                        break;
                    case "GetFullRules":
                        RuleDefinitionList rules;
                        // A rule type with no entry yields an empty list, so the generator sees no
                        // rules of that type.
                        result = Rules.TryGetValue((SimpleRuleTypes)args[0], out rules) ? rules : new RuleDefinitionList();
                        break;
                    // A missing ID yields null, which the orchestrator reports as an empty script
                    // field.
                    case "GetPKLibraryScript": Scripts.TryGetValue((int)args[0], out string script); result = script; break;
                    // The script text is argument 0 and the library ID is argument 1.
                    case "SavePKLibraryScript": Scripts[(int)args[1]] = (string)args[0]; break;
                    case "GetPriceBooks": result = new PriceBookList { new PriceBook(1, "Retail") }; break;
                    case "GetRuleSupportRecords": result = Support; break;
                    // All three question-order lookups return 1.
                    case "GetWindowQuestionOrder": case "GetWrappingQuestionOrder": case "GetGrilleAppQuestionOrder": result = 1; break;
                }
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// This joins the Script text of every component not marked Delete, one per line.
        /// </summary>
        private static string Script(IEnumerable<ScriptComponent> components)
        {
            return string.Join(Environment.NewLine, components.Where(c => !c.Delete).Select(c => c.Script));
        }

        /// <summary>A window filter rule (5): where the unit is a direct set and its Color is White, hide Grid's Colonial.</summary>
        private static RuleDefinition HideColonialWhereWhite()
        {
            // The same group GUID serves both the condition's Color question and the target's Grid
            // question, since both are in Options.
            var options = Guid.NewGuid();
            var rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.WindowQAFilter);
            rule.RuleID = 5;
            rule.ActionInformation.RuleActionID = 1;
            // The condition applies to windows that are direct sets. The And and Or lists start
            // empty so tests can add to them.
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Window, ProductType = ProductTypes.DirectSet, AndedRules = new SimpleRuleList(), OrRules = new SimpleRuleList() };
            rule.ConditionInformation.Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.WindowQuestion, GroupID = options, GroupName = "Options", QuestionName = "Color", QuestionID = Guid.NewGuid(), QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer, AnswerName = "White" };
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.Equal;
            rule.ActionInformation.Action = SRActions.Hide;
            rule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.WindowQuestion, GroupID = options, GroupName = "Options", QuestionName = "Grid", QuestionID = Guid.NewGuid(), QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer, AnswerName = "Colonial" };
            return rule;
        }

        /// <summary>
        /// Only window filter rules are stored, and the generator writes them for version
        /// 3.5.1020.0.
        /// </summary>
        private static string WindowFilterScript(RuleDefinition rule)
        {
            var data = new RulesInMemory();
            data.Rules[SimpleRuleTypes.WindowQAFilter] = new RuleDefinitionList { rule };
            var generator = new SimpleRuleScriptGenerator(new GenerateScriptOptions(), (IEditorDataAccess)data.GetTransparentProxy());
            return Script(generator.GenerateWindowFilterScript(new Version(3, 5, 1020, 0)));
        }

        /// <summary>
        /// The generated filter compiled as the PK library's window question filtering script (ZALDETIA.CreateNewPK's
        /// compile, with the framework this run stands on in the configurator's folder).
        /// </summary>
        private static WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering CompiledFilter(string script)
        {
            // The generated members go inside the class that FilterHead opens, and this closes it.
            return Compiled(FilterHead + script + "\nEnd Class\n");
        }

        /// <summary>
        /// This gives the imports and a class header inheriting NonCS_WindowQuestionFiltering,
        /// without End Class. Orchestrator tests also store it as an entry's head.
        /// </summary>
        private const string FilterHead = "Imports WeltaRia\nImports TormeVex\nImports WeltaRia.PKLibrary\nImports WeltaRia.PKLibrary.SharedLibrary\n"
            + "Public Class GeneratedScript_WindowQuestionFiltering\n    Inherits NonCS_WindowQuestionFiltering\n";

        private static WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering Compiled(string source)
        {
            // Root namespace PKSample makes the compiled type
            // PKSample.GeneratedScript_WindowQuestionFiltering.
            string library = CompiledLibrary(source, "PKSample", "PKSample");
            return (WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering)Activator.CreateInstance(Assembly.LoadFile(library).GetType("PKSample.GeneratedScript_WindowQuestionFiltering"));
        }

        /// <summary>The PK source compiled by ZALDETIA.CreateNewPK's compile in a project of that root namespace; the library's file.</summary>
        internal static string CompiledLibrary(string source, string rootNamespace, string assemblyName)
        {
            // Framework assemblies are copied, overwriting older copies, into a
            // Configurators\PP\PP1 folder beside the compiler's assembly for the compile to use.
            string configurators = Path.Combine(Path.GetDirectoryName(typeof(ZALDETIA.CreateNewPK.VBNETCompile).Assembly.Location), @"Configurators\PP\PP1");
            Directory.CreateDirectory(configurators);
            foreach (Assembly framework in new[] { typeof(object).Assembly, typeof(Uri).Assembly, typeof(Microsoft.VisualBasic.Strings).Assembly, typeof(System.Drawing.Color).Assembly, typeof(System.Data.DataTable).Assembly, typeof(System.Xml.XmlDocument).Assembly, typeof(Enumerable).Assembly })
                File.Copy(framework.Location, Path.Combine(configurators, Path.GetFileName(framework.Location)), true);
            // The project XML supplies only the root namespace and the references list.
            string project = "<Project><PropertyGroup><RootNamespace>" + rootNamespace + "</RootNamespace></PropertyGroup><ItemGroup>"
                + string.Concat(new[] { "System.Drawing", "System.Data", "System.Xml", "System.Core", "WeltaRia.PKLibrary", "WeltaRia.PKLibrary.NonCS", "WeltaRia", "WeltaRia.Grille", "TormeVex", "WeltaRia.VSABase", "WeltaRia.Data", "ZALDETIA.Controls.RenderControl.Primes" }.Select(r => "<Reference Include=\"" + r + "\" />"))
                + "</ItemGroup></Project>";
            // Each compile writes into its own GUID-named temp folder.
            string output = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(output);
            // This returns the path of the compiled library file.
            return new ZALDETIA.CreateNewPK.VBNETCompile(1020, false, true, true).CompileAndSave(source, project, assemblyName, output, null, null, false);
        }

        /// <summary>A direct set unit whose Options group answers Color and offers Grid's Colonial.</summary>
        private static WeltaRia.AWindow Unit(string color)
        {
            // The unit is a direct set, so it meets the base rule's product-type condition.
            WeltaRia.AWindow unit = new WeltaRia.Window();
            unit.ProductType = WeltaRia.ProductTypes.DirectSet;
            unit.Dimensions = new WeltaRia.DimensionList();
            var options = new WeltaRia.QuestionGroup { BackendName = "Options" };
            // Color's current answer is the given color, which is what the base condition compares
            // with "White".
            options.Questions.Add(new WeltaRia.Question { BackendName = "Color", CurrentAnswer = new WeltaRia.Answer { BackendName = color } });
            var grid = new WeltaRia.Question { BackendName = "Grid" };
            // Grid offers only Colonial. Bronze asserts rely on it staying visible and unlocked
            // when no rule touches it.
            grid.Answers.Add(new WeltaRia.Answer { BackendName = "Colonial" });
            options.Questions.Add(grid);
            unit.QuestionGroups.Add(options);
            return unit;
        }

        /// <summary>
        /// The base rule compiled on its own hides Colonial on the white unit and leaves the bronze
        /// one alone.
        /// </summary>
        [Fact]
        public void AWindowFilterRuleIsWrittenIntoAScriptThatHidesItsAnswerWhereItsConditionHolds()
        {
            var filter = CompiledFilter(WindowFilterScript(HideColonialWhereWhite()));
            WeltaRia.AWindow white = Unit("White"), bronze = Unit("Bronze");

            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(bronze);

            Assert.False(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.True(bronze.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        /// <summary>
        /// Without a question name, the target is the Options group as a whole, so Lock reaches
        /// Grid inside it.
        /// </summary>
        [Fact]
        public void ALockRuleOnAQuestionGroupCompilesAndLocksTheGroupsQuestionsWhereItsConditionHolds()
        {
            RuleDefinition rule = HideColonialWhereWhite();
            rule.ActionInformation.Action = SRActions.Lock;
            rule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.WindowQuestion, GroupID = rule.ConditionInformation.Source.GroupID, GroupName = "Options" };
            var filter = CompiledFilter(WindowFilterScript(rule));
            WeltaRia.AWindow white = Unit("White"), bronze = Unit("Bronze");
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(bronze);

            Assert.True(white.QuestionGroups["Options"].Questions["Grid"].Locked);
            Assert.False(bronze.QuestionGroups["Options"].Questions["Grid"].Locked);
        }

        /// <summary>
        /// NFRCFieldSetting returns true and fills the dictionary only where the condition holds.
        /// Bronze gets false and an empty dictionary.
        /// </summary>
        [Fact]
        public void AnNFRCRuleCompilesAndSetsItsFieldForTheUnitsWhereItsConditionHolds()
        {
            RuleDefinition rule = HideColonialWhereWhite();
            rule.RuleType = SimpleRuleTypes.ViewDictionary;
            rule.ActionInformation.Action = SRActions.SetEnumString;
            rule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { GenericIntID = (int)TormeVex.NFRCFields.FT_UValue, AnswerValue = "0.30", AnswerName = "0.30" };
            var data = new RulesInMemory();
            data.Rules[SimpleRuleTypes.NFRC] = new RuleDefinitionList { rule };
            var generator = new SimpleRuleScriptGenerator(new GenerateScriptOptions(), (IEditorDataAccess)data.GetTransparentProxy());
            var entry = CompiledFilter(Script(generator.GenerateNFRCScript(new Version(3, 5, 1020, 0))));
            var white = new Dictionary<TormeVex.NFRCFields, string>();
            var bronze = new Dictionary<TormeVex.NFRCFields, string>();

            Assert.True(entry.NFRCFieldSetting(Unit("White"), ref white));
            Assert.False(entry.NFRCFieldSetting(Unit("Bronze"), ref bronze));

            Assert.Equal("0.30", white[TormeVex.NFRCFields.FT_UValue]);
            Assert.Empty(bronze);
        }

        /// <summary>
        /// The Or rule copies the Color question but asks for Black, so Colonial is hidden on white
        /// and black units and kept on bronze.
        /// </summary>
        [Fact]
        public void AFilterRuleHoldsWhereItsOwnConditionOrItsOrConditionHolds()
        {
            var rule = HideColonialWhereWhite();
            SimpleRuleQuestion color = rule.ConditionInformation.Source;
            var black = new SimpleRule { ConditionTarget = ConditionTargetType.Window, AndedRules = new SimpleRuleList(), OrRules = new SimpleRuleList() };
            black.Source = new SimpleRuleQuestion { Type = color.Type, GroupID = color.GroupID, GroupName = color.GroupName, QuestionName = color.QuestionName, QuestionID = color.QuestionID, QuestionConditionType = color.QuestionConditionType, AnswerName = "Black" };
            black.ConditionTypes.SourceQuestionCondition = ConditionTypes.Equal;
            rule.ConditionInformation.OrRules.Add(black);

            var filter = CompiledFilter(WindowFilterScript(rule));
            WeltaRia.AWindow white = Unit("White"), blackUnit = Unit("Black"), bronze = Unit("Bronze");
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(blackUnit);
            filter.WindowQuestionFiltering(bronze);

            Assert.False(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.False(blackUnit.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.True(bronze.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        /// <summary>
        /// The source becomes the Coating question of the unit's glass, so color no longer decides.
        /// Both units are white, and only the LowE glass hides Colonial.
        /// </summary>
        [Fact]
        public void AFilterRuleOnTheUnitsGlassCompilesAndHoldsWhereItsGlassAnswers()
        {
            var rule = HideColonialWhereWhite();
            rule.ConditionInformation.Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.Complete_Window_Glass_Name, GroupName = "GPQA", QuestionName = "Coating", QuestionID = Guid.NewGuid(), QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer, AnswerName = "LowE" };
            var filter = CompiledFilter(WindowFilterScript(rule));
            WeltaRia.AWindow lowE = Unit("White"), clear = Unit("White");
            foreach (var (unit, coating) in new[] { (lowE, "LowE"), (clear, "Clear") })
            {
                var glass = new WeltaRia.Glass(1);
                glass.Questions.Add(new WeltaRia.Question { BackendName = "Coating", CurrentAnswer = new WeltaRia.Answer { BackendName = coating } });
                unit.glass.Add(glass);
            }

            filter.WindowQuestionFiltering(lowE);
            filter.WindowQuestionFiltering(clear);

            Assert.False(lowE.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.True(clear.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        /// <summary>
        /// Generating a rule with no target throws an ApplicationException whose message names the
        /// rule's ID 5.
        /// </summary>
        [Fact]
        public void AFilterRuleWithoutATargetQuestionIsRefusedByItsID()
        {
            var rule = HideColonialWhereWhite();
            rule.ActionInformation.TargetQuestion = null;

            var error = Assert.Throws<ApplicationException>(() => WindowFilterScript(rule));

            Assert.Contains("Rule ID = 5", error.Message);
        }

        /// <summary>The window filter entry (105) of a whole PK written by the orchestrator over its stored head; its earlier members give way to the new.</summary>
        private static ScriptGenerator WindowFilterEntry(RulesInMemory data, List<string> messages)
        {
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateWindowGrilleQAFilters = true }, (IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);
            return generator;
        }

        /// <summary>
        /// The stored head uses "\r" line endings and holds an EarlierRun member. After generation
        /// EarlierRun is gone and the GrilleAppQuestionFiltering override is present, so the
        /// generator rewrites the class body over that head.
        /// </summary>
        [Fact]
        public void TheOrchestratorWritesTheWindowFilterEntryOfAPKThatCompilesAndFilters()
        {
            var data = new RulesInMemory();
            data.Rules[SimpleRuleTypes.WindowQAFilter] = new RuleDefinitionList { HideColonialWhereWhite() };
            data.Scripts[105] = FilterHead.Replace("\n", "\r") + "    Public Sub EarlierRun()\n    End Sub\nEnd Class\n";
            var messages = new List<string>();

            Assert.True(WindowFilterEntry(data, messages).GenerateScript(null), string.Join(Environment.NewLine, messages));
            var filter = Compiled(data.Scripts[105]);
            WeltaRia.AWindow white = Unit("White"), bronze = Unit("Bronze");
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(bronze);

            Assert.False(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.True(bronze.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.DoesNotContain("EarlierRun", data.Scripts[105]);
            Assert.Contains("Public Overrides Sub GrilleAppQuestionFiltering", data.Scripts[105]);
        }

        [Fact]
        public void AnEntryDoorGroupRuleWrittenIntoTheWindowFilterEntryCompilesAndSetsTheUnitsGroupWhereItsConditionHolds()
        {
            var data = new RulesInMemory();
            RuleDefinition rule = HideColonialWhereWhite();
            rule.RuleType = rule.ConditionInformation.RuleType = SimpleRuleTypes.SwitchEntryDoorGroup;
            rule.ActionInformation = new EntryDoorRuleAction { RuleActionID = 1, TargetEntryDoorGroupID = 7 };
            data.Rules[SimpleRuleTypes.SwitchEntryDoorGroup] = new RuleDefinitionList { rule };
            // A bare head is enough; the orchestrator fills the body.
            data.Scripts[105] = FilterHead + "End Class\n";
            var messages = new List<string>();

            Assert.True(WindowFilterEntry(data, messages).GenerateScript(null), string.Join(Environment.NewLine, messages));
            var filter = Compiled(data.Scripts[105]);
            WeltaRia.AWindow white = Unit("White"), bronze = Unit("Bronze");
            filter.SetEntryDoorGroupID(white);
            filter.SetEntryDoorGroupID(bronze);

            // Only the white unit gets group 7. Bronze keeps the default 0.
            Assert.Equal(7, white.EntryDoorGroupID);
            Assert.Equal(0, bronze.EntryDoorGroupID);
        }

        /// <summary>
        /// Grille app rules go into entry 105 and wrapping rules into entry 110. Entry 110's class
        /// is renamed, so it is compiled under its own assembly name and type.
        /// </summary>
        [Fact]
        public void GrilleAppAndWrappingSettingRulesCompileIntoTheirEntriesAndSetTheDefaultAnswerWhereTheUnitsConditionHolds()
        {
            var data = new RulesInMemory();
            foreach (var type in new[] { SimpleRuleTypes.GrilleAppQASetting, SimpleRuleTypes.WrappingQASetting })
            {
                RuleDefinition rule = HideColonialWhereWhite();
                rule.RuleType = rule.ConditionInformation.RuleType = type;
                rule.ActionInformation.Action = SRActions.SetDefaultAnswer;
                rule.ActionInformation.TargetQuestion.Type = type == SimpleRuleTypes.GrilleAppQASetting ? SimpleRuleQuestionTypes.GrilleAppQuestion : SimpleRuleQuestionTypes.WrappingQuestion;
                data.Rules[type] = new RuleDefinitionList { rule };
            }
            data.Scripts[105] = FilterHead + "End Class\n";
            data.Scripts[110] = FilterHead.Replace("GeneratedScript_WindowQuestionFiltering", "GeneratedScript_WrappingQuestionFiltering") + "End Class\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateWindowGrilleQAFilters = true, GenerateWrapQAFilters = true }, (IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);

            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            var filter = Compiled(data.Scripts[105]);
            string wrapping = CompiledLibrary(data.Scripts[110], "PKSample", "PKSampleWrapping");
            var wrapFilter = (WeltaRia.PKLibrary.NonCS_WindowQuestionFiltering)Activator.CreateInstance(Assembly.LoadFile(wrapping).GetType("PKSample.GeneratedScript_WrappingQuestionFiltering"));
            foreach (string color in new[] { "White", "Bronze" })
            {
                // The grille app's window is a white or bronze unit, so the condition reads that
                // window's Color.
                WeltaRia.AGrilleApp app = new WeltaRia.clsGrilleApp { window = Unit(color) };
                app.Questions.Add(new WeltaRia.Question { BackendName = "Grid" });
                WeltaRia.AVSAWrapping wrap = new WeltaRia.VSAWrapping();
                wrap.Windows.Add(Unit(color));
                var options = new WeltaRia.QuestionGroup { BackendName = "Options" };
                options.Questions.Add(new WeltaRia.Question { BackendName = "Grid" });
                wrap.QuestionGroups.Add(options);

                // Both setting methods return true for either color. Only white gets Colonial as
                // Grid's default answer.
                Assert.True(filter.GrilleAppQuestionSetting(app));
                Assert.True(wrapFilter.WrappingQuestionSetting(wrap));
                Assert.Equal(color == "White" ? "Colonial" : null, app.Questions["Grid"].DefaultAnswer);
                Assert.Equal(color == "White" ? "Colonial" : null, wrap.QuestionGroups["Options"].Questions["Grid"].DefaultAnswer);
            }
        }

        /// <summary>
        /// Colonial starts hidden on both units, so only the Show rule can make it visible, and
        /// only on white.
        /// </summary>
        [Fact]
        public void AShowRuleOfAPKThatKeepsTheQAScriptHistoryCompilesAndShowsItsAnswerWhereItsConditionHolds()
        {
            // From standard PK 1019.1 the generator logs each answer shown or hidden in the Q&A script history.
            var data = new RulesInMemory { StandardPKVersion = "1038.0.0.0" };
            RuleDefinition rule = HideColonialWhereWhite();
            rule.ActionInformation.Action = SRActions.Show;
            data.Rules[SimpleRuleTypes.WindowQAFilter] = new RuleDefinitionList { rule };
            data.Scripts[105] = FilterHead + "End Class\n";
            var messages = new List<string>();

            Assert.True(WindowFilterEntry(data, messages).GenerateScript(null), string.Join(Environment.NewLine, messages));
            Assert.Contains("SharedLibrary.QAHistoryActions.Show", data.Scripts[105]);
            var filter = Compiled(data.Scripts[105]);
            WeltaRia.AWindow white = Unit("White"), bronze = Unit("Bronze");
            white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible = false;
            bronze.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible = false;
            filter.WindowQuestionFiltering(white);
            filter.WindowQuestionFiltering(bronze);

            Assert.True(white.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
            Assert.False(bronze.QuestionGroups["Options"].Questions["Grid"].Answers["Colonial"].Visible);
        }

        /// <summary>
        /// Nothing is stored, so GetPKLibraryScript returns null. The orchestrator reports entry
        /// 105 as empty, fails and saves no script.
        /// </summary>
        [Fact]
        public void TheOrchestratorReportsAnEmptyLibraryEntryAndSavesNothing()
        {
            var data = new RulesInMemory();
            var messages = new List<string>();

            Assert.False(WindowFilterEntry(data, messages).GenerateScript(null));

            Assert.Contains("The Script field is empty for the PKLibrary ID 105", messages);
            Assert.Empty(data.Scripts);
        }

        [Fact]
        public void ADimensionTableSettingRuleCompilesAndSetsItsQuestionToTheTablesValueForTheUnitsSize()
        {
            // A window setting rule (white direct sets) whose Grid text takes the Sizes table's value at the unit's size.
            RuleDefinition rule = HideColonialWhereWhite();
            rule.RuleType = SimpleRuleTypes.WindowQuestionSetting;
            rule.ActionInformation.Action = SRActions.Set;
            rule.ActionInformation.TargetQuestion.QuestionConditionType = QuestionConditionTypes.Text;
            rule.ActionInformation.RuleLookupTableID = 3;
            // GroupID 1 and the unit's size reach the lookup. SizesTable folds them into the text
            // that becomes Grid's value.
            rule.ActionInformation.RuleLookup = new RuleLookup { Name = "Sizes", GroupID = 1, LookupType = RuleLookupTypes.Dimensional, CalcDimension = CustomCalculationDimensions.UnitSizes };
            var data = new RulesInMemory();
            data.Rules[SimpleRuleTypes.WindowQuestionSetting] = new RuleDefinitionList { rule };
            var setting = CompiledFilter(Script(new SimpleRuleScriptGenerator(new GenerateScriptOptions(), (IEditorDataAccess)data.GetTransparentProxy()).GenerateWindowSettingScript(new Version(3, 5, 1020, 0))));

            // The setting script calls the table through DataAccess, so this must be set before
            // WindowQuestionSetting runs.
            setting.DataAccess = (WeltaRia.Data.IDataAccess)new SizesTable().GetTransparentProxy();
            WeltaRia.AWindow unit = Unit("White");
            unit.Width = 35;
            unit.Height = 45;

            setting.WindowQuestionSetting(unit);

            Assert.Equal("Sizes 1: 35 x 45", unit.QuestionGroups["Options"].Questions["Grid"].CurrentStringValue);
        }

        /// <summary>A data access whose dimension table's value at a size names the table, group and size it was asked for.</summary>
        private class SizesTable : RealProxy
        {
            public SizesTable() : base(typeof(WeltaRia.Data.IDataAccess)) { }
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // This builds "Sizes 1: 35 x 45" from the table, group, width and height
                // arguments. Every other call returns null.
                object result = call.MethodName == "LookupDimAttrBestFit" ? call.Args[0] + " " + call.Args[1] + ": " + call.Args[2] + " x " + call.Args[3] : null;
                return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }
    }
}
