using System;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.FENMEROConnectivityTests;

namespace FENMEROConnectivityTests
{
    [System.ComponentModel.ToolboxItem(false)]
    public partial class ControlTestCase : UserControl
    {
        IConnectivityTest m_oICT;

        /// <summary>
        /// Without a test the control shows only its designer layout; Load and status updates then
        /// do nothing.
        /// </summary>
        public ControlTestCase()
            : this(null)
        {
        }

        public ControlTestCase(IConnectivityTest connectivityTest)
        {
            InitializeComponent();

            if (connectivityTest != null)
            {
                m_oICT = connectivityTest;
                // UpdateStatus may be raised off the UI thread, so every UI change below checks
                // InvokeRequired.
                m_oICT.UpdateStatus += UpdateControl;
            }
        }

        /// <summary>
        ///  This function gets called by connectivity test when it is running.  Display the waiting spinner while the test runs,
        ///  and the result once it has finished.
        /// </summary>
        /// <param name="IsTestRunning"></param>
        private void UpdateControl(bool IsTestRunning)
        {
            if (m_oICT != null)
            {
                if (IsTestRunning)
                {
                    if (InvokeRequired)
                    {
                        // Invoke blocks the raising thread until the UI thread has shown the
                        // spinner.
                        Invoke(new Action(() => { pictureBox1.Visible = true; }));
                    }
                    else
                    {
                        pictureBox1.Visible = true;
                    }
                }
                else
                {
                    //If the test is false, we need to take the loading image off the screen
                    //And we need to display the pass/fail text
                    if (InvokeRequired)
                    {
                        Invoke(new Action(() => { pictureBox1.Visible = false; }));
                    }
                    else
                    {
                        pictureBox1.Visible = false;
                    }

                    // Stamping reads m_oICT without a check of its own, so it relies on the null
                    // check above.
                    if (InvokeRequired)
                    {
                        Invoke(new MethodInvoker(StampResultOnLinkLabel));
                    }
                    else
                    {
                        StampResultOnLinkLabel();
                    }
                }
            }
        }

        /// <summary>
        /// Performs the actual stamping of the result on the LinkLabel
        /// </summary>
        private void StampResultOnLinkLabel()
        {
            //Make it appear green if successful, red otherwise
            Color testResultColor = m_oICT.Success ? Color.Green : Color.Red;
            // All three link colors are set so the stamp keeps its color after being clicked; the
            // designer defaults them to green.
            lnkResult.LinkColor = testResultColor;
            lnkResult.ActiveLinkColor = testResultColor;
            lnkResult.VisitedLinkColor = testResultColor;
            lnkResult.Visible = true;
            //Determine what the string the control should be showing to the user
            lnkResult.Text = m_oICT.Success ?
                FENMEROConnectivityTestsResources.Strings.ControlTestCaseSuccessStamp :
                string.Format(FENMEROConnectivityTestsResources.Strings.ControlTestCaseErrorStamp, m_oICT.ErrorCode.ToString());

            //Setup the tooltip to show the contents
            toolTip1.ToolTipTitle = lnkResult.Text;
            string tooltipText = m_oICT.ResultMessage;
            if (!m_oICT.Success)
            {
                // Only failures get the extra tooltip text, after a blank line.
                tooltipText = tooltipText + Environment.NewLine + Environment.NewLine +
                    FENMEROConnectivityTestsResources.Strings.ControlTestCaseAdditionalTextOnErrorTooltip;
            }
            toolTip1.SetToolTip(lnkResult, tooltipText);
        }

        private void ControlTestCase_Load(object sender, EventArgs e)
        {
            if (m_oICT == null)
            {
                return;
            }

            if (lblTestName.InvokeRequired)
            {
                lblTestName.Invoke(new Action(() => { lblTestName.Text = m_oICT.Title; }));
            }
            else
            {
                lblTestName.Text = m_oICT.Title;
            }
        }

        /// <summary>
        /// The link only becomes visible once a result is stamped, which needs a test, so m_oICT is
        /// not checked here.
        /// </summary>
        private void lnkResult_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            //Click event was only after we failed, the link label will not have been visible before this point
            //Also, all the resolutions are grouped by error so we can pull them directly off the IConnectivityTest object

            if (!m_oICT.Success)
            {
                System.Collections.Generic.List<string> lstResolutions = FENMEROConnectivityResolutions.GetResolutions(m_oICT.ErrorCode);

                //No resolutions? sorry
                if (lstResolutions.Count == 0)
                {
                    MessageBox.Show(string.Format(FENMEROConnectivityTestsResources.Strings.ControlTestCaseNoResolutionsFoundForErrorCode, m_oICT.ErrorCode.ToString()), ParentForm.Text);
                    return;
                }

                // Shown modal with this control as owner, so the calling window waits until it is
                // closed.
                using (FormResolutions frmResolutions = new FormResolutions(m_oICT, lstResolutions))
                {
                    frmResolutions.ShowDialog(this);
                }
            }
        }
    }
}
