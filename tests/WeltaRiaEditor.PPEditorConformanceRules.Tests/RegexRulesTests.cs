/*
 * Checks the script-scanning conformance rules through their regular expressions alone. Violations
 * loads a rule by class name, casts it to PKScriptRegexConformanceRule and runs its ScriptRegex
 * over a fixed VB library script, returning each match trimmed. The sample names each banned call
 * both in a comment and in code, and puts MessageBox after a hash, so the expected matches show
 * which text a pattern skips. Other tests check that an unknown class or assembly gives null, and
 * that a script rule refuses the overload of Conforms that takes a first argument.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using TormeVex.PKConformanceRules;
using WeltaRia;
using WeltaRiaEditor.PPEditorConformanceRules;
using Xunit;

namespace WeltaRiaEditor.PPEditorConformanceRules.Tests
{
    public class RegexRulesTests
    {
        private const string Assembly = "WeltaRiaEditor.PPEditorConformanceRules.dll";

        // A small PK library script: one line each that sends mail, shows a message and opens a
        // connection, and comments that name them.
        private static readonly string Source = string.Join("\r\n",
            "Public Class PriceLibrary",
            "    Public Function Price(ByVal width As Double) As Double",
            "        ' SmtpClient and MsgBox in a comment are allowed",
            "        Dim mail As New System.Net.Mail.SmtpClient(\"mail\")",
            "        MsgBox(\"Priced\") # MessageBox after a hash",
            "        Using cn As New SqlConnection(\"Data Source=.\")",
            "        End Using",
            "        Return width * 2",
            "    End Function",
            "End Class");

        private static string[] Violations(string className)
        {
            ARunPKConformanceRule rule = PKConformanceRulesStatic.CreateRunConformanceRule(Assembly, "WeltaRiaEditor.PPEditorConformanceRules." + className);
            // The cast throws InvalidCastException if the named class is not a regex rule.
            Regex regex = ((PKScriptRegexConformanceRule)rule).ScriptRegex;
            return regex.Matches(Source).Cast<Match>().Select(m => m.Value.Trim()).ToArray();
        }

        [Fact]
        public void RegexRulesLoadedByNameReportTheLinesOfTheirKeywordsButNotComments()
        {
            // Each rule yields exactly one match, so neither the comment line nor the text after
            // the hash is reported. The email match runs from Dim to the type name and stops
            // before the argument list.
            Assert.Equal(new[] { "Dim mail As New System.Net.Mail.SmtpClient" }, Violations("PKScriptsNoEmail"));
            Assert.Equal(new[] { "MsgBox" }, Violations("PKScriptsNoMessageBox"));
            Assert.Equal(new[] { "Using cn As New SqlConnection" }, Violations("PKScriptsNoDirectDBConnection"));
        }

        [Fact]
        public void ARuleThatCantBeCreatedIsNull()
        {
            // An unknown class and a missing assembly both give null rather than an exception.
            Assert.Null(PKConformanceRulesStatic.CreateRunConformanceRule(Assembly, "WeltaRiaEditor.PPEditorConformanceRules.NoSuchRule"));
            Assert.Null(PKConformanceRulesStatic.CreateRunConformanceRule("NoSuchRules.dll", "WeltaRiaEditor.PPEditorConformanceRules.PKScriptsNoEmail"));
        }

        [Fact]
        public void ScriptRulesRunOnlyAgainstTheDatabase()
        {
            ARunPKConformanceRule rule = PKConformanceRulesStatic.CreateRunConformanceRule(Assembly, "WeltaRiaEditor.PPEditorConformanceRules.PKScriptsNoEmail");
            rule.ConformanceRule = new PKConformanceRule();
            rule.Environment = new PKEnvironment { ParadigmPlusConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=2;User ID=pk;Password=pk" };
            string message;
            int failed;
            // Assert.Throws requires the exact type System.Exception, not a subclass. The overload
            // that takes a first argument (null here) is refused with this message.
            Exception notHere = Assert.Throws<Exception>(() => rule.Conforms(null, out message, out failed));
            Assert.Equal("The conformance rule is not supported in this context.", notHere.Message);
            // The other overload goes to the database, which can't be reached at port 1, so any
            // exception type is accepted.
            Assert.ThrowsAny<Exception>(() => rule.Conforms(out message, out failed));
        }
    }
}
