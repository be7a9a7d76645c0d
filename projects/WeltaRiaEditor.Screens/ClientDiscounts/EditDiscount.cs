/*
 * Edits one discount record in a modal dialog. It inserts a new row when the passed Discount has
 * an empty ID and updates the matching Discounts row otherwise. Text edits set a dirty flag. Save
 * validates the name, writes the row through a data adapter and closes with OK. Cancel first
 * offers to save unsaved changes. When the config flag is set, the saved values are also posted
 * through the data access layer after the write.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.ComponentModel;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor.ClientDiscounts
{
	/// <summary>
	/// Summary description for EditDiscount.
	/// </summary>
	public class EditDiscount : Form
	{
		private EditorAppObject _appObject;
		private Discount oDiscount;
		private bool bAddNew;
		private bool bDirty;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.TextBox txtDesc;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butCancel;
		private System.ComponentModel.Container components = null;

		public EditDiscount ( Discount discount, EditorAppObject appObject) {
			InitializeComponent();
			oDiscount = discount;
			_appObject = appObject;

			// An empty GUID marks a record not yet stored, so Save inserts instead of updating.
			if (oDiscount.DiscountID.Equals (Guid.Empty) ) {
				bAddNew = true;
			} else {
				bAddNew = false;
				InitializeExisting ();
			}

			// Loading existing text fires TextChanged and so MakeDirty, so the flag is cleared
			// here; otherwise Cancel would prompt on an untouched record.
			bDirty = false;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditDiscount));
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.txtDesc = new System.Windows.Forms.TextBox();
			this.butSave = new System.Windows.Forms.Button();
			this.butCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
			// 
			// txtDesc
			// 
			resources.ApplyResources(this.txtDesc, "txtDesc");
			this.txtDesc.Name = "txtDesc";
			this.txtDesc.TextChanged += new System.EventHandler(this.MakeDirty);
			// 
			// butSave
			// 
			resources.ApplyResources(this.butSave, "butSave");
			this.butSave.Name = "butSave";
			this.butSave.Click += new System.EventHandler(this.butSave_Click);
			// 
			// butCancel
			// 
			resources.ApplyResources(this.butCancel, "butCancel");
			this.butCancel.Name = "butCancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// EditDiscount
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSave);
			this.Controls.Add(this.txtDesc);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditDiscount";
			this.ShowInTaskbar = false;
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void InitializeExisting()
		{
			txtName.Text = oDiscount.DiscountName;
			txtDesc.Text = oDiscount.Description;
		}


		private bool SaveDiscount () 
		{
			// A name of only spaces is rejected. The length check below counts the untrimmed text,
			// so " abc " counts as 5 characters.
			if ( string.IsNullOrEmpty( txtName.Text.Trim() ) ) {
				MessageBox.Show(this, Strings.TheNameIsRequired, this.Text);
				txtName.Focus ();
				return false;
			}
			if (txtName.Text.Length > 50) {
				MessageBox.Show(this, string.Format(Strings.TheNameIsTooLong, 50), this.Text);
				txtName.Focus();
				return false;
			}

			string sqlucDiscounts;
			if (bAddNew) {
				// For a new record the query only has to supply the table's columns so NewRow gets
				// the Discounts schema; no existing row is edited.
				sqlucDiscounts = "select * from Discounts where DiscountID is null"; 
			} else {
				sqlucDiscounts = "select * from Discounts where DiscountID = @DiscountID"; 
			}

			using (SqlConnection conn = _appObject.GetOpenCPConnection()) {
				using (SqlCommand cmduc = new SqlCommand(sqlucDiscounts, conn)) {
					cmduc.CommandType = CommandType.Text;
					if (!bAddNew) {
						cmduc.Parameters.AddWithValue("@DiscountID", oDiscount.DiscountID);
					}
					SqlDataAdapter daUserClients = new SqlDataAdapter(cmduc);
					// The builder derives from the select the insert and update commands that
					// Update runs; without it Update has no commands for the changed row.
					new SqlCommandBuilder(daUserClients);
					DataSet dsUserClients = new DataSet();
					daUserClients.Fill(dsUserClients, "Discounts");
					DataRow ucRow;
					if (bAddNew) {
						ucRow = dsUserClients.Tables[0].NewRow();
						// The new ID is generated on the client and written with the row; it is
						// read back from ucRow for the sync message below.
						Guid oGuid = System.Guid.NewGuid();
						ucRow["DiscountID"] = oGuid;
					} else {
						ucRow = dsUserClients.Tables[0].Rows[0];
					}
					ucRow["DiscountName"] = txtName.Text;
					ucRow["Description"] = txtDesc.Text;
					if (bAddNew) {
						dsUserClients.Tables[0].Rows.Add(ucRow);
					}
					daUserClients.Update(dsUserClients, "Discounts");

					// notify messaging service
					if (_appObject.Config.SyncDiscountsAndChargesDataToERP) {
						// Values are read back from the saved row, so an added discount is posted
						// with its newly generated ID.
						Discount discount = new Discount {
							DiscountID = (Guid)ucRow["DiscountID"],
							Description = ucRow["Description"].ToString(),
							DiscountName = ucRow["DiscountName"].ToString()
						};
						_appObject.DataAccess.SendPostDiscountMessage(discount);
					}
				}
			}
			bDirty = false;
			return true;
		}

		private void butSave_Click (object sender, EventArgs e)
		{
			if(SaveDiscount())
			{
				DialogResult = DialogResult.OK;
			}
		}

		private void butCancel_Click (object sender, EventArgs e)
		{
			// The dialog closes as cancelled only when nothing changed, the user declined to save,
			// or the prompted save succeeded.
			if (CheckDirty () == true) 
			{
				DialogResult = DialogResult.Cancel;
			}
		}


		private void MakeDirty () 
		{
			bDirty = true;
		}
		private bool CheckDirty () 
		{
			if (bDirty == true) 
			{
				if (MessageBox.Show ("Save current record?", "Save" ,MessageBoxButtons.YesNo) == DialogResult.Yes) 
				{
					// A failed save returns false and leaves bDirty set, so the dialog stays open
					// and the next Cancel prompts again.
					return SaveDiscount();
				} 
				bDirty = false;
			}
			return true;
		}

		private void MakeDirty(object sender, EventArgs e) 
		{
			bDirty = true;
		}
	}
}
