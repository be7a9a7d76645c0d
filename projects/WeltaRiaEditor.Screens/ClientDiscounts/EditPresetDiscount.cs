/*
 * Edits a preset discount: its name, a percentage, and its effective dates held by a child
 * control. The percent box shows the stored fraction times 100 and accepts only keystrokes that
 * keep the text numeric. Save is enabled only while both name and percent are non-empty. Saving
 * validates the dates, writes the PresetDiscounts row, copies the new fraction to the
 * Discounts2Clients rows with this preset's ID, and then saves the dates. Cancel prompts to save
 * only for existing records with changes.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

namespace WeltaRiaEditor.ClientDiscounts
{

	/// <summary>
	/// Summary description for EditPresetDiscount.
	/// </summary>
	public class EditPresetDiscount : Form
	{
		private EditorAppObject _appObject;
		private PresetDiscount oPresetDiscount;
		private bool bAddNew;
		private bool bDirty;

		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox txtPctDiscount;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Button butSave;
		private DiscountEffectiveDateControl discountEffecitveDateControl;
		private System.Windows.Forms.GroupBox gpbEffectiveDates;
		private System.ComponentModel.Container components = null;

		public EditPresetDiscount(PresetDiscount presetdiscount, EditorAppObject appObject)
		{
			InitializeComponent();
			oPresetDiscount = presetdiscount;
			_appObject = appObject;
			butSave.Enabled=false;
			// check fields before enable save button
			if (oPresetDiscount.PresetDiscountID.Equals (Guid.Empty) ) {
				bAddNew = true;
				// The ID is assigned now, before any save, so the effective-date control can be
				// keyed to it and the insert reuses the same value.
				oPresetDiscount.PresetDiscountID = Guid.NewGuid();
			} else  {
				bAddNew = false;
				InitializeExisting ();
			}
		    discountEffecitveDateControl.InitializeForPresetDiscount(oPresetDiscount.PresetDiscountID, appObject.DataAccess);
			// Filling the fields for an existing record fires MakeDirty, so the flag is reset to
			// start clean.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditPresetDiscount));
			this.butCancel = new System.Windows.Forms.Button();
			this.butSave = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.txtPctDiscount = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.gpbEffectiveDates = new System.Windows.Forms.GroupBox();
			this.discountEffecitveDateControl = new WeltaRiaEditor.ClientDiscounts.DiscountEffectiveDateControl();
			this.gpbEffectiveDates.SuspendLayout();
			this.SuspendLayout();
			// 
			// butCancel
			// 
			resources.ApplyResources(this.butCancel, "butCancel");
			this.butCancel.Name = "butCancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// butSave
			// 
			resources.ApplyResources(this.butSave, "butSave");
			this.butSave.Name = "butSave";
			this.butSave.Click += new System.EventHandler(this.butSave_Click);
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// txtPctDiscount
			// 
			resources.ApplyResources(this.txtPctDiscount, "txtPctDiscount");
			this.txtPctDiscount.Name = "txtPctDiscount";
			this.txtPctDiscount.TextChanged += new System.EventHandler(this.MakeDirty);
			this.txtPctDiscount.Click += new System.EventHandler(this.txtPctDiscount_Click);
			this.txtPctDiscount.Enter += new System.EventHandler(this.txtPctDiscount_Enter);
			this.txtPctDiscount.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressed);
			this.txtPctDiscount.Leave += new System.EventHandler(this.txtPctDiscount_Leave);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
			// 
			// gpbEffectiveDates
			// 
			this.gpbEffectiveDates.Controls.Add(this.discountEffecitveDateControl);
			resources.ApplyResources(this.gpbEffectiveDates, "gpbEffectiveDates");
			this.gpbEffectiveDates.Name = "gpbEffectiveDates";
			this.gpbEffectiveDates.TabStop = false;
			// 
			// discountEffecitveDateControl
			// 
			resources.ApplyResources(this.discountEffecitveDateControl, "discountEffecitveDateControl");
			this.discountEffecitveDateControl.Name = "discountEffecitveDateControl";
			// 
			// EditPresetDiscount
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.gpbEffectiveDates);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSave);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.txtPctDiscount);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditPresetDiscount";
			this.ShowInTaskbar = false;
			this.gpbEffectiveDates.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void InitializeExisting()
		{
			txtName.Text = oPresetDiscount.PresetName;
			// DiscountPercent is stored as a fraction, so 0.15 is shown as 15.
			double presetDiscount = oPresetDiscount.DiscountPercent * 100.0;
			txtPctDiscount.Text = presetDiscount.ToString ();
			if (txtPctDiscount.Text.Length > 0)
			{
				butSave.Enabled = true;
			}

		}

		private bool SavePresetDiscount () 
		{
			Cursor = Cursors.WaitCursor;
			try
			{

			// Dates are validated before any database write, so invalid dates leave all tables
			// untouched.
			if (!discountEffecitveDateControl.ValidateData())
			{
				Cursor = Cursors.Default;
				return false;
			}

			string sqlucPresetDiscounts;

			double dUserDiscountPercent;
			// Text that fails to parse leaves the value at 0, so a percent of 0 is stored. "12.5"
			// becomes 0.125.
			double.TryParse ( txtPctDiscount.Text, out dUserDiscountPercent);
			double dDiscountPercent = dUserDiscountPercent/100;
			if (bAddNew) {
				sqlucPresetDiscounts = "select * from PresetDiscounts where PresetDiscountID is null"; 
			} else {
				sqlucPresetDiscounts = "select * from PresetDiscounts where PresetDiscountID = @PresetDiscountID"; 
			}

			using (SqlConnection conn = _appObject.GetOpenCPConnection()) 
			{
				using (SqlCommand cmduc = new SqlCommand(sqlucPresetDiscounts, conn)) 
				{
					cmduc.CommandType = CommandType.Text;
					if (!bAddNew) {
						cmduc.Parameters.AddWithValue("@PresetDiscountID", oPresetDiscount.PresetDiscountID);
					}
					SqlDataAdapter daUserClients = new SqlDataAdapter(cmduc); 
					// The builder supplies the insert and update commands that Update needs for
					// the filled table.
					new SqlCommandBuilder(daUserClients); 
					DataSet dsUserClients = new DataSet(); 
					daUserClients.Fill(dsUserClients, "PresetDiscounts"); 
					DataRow ucRow;
					if (bAddNew) {
						ucRow = dsUserClients.Tables[0].NewRow();
						ucRow["PresetDiscountID"] = oPresetDiscount.PresetDiscountID ;
					} else {
						ucRow = dsUserClients.Tables[0].Rows[0];
					}
					ucRow["PresetName"] = txtName.Text;
					ucRow["DiscountPercent"] = dDiscountPercent;
					if (bAddNew) {
						dsUserClients.Tables[0].Rows.Add(ucRow);
					}
					daUserClients.Update(dsUserClients, "PresetDiscounts");
				} // using (cmd)

				// update Discounts2Clients also
				string strSQL = "SELECT * FROM Discounts2Clients WHERE PresetDiscountID = @PresetDiscountID";
				using (SqlCommand cmd = new SqlCommand(strSQL, conn)) 
				{
					cmd.Parameters.AddWithValue("@PresetDiscountID", oPresetDiscount.PresetDiscountID);
					SqlDataAdapter da = new SqlDataAdapter(cmd); 
					new SqlCommandBuilder(da); 
					DataSet ds = new DataSet();
					da.Fill(ds, "Discounts2Clients"); 
					// Every Discounts2Clients row carrying this preset's ID gets the new fraction,
					// keeping those rows in step with the preset's percentage.
					foreach (DataRow row in ds.Tables["Discounts2Clients"].Rows)
					{
						row["DiscountPercent"] = dDiscountPercent;
					}

					da.Update(ds, "Discounts2Clients");
				} // using (SqlCommand cmd = new SqlCommand(strSQL, conn)) 
			} // using (SqlConnection conn = _appObject.GetOpenCPConnection()) 

			// Dates are saved only after both table updates succeed. An exception above skips this
			// step, and the finally block still restores the cursor.
			discountEffecitveDateControl.SaveData();

			bDirty = false;
			Cursor = Cursors.Default;
			return true;
			}
			finally
			{
				Cursor = Cursors.Default;
			}
		}

		private void butSave_Click(object sender, EventArgs e)
		{
			if(SavePresetDiscount())
			{
				DialogResult = DialogResult.OK;
			}
		}

		private void butCancel_Click(object sender, EventArgs e)
		{
			// The dialog stays open if the prompted save failed, and closes with OK if it
			// succeeded.
			CheckDirty ();
			// For new records CheckDirty never prompts, so unsaved input is discarded and the
			// dialog cancels.
			if (bDirty && !bAddNew)
				return;

			// Keeps the OK set by a successful prompted save instead of overwriting it with
			// Cancel.
			if (DialogResult != DialogResult.OK)
 				DialogResult = DialogResult.Cancel;
		}

		private void MakeDirty(object sender, EventArgs e) 
		{
			bDirty = true;

			// modify button state
			if ((txtPctDiscount.Text.Length>0) &&
				(txtName.Text.Length >0 ))
			{
				butSave.Enabled=true;
			}
			else
			{
				butSave.Enabled=false;
			}
		}
		private void CheckDirty () 
		{
			if ((bDirty == true) && (bAddNew == false)) 
			{
				if (MessageBox.Show ("Save current record?", "Save" ,MessageBoxButtons.YesNo) == DialogResult.Yes) 
				{
					if (SavePresetDiscount())
						DialogResult = DialogResult.OK;
					return;
				} 
				bDirty = false;
			}
		}

		private void KeyPressed(object sender, KeyPressEventArgs e)  
		{
			// allow only numbers
			TextBox textbox = (TextBox)sender;
			char ch = e.KeyChar;

			int chr = (int)ch;
			// Character 8 is backspace, which is always let through. Any other key is kept only if
			// the current text plus that character parses as a float. For example, "12" plus "."
			// gives "12." and is kept, while "12" plus "a" fails and the key is suppressed.
			if (chr != 8) 
			{
				string newstring = textbox.Text + e.KeyChar.ToString();
				try 
				{
					float d = float.Parse ( newstring);
				}
				catch 
				{
					e.Handled = true;
				}
			}
		}

		private void txtPctDiscount_Enter(object sender, EventArgs e)
		{
			txtPctDiscount.SelectAll ();
		}

		private void txtPctDiscount_Click(object sender, EventArgs e)
		{
			// Tag 1 marks that the box was already clicked since it gained focus, so only the
			// first click selects all and later clicks place the caret normally.
			if (txtPctDiscount.Tag == null || Int32.Parse(txtPctDiscount.Tag.ToString ()) != 1)
			{
				txtPctDiscount.SelectAll();
				txtPctDiscount.Tag = 1;
			}
		}

		private void txtPctDiscount_Leave(object sender, EventArgs e)
		{
			// Resetting the tag makes the first click after re-entering the box select all again.
			txtPctDiscount.Tag = 0;
		}
	}
}
