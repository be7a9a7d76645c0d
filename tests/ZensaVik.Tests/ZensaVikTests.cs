/*
 * Tests ZensaVik, a report helper. Create builds its instances from the settings in the test
 * assembly's folder, and its static helpers need no instance. The tests cover connection strings,
 * fraction and number formatting, chained string calls, color parsing, XML field reads, per-type
 * control setters and rich text. State carries between calls on one instance: SetRTDefaults
 * changes the color GetColor falls back to, and ClearRTFormatting drops formatting that
 * ApplyRTFormatting would otherwise apply.
 */
using System;
using System.Drawing;
using System.IO;
using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.DataSources;
using Xunit;

namespace ZensaVik.Tests
{
    public class ZensaVikTests
    {
        private static ZensaVik Create()
        {
            // The settings file is read from the current folder, as the report host runs it.
            string previous = Environment.CurrentDirectory;
            // The constructor reads settings from the current folder. That folder is switched to
            // the test assembly's folder and restored in finally, even if construction throws.
            Environment.CurrentDirectory = Path.GetDirectoryName(typeof(ZensaVikTests).Assembly.Location);
            try { return new ZensaVik(); }
            finally { Environment.CurrentDirectory = previous; }
        }

        [Fact]
        public void ConnectionStringsComeFromTheSettingsFile()
        {
            // The instance is built only to load the settings; the connection-string getters
            // themselves are static.
            Create();
            Assert.Equal("Server=localhost;Database=Milenix;Trusted_Connection=True;", ZensaVik.GetFENMEROConnectionString("milenix"));
            Assert.Equal("Server=localhost;Database=ParadigmPlus;uid=u;pwd=p;", ZensaVik.GetFENMEROConnectionString("ParadigmPlus", "u", "p"));
            Assert.Equal("Server=localhost;Database=Other;Trusted_Connection=True;", ZensaVik.GetFENMEROConnectionString("Other"));
            Assert.Equal("Server=localhost;Database=FENMERO;Trusted_Connection=True;", ZensaVik.GetFENMEROConnectionString());
        }

        [Fact]
        public void Dec2FracRoundsToTheNearestReducedFraction()
        {
            // 2.37 × 16 = 37.92, which rounds to 38 sixteenths: 2 and 6/16, reduced to 3/8 and
            // joined to the whole part with a hyphen.
            Assert.Equal("2-3/8", ZensaVik.Dec2Frac("2.37", 16));
            // 0.01 × 4 = 0.04 would round to zero quarters, yet the result is 1/4, so a small
            // non-zero value comes out as one unit.
            Assert.Equal("1/4", ZensaVik.Dec2Frac(".01", 4));
            Assert.Equal("-1-1/2", ZensaVik.Dec2Frac("-1.5", 2));
            Assert.Equal("-1/2", ZensaVik.Dec2Frac("-0.5", 2));
            // 2.99 × 16 = 47.84, which rounds to 48 sixteenths, exactly 3, so no fraction is
            // written.
            Assert.Equal("3", ZensaVik.Dec2Frac("2.99", 16));
            Assert.Equal("4", ZensaVik.Dec2Frac("4.0", 8));
            Assert.Equal("3", ZensaVik.Dec2Frac("3", 8));
        }

        [Fact]
        public void StringFunctionsRunInTurnWithTypedArguments()
        {
            ZensaVik z = Create();
            // Calls run left to right on the previous result. " 7" trims to "7", then
            // PadLeft(5,'0') gets an int and a char and gives "00007".
            Assert.Equal("00007", z.ExecuteStringFunctions(" 7", "Trim;PadLeft(5,'0')"));
            Assert.Equal("BC", z.ExecuteStringFunctions("abcd", "ToUpper;Substring(1,2)"));
            // An empty list returns the input unchanged; an unknown method name gives null.
            Assert.Equal("x", z.ExecuteStringFunctions("x", ""));
            Assert.Null(z.ExecuteStringFunctions("x", "NoSuchMethod"));
        }

