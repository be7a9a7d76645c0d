/*
 * Tests FormReportOptions against one fixed option set: two enabled groups, PrintDimensions and
 * CoverPage, and two disabled ones, PrintLinesByDate and Totals. Run shows the dialog, lets a test
 * inspect it, optionally chooses Rough Opening and presses Next, then returns the options the
 * dialog built. Other tests cover the constructor alone: with an enabled group it waits for the
 * user, and with none it already holds OK and the defaults. The last test redirects the
 * preferences folder to check that a selection made for a Guid-identified report comes back on the
 * next run and is in the saved preferences file.
 */
using System;
using System.IO;
using System.Windows.Forms;
using TormeVex;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.BraberenUI.Tests
{
    public class FormReportOptionsTests
    {
        /// <summary>
        /// Default is a choice name for PrintDimensions and true or false for the other categories.
        /// </summary>
        private const string Options =
            "<ReportOptions><Categories>" +
            "<PrintDimensions ReportOptionEnumeration=\"0\" Enabled=\"true\" Default=\"Frame Size\" />" +
            "<PrintLinesByDate ReportOptionEnumeration=\"1\" Enabled=\"false\" Default=\"false\" />" +
            "<CoverPage ReportOptionEnumeration=\"2\" Enabled=\"true\" Default=\"true\" HeaderName=\"Cover page\" />" +
            "<Totals ReportOptionEnumeration=\"7\" Enabled=\"false\" Default=\"false\" HeaderName=\"Totals\" />" +
            "</Categories></ReportOptions>";

        // The settings come from BraberenIP.config beside the program: the dialog's title, and
        // SaveSelectedReportSettings on (saved only for a report with a Guid ID).
        private static clsApplicationObject AppObject()
        {
            return new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration() };
        }

        private static T Find<T>(Form form, string name) where T : Control
        {
            // Takes the first match at any depth and throws IndexOutOfRangeException when there is
            // none.
            return (T)form.Controls.Find(name, true)[0];
        }

        // Shows the dialog as the program does, optionally picks Rough Opening, and presses Next.
        private static ReportOptions Run(string reportID, clsApplicationObject appObject, bool pickRoughOpening, Action<Form> check = null)
        {
            using (var form = new FormReportOptions(null, reportID, Options, appObject))
            {
                // Run is meant only for option sets that have at least one enabled group.
                Assert.True(form.HasOptions);
                // The form is shown first because a WinForms control reports Visible as false
                // while its form is hidden, which would spoil the panel checks.
                form.Show();
                check?.Invoke(form);
                if (pickRoughOpening)
                    Find<RadioButton>(form, "rbtnRoughOpening").Checked = true;
                Find<Button>(form, "btnNext").PerformClick();
                // The result is read before the using block disposes the form.
                return form.AvailableReportOptions;
            }
        }

        [Fact]
        public void NextBuildsTheOptionsFromTheEnabledGroups()
        {
            ReportOptions options = Run("not a guid", AppObject(), false, form =>
            {
                Assert.Equal("Quote Report", form.Text);
                Assert.True(Find<Panel>(form, "pnlDimensions").Visible);
                Assert.False(Find<Panel>(form, "pnlDateSelection").Visible);
                Assert.True(Find<RadioButton>(form, "rbtnFrameSize").Checked);
            });

            // Frame Size, the XML default, becomes FrameSize and is written as AnswerEnum 2. The
            // disabled groups still appear in the XML with Enabled false, and their Checked value
            // is spelled false for PrintLinesByDate but False for Totals.
            Assert.Equal(PrintDimensionsType.FrameSize, options.PrintDimensions);
            Assert.True(options.IncludeCoverPage);
            Assert.False(options.TotalsOnReport);
            Assert.Contains("<PrintDimensions><Enabled>true</Enabled><AnswerEnum>2</AnswerEnum></PrintDimensions>", options.ReportOptionsXml);
            Assert.Contains("<PrintLinesByDate><Enabled>false</Enabled><Checked>false</Checked></PrintLinesByDate>", options.ReportOptionsXml);
            Assert.Contains("<Totals><Enabled>false</Enabled><Checked>False</Checked></Totals>", options.ReportOptionsXml);
        }

        [Fact]
        public void WithAnEnabledGroupTheDialogWaitsForTheUser()
        {
            using (var form = new FormReportOptions(null, null, Options, AppObject()))
            {
                // None means the constructor did not close the dialog on its own.
                Assert.Equal(DialogResult.None, form.DialogResult);
            }
        }

        [Fact]
        public void WithNoEnabledOptionTheDialogIsNotNeeded()
        {
            string disabled = "<ReportOptions><Categories><CoverPage ReportOptionEnumeration=\"2\" Enabled=\"false\" Default=\"true\" HeaderName=\"Cover page\" /></Categories></ReportOptions>";
            using (var form = new FormReportOptions(null, null, disabled, AppObject()))
            {
                Assert.False(form.HasOptions);
                // With nothing to ask, the constructor sets OK and fills the options from the
                // defaults, so the cover page is included even though its group is disabled.
                Assert.Equal(DialogResult.OK, form.DialogResult);
                Assert.True(form.AvailableReportOptions.IncludeCoverPage);
                Assert.Contains("<CoverPage><Enabled>false</Enabled>", form.AvailableReportOptions.ReportOptionsXml);
            }
        }

        [Fact]
        public void SavedSelectionsAreOfferedNextTime()
        {
            string folder = Path.Combine(Path.GetTempPath(), "BraberenUITests-" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            // PreferencesDirectory is static, so it is pointed at the temporary folder for this
            // test and reset in finally for the tests that follow.
            ZALDETIA.ApplicationPrefs.ApplicationPrefs.PreferencesDirectory = folder;
            try
            {
                clsApplicationObject appObject = AppObject();
                string reportID = Guid.NewGuid().ToString();
                // Choosing Rough Opening for a Guid-identified report saves the selection.
                Run(reportID, appObject, true);

                // The same report, next time: Rough Opening, not the XML's Frame Size default.
                Assert.Equal(PrintDimensionsType.RoughOpening, Run(reportID, appObject, false, form =>
                    Assert.True(Find<RadioButton>(form, "rbtnRoughOpening").Checked)).PrintDimensions);

                // And after a restart, from the preferences file.
                var prefs = new ZALDETIA.ApplicationPrefs.ApplicationPrefs();
                prefs.Load();
                // A fresh ApplicationPrefs loaded from the folder holds the saved XML under the
                // report's Guid, with Rough Opening written as AnswerEnum 1.
                Assert.Contains("<AnswerEnum>1</AnswerEnum>", prefs.SelectedReportSettings[new Guid(reportID)]);
            }
            finally
            {
                ZALDETIA.ApplicationPrefs.ApplicationPrefs.PreferencesDirectory = string.Empty;
                Directory.Delete(folder, true);
            }
        }
    }
}
