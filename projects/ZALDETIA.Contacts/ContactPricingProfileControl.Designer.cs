namespace ZALDETIA.Contacts
{
    partial class ContactPricingProfileControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ContactPricingProfileControl));
            this.pnlProfileSelection = new System.Windows.Forms.Panel();
            this.ckbOverriddenPricingProfile = new System.Windows.Forms.CheckBox();
            this.cmbPricingProfile = new System.Windows.Forms.ComboBox();
            this.lblPricingProfileID = new System.Windows.Forms.Label();
            this.pnlPricingProfileGroup = new System.Windows.Forms.Panel();
            this.ctlPricingProfileGroup = new ZALDETIA.QuotePreferences.PricingProfileGroupsControl();
            this.pnlProfileSelection.SuspendLayout();
            this.pnlPricingProfileGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlProfileSelection
            // 
            this.pnlProfileSelection.Controls.Add(this.ckbOverriddenPricingProfile);
            this.pnlProfileSelection.Controls.Add(this.cmbPricingProfile);
            this.pnlProfileSelection.Controls.Add(this.lblPricingProfileID);
            resources.ApplyResources(this.pnlProfileSelection, "pnlProfileSelection");
            this.pnlProfileSelection.Name = "pnlProfileSelection";
            // 
            // ckbOverriddenPricingProfile
            // 
            resources.ApplyResources(this.ckbOverriddenPricingProfile, "ckbOverriddenPricingProfile");
            this.ckbOverriddenPricingProfile.Name = "ckbOverriddenPricingProfile";
            this.ckbOverriddenPricingProfile.UseVisualStyleBackColor = true;
            this.ckbOverriddenPricingProfile.CheckedChanged += new System.EventHandler(this.ckbOverriddenPricingProfile_CheckedChanged);
            // 
            // cmbPricingProfile
            // 
            this.cmbPricingProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cmbPricingProfile, "cmbPricingProfile");
            this.cmbPricingProfile.Name = "cmbPricingProfile";
            this.cmbPricingProfile.SelectedIndexChanged += new System.EventHandler(this.cmbPricingProfile_SelectedIndexChanged);
            // 
            // lblPricingProfileID
            // 
            resources.ApplyResources(this.lblPricingProfileID, "lblPricingProfileID");
            this.lblPricingProfileID.Name = "lblPricingProfileID";
            // 
            // pnlPricingProfileGroup
            // 
            this.pnlPricingProfileGroup.Controls.Add(this.ctlPricingProfileGroup);
            resources.ApplyResources(this.pnlPricingProfileGroup, "pnlPricingProfileGroup");
            this.pnlPricingProfileGroup.Name = "pnlPricingProfileGroup";
            // 
            // ctlPricingProfileGroup
            // 
            resources.ApplyResources(this.ctlPricingProfileGroup, "ctlPricingProfileGroup");
            this.ctlPricingProfileGroup.Name = "ctlPricingProfileGroup";
            // 
            // ContactPricingProfileControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlPricingProfileGroup);
            this.Controls.Add(this.pnlProfileSelection);
            this.Name = "ContactPricingProfileControl";
            this.pnlProfileSelection.ResumeLayout(false);
            this.pnlProfileSelection.PerformLayout();
            this.pnlPricingProfileGroup.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Panel pnlProfileSelection;
        private System.Windows.Forms.Label lblPricingProfileID;
        private System.Windows.Forms.Panel pnlPricingProfileGroup;
        private ZALDETIA.QuotePreferences.PricingProfileGroupsControl ctlPricingProfileGroup;
        private System.Windows.Forms.ComboBox cmbPricingProfile;
        private System.Windows.Forms.CheckBox ckbOverriddenPricingProfile;
    }
}
