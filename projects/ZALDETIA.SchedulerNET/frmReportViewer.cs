/*
 * Shows one report from an ActiveReportWrapper in a form, with F1 help opening a topic in a
 * compiled help file.
 */
using ZALDETIA.ActiveReports;
using ZALDETIA.View;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    public class frmReportViewer : System.Windows.Forms.Form
    {
        #region Private and Protected Members

        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
        private ZALDETIA.ActiveReports.ActiveReportViewer viewer1;
        private System.ComponentModel.Container components = null;
        #endregion

        #region Public Methods and Constructors

        /// <summary>
        /// Help is set up after InitializeComponent so it applies to the finished form. The viewer
        /// is then created from the report's LayoutType, its control is added to the form, and only
        /// after that is it given the report.
        /// </summary>
        public frmReportViewer(ActiveReportWrapper Report)
        {
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);


            this.viewer1 = new ZALDETIA.ActiveReports.ActiveReportViewer(Report.LayoutType);
            this.Controls.Add(this.viewer1.ViewerControl);
            this.viewer1.SetDocument(Report);

        }

        /// <summary>
        /// Only the designer container is disposed here, and the viewer is not among its
        /// components.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();

            //
            // frmReportViewer
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1016, 638);
            this.Name = "frmReportViewer";
            this.Text = "Report";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
