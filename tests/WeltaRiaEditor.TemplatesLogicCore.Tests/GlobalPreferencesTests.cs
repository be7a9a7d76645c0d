/*
 * Runs GenerateGlobalPreferences over an in-memory data access to check the preference XML it
 * builds and how it saves it. PreferenceData answers the window question query with one of two
 * tables chosen by its second argument, and the wrapping questions come from Answers; each table
 * has the column layout Table builds. The tests read the UpdatePreferences calls, either the XML
 * and culture key each carries or that none happen when the document has no Groups element.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Xml.Linq;
using TormeVex.Brands;
using WeltaRiaEditor.EditorClassLibrary;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class GlobalPreferencesTests
    {
        // The preference questions as the data access hands them: window questions before the grille group's
        // order (5), those after it, and the wrapping questions.
        class PreferenceData : EditorMemory.MemoryDataAccess
        {
            /// <summary>
            /// Each test sets these two tables; both start empty.
            /// </summary>
            public DataTable BeforeGrilles = Table(), AfterGrilles = Table();

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                if (call.MethodName == "GetWindowQAGCPref")
                    return new ReturnMessage((int)call.Args[1] == int.MinValue ? BeforeGrilles : AfterGrilles, call.Args, call.Args.Length, call.LogicalCallContext, call);
                // Any other method falls back to the Answers dictionary.
                return base.Invoke(msg);
            }
        }

        static DataTable Table(params object[][] rows)
        {
            var table = new DataTable();
            // Group, question and answer names with their IDs and the answer value; typed as
            // object so ints and DBNull both fit.
            foreach (string column in new[] { "QG_DisplayName", "QG_ID", "Q_DisplayName", "Q_Type", "Q_ID", "A_DisplayName", "A_ID", "A_Value" })
                table.Columns.Add(column, typeof(object));
            foreach (object[] row in rows)
                table.Rows.Add(row);
            return table;
        }

        [Fact]
        public void TheUntranslatedPreferencesAreWrittenAsOneBrandGroupAndSaved()
        {
            var data = new PreferenceData();
            data.Answers["GetGrilleQuestionGroupOrder"] = 5;
            data.Answers["UpdatePreferences"] = true;
            // Color has White with value 1 and Bronze with no value; Note is type 2, with no
            // answer.
            data.BeforeGrilles = Table(new object[] { "Options", 1, "Color", 0, 10, "White", 100, 1 },
                                       new object[] { "Options", 1, "Color", 0, 10, "Bronze", 101, DBNull.Value },
                                       new object[] { "Options", 1, "Note", 2, 11, DBNull.Value, DBNull.Value, DBNull.Value });
            data.AfterGrilles = Table(new object[] { "Glass", 3, "Tint", 0, 12, "Gray", 102, 4 });
            data.Answers["GetWrappingQAGCPref"] = Table(new object[] { "Trim", 2, "Casing", 0, 20, "Colonial", 200, 3 });
            var generator = new GenerateGlobalPreferences(EditorMemory.Editor(data), false, true, "<Preferences><Groups /></Preferences>");
            // Both calls run before GenerateXml; -1 is the culture key the save later carries in
            // Args[1].
            generator.SetOriginalOverallXmlNode(-1);
            generator.SetOverallXmlNode();

            Assert.True(generator.GenerateXml(new Brand { BrandID = 7, DisplayName = "Aurora" }, out string error, true), error);

            IMethodCallMessage save = data.Calls.Single(c => c.MethodName == "UpdatePreferences");
            Assert.Equal(-1, save.Args[1]);
            XElement group = XElement.Parse((string)save.Args[0]).Element("Groups").Elements("Group").Single();
            // The single group takes the brand's name and ID, with the backend attribute shown.
            Assert.Equal(new[] { "Aurora", "7", "##NONE##" }, new[] { "name", "brandid", "backend" }.Select(a => (string)group.Attribute(a)));
            var headers = group.Element("Headers").Elements("Header").ToList();
            // Headers follow the query order: before the grilles, after them, then wrapping.
            Assert.Equal(new[] { "Options", "Glass", "Trim" }, headers.Select(h => (string)h.Element("Name")));
            var questions = headers[0].Element("Questions").Elements("Question").ToList();
            Assert.Equal(new[] { "Color", "Note" }, questions.Select(q => (string)q.Element("Name")));
            // Bronze's missing value is written as 0.
            Assert.Equal(new[] { "White:1", "Bronze:0" }, questions[0].Element("Answers").Elements("Answer").Select(a => a.Element("Name").Value + ":" + a.Element("Value").Value));
            // A free text question has no answers, and the untranslated document no UntranslatedName.
            Assert.Null(questions[1].Element("Answers"));
            Assert.Empty(group.Descendants("UntranslatedName"));
            Assert.Equal("Colonial", (string)headers[2].Descendants("Answer").Single().Element("Name"));
        }

        [Fact]
        public void EachCulturesXmlIsSavedUnderItsOwnCulture()
        {
            var data = new PreferenceData();
            data.Answers["UpdatePreferences"] = true;
            var generator = new GenerateGlobalPreferences(EditorMemory.Editor(data), false, true, "<Preferences><Groups /></Preferences>");
            // Two cultures are stored, 1036 and -1, each with its own XML.
            generator.XMLByLcid = new System.Collections.Generic.Dictionary<int, string> { { 1036, "<Preferences><Groups><Group name=\"fr\" /></Groups></Preferences>" }, { -1, "<Preferences><Groups /></Preferences>" } };

            // A brand that defines a nomenclature but has none regenerates nothing, so each culture's stored XML is saved as it is.
            Assert.True(generator.GenerateXml(new Brand { BrandID = 7, DefinesNomenclature = true }, out string error, true), error);

            var saves = data.Calls.Where(c => c.MethodName == "UpdatePreferences").ToList();
            // One save per culture, 1036 then -1, each with its stored XML unchanged.
            Assert.Equal(new object[] { 1036, -1 }, saves.Select(c => c.Args[1]));
            Assert.Contains("fr", (string)saves[0].Args[0]);
        }

        [Fact]
        public void ADocumentWithoutGroupsIsNeitherGeneratedNorSaved()
        {
            var data = new PreferenceData();
            data.Answers["UpdatePreferences"] = true;
            data.BeforeGrilles = Table(new object[] { "Options", 1, "Color", 0, 10, "White", 100, 1 });
            // The root has no Groups element.
            var generator = new GenerateGlobalPreferences(EditorMemory.Editor(data), false, true, "<Preferences />");
            generator.SetOriginalOverallXmlNode(-1);
            generator.SetOverallXmlNode();

            Assert.False(generator.GenerateXml(new Brand { BrandID = 7, DisplayName = "Aurora" }, out string error, true));
            Assert.Contains("groups format", error);
            Assert.DoesNotContain(data.Calls, c => c.MethodName == "UpdatePreferences");
        }
    }
}
