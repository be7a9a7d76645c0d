/*
 * Shows a modal grid with one row per purchased part, listing its line, part code, ordered and
 * received quantities, and an editable variance reason and comment. Callers must call Initialize
 * after construction and before showing the form. Initialize fills the reason combo column from a
 * reasons table and loads any reason already stored on each part. Picking a reason copies that
 * reason's description into the read-only description cell. On Accept the chosen reason names are
 * mapped back to reason IDs and written, with the comments, onto the same PurchasedPart objects
 * the caller passed in.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.InventoryManager;
namespace ZALDETIA.SchedulerNET
{
	public class FormPurchaseOrderVariance : Form
	{
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Purchase_Order_Variance_Reason_Form.htm";
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		/// <summary>
		/// Reason rows with VarianceTypeID, VarianceName and Description columns. After Initialize,
		/// index 0 is a blank row that stands for "no reason".
		/// </summary>
		private DataTable m_dtAvailableReasons;
		/// <summary>
		/// Kept in grid row order: grid row i belongs to m_alParts[i], which btnAccept_Click relies
		/// on.
		/// </summary>
		private List<PurchasedPart> m_alParts;
		private SchedulerConfiguration m_oSchedConfig;
		private System.ComponentModel.IContainer components;
		private DataGridView dgvReasons;
		private Button btnAccept;
		private Button btnCancel;
		private DataGridViewTextBoxColumn chLineNumber;
		private DataGridViewTextBoxColumn chPartCode;
		private DataGridViewTextBoxColumn chQuantity;
		private DataGridViewTextBoxColumn chReceivedQty;
		private DataGridViewComboBoxColumn chReasonType;
		private DataGridViewTextBoxColumn chReasonDescription;
		private DataGridViewTextBoxColumn chComment;
		public FormPurchaseOrderVariance()
		{
			this.InitializeComponent();
			// Wires the form to a topic in the help file, so asking for help on the form opens
			// that page.
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			base.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);
		}
		public void Initialize(DataTable dtAvailableReasons, List<PurchasedPart> alParts, SchedulerConfiguration oConfig)
		{
			this.m_oSchedConfig = oConfig;
			this.m_dtAvailableReasons = dtAvailableReasons;
			// The blank row is inserted into the caller's table itself, giving the combo an empty
			// choice and the lookups a fallback index.
			DataRow row = this.m_dtAvailableReasons.NewRow();
			this.m_dtAvailableReasons.Rows.InsertAt(row, 0);
			this.chReasonType.DataSource = this.m_dtAvailableReasons;
			this.chReasonType.DisplayMember = "VarianceName";
			// Display and value are both the name, so a reason cell holds a VarianceName string,
			// not an ID.
			this.chReasonType.ValueMember = "VarianceName";
			this.chReasonType.ReadOnly = false;
			this.chComment.ReadOnly = false;
			this.dgvReasons.ReadOnly = false;
			this.m_alParts = alParts;
			foreach (PurchasedPart purchasedPart in this.m_alParts)
			{
				// Rows are added in list order and users cannot add or delete rows, which keeps
				// row indexes aligned with m_alParts.
				int index = this.dgvReasons.Rows.Add();
				this.dgvReasons.Rows[index].Cells["chLineNumber"].Value = purchasedPart.PurchasedPartOrder;
				this.dgvReasons.Rows[index].Cells["chPartCode"].Value = purchasedPart.PartNumber;
				this.dgvReasons.Rows[index].Cells["chQuantity"].Value = purchasedPart.Quantity;
				// Shows the total received so far, e.g. 4 previously plus 3 now displays 7.
				this.dgvReasons.Rows[index].Cells["chReceivedQty"].Value = purchasedPart.PreviousQuantityReceived + purchasedPart.QuantityReceived;
				if (purchasedPart.VarianceReasonID != null && purchasedPart.VarianceReasonID.Length > 0)
				{
					// An ID that matches no reason returns 0, the blank row, so the reason and
					// description cells show empty.
					int reasonIndexByID = this.GetReasonIndexByID(purchasedPart.VarianceReasonID);
					this.dgvReasons.Rows[index].Cells["chReasonType"].Value = this.m_dtAvailableReasons.Rows[reasonIndexByID]["VarianceName"].ToString();
					this.dgvReasons.Rows[index].Cells["chReasonDescription"].Value = this.m_dtAvailableReasons.Rows[reasonIndexByID]["Description"].ToString();
					this.dgvReasons.Rows[index].Cells["chComment"].Value = purchasedPart.VarianceComment;
				}
			}
			this.dgvReasons.AlternatingRowsDefaultCellStyle.BackColor = this.m_oSchedConfig.AlternateRowColor;
		}
		/// <summary>
		/// Linear search by ID that skips rows with a DBNull ID, such as the blank row. Returns the
		/// first match, or 0 when there is none.
		/// </summary>
		private int GetReasonIndexByID(string varianceReasonID)
		{
			for (int i = 0; i < this.m_dtAvailableReasons.Rows.Count; i++)
			{
				if (this.m_dtAvailableReasons.Rows[i]["VarianceTypeID"] != DBNull.Value && this.m_dtAvailableReasons.Rows[i]["VarianceTypeID"].ToString() == varianceReasonID)
				{
					return i;
				}
			}
			return 0;
		}
		/// <summary>
		/// Same search as GetReasonIndexByID but by VarianceName. If names repeat, the first row
		/// wins, so its ID is the one saved.
		/// </summary>
		private int GetReasonIndexByValue(string varianceReason)
		{
			for (int i = 0; i < this.m_dtAvailableReasons.Rows.Count; i++)
			{
				if (this.m_dtAvailableReasons.Rows[i]["VarianceName"] != DBNull.Value && this.m_dtAvailableReasons.Rows[i]["VarianceName"].ToString() == varianceReason)
				{
					return i;
				}
			}
			return 0;
		}
		private void dgvReasons_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
		{
			ComboBox comboBox = e.Control as ComboBox;
			if (comboBox != null)
			{
				// The grid reuses its editing control between edits, so the handler is removed
				// before adding it to keep a single subscription.
				comboBox.SelectedIndexChanged -= new EventHandler(this.chReasonType_SelectedIndexChanged);
				comboBox.SelectedIndexChanged += new EventHandler(this.chReasonType_SelectedIndexChanged);
			}
		}
		private void chReasonType_SelectedIndexChanged(object sender, EventArgs e)
		{
			ComboBox comboBox = (ComboBox)sender;
			if (this.dgvReasons.SelectedCells != null && this.dgvReasons.SelectedCells.Count > 0)
			{
				// MultiSelect is off, so the first selected cell gives the row being edited.
				int rowIndex = this.dgvReasons.SelectedCells[0].RowIndex;
				if (comboBox.SelectedIndex != -1)
				{
					// Combo indexes line up with table rows because the combo is bound to the same
					// table, blank row included.
					if (this.m_dtAvailableReasons.Rows != null && this.m_dtAvailableReasons.Rows.Count >= comboBox.SelectedIndex && this.m_dtAvailableReasons.Rows[comboBox.SelectedIndex]["Description"] != DBNull.Value)
					{
						this.dgvReasons.Rows[rowIndex].Cells["chReasonDescription"].Value = this.m_dtAvailableReasons.Rows[comboBox.SelectedIndex]["Description"].ToString();
						return;
					}
					this.dgvReasons.Rows[rowIndex].Cells["chReasonDescription"].Value = "";
					return;
				}
				else
				{
					// No selection in the combo clears the description.
					this.dgvReasons.Rows[rowIndex].Cells["chReasonDescription"].Value = "";
				}
			}
		}
		private void btnAccept_Click(object sender, EventArgs e)
		{
			for (int i = 0; i < this.dgvReasons.Rows.Count; i++)
			{
				PurchasedPart purchasedPart = this.m_alParts[i];
				// A blank reason cell leaves the part's existing VarianceReasonID unchanged. The
				// comment is written back on every row, even when empty.
				if (Convert.ToString(this.dgvReasons.Rows[i].Cells["chReasonType"].Value).Length > 0)
				{
					purchasedPart.VarianceReasonID = this.m_dtAvailableReasons.Rows[this.GetReasonIndexByValue(Convert.ToString(this.dgvReasons.Rows[i].Cells["chReasonType"].Value))]["VarianceTypeID"].ToString();
				}
				purchasedPart.VarianceComment = Convert.ToString(this.dgvReasons.Rows[i].Cells["chComment"].Value);
			}
			// Setting DialogResult closes the modal form and returns OK to the caller.
			base.DialogResult = DialogResult.OK;
		}
		private void btnCancel_Click(object sender, EventArgs e)
		{
			base.DialogResult = DialogResult.Cancel;
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// Designer layout: wires EditingControlShowing and both button clicks. Fill weights split
		/// the grid width across the seven columns.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(FormPurchaseOrderVariance));
			this.dgvReasons = new System.Windows.Forms.DataGridView();
			this.btnAccept = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.chLineNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chPartCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chReceivedQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chReasonType = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.chReasonDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chComment = new System.Windows.Forms.DataGridViewTextBoxColumn();
			((System.ComponentModel.ISupportInitialize)this.dgvReasons).BeginInit();
			base.SuspendLayout();
			this.dgvReasons.AllowUserToAddRows = false;
			this.dgvReasons.AllowUserToDeleteRows = false;
			this.dgvReasons.AllowUserToResizeRows = false;
			this.dgvReasons.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			this.dgvReasons.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
			this.dgvReasons.BackgroundColor = SystemColors.Window;
			this.dgvReasons.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.dgvReasons.Columns.AddRange(new DataGridViewColumn[]
			{
				this.chLineNumber,
				this.chPartCode,
				this.chQuantity,
				this.chReceivedQty,
				this.chReasonType,
				this.chReasonDescription,
				this.chComment
			});
			this.dgvReasons.Location = new System.Drawing.Point(8, 8);
			this.dgvReasons.MultiSelect = false;
			this.dgvReasons.Name = "dgvReasons";
			this.dgvReasons.RowHeadersVisible = false;
			this.dgvReasons.SelectionMode = DataGridViewSelectionMode.CellSelect;
			this.dgvReasons.Size = new System.Drawing.Size(738, 132);
			this.dgvReasons.TabIndex = 0;
			this.dgvReasons.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(this.dgvReasons_EditingControlShowing);
			this.btnAccept.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnAccept.Location = new System.Drawing.Point(597, 144);
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.Size = new System.Drawing.Size(75, 23);
			this.btnAccept.TabIndex = 1;
			this.btnAccept.Text = "&Accept";
			this.btnAccept.UseVisualStyleBackColor = true;
			this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
			this.btnCancel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(673, 144);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			this.chLineNumber.FillWeight = 5f;
			this.chLineNumber.HeaderText = "Line #";
			this.chLineNumber.Name = "chLineNumber";
			this.chPartCode.FillWeight = 15f;
			this.chPartCode.HeaderText = "Part Code";
			this.chPartCode.Name = "chPartCode";
			this.chPartCode.ReadOnly = true;
			this.chQuantity.FillWeight = 10f;
			this.chQuantity.HeaderText = "Quantity";
			this.chQuantity.Name = "chQuantity";
			this.chReceivedQty.FillWeight = 10f;
			this.chReceivedQty.HeaderText = "Received Quantity";
			this.chReceivedQty.Name = "chReceivedQty";
			this.chReasonType.FillWeight = 15f;
			this.chReasonType.HeaderText = "Reason";
			this.chReasonType.Name = "chReasonType";
			this.chReasonDescription.FillWeight = 20f;
			this.chReasonDescription.HeaderText = "Description";
			this.chReasonDescription.Name = "chReasonDescription";
			this.chReasonDescription.ReadOnly = true;
			this.chComment.FillWeight = 25f;
			this.chComment.HeaderText = "Comment";
			this.chComment.Name = "chComment";
			base.AcceptButton = this.btnAccept;
			base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.CancelButton = this.btnCancel;
			base.ClientSize = new System.Drawing.Size(755, 174);
			base.Controls.Add(this.btnCancel);
			base.Controls.Add(this.btnAccept);
			base.Controls.Add(this.dgvReasons);
			base.Icon = (System.Drawing.Icon)componentResourceManager.GetObject("$this.Icon");
			base.MinimumSize = new System.Drawing.Size(763, 208);
			base.Name = "FormPurchaseOrderVariance";
			base.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Purchase Order Variance Reason";
			((System.ComponentModel.ISupportInitialize)this.dgvReasons).EndInit();
			base.ResumeLayout(false);
		}
	}
}
