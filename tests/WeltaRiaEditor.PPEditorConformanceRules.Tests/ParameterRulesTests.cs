/*
 * Checks how conformance rules, loaded by class name from the rules assembly, accept or refuse
 * their parameters. Create builds each rule through CreateRunConformanceRule, gives it a new
 * PKConformanceRule holding the given parameters, and sets an environment whose connection string
 * points at port 1 of the local machine with a 2 second timeout. The tests then call
 * ValidateParameters or one of the Conforms overloads and check the result or the exception
 * message.
 */
using System.Data;
using TormeVex.PKConformanceRules;
using WeltaRia;
using Xunit;

namespace WeltaRiaEditor.PPEditorConformanceRules.Tests
{
    public class ParameterRulesTests
    {
        private static ARunPKConformanceRule Create(string className, params PKConformanceRuleParameter[] parameters)
        {
            // The class name is prefixed with the assembly's namespace to form the full type name.
            ARunPKConformanceRule rule = PKConformanceRulesStatic.CreateRunConformanceRule("WeltaRiaEditor.PPEditorConformanceRules.dll", "WeltaRiaEditor.PPEditorConformanceRules." + className);
            rule.ConformanceRule = new PKConformanceRule();
            foreach (PKConformanceRuleParameter parameter in parameters)
                rule.ConformanceRule.Parameters.Add(parameter);
            rule.Environment = new PKEnvironment { ParadigmPlusConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=2;User ID=pk;Password=pk" };
            return rule;
        }

        [Fact]
        public void TheKeywordRuleTakesItsKeywordsFromTheTextParametersAndRefusesToRunWithoutOne()
        {
            string message;
            int failed;
            ARunPKConformanceRule keywords = Create("KeywordsDoNotExistInFreeTextFields",
                new PKConformanceRuleParameter { Name = "Keyword1", ValueDBType = SqlDbType.NVarChar, StringValue = "TODO" });
            // A single NVarChar parameter named Keyword1 is enough for validation to pass.
            Assert.True(keywords.ValidateParameters(out message));

            keywords = Create("KeywordsDoNotExistInFreeTextFields", new PKConformanceRuleParameter { Name = "Limit", Value = 3 });
            // With only a Limit parameter there is no keyword, so Conforms throws
            // InvalidRuleParameterException with exactly this message.
            InvalidRuleParameterException refused = Assert.Throws<InvalidRuleParameterException>(() => keywords.Conforms(out message, out failed));
            Assert.Equal("There must be at least one parameter that specifies a keyword to check.", refused.Message);
        }

        [Fact]
        public void TheSeriesFamilyImageRuleRefusesParametersItDoesNotSupport()
        {
            string message;
            int failed;
            ARunPKConformanceRule images = Create("SeriesFamiliesHaveValidImage", new PKConformanceRuleParameter { Name = "IgnoreUnansweredAnswers", Value = 1 });
            // IgnoreUnansweredAnswers is accepted, while MaxWidth is refused by an exception whose
            // message names it.
            Assert.True(images.ValidateParameters(out message));

            images = Create("SeriesFamiliesHaveValidImage", new PKConformanceRuleParameter { Name = "MaxWidth", Value = 10 });
            Assert.Contains("MaxWidth", Assert.Throws<InvalidRuleParameterException>(() => images.Conforms(out message, out failed)).Message);
            // ThrowsAny accepts any exception type here; only the message is checked, for the
            // overload that takes a first argument of null.
            Assert.Contains("not supported in this context", Assert.ThrowsAny<System.Exception>(() => Create("StopTypesOnAllQuestionsAndDimensions").Conforms(null, out message, out failed)).Message);
        }
    }
}
