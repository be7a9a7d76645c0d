namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    partial class ComplexModelChildModelDetailEditControl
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ComplexModelChildModelDetailEditControl));
			panel1 = new System.Windows.Forms.Panel();
			panel4 = new System.Windows.Forms.Panel();
			chkMirror = new System.Windows.Forms.CheckBox();
			panel5 = new System.Windows.Forms.Panel();
			chkFlip = new System.Windows.Forms.CheckBox();
			panel3 = new System.Windows.Forms.Panel();
			tbxRotationalAngle = new System.Windows.Forms.TextBox();
			label2 = new System.Windows.Forms.Label();
			panel2 = new System.Windows.Forms.Panel();
			tbxChildID = new System.Windows.Forms.TextBox();
			label1 = new System.Windows.Forms.Label();
			oModelListControl = new ModelItemListControl();
			panel1.SuspendLayout();
			panel4.SuspendLayout();
			panel3.SuspendLayout();
			panel2.SuspendLayout();
			SuspendLayout();
			// 
			// panel1
			// 
			resources.ApplyResources(panel1, "panel1");
			panel1.Controls.Add(panel4);
			panel1.Controls.Add(panel3);
			panel1.Controls.Add(panel2);
			panel1.Name = "panel1";
			// 
			// panel4
			// 
			panel4.Controls.Add(chkMirror);
			panel4.Controls.Add(panel5);
			panel4.Controls.Add(chkFlip);
			resources.ApplyResources(panel4, "panel4");
			panel4.Name = "panel4";
			// 
			// chkMirror
			// 
			resources.ApplyResources(chkMirror, "chkMirror");
			chkMirror.Name = "chkMirror";
			chkMirror.UseVisualStyleBackColor = true;
			chkMirror.CheckedChanged += chkMirror_CheckedChanged;
			// 
			// panel5
			// 
			resources.ApplyResources(panel5, "panel5");
			panel5.Name = "panel5";
			// 
			// chkFlip
			// 
			resources.ApplyResources(chkFlip, "chkFlip");
			chkFlip.Name = "chkFlip";
			chkFlip.UseVisualStyleBackColor = true;
			chkFlip.CheckedChanged += chkFlip_CheckedChanged;
			// 
			// panel3
			// 
			resources.ApplyResources(panel3, "panel3");
			panel3.Controls.Add(tbxRotationalAngle);
			panel3.Controls.Add(label2);
			panel3.Name = "panel3";
			// 
			// tbxRotationalAngle
			// 
			resources.ApplyResources(tbxRotationalAngle, "tbxRotationalAngle");
			tbxRotationalAngle.Name = "tbxRotationalAngle";
			tbxRotationalAngle.TextChanged += tbxRotationalAngle_TextChanged;
			tbxRotationalAngle.Validating += tbxRotationalAngle_Validating;
			tbxRotationalAngle.Validated += tbxRotationalAngle_Validated;
			// 
			// label2
			// 
			resources.ApplyResources(label2, "label2");
			label2.Name = "label2";
			// 
			// panel2
			// 
			resources.ApplyResources(panel2, "panel2");
			panel2.Controls.Add(tbxChildID);
			panel2.Controls.Add(label1);
			panel2.Name = "panel2";
			// 
			// tbxChildID
			// 
			resources.ApplyResources(tbxChildID, "tbxChildID");
			tbxChildID.Name = "tbxChildID";
			tbxChildID.TextChanged += tbxChildID_TextChanged;
			// 
			// label1
			// 
			resources.ApplyResources(label1, "label1");
			label1.Name = "label1";
			// 
			// oModelListControl
			// 
			oModelListControl.AllowMultiSelect = false;
			resources.ApplyResources(oModelListControl, "oModelListControl");
			oModelListControl.Name = "oModelListControl";
			oModelListControl.SelectionChanged += oModelListControl_SelectionChanged;
			// 
			// ComplexModelChildModelDetailEditControl
			// 
			resources.ApplyResources(this, "$this");
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(oModelListControl);
			Controls.Add(panel1);
			Name = "ComplexModelChildModelDetailEditControl";
			panel1.ResumeLayout(false);
			panel1.PerformLayout();
			panel4.ResumeLayout(false);
			panel4.PerformLayout();
			panel3.ResumeLayout(false);
			panel3.PerformLayout();
			panel2.ResumeLayout(false);
			panel2.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}

        #endregion

        private global::ZALDETIA.EDMLDesigner.Controls.TritaryElementControls.ModelItemListControl oModelListControl;
        private global::System.Windows.Forms.Panel panel1;
        private global::System.Windows.Forms.Panel panel2;
        private global::System.Windows.Forms.TextBox tbxChildID;
        private global::System.Windows.Forms.Label label1;
        private global::System.Windows.Forms.Panel panel3;
        private global::System.Windows.Forms.TextBox tbxRotationalAngle;
        private global::System.Windows.Forms.Label label2;
        private global::System.Windows.Forms.Panel panel4;
        private global::System.Windows.Forms.CheckBox chkMirror;
        private global::System.Windows.Forms.Panel panel5;
        private global::System.Windows.Forms.CheckBox chkFlip;

    }
}
