/*
 * Hosts a single line-item schedule status control in a window that has context help. The
 * constructor builds the designer layout, connects the form to a compiled help file at a fixed
 * topic, applies the caller's icon, and only then hands the quote and both connection strings to
 * the control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia.ScheduleStatus
{
	public class FormMain : System.Windows.Forms.Form
	{
		#region Constants
		private const string HELP_FILE_NAME				= "BrabeRen.chm";
		private const string HELP_FILE_TOPIC			= "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";
		#endregion
		
		#region Private Members
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		#endregion
		private ScheduleStatus.LineItemScheduleStatusControl lineItemScheduleStatusControl1;
		private System.ComponentModel.Container components;

		public FormMain(Icon icon, Guid QuoteID, string BrabeRenConnection, string SchedulerConnection)
		{
			// Must run first: it creates lineItemScheduleStatusControl1, which the last line of
			// the constructor dereferences.
			InitializeComponent();
			hpHelpProvider = new HelpProvider();
			// Shows the caption help button, so pressing it or F1 opens HELP_FILE_NAME at the
			// topic set below.
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);

			this.Icon = icon;

			// The embedded control receives the quote and both connection strings only after the
			// form's icon and help are set up.
			lineItemScheduleStatusControl1.Initialize(QuoteID, BrabeRenConnection, SchedulerConnection);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
			this.lineItemScheduleStatusControl1 = new ScheduleStatus.LineItemScheduleStatusControl();
			this.SuspendLayout();
			// 
			// lineItemScheduleStatusControl1
			// 
			resources.ApplyResources(this.lineItemScheduleStatusControl1, "lineItemScheduleStatusControl1");
			this.lineItemScheduleStatusControl1.Name = "lineItemScheduleStatusControl1";
			// 
			// FormMain
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.lineItemScheduleStatusControl1);
			this.Name = "FormMain";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
