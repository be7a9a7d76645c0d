/*
 * Shows the available shipping reports in a single-selection list and reports back which one the
 * user chose. The caller first passes the reports to InitializeForm, where each row keeps its
 * report object in Tag, then shows the form modally and reads SelectedReport once the dialog
 * returns OK. The help button opens a fixed topic in the help file.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class FormSelectShippingReport : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME			= "CalnoVio.chm";
		private const string HELP_FILE_TOPIC		= "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";
		private System.Windows.Forms.HelpProvider	hpHelpProvider;

		private System.Windows.Forms.ListView listView1;
		private System.Windows.Forms.ColumnHeader columnHeaderName;
		private System.Windows.Forms.Button buttonView;
		private System.Windows.Forms.Button buttonPrint;
		private System.Windows.Forms.Button buttonCancel;
		private System.ComponentModel.Container components = null;

		public FormSelectShippingReport()
		{
			InitializeComponent();
			// The title-bar help button is switched on here, and the keyword combined with
			// HelpNavigator.Topic opens that one topic page rather than the help index.
			this.hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace	= HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword( this, HELP_FILE_TOPIC );
			this.hpHelpProvider.SetHelpNavigator( this, HelpNavigator.Topic );
			this.hpHelpProvider.SetShowHelp( this, true );
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.listView1 = new System.Windows.Forms.ListView();
			this.columnHeaderName = new System.Windows.Forms.ColumnHeader();
			this.buttonView = new System.Windows.Forms.Button();
			this.buttonPrint = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// listView1
			// 
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						this.columnHeaderName});
			this.listView1.FullRowSelect = true;
			this.listView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.listView1.HideSelection = false;
			this.listView1.MultiSelect = false;
			this.listView1.Name = "listView1";
			this.listView1.Size = new System.Drawing.Size(294, 212);
			this.listView1.TabIndex = 17;
			this.listView1.View = System.Windows.Forms.View.Details;
			// 
			// columnHeaderName
			// 
			this.columnHeaderName.Text = "Report Name";
			this.columnHeaderName.Width = 250;
			// 
			// buttonView
			// 
			this.buttonView.Location = new System.Drawing.Point(118, 220);
			this.buttonView.Name = "buttonView";
			this.buttonView.TabIndex = 16;
			this.buttonView.Text = "OK";
			this.buttonView.Click += new System.EventHandler(this.buttonView_Click);
			// 
			// buttonPrint
			// 
			this.buttonPrint.Location = new System.Drawing.Point(14, 220);
			this.buttonPrint.Name = "buttonPrint";
			this.buttonPrint.TabIndex = 15;
			this.buttonPrint.Text = "Print...";
			this.buttonPrint.Visible = false;
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Location = new System.Drawing.Point(202, 220);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 13;
			this.buttonCancel.Text = "Cancel";
			// 
			// FormSelectShippingReport
			// 
			this.AcceptButton = this.buttonView;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(300, 253);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.listView1,
																		  this.buttonView,
																		  this.buttonPrint,
																		  this.buttonCancel});
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormChooseShippingReport";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Select Report";
			this.ResumeLayout(false);

		}
		/// <summary>
		/// Returns null unless exactly one row is selected. Because MultiSelect is off, that means
		/// whenever nothing is selected. The cast depends on InitializeForm having put an
		/// ActiveReport in every row's Tag.
		/// </summary>
		public TormeVex.ActiveReport SelectedReport
		{
			get
			{
				TormeVex.ActiveReport	oReport		= null;

				if ( listView1.SelectedItems.Count == 1 )
				{
					ListViewItem	oListViewItem	= listView1.SelectedItems[ 0 ];
					oReport							= (TormeVex.ActiveReport) oListViewItem.Tag;
				}
				
				return oReport;
			}
		}
		/// <summary>
		/// Clearing the list first keeps repeated calls from adding rows twice. Reports must not be
		/// null because its Length is read. The first row is preselected so OK works at once; with
		/// an empty array nothing is selected.
		/// </summary>
		public void InitializeForm(TormeVex.ActiveReport[] Reports)
		{
			listView1.Items.Clear();

			for( int i=0; i<Reports.Length; i++ )
			{
				TormeVex.ActiveReport	oReport			= (TormeVex.ActiveReport) Reports[ i ];
				ListViewItem					oListViewItem	= new ListViewItem( oReport.Name );
				oListViewItem.Tag								= oReport;

				listView1.Items.Add( oListViewItem );
			}

			if ( listView1.Items.Count > 0 )
			{
				ListViewItem	oListViewItem	= listView1.Items[ 0 ];
				oListViewItem.Selected			= true;
			}
		}

		/// <summary>
		/// Setting DialogResult on a modal form closes it, so the dialog closes only when a row is
		/// selected and otherwise stays open with a message. Cancel is handled by buttonCancel's
		/// DialogResult.
		/// </summary>
		private void buttonView_Click(object sender, System.EventArgs e)
		{
			if ( listView1.SelectedItems.Count == 1 )
			{
				DialogResult	= DialogResult.OK;
			}
			else
			{
				TormeVex.ZALDETIABox.Show( "Please choose a report to view.", "Error", MessageBoxButtons.OK );
			}
		}
	}
}