        [Fact]
        public void LineAndBinNumbersAreFormattedForBusinessRules()
        {
            Assert.Equal("007", ZensaVik.FormatLineNumber(7));
            // 1234 keeps only its last three digits.
            Assert.Equal("234", ZensaVik.FormatLineNumber(1234));
            Assert.Equal("007-2", ZensaVik.FormatLineNumber(7, 2));
            Assert.Equal("012-A", ZensaVik.FormatLineNumber("12", "A"));
            Assert.Equal("7", ZensaVik.FormatBinNumber("007"));
            Assert.Equal("B07", ZensaVik.FormatBinNumber("B07"));
        }

        [Fact]
        public void ColorsParseFromHtmlListsAndNamesElseDefault()
        {
            ZensaVik z = Create();
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), z.GetColor("#FF0000").ToArgb());
            // Three parts are red, green and blue; a fourth part goes first as alpha, here 4.
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb(), z.GetColor("1,2,3").ToArgb());
            Assert.Equal(Color.FromArgb(4, 1, 2, 3).ToArgb(), z.GetColor("4,1,2,3").ToArgb());
            Assert.Equal(Color.Blue, z.GetColor("Blue"));
            // A two-part list and an unknown name both fall back to black in a fresh instance.
            Assert.Equal(Color.Black, z.GetColor("1,2"));
            Assert.Equal(Color.Black, z.GetColor("nonsense"));
        }

        [Fact]
        public void FieldsAndReportNamesAreReadFromTheXmlData()
        {
            ZensaVik z = Create();
            string file = Path.Combine(Path.GetTempPath(), "ZensaVik" + Guid.NewGuid() + ".xml");
            File.WriteAllText(file, "<ViewReportXml><ViewName>1234 - Assembly</ViewName><Glass>N/A</Glass><Item><A>1</A><B>2</B></Item></ViewReportXml>");
            try
            {
                XMLDataSource ds = new XMLDataSource { FileURL = file };
                // "1234 - Assembly" splits into number and name. Without a number, the name is the
                // whole text and the number is "####". A hyphen without spaces still splits.
                Assert.Equal("Assembly", z.GetReportName(ref ds));
                Assert.Equal("1234", z.GetReportNumber(ref ds));
                // The node holds "N/A", so the given default is returned; a missing node with no
                // default gives an empty string.
                Assert.Equal("None", z.GetField(ref ds, "//Glass", "None"));
                Assert.Equal("", z.GetField(ref ds, "//Missing"));
                var children = z.GetChildNodes(ref ds, "//Item");
                Assert.Equal("2", children["B"]);
                // The overload without a path uses RecordsetPattern and finds the same two
                // children, A and B.
                ds.RecordsetPattern = "//Item";
                Assert.Equal(2, z.GetChildNodes(ref ds).Count);

                File.WriteAllText(file, "<ViewReportXml><ViewName>Plain</ViewName></ViewReportXml>");
                XMLDataSource plain = new XMLDataSource { FileURL = file };
                Assert.Equal("Plain", z.GetReportName(ref plain));
                Assert.Equal("####", z.GetReportNumber(ref plain));

                File.WriteAllText(file, "<ViewReportXml><ViewName>1234-Assembly</ViewName></ViewReportXml>");
                XMLDataSource unspaced = new XMLDataSource { FileURL = file };
                Assert.Equal("1234", z.GetReportNumber(ref unspaced));
            }
            finally { File.Delete(file); }
        }

        [Fact]
        public void ControlSettersDispatchOnTheControlType()
        {
            ZensaVik z = Create();
            ARControl label = new Label();
            // For a label, the text is trimmed and the third argument becomes Style. For a
            // barcode, that argument is parsed as a BarCodeStyle. A shape takes no text and reads
            // back empty.
            z.SetControlText(ref label, "  Sash  ", "font-weight: bold");
            Assert.Equal("Sash", z.GetControlText(ref label));
            Assert.Equal("font-weight: bold", ((Label)label).Style);
            z.SetControlForeColor(ref label, Color.Red);
            Assert.Equal(Color.Red, ((Label)label).ForeColor);

            ARControl barcode = new Barcode();
            z.SetControlText(ref barcode, "123", "Code39");
            Assert.Equal(BarCodeStyle.Code39, ((Barcode)barcode).Style);

            ARControl shape = new Shape();
            z.SetControlText(ref shape, "ignored");
            Assert.Equal("", z.GetControlText(ref shape));
            z.SetControlBackColor(ref shape, Color.Green);
            Assert.Equal(Color.Green, shape.BackColor);

            // A size of -1 leaves that dimension as it is. Width becomes 2, height is later set by
            // hand to 3, then height becomes 1 with width still 2.
            z.SetControlSize(ref shape, 2f, -1f);
            shape.Height = 3f;
            z.SetControlSize(ref shape, -1f, 1f);
            Assert.Equal(2f, shape.Width);
            Assert.Equal(1f, shape.Height);
        }

        [Fact]
        public void RichTextIsAppendedFormattedAndCleared()
        {
            ZensaVik z = Create();
            RichTextBox rtb = new RichTextBox { Name = "rtb", Text = "ab" };
            z.AppendRichText(ref rtb, "cd", new FontFamily("Arial"), 12f, FontStyle.Bold, Color.Red, Color.White);
            // After applying, the box holds "abcd". Position 2, where the appended text starts,
            // reads red 12-point, while position 0 stays black.
            z.ApplyRTFormatting(ref rtb);
            Assert.Equal("abcd", rtb.Text);
            rtb.SelectionStart = 2;
            Assert.Equal(Color.Red, rtb.SelectionColor);
            Assert.Equal(12f, rtb.SelectionFont.Size);
            rtb.SelectionStart = 0;
            Assert.Equal(Color.Black, rtb.SelectionColor);

            // With the formatting cleared, applying again to the same text leaves it black.
            z.ClearRTFormatting(ref rtb);
            rtb.Text = "abcd";
            z.ApplyRTFormatting(ref rtb);
            rtb.SelectionStart = 2;
            Assert.Equal(Color.Black, rtb.SelectionColor);
        }

        [Fact]
        public void RichTextDefaultsReportWhatCouldNotBeApplied()
        {
            ZensaVik z = Create();
            // The comma form is not applied and the call returns false, while the HTML form
            // succeeds. Afterwards GetColor falls back to that blue instead of black.
            Assert.False(z.SetRTDefaults("Arial", 10f, 1, "0,0,255", "White", ": ", "; "));
            Assert.True(z.SetRTDefaults("Arial", 10f, 1, "#0000FF", "White", ": ", "; "));
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), z.GetColor("nonsense").ToArgb());
        }

        [Fact]
        public void HelpersMatchNegativeOptionsRoundAndCut()
        {
            // " n/a " counts as negative despite its spaces and case, as "N/A" does in the XML
            // data.
            Assert.True(ZensaVik.IsNegOption(" n/a "));
            Assert.False(ZensaVik.IsNegOption("Yes"));
            Assert.Equal(7.5, ZensaVik.MRound(7.3, 0.5));
            // 1.25 / 0.5 = 2.5 rounds to the even 2, giving 1.0 rather than 1.5.
            Assert.Equal(1.0, ZensaVik.MRound(1.25, 0.5));
            // Left returns the whole string when asked for more characters than it has, and an
            // empty string for zero.
            Assert.Equal("ABC", ZensaVik.Left("ABC", 5));
            Assert.Equal("CDE", ZensaVik.Right("ABCDE", 3));
            Assert.Equal("", ZensaVik.Left("ABC", 0));
        }
    }
}
