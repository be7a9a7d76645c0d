namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    partial class EntryFieldControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EntryFieldControl));
            this.lblFieldID = new System.Windows.Forms.Label();
            this.cbxValue = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // lblFieldID
            // 
            resources.ApplyResources(this.lblFieldID, "lblFieldID");
            this.lblFieldID.Name = "lblFieldID";
            this.lblFieldID.TextChanged += new System.EventHandler(this.lblFieldID_TextChanged);
            // 
            // cbxValue
            // 
            this.cbxValue.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            resources.ApplyResources(this.cbxValue, "cbxValue");
            this.cbxValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple;
            this.cbxValue.FormattingEnabled = true;
            this.cbxValue.Name = "cbxValue";
            this.cbxValue.DropDownStyleChanged += new System.EventHandler(this.cbxValue_DropDownStyleChanged);
            this.cbxValue.TextChanged += new System.EventHandler(this.cbxValue_TextChanged);
            this.cbxValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cbxValue_KeyDown);
            this.cbxValue.Validated += new System.EventHandler(this.cbxValue_Validated);
            // 
            // EntryFieldControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cbxValue);
            this.Controls.Add(this.lblFieldID);
            this.Name = "EntryFieldControl";
            this.Enter += new System.EventHandler(this.EntryFieldControl_Enter);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblFieldID;
        private System.Windows.Forms.ComboBox cbxValue;
    }
}
