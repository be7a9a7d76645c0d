/*
 * Checks the PK image conformance rules against real files in a temporary folder: one small valid
 * PNG, one empty file and one text file with a .png name. xUnit makes a new instance for each
 * test, so the constructor gives each test its own folder and Dispose deletes it. Helpers build a
 * minimal window group, nesting a window set, a window and one question group, so that a rule's
 * Conforms can walk questions and answers. Each test sets a rule's Environment and
 * ConformanceRule, calls Conforms or ValidateParameters, and asserts on the result, the failure
 * count and the message.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using TormeVex.PKConformanceRules;
using WeltaRia;
using Xunit;

namespace PKConformanceRulesLibrary.Tests
{
    public class ImageRulesTests : IDisposable
    {
        /// <summary>
        /// A GUID in the name gives each test instance a folder of its own, so repeated or parallel
        /// runs do not share files.
        /// </summary>
        private readonly string images = Path.Combine(Path.GetTempPath(), "pkimages" + Guid.NewGuid().ToString("N"));

        public ImageRulesTests()
        {
            Directory.CreateDirectory(images);
            // The 4x4 bitmap is the only file that loads as an image; the empty file and the text
            // file are the ones expected to fail.
            using (Bitmap bitmap = new Bitmap(4, 4)) { bitmap.Save(Path.Combine(images, "good.png")); }
            File.WriteAllBytes(Path.Combine(images, "empty.png"), new byte[0]);
            File.WriteAllText(Path.Combine(images, "notes.png"), "not an image");
        }

        /// <summary>
        /// The recursive delete removes the test files along with the folder.
        /// </summary>
        public void Dispose() { Directory.Delete(images, true); }

        private PKEnvironment Environment(string path = null)
        {
            // A null path falls back to the test folder. Tests pass a subfolder named none, which
            // is never created, to get a path that does not exist.
            return new PKEnvironment { PKImagesPath = path ?? images, ParadigmPlusConnectionString = "Data Source=pk.sdf" };
        }

        /// <summary>
        /// TestWindow and TestGroup only make the abstract AWindow and AWindowGroup constructible;
        /// their overrides do nothing, and GetPrimeContainers returns an empty list.
        /// </summary>
        private class TestWindow : AWindow
        {
            public override void GrilleAppChange() { }
            public override void GrillePatternChange() { }
        }

        private class TestGroup : AWindowGroup
        {
            public override ArrayList GetPrimeContainers() { return new ArrayList(); }
        }

        /// <summary>
        /// Nests the questions as window group, window set, window and question group. Called with
        /// no questions, it gives an empty group, which is enough for tests that fail before any
        /// answer is read.
        /// </summary>
        private static AWindowGroup Group(params Question[] questions)
        {
            QuestionGroup qg = new QuestionGroup();
            qg.Questions.AddRange(questions);
            AWindow window = new TestWindow();
            window.QuestionGroups.Add(qg);
            AWindowset set = new AWindowset();
            set.Windows.Add(window);
            AWindowGroup group = new TestGroup();
            group.WindowSets.Add(set);
            return group;
        }

        private static Question Question(QuestionTypes type, params Answer[] answers)
        {
            Question q = new Question { QuestionType = type };
            q.Answers.AddRange(answers);
            return q;
        }

        [Fact]
        public void AnswersOfAWindowGroupMustHaveLoadableImages()
        {
            AnswersHaveValidImage rule = new AnswersHaveValidImage { Environment = Environment(), ConformanceRule = new PKConformanceRule() };
            // Four of these seven answers are expected to fail: Tan and Unanswered (missing file),
            // Brick (empty file) and Stone (not an image). White loads, Hidden is passed over as
            // not visible, and None has no image to check.
            AWindowGroup group = Group(
                Question(QuestionTypes.Generic,
                    new Answer { DisplayName = "White", HelpImage = "good.png" },
                    new Answer { DisplayName = "Tan", HelpImage = "missing.png" },
                    new Answer { DisplayName = "Hidden", HelpImage = "missing.png", Visible = false },
                    new Answer { DisplayName = "None" }),
                Question(QuestionTypes.Wall,
                    new Answer { DisplayName = "Brick", HelpImage = "empty.png" },
                    new Answer { DisplayName = "Stone", HelpImage = "notes.png" },
                    new Answer { BackendName = "Unanswered", DisplayName = "-", HelpImage = "missing.png" }));

            string message;
            int failed;
            Assert.False(rule.Conforms(group, out message, out failed));
            Assert.Equal(4, failed);
            // The report opens with the folder that was searched, and each failing answer appears
            // as its name followed by its image name in brackets.
            Assert.StartsWith("Using Image Directory: " + images, message);
            Assert.Contains("Unable to load PK Script 2", message);
            Assert.Contains("Tan (missing.png)", message);
            Assert.Contains("Brick (empty.png)", message);
            Assert.Contains("Stone (notes.png)", message);
            Assert.Contains("Unanswered (missing.png)", message);
            Assert.DoesNotContain("White", message);
            Assert.DoesNotContain("Hidden", message);

            // With IgnoreUnansweredAnswers the unanswered answer is passed over.
            rule.ConformanceRule.Parameters["IgnoreUnansweredAnswers"] = 1;
            Assert.False(rule.Conforms(group, out message, out failed));
            Assert.Equal(3, failed);
            Assert.DoesNotContain("Unanswered", message);
            Assert.DoesNotContain("PK Script 2", message);

            // A group whose only answer loads passes with a zero count and an empty message,
            // without even the image directory line.
            Assert.True(rule.Conforms(Group(Question(QuestionTypes.Generic, new Answer { DisplayName = "White", HelpImage = "good.png" })), out message, out failed));
            Assert.Equal(0, failed);
            Assert.Equal("", message);
        }

        [Fact]
        public void RulesRefuseBadParametersMissingFoldersAndUnsupportedContexts()
        {
            AnswersHaveValidImage answers = new AnswersHaveValidImage { Environment = Environment(), ConformanceRule = new PKConformanceRule() };
            // MaxWidth is refused as a parameter of this rule: Conforms throws before walking the
            // group, and the exception names the parameter.
            answers.ConformanceRule.Parameters["MaxWidth"] = 10;
            string message;
            int failed;
            InvalidRuleParameterException invalid = Assert.Throws<InvalidRuleParameterException>(() => answers.Conforms(Group(), out message, out failed));
            Assert.Contains("MaxWidth", invalid.Message);

            // With the missing folder, the path check throws a plain Exception before any answer
            // is looked at.
            answers = new AnswersHaveValidImage { Environment = Environment(Path.Combine(images, "none")), ConformanceRule = new PKConformanceRule() };
            Exception noFolder = Assert.Throws<Exception>(() => answers.Conforms(Group(), out message, out failed));
            Assert.Equal("The PK images path for the environment does not exist.", noFolder.Message);

            InfoLinkImagesMeetSpecifications infoLinks = new InfoLinkImagesMeetSpecifications { Environment = Environment(Path.Combine(images, "none")), ConformanceRule = new PKConformanceRule() };
            // The info link rule's Conforms takes no group, and it refuses the missing folder the
            // same way.
            Assert.Throws<Exception>(() => infoLinks.Conforms(out message, out failed));

            ProductTreeNodesAndQuickCodesHaveValidImage tree = new ProductTreeNodesAndQuickCodesHaveValidImage { Environment = Environment(), ConformanceRule = new PKConformanceRule() };
            // The product tree rule refuses the window-group form of Conforms and throws a context
            // message instead.
            Exception context = Assert.Throws<Exception>(() => tree.Conforms(Group(), out message, out failed));
            Assert.Equal("The conformance rule is not supported in this context.", context.Message);
        }

        [Fact]
        public void ResolutionRuleNeedsAtLeastOneLimit()
        {
            ImagesMeetResolutionCriteria rule = new ImagesMeetResolutionCriteria { Environment = Environment(), ConformanceRule = new PKConformanceRule() };
            string message;
            // With no parameters set, validation fails and the message names the resolution
            // parameters, MaxHorizontalResolution among them.
            Assert.False(rule.ValidateParameters(out message));
            Assert.StartsWith("There must be at least one numeric image resolution parameter for the rule.", message);
            Assert.Contains("MaxHorizontalResolution", message);

            // One limit is enough: a single minimum of 72 makes the parameters valid and leaves
            // the message empty.
            rule.ConformanceRule.Parameters["MinVerticalResolution"] = 72;
            Assert.True(rule.ValidateParameters(out message));
            Assert.Equal("", message);
        }

        [Fact]
        public void DatabaseImagesAreCheckedAndReportedByTable()
        {
            // The rows stand in the place of a query result of table name and image name, and the
            // table's reader is handed to the helper as a data reader.
            DataTable rows = new DataTable();
            rows.Columns.Add("TableName");
            rows.Columns.Add("ImageName");
            rows.Rows.Add("Quick Codes", "missing.png");
            rows.Rows.Add("Product Tree", "good.png");
            rows.Rows.Add("Product Tree", "sub\\gone.png");
            rows.Rows.Add("Product Tree", "notes.png");
            rows.Rows.Add("Grille Patterns", "missing.png");
            rows.Rows.Add("Quick Codes", DBNull.Value);

            ImageValidationHelper helper = new ImageValidationHelper { ImageDirectory = images };
            StringBuilder sb = new StringBuilder();
            int failed;
            // Only the listed tables are checked, and missing.png and sub\gone.png make the count
            // of 2. good.png loads, notes.png is not counted while the last flag is false, Grille
            // Patterns is not listed, and the null image name is passed over.
            helper.ValidateFromDatabase(rows.CreateDataReader(), new List<string> { "Product Tree", "Quick Codes" }, sb, out failed, false);
            Assert.Equal(2, failed);
            string message = sb.ToString();
            // Sections come out by table with Product Tree first, even though a Quick Codes row
            // leads the data.
            Assert.True(message.IndexOf("Product Tree:") < message.IndexOf("Quick Codes:"));
            Assert.Contains("sub\\gone.png", message);
            Assert.DoesNotContain("notes.png", message);

            sb.Clear();
            // A fresh reader is needed because the first one was read to its end. With only
            // Product Tree listed and the flag true, the text file fails as well, so gone.png and
            // notes.png make 2.
            helper.ValidateFromDatabase(rows.CreateDataReader(), new List<string> { "Product Tree" }, sb, out failed, true);
            Assert.Equal(2, failed);
            Assert.Contains("notes.png", sb.ToString());
        }
    }
}
