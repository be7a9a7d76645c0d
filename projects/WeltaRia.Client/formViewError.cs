/*
 * Shows an error text in a dialog whose title and icon the caller supplies, with F1 help opening a
 * fixed topic; its close button acts as the dialog's Cancel button.
 */
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia
{
	public partial class formViewError : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox textBox1;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Panel pnlMain;

        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/The_Tools_Menu/PK_Testing.htm";

		/// <summary>
		/// The caller's icon is usually the owning form's, so the dialog matches the window that
		/// raised it.
		/// </summary>
		public formViewError(string formText, string sError, Icon icon)
		{
			InitializeComponent();

            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

			this.Text = formText;
			this.Icon = icon;
			textBox1.Text = sError;
		}
	}
}
