using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    public class ScriptGeneratorTests
    {
        /// <summary>The editor's data access handing the generator its rules of one type from memory.</summary>
        private class RulesInMemory : RealProxy
        {
            public readonly Dictionary<SimpleRuleTypes, RuleDefinitionList> Rules = new Dictionary<SimpleRuleTypes, RuleDefinitionList>();

            public RulesInMemory() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                object[] args = call.Args.ToArray();
                object result = null;
                switch (call.MethodName)
                {
                    case "get_DBAppVersion": result = "3.5.1020.0"; break;
                    case "get_StandardPKVersion": result = "3.5.1020.0"; break;
                    case "UseDynamicNFRCRatings": args[0] = false; result = false; break;
                    case "GetTemplateSettings": result = new TemplateSettings(); break;
                    case "GetFullRules":
                        RuleDefinitionList rules;
                        result = Rules.TryGetValue((SimpleRuleTypes)args[0], out rules) ? rules : new RuleDefinitionList();
                        break;
                    case "GetWindowQuestionOrder": case "GetWrappingQuestionOrder": case "GetGrilleAppQuestionOrder": result = 1; break;
                }
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }
        }

        private static string Script(IEnumerable<ScriptComponent> components)
        {
            return string.Join(Environment.NewLine, components.Where(c => !c.Delete).Select(c => c.Script));
        }

        /// <summary>A window filter rule (5): where the unit is a direct set and its Color is White, hide Grid's Colonial.</summary>
        private static RuleDefinition HideColonialWhereWhite()
        {
            var options = Guid.NewGuid();
            var rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.WindowQAFilter);
            rule.RuleID = 5;
            rule.ActionInformation.RuleActionID = 1;
            rule.ConditionInformation = new SimpleRule { ConditionTarget = ConditionTargetType.Window, ProductType = ProductTypes.DirectSet, AndedRules = new SimpleRuleList(), OrRules = new SimpleRuleList() };
            rule.ConditionInformation.Source = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.WindowQuestion, GroupID = options, GroupName = "Options", QuestionName = "Color", QuestionID = Guid.NewGuid(), QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer, AnswerName = "White" };
            rule.ConditionInformation.ConditionTypes.SourceQuestionCondition = ConditionTypes.Equal;
            rule.ActionInformation.Action = SRActions.Hide;
            rule.ActionInformation.TargetQuestion = new SimpleRuleQuestion { Type = SimpleRuleQuestionTypes.WindowQuestion, GroupID = options, GroupName = "Options", QuestionName = "Grid", QuestionID = Guid.NewGuid(), QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer, AnswerName = "Colonial" };
            return rule;
        }

        private static string WindowFilterScript(RuleDefinition rule)
        {
            var data = new RulesInMemory();
            data.Rules[SimpleRuleTypes.WindowQAFilter] = new RuleDefinitionList { rule };
            var generator = new SimpleRuleScriptGenerator(new GenerateScriptOptions(), (IEditorDataAccess)data.GetTransparentProxy());
            return Script(generator.GenerateWindowFilterScript(new Version(3, 5, 1020, 0)));
        }

        [Fact]
        public void AWindowFilterRuleHidesItsAnswerWhereItsConditionHolds()
        {
            string script = WindowFilterScript(HideColonialWhereWhite());

            Assert.Contains("Public Overrides Sub WindowQuestionFiltering(ByVal SourceWindow As WeltaRia.AWindow)", script);
            Assert.Contains("tmpCondition = winProps.iPType = ProductTypes.DirectSet AndAlso winProps.QV2_Options_ColorAnswer = \"White\"", script);
            Assert.Contains("winProps.Q3_Options_Grid.Answers.SetVisible(False, \"Colonial\")", script);
        }

        [Fact]
        public void AFilterRuleWithoutATargetQuestionIsRefusedByItsID()
        {
            var rule = HideColonialWhereWhite();
            rule.ActionInformation.TargetQuestion = null;

            var error = Assert.Throws<ApplicationException>(() => WindowFilterScript(rule));

            Assert.Contains("Rule ID = 5", error.Message);
        }
    }
}
