/*
 * Lists purchase order variance entries and, when opened as editable, lets the user set a variance
 * reason and quantity for one or several selected lines through FormEditVariance. The constructor
 * copies the incoming entries into its own list, shows or hides the edit and save buttons, and
 * warns when no reasons exist before filling the list. Each list item carries its POVariance in
 * Tag, so edits change the same objects the caller passed and refresh the Reason and Qty Variance
 * columns. Save rebuilds alVariance from the listed items and returns OK only if at least one has
 * a reason.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using TormeVex;
using ZALDETIA.InventoryManager;
using Container = System.ComponentModel.Container;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	public class FormVariance : System.Windows.Forms.Form
	{
		#region Private Members
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Purchase_Order_Variance_Reason_Form.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnClose;
		private ListView listView1;
		private ColumnHeader columnHeader1;
		private ColumnHeader columnHeader2;
		private ColumnHeader columnHeader3;
		private Container components = null;
		private Button btnEdit;
		/// <summary>
		/// Holds the caller's POVariance references, not copies; replaced by btnSave_Click with
		/// only the listed entries.
		/// </summary>
		private ArrayList m_alVariance;
		private BaseDataAccess m_oDA;
		private bool m_bIsEditable;
		private ColumnHeader columnHeader4;
		private PictureBox pictureBox1;
		private Label label1;
		private ArrayList m_alPurchasedParts;
		#endregion
		public ArrayList alVariance
		{
			get { return m_alVariance; }
		}
		public bool isOK = true;
		public FormVariance(ArrayList mVariance, BaseDataAccess oDA, bool isEditable, ArrayList pParts)
		{
			InitializeComponent();
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);			
			m_alVariance = new ArrayList();
			// AddRange copies references, so edits through list item Tags reach the caller's
			// POVariance objects.
			m_alVariance.AddRange(mVariance);
			m_oDA = oDA;
			m_bIsEditable = isEditable;
			m_alPurchasedParts = pParts;
			SetButton(isEditable);
			// With no reasons defined, an editable form shows a message and disables editing.
			// Double-click checks btnEdit.Enabled, so both edit paths are blocked.
			ArrayList alVarType = m_oDA.GetAllReason(true);
			if (alVarType.Count == 0)
			{
				if (isEditable)
				{
                    ZALDETIABox.Show("No reason has been defined, please add new reason first", "Error", MessageBoxButtons.OK);
					btnEdit.Enabled = false;
				}
			}
			PopulateVariance();
		}

		private void SetButton(bool isEditable)
		{						
			btnEdit.Visible = isEditable;
			btnSave.Visible = isEditable;
		}
		private void PopulateVariance()
		{
			ListViewItem item;
			// Entries marked IsNewItem are never listed, so they cannot be edited and
			// btnSave_Click leaves them out of alVariance.
			foreach(POVariance oVariance in m_alVariance)
			{
				item = new ListViewItem(Convert.ToInt16(oVariance.LineNumber).ToString());
				item.SubItems.Add(oVariance.Code);
				if (oVariance.Variance == null)
					item.SubItems.Add("Not set");
				else
					item.SubItems.Add(oVariance.Variance.VarianceName);
				item.SubItems.Add(oVariance.QtyOrdered.ToString());
				item.Tag = oVariance;
				// Received lines are tinted Aquamarine to match the legend box drawn below the
				// list.
				if (oVariance.Status == PurchasedPartStatusEnum.Received)
					item.BackColor = Color.Aquamarine;
				if (!oVariance.IsNewItem)
					listView1.Items.Add(item);
			}
		}
	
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
			this.btnSave = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.listView1 = new System.Windows.Forms.ListView();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.btnEdit = new System.Windows.Forms.Button();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// btnSave
			this.btnSave.Location = new System.Drawing.Point(416, 120);
			this.btnSave.Name = "btnSave";
			this.btnSave.TabIndex = 0;
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// btnClose
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(416, 152);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 1;
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// listView1
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						this.columnHeader4,
																						this.columnHeader1,
																						this.columnHeader2,
																						this.columnHeader3});
			this.listView1.FullRowSelect = true;
			this.listView1.Location = new System.Drawing.Point(16, 16);
			this.listView1.Name = "listView1";
			this.listView1.Size = new System.Drawing.Size(392, 160);
			this.listView1.TabIndex = 2;
			this.listView1.View = System.Windows.Forms.View.Details;
			this.listView1.DoubleClick += new System.EventHandler(this.listView1_DoubleClick);
			// columnHeader4
			this.columnHeader4.Text = "Line #";
			this.columnHeader4.Width = 45;
			// columnHeader1
			this.columnHeader1.Text = "Part Number";
			this.columnHeader1.Width = 100;
			// columnHeader2
			this.columnHeader2.Text = "Reason";
			this.columnHeader2.Width = 120;
			// columnHeader3
			this.columnHeader3.Text = "Qty Variance";
			this.columnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.columnHeader3.Width = 100;
			// btnEdit
			this.btnEdit.Location = new System.Drawing.Point(416, 16);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.TabIndex = 3;
			this.btnEdit.Text = "Edit Reason";
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// pictureBox1
			this.pictureBox1.BackColor = System.Drawing.Color.Aquamarine;
			this.pictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pictureBox1.Location = new System.Drawing.Point(24, 184);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(24, 16);
			this.pictureBox1.TabIndex = 4;
			this.pictureBox1.TabStop = false;
			// label1
			this.label1.Location = new System.Drawing.Point(56, 184);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(160, 23);
			this.label1.TabIndex = 5;
			this.label1.Text = "Item(s) received with reason";
			// FormVariance
			this.AcceptButton = this.btnSave;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(498, 208);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.label1,
																		  this.pictureBox1,
																		  this.btnEdit,
																		  this.listView1,
																		  this.btnClose,
																		  this.btnSave});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormVariance";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Variance";
			this.ResumeLayout(false);

		}
		#endregion

		private void btnEdit_Click(object sender, System.EventArgs e)
		{
			if (listView1.SelectedItems.Count >0)
			{
				if (m_bIsEditable)
				{
					EditReason();
				}
			}
		}

		private void listView1_DoubleClick(object sender, System.EventArgs e)
		{
			if (listView1.SelectedItems.Count >0)
			{
				if (m_bIsEditable)
				{
					if (btnEdit.Enabled)
						EditReason();
				}
			}
		}
		private void EditReason()
		{
			POVariance oPO = null;
			for (int i=0; i<listView1.SelectedItems.Count; i++)
			{
				// Received lines are never edited. The first selected line not yet received
				// becomes the candidate.
				if (((POVariance)(listView1.SelectedItems[i].Tag)).Status != PurchasedPartStatusEnum.Received)
				{
					oPO = (POVariance)(listView1.SelectedItems[i].Tag);
					break;
				}
			}
			if (oPO != null)
			{		
				for (int i=0; i<listView1.SelectedItems.Count; i++)
				{
					// Among the selected lines not yet received, the one with the largest
					// QtyDefault seeds the dialog, e.g. lines with 5 and 8 pick the 8 line.
					if (oPO.QtyDefault < ((POVariance)(listView1.SelectedItems[i].Tag)).QtyDefault
						&& ((POVariance)(listView1.SelectedItems[i].Tag)).Status != PurchasedPartStatusEnum.Received)
						oPO = (POVariance)(listView1.SelectedItems[i].Tag);
				}				
				bool bMulti = false;
				if (listView1.SelectedItems.Count> 1)
					bMulti = true;
				// bMulti tells the editor more than one line is selected.
				FormEditVariance oFrmVar = new FormEditVariance(oPO, m_oDA, bMulti);
				if (oFrmVar.ShowDialog(this) == DialogResult.OK)
				{
					for (int i=0; i<listView1.SelectedItems.Count; i++)
					{
						if (((POVariance)(listView1.SelectedItems[i].Tag)).Status != PurchasedPartStatusEnum.Received)
						{
							// Each edited line gets its own VarianceType copy of the chosen reason
							// plus the dialog's quantity. A null EditedVariance clears the reason
							// and restores QtyOrdered to QtyDefault.
							if(oFrmVar.EditedVariance != null)
							{
								((POVariance)(listView1.SelectedItems[i].Tag)).Variance = new VarianceType(m_oDA.SchedulerConfiguration.UseFENMEROSchema);
								((POVariance)(listView1.SelectedItems[i].Tag)).Variance.VarianceTypeID = oFrmVar.EditedVariance.VarianceTypeID;
								((POVariance)(listView1.SelectedItems[i].Tag)).Variance.VarianceName = oFrmVar.EditedVariance.VarianceName;
								((POVariance)(listView1.SelectedItems[i].Tag)).Variance.Description= oFrmVar.EditedVariance.Description; 
								((POVariance)(listView1.SelectedItems[i].Tag)).QtyOrdered = oFrmVar.Qty;								

								listView1.SelectedItems[i].SubItems[2].Text = ((POVariance)(listView1.SelectedItems[i].Tag)).Variance.VarianceName;
								listView1.SelectedItems[i].SubItems[3].Text = ((POVariance)(listView1.SelectedItems[i].Tag)).QtyOrdered.ToString();
							}
							else
							{
								((POVariance)(listView1.SelectedItems[i].Tag)).Variance = null;
								listView1.SelectedItems[i].SubItems[2].Text = "Not set";
								listView1.SelectedItems[i].SubItems[3].Text = ((POVariance)(listView1.SelectedItems[i].Tag)).QtyDefault.ToString();
								((POVariance)(listView1.SelectedItems[i].Tag)).QtyOrdered = ((POVariance)(listView1.SelectedItems[i].Tag)).QtyDefault;
							}
						}
					}
				}
				oFrmVar.Dispose();
			}
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// Counts listed entries that have no reason. The form returns Cancel when that count
			// reaches the item count, e.g. 3 of 3 unset or an empty list, and OK when at least one
			// has a reason.
			int iVarNull = 0;
			ArrayList alVarTemp = new ArrayList();
			for (int i=0; i<listView1.Items.Count; i++)
			{
				POVariance oPO = (POVariance)(listView1.Items[i].Tag);
				if (oPO.Variance == null)
				{
					iVarNull++;
				}
				alVarTemp.Add(oPO);
			}
			bool bOK = true;
			m_alVariance = alVarTemp;
			if (iVarNull >= listView1.Items.Count)
				DialogResult = DialogResult.Cancel;
			else
				DialogResult = DialogResult.OK;
			// Hides the form after DialogResult is set.
			if (bOK)
				this.Hide();
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{			
			DialogResult = DialogResult.Cancel;			
		}
	}
}
