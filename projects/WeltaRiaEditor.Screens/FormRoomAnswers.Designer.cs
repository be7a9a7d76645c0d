namespace WeltaRiaEditor
{
    partial class FormRoomAnswers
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormRoomAnswers));
            this.btnSave = new System.Windows.Forms.Button();
            this.pnlFormButtons = new System.Windows.Forms.Panel();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.btnAdd = new System.Windows.Forms.Button();
            this.pnlAnswerButtons = new System.Windows.Forms.Panel();
            this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
            this.lstAnswers = new System.Windows.Forms.ListBox();
            this.pnlData = new System.Windows.Forms.Panel();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.pnlQuestionData = new System.Windows.Forms.Panel();
            this.txtHelpImage = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.txtBackendName = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtHelpDescription = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.txtFVal = new System.Windows.Forms.TextBox();
            this.txtSVal = new System.Windows.Forms.TextBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.cboVisible = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.pnlFormButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.pnlAnswerButtons.SuspendLayout();
            this.pnlData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.pnlQuestionData.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // pnlFormButtons
            // 
            this.pnlFormButtons.Controls.Add(this.btnClose);
            this.pnlFormButtons.Controls.Add(this.btnDelete);
            resources.ApplyResources(this.pnlFormButtons, "pnlFormButtons");
            this.pnlFormButtons.Name = "pnlFormButtons";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // pnlAnswerButtons
            // 
            this.pnlAnswerButtons.Controls.Add(this.btnAdd);
            this.pnlAnswerButtons.Controls.Add(this.btnSave);
            resources.ApplyResources(this.pnlAnswerButtons, "pnlAnswerButtons");
            this.pnlAnswerButtons.Name = "pnlAnswerButtons";
            // 
            // ctlLinkedProductGroups
            // 
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            this.ctlLinkedProductGroups.DirtyControl += new WeltaRiaEditor.ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
            // 
            // lstAnswers
            // 
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.FormattingEnabled = true;
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
            // 
            // pnlData
            // 
            resources.ApplyResources(this.pnlData, "pnlData");
            this.pnlData.Controls.Add(this.splitContainer1);
            this.pnlData.Name = "pnlData";
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.lstAnswers);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.pnlQuestionData);
            this.splitContainer1.Panel2.Controls.Add(this.pnlAnswerButtons);
            // 
            // pnlQuestionData
            // 
            resources.ApplyResources(this.pnlQuestionData, "pnlQuestionData");
            this.pnlQuestionData.Controls.Add(this.txtHelpImage);
            this.pnlQuestionData.Controls.Add(this.label8);
            this.pnlQuestionData.Controls.Add(this.txtBackendName);
            this.pnlQuestionData.Controls.Add(this.label7);
            this.pnlQuestionData.Controls.Add(this.label2);
            this.pnlQuestionData.Controls.Add(this.label1);
            this.pnlQuestionData.Controls.Add(this.txtHelpDescription);
            this.pnlQuestionData.Controls.Add(this.label6);
            this.pnlQuestionData.Controls.Add(this.label3);
            this.pnlQuestionData.Controls.Add(this.txtOrder);
            this.pnlQuestionData.Controls.Add(this.txtFVal);
            this.pnlQuestionData.Controls.Add(this.txtSVal);
            this.pnlQuestionData.Controls.Add(this.txtName);
            this.pnlQuestionData.Controls.Add(this.cboVisible);
            this.pnlQuestionData.Controls.Add(this.label5);
            this.pnlQuestionData.Controls.Add(this.label4);
            this.pnlQuestionData.Controls.Add(this.ctlLinkedProductGroups);
            this.pnlQuestionData.Name = "pnlQuestionData";
            // 
            // txtHelpImage
            // 
            resources.ApplyResources(this.txtHelpImage, "txtHelpImage");
            this.txtHelpImage.Name = "txtHelpImage";
            this.txtHelpImage.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // txtBackendName
            // 
            resources.ApplyResources(this.txtBackendName, "txtBackendName");
            this.txtBackendName.Name = "txtBackendName";
            this.txtBackendName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtBackendName.Validating += new System.ComponentModel.CancelEventHandler(this.txt_Validating);
            this.txtBackendName.Validated += new System.EventHandler(this.txt_Validated);
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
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
            // txtHelpDescription
            // 
            resources.ApplyResources(this.txtHelpDescription, "txtHelpDescription");
            this.txtHelpDescription.Name = "txtHelpDescription";
            this.txtHelpDescription.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // txtOrder
            // 
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txt_Validating);
            this.txtOrder.Validated += new System.EventHandler(this.txt_Validated);
            // 
            // txtFVal
            // 
            resources.ApplyResources(this.txtFVal, "txtFVal");
            this.txtFVal.Name = "txtFVal";
            this.txtFVal.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtFVal.Validating += new System.ComponentModel.CancelEventHandler(this.txt_Validating);
            this.txtFVal.Validated += new System.EventHandler(this.txt_Validated);
            // 
            // txtSVal
            // 
            resources.ApplyResources(this.txtSVal, "txtSVal");
            this.txtSVal.Name = "txtSVal";
            this.txtSVal.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtSVal.Validating += new System.ComponentModel.CancelEventHandler(this.txt_Validating);
            this.txtSVal.Validated += new System.EventHandler(this.txt_Validated);
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txt_Validating);
            this.txtName.Validated += new System.EventHandler(this.txt_Validated);
            // 
            // cboVisible
            // 
            resources.ApplyResources(this.cboVisible, "cboVisible");
            this.cboVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboVisible.Items.AddRange(new object[] {
            resources.GetString("cboVisible.Items"),
            resources.GetString("cboVisible.Items1")});
            this.cboVisible.Name = "cboVisible";
            this.cboVisible.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // FormRoomAnswers
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlData);
            this.Controls.Add(this.pnlFormButtons);
            this.Name = "FormRoomAnswers";
            this.pnlFormButtons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.pnlAnswerButtons.ResumeLayout(false);
            this.pnlData.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.pnlQuestionData.ResumeLayout(false);
            this.pnlQuestionData.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Panel pnlFormButtons;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.ErrorProvider errorProvider;
        private System.Windows.Forms.Panel pnlData;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.ListBox lstAnswers;
        private System.Windows.Forms.Panel pnlQuestionData;
        private WeltaRiaEditor.ProductGroups.ctlProductGroups ctlLinkedProductGroups;
        private System.Windows.Forms.Panel pnlAnswerButtons;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.TextBox txtHelpImage;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox txtBackendName;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtHelpDescription;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtOrder;
        private System.Windows.Forms.TextBox txtFVal;
        private System.Windows.Forms.TextBox txtSVal;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.ComboBox cboVisible;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label4;
    }
}
