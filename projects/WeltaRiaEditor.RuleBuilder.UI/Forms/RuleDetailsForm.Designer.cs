namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
	partial class RuleDetailsForm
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RuleDetailsForm));
			this.btnSave = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnCustomFunctions = new System.Windows.Forms.Button();
			this.btnDetailDrawings = new System.Windows.Forms.Button();
			this.oRuleDetailsControl = new RuleDetailsControl();
			this.tableLayoutPanelBottomButtons = new System.Windows.Forms.TableLayoutPanel();
			this.tableLayoutPanelBottomButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnSave
			// 
			resources.ApplyResources(this.btnSave, "btnSave");
			this.btnSave.Name = "btnSave";
			this.btnSave.UseVisualStyleBackColor = true;
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnCustomFunctions
			// 
			resources.ApplyResources(this.btnCustomFunctions, "btnCustomFunctions");
			this.btnCustomFunctions.Name = "btnCustomFunctions";
			this.btnCustomFunctions.UseVisualStyleBackColor = true;
			this.btnCustomFunctions.Click += new System.EventHandler(this.btnCustomFunctions_Click);
			// 
			// btnDetailDrawings
			// 
			resources.ApplyResources(this.btnDetailDrawings, "btnDetailDrawings");
			this.btnDetailDrawings.Name = "btnDetailDrawings";
			this.btnDetailDrawings.UseVisualStyleBackColor = true;
			this.btnDetailDrawings.Click += new System.EventHandler(this.btnDetailDrawings_Click);
			// 
			// oRuleDetailsControl
			// 
			resources.ApplyResources(this.oRuleDetailsControl, "oRuleDetailsControl");
			this.oRuleDetailsControl.Name = "oRuleDetailsControl";
			this.oRuleDetailsControl.SourceRuleDefinition = null;
			this.oRuleDetailsControl.AddEditTableLookupClicked += new System.EventHandler(this.oRuleDetailsControl_AddEditTableLookupClicked);
			// 
			// tableLayoutPanelBottomButtons
			// 
			resources.ApplyResources(this.tableLayoutPanelBottomButtons, "tableLayoutPanelBottomButtons");
			this.tableLayoutPanelBottomButtons.Controls.Add(this.btnCustomFunctions, 0, 0);
			this.tableLayoutPanelBottomButtons.Controls.Add(this.btnSave, 3, 0);
			this.tableLayoutPanelBottomButtons.Controls.Add(this.btnCancel, 4, 0);
			this.tableLayoutPanelBottomButtons.Controls.Add(this.btnDetailDrawings, 1, 0);
			this.tableLayoutPanelBottomButtons.Name = "tableLayoutPanelBottomButtons";
			// 
			// RuleDetailsForm
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.oRuleDetailsControl);
			this.Controls.Add(this.tableLayoutPanelBottomButtons);
			this.Name = "RuleDetailsForm";
			this.tableLayoutPanelBottomButtons.ResumeLayout(false);
			this.tableLayoutPanelBottomButtons.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion

		private RuleDetailsControl oRuleDetailsControl;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnCustomFunctions;
		private System.Windows.Forms.Button btnDetailDrawings;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelBottomButtons;
	}
}
