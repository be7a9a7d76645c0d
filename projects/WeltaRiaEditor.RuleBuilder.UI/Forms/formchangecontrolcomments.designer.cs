namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
   partial class FormChangeControlComments
   {
      System.ComponentModel.IContainer components = null;

      protected override void Dispose(bool disposing)
      {
         if (disposing && components != null)
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }
      private System.Windows.Forms.Panel pnlDetails;
      private System.Windows.Forms.GroupBox gbxDetials;
      private System.Windows.Forms.Label lblProjectID;
      private System.Windows.Forms.Label lblUser;
      private System.Windows.Forms.TextBox txtProjectID;
      private System.Windows.Forms.TextBox txtUser;
      private System.Windows.Forms.Panel pnlComments;
      private System.Windows.Forms.GroupBox gbxComments;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanelDetails;
      private System.Windows.Forms.TextBox txtComments;
      private System.Windows.Forms.Button btnRecentComments;
      private System.Windows.Forms.Button btnSave;
      private System.Windows.Forms.TableLayoutPanel tableLayoutPanelBottomButtons;

      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormChangeControlComments));
         this.pnlDetails = new System.Windows.Forms.Panel();
         this.gbxDetials = new System.Windows.Forms.GroupBox();
         this.tableLayoutPanelDetails = new System.Windows.Forms.TableLayoutPanel();
         this.lblUser = new System.Windows.Forms.Label();
         this.txtProjectID = new System.Windows.Forms.TextBox();
         this.lblProjectID = new System.Windows.Forms.Label();
         this.txtUser = new System.Windows.Forms.TextBox();
         this.btnRecentComments = new System.Windows.Forms.Button();
         this.btnSave = new System.Windows.Forms.Button();
         this.pnlComments = new System.Windows.Forms.Panel();
         this.gbxComments = new System.Windows.Forms.GroupBox();
         this.txtComments = new System.Windows.Forms.TextBox();
         this.tableLayoutPanelBottomButtons = new System.Windows.Forms.TableLayoutPanel();
         this.pnlDetails.SuspendLayout();
         this.gbxDetials.SuspendLayout();
         this.tableLayoutPanelDetails.SuspendLayout();
         this.pnlComments.SuspendLayout();
         this.gbxComments.SuspendLayout();
         this.tableLayoutPanelBottomButtons.SuspendLayout();
         this.SuspendLayout();
         // 
         // pnlDetails
         // 
         this.pnlDetails.Controls.Add(this.gbxDetials);
         resources.ApplyResources(this.pnlDetails, "pnlDetails");
         this.pnlDetails.Name = "pnlDetails";
         // 
         // gbxDetials
         // 
         this.gbxDetials.Controls.Add(this.tableLayoutPanelDetails);
         resources.ApplyResources(this.gbxDetials, "gbxDetials");
         this.gbxDetials.Name = "gbxDetials";
         this.gbxDetials.TabStop = false;
         // 
         // tableLayoutPanelDetails
         // 
         resources.ApplyResources(this.tableLayoutPanelDetails, "tableLayoutPanelDetails");
         this.tableLayoutPanelDetails.Controls.Add(this.lblUser, 0, 0);
         this.tableLayoutPanelDetails.Controls.Add(this.txtProjectID, 1, 1);
         this.tableLayoutPanelDetails.Controls.Add(this.lblProjectID, 0, 1);
         this.tableLayoutPanelDetails.Controls.Add(this.txtUser, 1, 0);
         this.tableLayoutPanelDetails.Name = "tableLayoutPanelDetails";
         // 
         // lblUser
         // 
         resources.ApplyResources(this.lblUser, "lblUser");
         this.lblUser.Name = "lblUser";
         // 
         // txtProjectID
         // 
         resources.ApplyResources(this.txtProjectID, "txtProjectID");
         this.txtProjectID.Name = "txtProjectID";
         // 
         // lblProjectID
         // 
         resources.ApplyResources(this.lblProjectID, "lblProjectID");
         this.lblProjectID.Name = "lblProjectID";
         // 
         // txtUser
         // 
         resources.ApplyResources(this.txtUser, "txtUser");
         this.txtUser.Name = "txtUser";
         // 
         // btnRecentComments
         // 
         resources.ApplyResources(this.btnRecentComments, "btnRecentComments");
         this.btnRecentComments.Name = "btnRecentComments";
         this.btnRecentComments.UseVisualStyleBackColor = true;
         this.btnRecentComments.Click += new System.EventHandler(this.btnRecentComments_Click);
         // 
         // btnSave
         // 
         resources.ApplyResources(this.btnSave, "btnSave");
         this.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK;
         this.btnSave.Name = "btnSave";
         this.btnSave.UseVisualStyleBackColor = true;
         this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
         // 
         // pnlComments
         // 
         this.pnlComments.Controls.Add(this.gbxComments);
         resources.ApplyResources(this.pnlComments, "pnlComments");
         this.pnlComments.Name = "pnlComments";
         // 
         // gbxComments
         // 
         this.gbxComments.Controls.Add(this.txtComments);
         resources.ApplyResources(this.gbxComments, "gbxComments");
         this.gbxComments.Name = "gbxComments";
         this.gbxComments.TabStop = false;
         // 
         // txtComments
         // 
         this.txtComments.AcceptsReturn = true;
         resources.ApplyResources(this.txtComments, "txtComments");
         this.txtComments.Name = "txtComments";
         // 
         // tableLayoutPanelBottomButtons
         // 
         resources.ApplyResources(this.tableLayoutPanelBottomButtons, "tableLayoutPanelBottomButtons");
         this.tableLayoutPanelBottomButtons.Controls.Add(this.btnRecentComments, 0, 0);
         this.tableLayoutPanelBottomButtons.Controls.Add(this.btnSave, 2, 0);
         this.tableLayoutPanelBottomButtons.Name = "tableLayoutPanelBottomButtons";
         // 
         // FormChangeControlComments
         // 
         this.AcceptButton = this.btnSave;
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.ControlBox = false;
         this.Controls.Add(this.pnlComments);
         this.Controls.Add(this.tableLayoutPanelBottomButtons);
         this.Controls.Add(this.pnlDetails);
         this.Name = "FormChangeControlComments";
         this.ShowIcon = false;
         this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormChangeControlComments_FormClosing);
         this.pnlDetails.ResumeLayout(false);
         this.gbxDetials.ResumeLayout(false);
         this.tableLayoutPanelDetails.ResumeLayout(false);
         this.tableLayoutPanelDetails.PerformLayout();
         this.pnlComments.ResumeLayout(false);
         this.gbxComments.ResumeLayout(false);
         this.gbxComments.PerformLayout();
         this.tableLayoutPanelBottomButtons.ResumeLayout(false);
         this.tableLayoutPanelBottomButtons.PerformLayout();
         this.ResumeLayout(false);
      }
   }
}
