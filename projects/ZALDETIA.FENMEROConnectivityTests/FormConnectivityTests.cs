/*
 * Window that lists connectivity tests and, after they finish, lets the user print the results,
 * e-mail them or open the log. A caller adds each test with AddTest and sets LogFile before
 * showing the form. The tests themselves run elsewhere, and OnTestsComplete, which may be called
 * from another thread, enables the Email and Print buttons. Contact details start from built-in
 * defaults, which InitializeConfigurableLabels replaces with any non-empty values read through
 * TryGetAppConfigSetting. Email builds a message body from the log file plus the resolutions for
 * each failed test, and Print hands the same test list to ConnectivityLogReport.
 */
using ReportPrinting;
using System;
using System.Diagnostics;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;

namespace ZALDETIA.FENMEROConnectivityTests
{
    public partial class FormConnectivityTests : System.Windows.Forms.Form
    {
        /// <summary>
        /// Sends the form's help request to a fixed topic in a compiled help file, opened by topic
        /// rather than by index or search.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/The_Tools_Menu/Connectivity_Tests.htm";

        #region Data Members

        private string m_sLogFile = string.Empty;

        /// <summary>
        /// Holds the test objects themselves in the order added, so Success, ResultMessage and
        /// ErrorCode are read as they stand when Email or Print is clicked.
        /// </summary>
        private System.Collections.Generic.List<IConnectivityTest> m_olstConnectivityTests = new System.Collections.Generic.List<IConnectivityTest>();

        /// <summary>
        /// These four values are defaults; each stays unless the matching configuration setting is
        /// read and is non-empty.
        /// </summary>
        private string m_sConnectivityTestCompanyEmail = "support@example-support.example";
        private string m_sConnectivityTestCompanyName = "Example Support";
        private string m_sConnectivityTestCompanyPhoneNumber = "1-800-555-0199";
        private string m_sConnectivityTestCompanyWebsite = "http://www.example-support.example";

        #endregion

        #region Constructors

        public FormConnectivityTests()
        {
            // InitializeComponent must come first, because the help setup and
            // InitializeConfigurableLabels use controls it creates, including the format text it
            // loads into lblContactInfo.
            InitializeComponent();

            // Add help provider
            hpHelpProvider = new System.Windows.Forms.HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // Add ability to customize company Connectivity Tests information
            InitializeConfigurableLabels();
        }
        #endregion

        #region Event Handlers
        /// <summary>
        /// Turns on the UI buttons.
        /// </summary>
        /// <param name="overallResult"></param>
        public void OnTestsComplete(Boolean overallResult)
        {
            // Invoke runs the change on the button's own thread and waits for it; the else branch
            // covers calls already made on that thread.
            if (this.butEmail.InvokeRequired)
            {
                this.butEmail.Invoke(new Action(() =>
                {
                    this.butEmail.Enabled = true;
                }));
            }
            else
            {
                this.butEmail.Enabled = true;
            }

            if (this.butPrint.InvokeRequired)
            {
                this.butPrint.Invoke(new Action(() =>
                {
                    this.butPrint.Enabled = true;
                }));
            }
            else
            {
                this.butPrint.Enabled = true;
            }
        }
        #endregion

        #region Control Method Implementations

        public void AddTest(IConnectivityTest connectivityTest)
        {
            m_olstConnectivityTests.Add(connectivityTest);
            // Controls docked Top are laid out from the back of the z-order, so bringing each new
            // one to the front places it below the earlier ones and keeps the tests in the order
            // added.
            global::FENMEROConnectivityTests.ControlTestCase control = new global::FENMEROConnectivityTests.ControlTestCase(connectivityTest);
            control.TabStop = false;
            control.Dock = DockStyle.Top;
            pnlTests.Controls.Add(control);
            control.BringToFront();
        }

        public string LogFile
        {
            // The property is write-only; the stored path feeds Email and the double-click
            // handler, and it also fills the resource format string shown in the label.
            set { m_sLogFile = value; this.lblLogFileLocation.Text = string.Format(FENMEROConnectivityTestsResources.Strings.FormConnectivityTestsLogFileLocationLabel, m_sLogFile); }
        }

        #endregion

        #region Helper Methods

