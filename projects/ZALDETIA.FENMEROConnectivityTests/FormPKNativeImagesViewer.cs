using System;
using System.Windows.Forms;

namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// Simple viewer form that can display the results of the load test conducted on the PK DLLs.
    /// </summary>
    public partial class FormPKNativeImagesViewer : Form
    {
        /// <summary>
        /// Provider for this form's help system
        /// </summary>
        HelpProvider hpHelpProvider;

        #region Constants
        /// <summary>
        /// Constant for the help chm file
        /// </summary>
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        /// <summary>
        /// Constant for the relevant help topic that this form will provide help for
        /// </summary>
        private const string HELP_FILE_TOPIC = "BrabeRen/The_Help_Menu/About.htm";
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets or sets the group of DLLs for which this form will display individual results
        /// </summary>
        public PKDLLGroup Group { get; set; }
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes our form and provides the group of DLLs for which we will display their individual results
        /// </summary>
        /// <param name="GroupToShow">Brand name and collection of PK DLLs that were tested</param>
        public FormPKNativeImagesViewer(PKDLLGroup GroupToShow)
        {
            // Help uses the same chm file and topic as the main test form.
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            // Group must be set to a non-null value before the form loads, because the Load
            // handler enumerates it without a check.
            Group = GroupToShow;
        }
        #endregion

        /// <summary>
        /// Populates our list view when the form loads.
        /// </summary>
        /// <param name="sender">Object that invoked the event</param>
        /// <param name="e">Empty event arguments</param>
        private void FormPKNativeImagesViewer_Load(object sender, EventArgs e)
        {
            // Each DLL gets one row, and its status colour follows the same mapping as the main
            // results list.
            foreach (NativeInstalledDLL dll in this.Group.PKDLLs)
            {
                ListViewItem listItem = new ListViewItem(dll.BaseName);
                listItem.SubItems.Add(dll.Status.ToString());
                switch (dll.Status)
                {
                    case NativeImageStatus.Passed:
                        listItem.SubItems[1].BackColor = System.Drawing.Color.Green;
                        break;
                    case NativeImageStatus.Failed:
                        listItem.SubItems[1].BackColor = System.Drawing.Color.Red;
                        break;
                    case NativeImageStatus.MultipleCopies:
                    case NativeImageStatus.PartiallyPassed:
                        listItem.SubItems[1].BackColor = System.Drawing.Color.Yellow;
                        break;
                }                
                // This is required for the status sub-item BackColor to show.
                listItem.UseItemStyleForSubItems = false;
                lvPKResults.Items.Add(listItem);
            }
        }
    }
}
