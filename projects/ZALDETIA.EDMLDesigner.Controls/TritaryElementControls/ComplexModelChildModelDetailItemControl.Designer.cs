namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    partial class ComplexModelChildModelDetailItemControl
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ComplexModelChildModelDetailItemControl));
			pnlSelect = new System.Windows.Forms.Panel();
			panel1 = new System.Windows.Forms.Panel();
			lblChildID = new System.Windows.Forms.Label();
			label1 = new System.Windows.Forms.Label();
			panel2 = new System.Windows.Forms.Panel();
			lblModelID = new System.Windows.Forms.Label();
			label3 = new System.Windows.Forms.Label();
			chkVisible = new System.Windows.Forms.CheckBox();
			panel1.SuspendLayout();
			panel2.SuspendLayout();
			SuspendLayout();
			// 
			// pnlSelect
			// 
			pnlSelect.BackColor = System.Drawing.Color.LightSteelBlue;
			resources.ApplyResources(pnlSelect, "pnlSelect");
			pnlSelect.Name = "pnlSelect";
			pnlSelect.Click += pnlSelect_Click;
			// 
			// panel1
			// 
			resources.ApplyResources(panel1, "panel1");
			panel1.Controls.Add(lblChildID);
			panel1.Controls.Add(label1);
			panel1.Name = "panel1";
			// 
			// lblChildID
			// 
			resources.ApplyResources(lblChildID, "lblChildID");
			lblChildID.Name = "lblChildID";
			lblChildID.Click += lblChildID_Click;
			// 
			// label1
			// 
			resources.ApplyResources(label1, "label1");
			label1.Name = "label1";
			label1.Click += label1_Click;
			// 
			// panel2
			// 
			resources.ApplyResources(panel2, "panel2");
			panel2.Controls.Add(lblModelID);
			panel2.Controls.Add(label3);
			panel2.Name = "panel2";
			// 
			// lblModelID
			// 
			resources.ApplyResources(lblModelID, "lblModelID");
			lblModelID.Name = "lblModelID";
			lblModelID.Click += lblModelID_Click;
			// 
			// label3
			// 
			resources.ApplyResources(label3, "label3");
			label3.Name = "label3";
			label3.Click += label3_Click;
			// 
			// chkVisible
			// 
			resources.ApplyResources(chkVisible, "chkVisible");
			chkVisible.Name = "chkVisible";
			chkVisible.UseVisualStyleBackColor = true;
			chkVisible.CheckedChanged += chkVisible_CheckedChanged;
			// 
			// ComplexModelChildModelDetailItemControl
			// 
			resources.ApplyResources(this, "$this");
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(chkVisible);
			Controls.Add(panel2);
			Controls.Add(panel1);
			Controls.Add(pnlSelect);
			Name = "ComplexModelChildModelDetailItemControl";
			panel1.ResumeLayout(false);
			panel1.PerformLayout();
			panel2.ResumeLayout(false);
			panel2.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}

        #endregion

        private global::System.Windows.Forms.Panel pnlSelect;
        private global::System.Windows.Forms.Panel panel1;
        private global::System.Windows.Forms.Label lblChildID;
        private global::System.Windows.Forms.Label label1;
        private global::System.Windows.Forms.Panel panel2;
        private global::System.Windows.Forms.Label lblModelID;
        private global::System.Windows.Forms.Label label3;
		private System.Windows.Forms.CheckBox chkVisible;
    }
}