        /// <summary>
        /// Attempts to read configuration values, provided via ApplicationConfiguration.dll, to display
        /// on Connectivity Tests.
        /// </summary>
        private void InitializeConfigurableLabels()
        {
            string           sError = string.Empty;
            // sChangeable is reset after each hit so a value read for one setting cannot carry
            // over into the next check; sError is not used here.
            string      sChangeable = string.Empty;

            if (FENMEROConnectivityTests.TryGetAppConfigSetting("ConnectivityTestCompanyEmail", ref sChangeable, out sError) && !string.IsNullOrEmpty(sChangeable))
            {
                m_sConnectivityTestCompanyEmail = sChangeable;
                sChangeable = string.Empty;
            }

            if (FENMEROConnectivityTests.TryGetAppConfigSetting("ConnectivityTestCompanyName", ref sChangeable, out sError) && !string.IsNullOrEmpty(sChangeable))
            {
                m_sConnectivityTestCompanyName = sChangeable;
                sChangeable = string.Empty;
            }

            if (FENMEROConnectivityTests.TryGetAppConfigSetting("ConnectivityTestCompanyPhoneNumber", ref sChangeable, out sError) && !string.IsNullOrEmpty(sChangeable))
            {
                m_sConnectivityTestCompanyPhoneNumber = sChangeable;
                sChangeable = string.Empty;
            }

            if (FENMEROConnectivityTests.TryGetAppConfigSetting("ConnectivityTestCompanyWebsite", ref sChangeable, out sError) && !string.IsNullOrEmpty(sChangeable))
            {
                m_sConnectivityTestCompanyWebsite = sChangeable;
                sChangeable = string.Empty;
            }

            // lblContactInfo.Text holds a format string, with the name as {0} and the phone as
            // {1}; formatting it in place works only once, which holds because this runs from the
            // constructor.
            lblContactInfo.Text     = string.Format(lblContactInfo.Text, m_sConnectivityTestCompanyName, m_sConnectivityTestCompanyPhoneNumber);
            lnkContactEmail.Text    = m_sConnectivityTestCompanyEmail;
            lnkContactWebsite.Text  = m_sConnectivityTestCompanyWebsite;
        }
        #endregion

        #region UI Events
        private void butClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void butEmail_Click(object sender, EventArgs e)
        {
            try
            {
                System.Text.StringBuilder emailBody = new System.Text.StringBuilder();
                // A missing or unreadable log file throws here and ends in the warning message box
                // below.
                emailBody.AppendLine(File.ReadAllText(m_sLogFile));

                foreach (IConnectivityTest connTest in m_olstConnectivityTests)
                {
                    if (!connTest.Success)
                    {
                        // Because GetResolutions also returns entries for a missing spreadsheet or
                        // a read error, those messages end up in the body as well.
                        var resolutions = FENMEROConnectivityResolutions.GetResolutions(connTest.ErrorCode);
                        if (resolutions.Count > 0)
                        {
                            emailBody.AppendLine(string.Format(FENMEROConnectivityTestsResources.Strings.FormConnectivityTestsEmailResolutionHeader, connTest.ErrorCode));
                            foreach (string resolution in resolutions)
                            {
                                emailBody.AppendLine(resolution);
                            }
                            emailBody.AppendLine(FENMEROConnectivityTestsResources.Strings.FormConnectivityTestsEmailResolutionFooter);
                            emailBody.AppendLine("");
                        }
                    }
                }

                // Line breaks and tabs are percent-encoded so the body survives inside the launch
                // command. The full newline is replaced first, so a CRLF pair becomes one encoded
                // break and any remaining bare "\n" is caught next.
                emailBody.Replace(System.Environment.NewLine, "%0D%0A");
                emailBody.Replace("\n", "%0D%0A");
                emailBody.Replace("\t", "%09");
                // The array is passed as the params argument of string.Format, filling {0} machine
                // name, {1} body, {2} company name and {3} e-mail in the resource command
                // template.
                string[] substitutions = { System.Environment.MachineName, emailBody.ToString(), m_sConnectivityTestCompanyName, m_sConnectivityTestCompanyEmail };

                Process.Start(string.Format(FENMEROConnectivityTestsResources.Strings.FormConnectivityTestsEmailClickShellLaunchCommand, substitutions));
            }
            catch (Exception ex)
            {
                MessageBox.Show(FENMEROConnectivityTestsResources.Strings.FormConnectivityTestsEmailClickError + Environment.NewLine + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void butPrint_Click(object sender, EventArgs e)
        {
            PrintDialog printDialog = new PrintDialog();
            ReportDocument reportDocument = new ReportDocument();
            // The report reads the test list when the document is built during printing, not at
            // this point.
            reportDocument.ReportMaker = new ConnectivityLogReport(m_olstConnectivityTests);

            printDialog.Document = reportDocument;
            if (printDialog.ShowDialog() == DialogResult.OK)
            {
                try
                {
                    reportDocument.Print();
                }
                catch (System.ComponentModel.Win32Exception exception)
                {
                    // Only this one native code is swallowed; every other Win32 error is rethrown
                    // to the caller of the click handler.
                    if (exception.NativeErrorCode != 1223) // 1223 = "Print canceled"
                    {
                        throw;
                    }
                }
            }
        }

        private void lblLogFileLocation_DoubleClick(object sender, EventArgs e)
        {
            if (File.Exists(m_sLogFile))
            {
                // Starting a file path opens it with the program associated with its extension.
                Process.Start(m_sLogFile);
            }
        }

        private void lnkFENMEROContactEmail_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The address comes from the configured or default value set in
            // InitializeConfigurableLabels.
            Process.Start("mailto:" + m_sConnectivityTestCompanyEmail);

        }

        private void lnkFENMEROContactWebsite_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start(m_sConnectivityTestCompanyWebsite);
        }
        #endregion
    }
}
