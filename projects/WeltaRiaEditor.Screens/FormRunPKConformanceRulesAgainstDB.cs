/*
 * Shows a dialog that either runs a list of conformance rules against a brand's database or
 * displays the results of an earlier run. Initialize must be called before the form is shown: it
 * chooses view or run mode and fills the environment the rules run in. In run mode, Load starts
 * the background worker, whose DoWork calls RunRules to run each rule in turn, store its status,
 * message and failed record count, and report progress back to the status strip. The Close/Stop
 * button cancels a running pass, and RunWorkerCompleted turns Run into Resume when a pass did not
 * finish. The results can be written to an XML file or passed to the report dialog, filtered by
 * the include-successful checkbox.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data;
using System.Drawing;

using TormeVex.Brands;
using TormeVex.PKConformanceRules;
using ZALDETIA.Errorhandler;

using ZALDETIA.ApplicationObject;

namespace WeltaRiaEditor
{
    public class FormRunPKConformanceRulesAgainstDB : Form
    {
        #region private members

        /// <summary>
        /// Holds the rules this form shows and runs. In view mode Initialize replaces it with the
        /// caller's list; in run mode the caller's rules are appended to this initially empty list.
        /// </summary>
        private PKConformanceRuleList m_alRules = new PKConformanceRuleList();
        private PKEnvironment m_oPKEnv;
        private Brand m_oBrand;
        private EditorAppObject m_oAppObject;
        /// <summary>
        /// Counts rules that failed during the current pass. It is reset only when RunRules runs
        /// without resume, and is shown in the status strip by ProgressChanged.
        /// </summary>
        private int m_iFailedRulesCount;
        /// <summary>
        /// The 1-based position in the whole list of the rule being processed, so skipped rules
        /// still advance it.
        /// </summary>
        private int m_iCurrentRuleNumber;
        /// <summary>
        /// True only after a pass ends without cancellation or error. DoWork passes its negation as
        /// the resume flag, so while it is false (including the very first run) only rules still
        /// marked NotRun are processed.
        /// </summary>
        private Boolean m_RulesFinished;
        /// <summary>
        /// Set when the form starts closing, so RunWorkerCompleted stops touching controls that are
        /// being torn down.
        /// </summary>
        private Boolean m_FormClosed;
        private bool m_ViewMode;

        private clsApplicationObject m_clsApplicationObject;
        #endregion

        #region designer members

        private IContainer components;
        private Button btnCloseOrStop;
        private Button btnRun;
        private BackgroundWorker bwRunRules;
        private StatusStrip statusStrip1;
        private ToolStripStatusLabel tslblProcessingRule;
        private ToolStripStatusLabel tslblProcessingRuleCount;
        private ToolStripSeparator tsSeparator1;
        private ToolStripStatusLabel tslblFailedRules;
        private ToolStripStatusLabel tslblFailedRuleCount;
        private ToolStripSeparator tsSeparator2;
        private ToolStripProgressBar tspbMain;
        private ToolStripStatusLabel tslblWaitingToStop;
        private CtrlPKConformanceRulesOutput ctrlRunRulesOutput;
        private ToolTip ttMain;
        private Button butReport;
        private Button butSaveResults;
        private CheckBox chkIncludeSuccessfulTests;
        private TableLayoutPanel tableLayoutPanelButtons;
        #endregion

        /// <summary>
        /// The Close tooltip is set here because the form opens in the idle state; RunRules and
        /// RunWorkerCompleted switch it between Close and Stop.
        /// </summary>
        public FormRunPKConformanceRulesAgainstDB()
        {
            InitializeComponent();

            ttMain.SetToolTip(btnCloseOrStop, Strings.ButtonToolTipClose);
            ttMain.SetToolTip(btnRun, Strings.ButtonToolTipRunRules);
        }

        /// <summary>
        /// This should be called before displaying the UI.  If not it might not work right.
        /// </summary>
        /// <param name="rules"></param>
        /// <param name="viewMode"></param>
        /// <param name="testSession"></param>
        /// <param name="brand"></param>
        /// <param name="appObject"></param>

        public void Initialize(PKConformanceRuleList rules, Boolean viewMode, 
            PKConformanceRuleTestSession testSession, Brand brand, EditorAppObject appObject,
            clsApplicationObject brabeRenAppObject)
        {
            m_oAppObject = appObject;
            Icon = appObject.AppIcon;
            m_clsApplicationObject = brabeRenAppObject;

            m_oBrand = brand;
            m_ViewMode = viewMode;
            m_oPKEnv = new PKEnvironment();

            // View mode only shows stored results, so the failed count comes from the saved
            // session instead of being counted by a run.
            if (viewMode == true)
            {
                if (brand != null)
                {
                    Text = "View Rules Run for " + brand.DisplayName;
                }
                else
                {
                    Text = "View Rules Run";
                }

                if (testSession != null)
                {
                    Text = Text + " - " + testSession.CreationTime.ToShortDateString() + " " + testSession.CreationTime.ToShortTimeString();
                    tslblFailedRuleCount.Text = testSession.NumberOfRulesFailed.ToString();
                }

                m_alRules = rules;

                //  The Run tasks are not needed
                btnRun.Visible = false;
                tslblProcessingRule.Visible = false;
                tslblProcessingRuleCount.Visible = false;
                tsSeparator1.Visible = false;
                tsSeparator2.Visible = false;

            }
            else
            {
                // The connection string comes from the brand when one is given, otherwise from the
                // application configuration.
                if (brand != null)
                {
                    Text = "Run Conformance Rules for " + brand.DisplayName;
                    m_oPKEnv.ParadigmPlusConnectionString = brand.SqlConnectionString;
                }
                else
                {
                    Text = "Run Conformance Rules";
                    m_oPKEnv.ParadigmPlusConnectionString = m_oAppObject.Config.ParadigmPlusConnectionString;
                }

                m_oPKEnv.PKImagesPath = this.GetPKImagePath(brand);
                m_oPKEnv.Brands = m_oAppObject.Brands;
                m_oPKEnv.CurrentBrand = brand;

                foreach (PKConformanceRule objR in rules)
                {
                    // A rule without an assembly or class is marked failed up front. Because the
                    // first pass runs as a resume, such a rule is skipped and keeps this message,
                    // and it is not added to the failed counter.
                    if (String.IsNullOrEmpty(objR.Assembly) || String.IsNullOrEmpty(objR.Class))
                    {
                        objR.RunOutputMessage = "No assembly or class set.";
                        objR.RunStatus = RuleRunStatuses.Failure;
                    }

                    m_alRules.Add(objR);
                }
            }

            // The output control receives the same list, so status changes made by RunRules appear
            // once it is refreshed.
            ctrlRunRulesOutput.Initialize(m_alRules);
        }

        /// <summary>
        /// Gets the number of rules to run
        /// </summary>
        public int RulesToRunCount
        {
            get
            {
                // Counts every rule in the list, including the ones a resumed pass skips, so the
                // progress percentages are always relative to the full list.
                return m_alRules.Count;
            }
        }

        /// <summary>
        /// Runs the rules, updating the visual controls as it runs
        /// </summary>
        /// <param name="rules"></param>
        /// <param name="resume"></param>
        private Boolean RunRules(PKConformanceRuleList rules, Boolean resume)
        {
            // Despite its name, this becomes false only when cancellation stops the loop; failing
            // rules leave it true.
            Boolean passedAllTests = true;
            PKConformanceRuleList alResults = new PKConformanceRuleList();

            // A fresh pass sets every rule back to NotRun and zeroes both counters, so every rule
            // in the list is run again.
            if (!resume)
            {
                //  if we are not resuming, reset the counters
                m_iFailedRulesCount = 0;
                m_iCurrentRuleNumber = 0;

                //  Be sure all of the rules are reset
                m_alRules.SetRuleRunStatus(RuleRunStatuses.NotRun);
            }

            for (Int32 i = 0; i < rules.Count; ++i)
            {
                // Cancellation is checked before each rule. Once it is requested the loop ends,
                // but results gathered so far are still saved below.
                if (!bwRunRules.CancellationPending)
                {
                    PKConformanceRule objRule = rules[i];

                    // When resuming, rules that already have a status other than NotRun are left
                    // unchanged.
                    if (!resume || (resume && objRule.RunStatus == RuleRunStatuses.NotRun))
                    {
                        objRule.RunStatus = RuleRunStatuses.Processing;

                        m_iCurrentRuleNumber = i + 1;

                        objRule.RunOutputMessage = String.Empty;
                        objRule.FailedRecordCount = 0;

                        if (!bwRunRules.CancellationPending)
                        {
                            // Reports an offset start value before the rule runs. With 20 rules, i
                            // = 0 gives 0 + 10 = 10 and i = 19 gives 95 + 10 = 105, which is
                            // clamped to 100. Convert.ToInt32 rounds the double to the nearest
                            // integer, with ties going to the even number.
                            Int32 PercentComplete = Convert.ToInt32(((Convert.ToDouble(i) / Convert.ToDouble(this.RulesToRunCount)) * 100.0)) + 10;
                            if (PercentComplete > 100)
                            {
                                PercentComplete = 100;
                            }
                            bwRunRules.ReportProgress(PercentComplete);
                        }

                        // Builds the rule's runner from its assembly and class names. When null is
                        // returned, the rule is marked failed with a message naming both.
                        WeltaRia.ARunPKConformanceRule objCanConform = WeltaRia.PKConformanceRulesStatic.CreateRunConformanceRule(objRule.Assembly, objRule.Class);
                        if (objCanConform != null)
                        {
                            objCanConform.ConformanceRule = objRule;
                            objCanConform.Environment = m_oPKEnv;

                            //  Now let the object conform and set its status appropriately
                            Boolean bPassed = false;
                            String strConformanceMessage;
                            Int32 iFailedRecordCount;
                            // An exception thrown by the rule leaves bPassed false, so the rule is
                            // recorded as a failure with the exception's message and zero failed
                            // records.
                            try
                            {
                                bPassed = objCanConform.Conforms(out strConformanceMessage, out iFailedRecordCount);
                            }
                            catch (Exception ex)
                            {
                                strConformanceMessage = ex.Message;
                                iFailedRecordCount = 0;
                            }

                            if (bPassed == true)
                            {
                                objRule.RunStatus = RuleRunStatuses.Success;
                            }
                            else
                            {
                                objRule.RunStatus = RuleRunStatuses.Failure;
                                m_iFailedRulesCount++;
                            }

                            objRule.RunOutputMessage = strConformanceMessage;
                            objRule.FailedRecordCount = iFailedRecordCount;
                        }
                        else
                        {
                            objRule.RunStatus = RuleRunStatuses.Failure;
                            objRule.RunOutputMessage = "Could not create interface using assembly " + objRule.Assembly + " and class " + objRule.Class + ".";
                            m_iFailedRulesCount++;
                        }

                        ctrlRunRulesOutput.RefreshResults();

                        if (!bwRunRules.CancellationPending)
                        {
                            // Reports the share completed after this rule. With 3 rules, the
                            // second one (i = 1) gives 2 / 3 * 100 = 66.67, which is rounded to
                            // 67.
                            bwRunRules.ReportProgress(Convert.ToInt32((Convert.ToDouble(i + 1) / Convert.ToDouble(this.RulesToRunCount)) * 100.0));
                        }

                        // Only rules processed in this pass are collected, and only when the
                        // configuration asks for results to be saved.
                        if (m_oAppObject.Config.SavePKConformanceTestingResults == true)
                        {
                            alResults.Add(objRule);
                        }
                    }
                }
                else
                {
                    passedAllTests = false;
                    break;
                }
            }

            // Saves even after a cancelled pass, so the stored results can cover only part of the
            // list.
            if (m_oAppObject.Config.SavePKConformanceTestingResults == true)
            {
                SavePKConformanceRuleResults(alResults);
            }

            return passedAllTests;
        }

        /// <summary>
        /// Puts the form into the running state before starting the worker: Run is disabled, Close
        /// becomes Stop and column sorting is turned off while statuses change. RunWorkerCompleted
        /// restores all of these.
        /// </summary>
        private void RunRules()
        {
            btnRun.Enabled = false;
            btnCloseOrStop.Text = Strings.ButtonLabelStopRunningRules;
            ttMain.SetToolTip(btnCloseOrStop, Strings.ButtonToolTipStopRunningRules);
            tspbMain.Visible = true;
            ctrlRunRulesOutput.ClearRuleSelection();
            ctrlRunRulesOutput.DisableColumnSorting();

            bwRunRules.RunWorkerAsync();
        }

        private String GetPKImagePath(Brand brand)
        {
            return m_oAppObject.GetPKImagePath(brand);
        }

        /// <summary>
        /// Saves the pass results together with the user ID, a brand ID and a hot-fix flag. Any
        /// exception is shown in an error dialog and is not rethrown, so the pass still completes
        /// normally.
        /// </summary>
        private void SavePKConformanceRuleResults(PKConformanceRuleList rules)
        {
            try
            {
                Int32? brandId = null;
                // No brand ID is sent when there is no brand or when the brand is a main or
                // hot-fix main database.
                if (m_oBrand != null && m_oBrand.IsHotFixMainDB == false && m_oBrand.IsMainDB == false)
                {
                    if (m_oBrand.IsHotFix == false)
                    {
                        brandId = m_oBrand.BrandID;
                    }
                    else
                    {
                        // For a hot-fix brand, the ID comes from the first brand in the
                        // application's list whose backend name matches. If none matches, the ID
                        // stays null.
                        foreach (Brand objB in m_oAppObject.Brands)
                        {
                            if (objB.BackendName == m_oBrand.BackendName)
                            {
                                brandId = objB.BrandID;
                                break;
                            }
                        }
                    }
                }

                // The hot-fix flag is true only when a brand is set and it is a hot fix.
                m_oAppObject.DataAccess.SavePKConformanceRuleResults(rules, m_oAppObject.UserID, brandId, m_oBrand != null && m_oBrand.IsHotFix ? true : false);
            }
            catch (Exception ex)
            {
                using (ErrorHandler handler = new ErrorHandler(ex))
                {
                    handler.ShowDialog();
                }
            }
        }

        #region event handlers

        private void btnCloseOrStop_Click(object sender, EventArgs e)
        {
            // While a pass is running, this button acts as Stop: it requests cancellation and
            // disables itself until RunWorkerCompleted enables it again. The waiting label covers
            // the time until the current rule finishes.
            if (bwRunRules.IsBusy == true)
            {
                bwRunRules.CancelAsync();
                btnCloseOrStop.Enabled = false;
                this.tslblWaitingToStop.Visible = true;
            }
            else
            {
                // Do not close the form, close is handled by the backgroundworker (partially at least)
                DialogResult = DialogResult.Cancel;
            }
        }

        private void btnRun_Click(object sender, EventArgs e)
        {
            this.RunRules();
        }

        /// <summary>
        /// RunRules returns false only when it was cancelled, and setting e.Cancel makes
        /// RunWorkerCompleted see the pass as cancelled and offer Resume.
        /// </summary>
        private void bwRunRules_DoWork(object sender, DoWorkEventArgs e)
        {
            if (this.RunRules(m_alRules, !m_RulesFinished) == false)
            {
                e.Cancel = true;
            }
        }

        private void bwRunRules_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Updates are skipped once cancellation is requested, so the labels keep the last
            // values reported before Stop.
            if (!bwRunRules.CancellationPending)
            {
                tslblProcessingRuleCount.Text = Convert.ToString(m_iCurrentRuleNumber) + " of " + this.RulesToRunCount.ToString();
                tslblFailedRuleCount.Text = Convert.ToString(m_iFailedRulesCount);
                tspbMain.Value = e.ProgressPercentage;
                ctrlRunRulesOutput.Refresh();
            }
        }

        private void bwRunRules_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (!m_FormClosed)
            {
                // A cancelled pass or a pass that threw leaves m_RulesFinished false, so the next
                // Run continues with the rules still marked NotRun. A complete pass makes the next
                // Run start fresh.
                if (e.Cancelled || e.Error != null)
                {
                    m_RulesFinished = false;
                    btnRun.Text = Strings.ButtonLabelResumeRunningRules;
                    ttMain.SetToolTip(btnRun, Strings.ButtonToolTipResumeRunningRules);
                }
                else
                {
                    m_RulesFinished = true;
                    btnRun.Text = Strings.ButtonLabelRunRules;
                    ttMain.SetToolTip(btnRun, Strings.ButtonToolTipRunRules);
                    ctrlRunRulesOutput.EnableAutomaticColumnSorting();
                }

                // Both buttons are enabled again, which undoes the disabling done by RunRules and
                // by the Stop click.
                btnRun.Enabled = btnCloseOrStop.Enabled = true;
                tslblWaitingToStop.Visible = false;
                tspbMain.Visible = false;
                btnCloseOrStop.Text = Strings.ButtonLabelClose;
                ttMain.SetToolTip(btnCloseOrStop, Strings.ButtonToolTipClose);

                ctrlRunRulesOutput.Refresh();
            }
        }

        private void FormRunRules_Load(object sender, EventArgs e)
        {
            //  Only process the rules if we are not in view mode.
            if (!m_ViewMode)
            {
                this.RunRules();
            }
        }

        /// <summary>
        /// Setting the flag first means a RunWorkerCompleted that arrives after closing leaves the
        /// controls alone. Cancellation is requested only if the worker is running and has not
        /// already been asked to stop.
        /// </summary>
        private void FormRunRules_FormClosing(object sender, FormClosingEventArgs e)
        {
            m_FormClosed = true;
            if ((bwRunRules.IsBusy == true) && (!bwRunRules.CancellationPending))
            {
                bwRunRules.CancelAsync();
            }
        }
        #endregion

        private void butReport_Click(object sender, EventArgs e)
        {
            //check for valid access
            if (m_oAppObject != null && m_clsApplicationObject.RemoteDataAccessSQL != null && m_clsApplicationObject.User.Manufacturer)
            {
                bool boolOK = false;
                // The report dialog receives the same serialized results that Save writes, built
                // with the current checkbox setting.
                using (FormSelectPKConformanceRulesTestReport FormSelect = 
                    new FormSelectPKConformanceRulesTestReport(Icon, m_oAppObject, m_clsApplicationObject, CreateConformanceTestResults()))
                {
                    boolOK = (FormSelect.ShowDialog() == DialogResult.OK);
                }
                //force garbage collection
                if (boolOK)
                {
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                    GC.Collect();
                }
            }
            else
            {
                MessageBox.Show(string.Format("{0}", Strings.NoReportAccess), Strings.ConformanceRulesCaption);
            }
        }

        private void butSaveResults_Click(object sender, EventArgs e)
        {
            // Starts in the current directory and offers XML first. RestoreDirectory puts the
            // process's current directory back after the dialog closes.
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.InitialDirectory = ".";
            saveFileDialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*";
            saveFileDialog.FilterIndex = 1;
            saveFileDialog.OverwritePrompt = true;
            saveFileDialog.RestoreDirectory = true;

            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                SaveFile(saveFileDialog.FileName, CreateConformanceTestResults());
                MessageBox.Show(string.Format("           {0}           ", Strings.FileSaved), Strings.ConformanceRulesCaption);
            }
        }

        private void SaveFile(string FileName, string Data)
        {
            StreamWriter file;
            // Passing false for append means an existing file is overwritten, which the dialog's
            // overwrite prompt has already confirmed.
            file = new StreamWriter(FileName, false);
            file.Write(Data);
            file.Close();
        }

        /// <summary>
        /// Builds the results as the serialization of a test session. The session is loaded from
        /// the data layer using the first rule that has a test session ID, and the ID must be
        /// greater than zero; otherwise a new empty session is used.
        /// </summary>
        private string CreateConformanceTestResults()
        {
            PKConformanceRuleTestSession Session = new PKConformanceRuleTestSession();

            if (m_alRules.Count > 0)
            {
                //  Get the test session for this date to get the passed/failed stats
                //  This information is not available in the rules list
                Int32 TestID = 0;

                foreach (PKConformanceRule Rule in m_alRules)
                {
                    if (Rule.TestSessionID != null)
                    {
                        TestID = (Int32)Rule.TestSessionID;
                        break;
                    }
                }
                if (TestID > 0)
                {
                    Session = m_oAppObject.DataAccess.GetPKConformanceRuleTestSession(TestID);
                }
            }

            // Rules still marked NotRun are always left out. Successful rules are included only
            // when the checkbox is checked, while failures and any other status are always
            // included.
            for (Int32 i = 0; i < m_alRules.Count; i++)
            {
                if (m_alRules[i].RunStatus != RuleRunStatuses.NotRun)
                {
                    if ((chkIncludeSuccessfulTests.Checked) || (m_alRules[i].RunStatus != RuleRunStatuses.Success))
                    {
                        Session.RuleResults.Add(m_alRules[i]);
                    }
                }
            }

            return Session.GetSerialization();
        }

        /// <summary>
        /// Disposes the designer's component container, which owns the tooltip, before the base
        /// form is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// The worker is set up to report progress and support cancellation, which RunRules depends
        /// on through ReportProgress and CancellationPending. The include-successful checkbox
        /// starts out checked.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormRunPKConformanceRulesAgainstDB));
            this.chkIncludeSuccessfulTests = new CheckBox();
            this.butSaveResults = new Button();
            this.butReport = new Button();
            this.btnRun = new Button();
            this.btnCloseOrStop = new Button();
            this.ctrlRunRulesOutput = new CtrlPKConformanceRulesOutput();
            this.bwRunRules = new BackgroundWorker();
            this.statusStrip1 = new StatusStrip();
            this.tslblProcessingRule = new ToolStripStatusLabel();
            this.tslblProcessingRuleCount = new ToolStripStatusLabel();
            this.tsSeparator1 = new ToolStripSeparator();
            this.tslblFailedRules = new ToolStripStatusLabel();
            this.tslblFailedRuleCount = new ToolStripStatusLabel();
            this.tsSeparator2 = new ToolStripSeparator();
            this.tspbMain = new ToolStripProgressBar();
            this.tslblWaitingToStop = new ToolStripStatusLabel();
            this.ttMain = new ToolTip(this.components);
            this.tableLayoutPanelButtons = new TableLayoutPanel();
            this.statusStrip1.SuspendLayout();
            this.tableLayoutPanelButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkIncludeSuccessfulTests
            // 
            resources.ApplyResources(this.chkIncludeSuccessfulTests, "chkIncludeSuccessfulTests");
            this.chkIncludeSuccessfulTests.Checked = true;
            this.chkIncludeSuccessfulTests.CheckState = CheckState.Checked;
            this.chkIncludeSuccessfulTests.Name = "chkIncludeSuccessfulTests";
            this.chkIncludeSuccessfulTests.UseVisualStyleBackColor = true;
            // 
            // butSaveResults
            // 
            resources.ApplyResources(this.butSaveResults, "butSaveResults");
            this.butSaveResults.Name = "butSaveResults";
            this.butSaveResults.UseVisualStyleBackColor = true;
            this.butSaveResults.Click += new EventHandler(this.butSaveResults_Click);
            // 
            // butReport
            // 
            resources.ApplyResources(this.butReport, "butReport");
            this.butReport.Name = "butReport";
            this.butReport.UseVisualStyleBackColor = true;
            this.butReport.Click += new EventHandler(this.butReport_Click);
            // 
            // btnRun
            // 
            resources.ApplyResources(this.btnRun, "btnRun");
            this.btnRun.Name = "btnRun";
            this.btnRun.UseVisualStyleBackColor = true;
            this.btnRun.Click += new EventHandler(this.btnRun_Click);
            // 
            // btnCloseOrStop
            // 
            resources.ApplyResources(this.btnCloseOrStop, "btnCloseOrStop");
            this.btnCloseOrStop.Name = "btnCloseOrStop";
            this.btnCloseOrStop.UseVisualStyleBackColor = true;
            this.btnCloseOrStop.Click += new EventHandler(this.btnCloseOrStop_Click);
            // 
            // ctrlRunRulesOutput
            // 
            resources.ApplyResources(this.ctrlRunRulesOutput, "ctrlRunRulesOutput");
            this.ctrlRunRulesOutput.Name = "ctrlRunRulesOutput";
            // 
            // bwRunRules
            // 
            this.bwRunRules.WorkerReportsProgress = true;
            this.bwRunRules.WorkerSupportsCancellation = true;
            this.bwRunRules.DoWork += new DoWorkEventHandler(this.bwRunRules_DoWork);
            this.bwRunRules.ProgressChanged += new ProgressChangedEventHandler(this.bwRunRules_ProgressChanged);
            this.bwRunRules.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.bwRunRules_RunWorkerCompleted);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new ToolStripItem[] {
                this.tslblProcessingRule,
                this.tslblProcessingRuleCount,
                this.tsSeparator1,
                this.tslblFailedRules,
                this.tslblFailedRuleCount,
                this.tsSeparator2,
                this.tspbMain,
                this.tslblWaitingToStop});
            resources.ApplyResources(this.statusStrip1, "statusStrip1");
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.SizingGrip = false;
            // 
            // tslblProcessingRule
            // 
            this.tslblProcessingRule.Name = "tslblProcessingRule";
            resources.ApplyResources(this.tslblProcessingRule, "tslblProcessingRule");
            // 
            // tslblProcessingRuleCount
            // 
            this.tslblProcessingRuleCount.Name = "tslblProcessingRuleCount";
            resources.ApplyResources(this.tslblProcessingRuleCount, "tslblProcessingRuleCount");
            // 
            // tsSeparator1
            // 
            this.tsSeparator1.Name = "tsSeparator1";
            resources.ApplyResources(this.tsSeparator1, "tsSeparator1");
            // 
            // tslblFailedRules
            // 
            this.tslblFailedRules.Name = "tslblFailedRules";
            resources.ApplyResources(this.tslblFailedRules, "tslblFailedRules");
            // 
            // tslblFailedRuleCount
            // 
            this.tslblFailedRuleCount.Name = "tslblFailedRuleCount";
            resources.ApplyResources(this.tslblFailedRuleCount, "tslblFailedRuleCount");
            // 
            // tsSeparator2
            // 
            this.tsSeparator2.Name = "tsSeparator2";
            resources.ApplyResources(this.tsSeparator2, "tsSeparator2");
            // 
            // tspbMain
            // 
            this.tspbMain.Alignment = ToolStripItemAlignment.Right;
            this.tspbMain.Name = "tspbMain";
            resources.ApplyResources(this.tspbMain, "tspbMain");
            // 
            // tslblWaitingToStop
            // 
            this.tslblWaitingToStop.Name = "tslblWaitingToStop";
            resources.ApplyResources(this.tslblWaitingToStop, "tslblWaitingToStop");
            // 
            // tableLayoutPanelButtons
            // 
            resources.ApplyResources(this.tableLayoutPanelButtons, "tableLayoutPanelButtons");
            this.tableLayoutPanelButtons.Controls.Add(this.chkIncludeSuccessfulTests, 2, 0);
            this.tableLayoutPanelButtons.Controls.Add(this.butReport, 0, 0);
            this.tableLayoutPanelButtons.Controls.Add(this.butSaveResults, 1, 0);
            this.tableLayoutPanelButtons.Controls.Add(this.btnRun, 4, 0);
            this.tableLayoutPanelButtons.Controls.Add(this.btnCloseOrStop, 5, 0);
            this.tableLayoutPanelButtons.Name = "tableLayoutPanelButtons";
            // 
            // FormRunPKConformanceRulesAgainstDB
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.ctrlRunRulesOutput);
            this.Controls.Add(this.tableLayoutPanelButtons);
            this.Controls.Add(this.statusStrip1);
            this.MinimizeBox = false;
            this.Name = "FormRunPKConformanceRulesAgainstDB";
            this.ShowInTaskbar = false;
            this.FormClosing += new FormClosingEventHandler(this.FormRunRules_FormClosing);
            this.Load += new EventHandler(this.FormRunRules_Load);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.tableLayoutPanelButtons.ResumeLayout(false);
            this.tableLayoutPanelButtons.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
