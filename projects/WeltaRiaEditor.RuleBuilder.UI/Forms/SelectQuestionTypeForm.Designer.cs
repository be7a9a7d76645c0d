namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
	partial class SelectQuestionTypeForm
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectQuestionTypeForm));
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.dgvQuestionTypes = new System.Windows.Forms.DataGridView();
			this.colmQuestionType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvQuestionTypes)).BeginInit();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.btnOK);
			this.panel1.Controls.Add(this.btnCancel);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// dgvQuestionTypes
			// 
			this.dgvQuestionTypes.AllowUserToAddRows = false;
			this.dgvQuestionTypes.AllowUserToDeleteRows = false;
			this.dgvQuestionTypes.AllowUserToResizeColumns = false;
			this.dgvQuestionTypes.AllowUserToResizeRows = false;
			this.dgvQuestionTypes.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
			this.dgvQuestionTypes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvQuestionTypes.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colmQuestionType});
			resources.ApplyResources(this.dgvQuestionTypes, "dgvQuestionTypes");
			this.dgvQuestionTypes.MultiSelect = false;
			this.dgvQuestionTypes.Name = "dgvQuestionTypes";
			this.dgvQuestionTypes.ReadOnly = true;
			this.dgvQuestionTypes.RowHeadersVisible = false;
			this.dgvQuestionTypes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvQuestionTypes.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvQuestionTypes_CellMouseDoubleClick);
			this.dgvQuestionTypes.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvQuestionTypes_KeyDown);
			// 
			// colmQuestionType
			// 
			resources.ApplyResources(this.colmQuestionType, "colmQuestionType");
			this.colmQuestionType.Name = "colmQuestionType";
			this.colmQuestionType.ReadOnly = true;
			// 
			// SelectQuestionTypeForm
			// 
			this.AcceptButton = this.btnOK;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.dgvQuestionTypes);
			this.Controls.Add(this.panel1);
			this.Name = "SelectQuestionTypeForm";
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvQuestionTypes)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.DataGridView dgvQuestionTypes;
		private System.Windows.Forms.DataGridViewTextBoxColumn colmQuestionType;
	}
}
