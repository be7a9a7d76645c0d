namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    partial class QnATargetControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(QnATargetControl));
            this.cbxQuestionGroups = new System.Windows.Forms.ComboBox();
            this.lblGroup = new System.Windows.Forms.Label();
            this.cbxQuestions = new System.Windows.Forms.ComboBox();
            this.lblQuestion = new System.Windows.Forms.Label();
            this.cbxAnswers = new System.Windows.Forms.ComboBox();
            this.lblAnswer = new System.Windows.Forms.Label();
            this.cbxTargetType = new System.Windows.Forms.ComboBox();
            this.lblTargetType = new System.Windows.Forms.Label();
            this.cbxProperties = new System.Windows.Forms.ComboBox();
            this.lblProperties = new System.Windows.Forms.Label();
            this.tableLayoutPanelMain = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanelMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // cbxQuestionGroups
            // 
            resources.ApplyResources(this.cbxQuestionGroups, "cbxQuestionGroups");
            this.cbxQuestionGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxQuestionGroups.FormattingEnabled = true;
            this.cbxQuestionGroups.Name = "cbxQuestionGroups";
            this.cbxQuestionGroups.SelectedIndexChanged += new System.EventHandler(this.cbxQuestionGroups_SelectedIndexChanged);
            // 
            // lblGroup
            // 
            resources.ApplyResources(this.lblGroup, "lblGroup");
            this.lblGroup.Name = "lblGroup";
            // 
            // cbxQuestions
            // 
            resources.ApplyResources(this.cbxQuestions, "cbxQuestions");
            this.cbxQuestions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxQuestions.FormattingEnabled = true;
            this.cbxQuestions.Name = "cbxQuestions";
            this.cbxQuestions.SelectedIndexChanged += new System.EventHandler(this.cbxQuestions_SelectedIndexChanged);
            // 
            // lblQuestion
            // 
            resources.ApplyResources(this.lblQuestion, "lblQuestion");
            this.lblQuestion.Name = "lblQuestion";
            // 
            // cbxAnswers
            // 
            resources.ApplyResources(this.cbxAnswers, "cbxAnswers");
            this.cbxAnswers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxAnswers.FormattingEnabled = true;
            this.cbxAnswers.Name = "cbxAnswers";
            this.cbxAnswers.SelectedIndexChanged += new System.EventHandler(this.cbxAnswers_SelectedIndexChanged);
            // 
            // lblAnswer
            // 
            resources.ApplyResources(this.lblAnswer, "lblAnswer");
            this.lblAnswer.Name = "lblAnswer";
            // 
            // cbxTargetType
            // 
            resources.ApplyResources(this.cbxTargetType, "cbxTargetType");
            this.cbxTargetType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxTargetType.FormattingEnabled = true;
            this.cbxTargetType.Name = "cbxTargetType";
            this.cbxTargetType.SelectedIndexChanged += new System.EventHandler(this.cbxTargetType_SelectedIndexChanged);
            // 
            // lblTargetType
            // 
            resources.ApplyResources(this.lblTargetType, "lblTargetType");
            this.lblTargetType.Name = "lblTargetType";
            // 
            // cbxProperties
            // 
            resources.ApplyResources(this.cbxProperties, "cbxProperties");
            this.cbxProperties.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxProperties.FormattingEnabled = true;
            this.cbxProperties.Name = "cbxProperties";
            this.cbxProperties.SelectedIndexChanged += new System.EventHandler(this.cbxProperties_SelectedIndexChanged);
            // 
            // lblProperties
            // 
            resources.ApplyResources(this.lblProperties, "lblProperties");
            this.lblProperties.Name = "lblProperties";
            // 
            // tableLayoutPanelMain
            // 
            resources.ApplyResources(this.tableLayoutPanelMain, "tableLayoutPanelMain");
            this.tableLayoutPanelMain.Controls.Add(this.cbxProperties, 1, 4);
            this.tableLayoutPanelMain.Controls.Add(this.cbxAnswers, 1, 3);
            this.tableLayoutPanelMain.Controls.Add(this.cbxQuestions, 1, 2);
            this.tableLayoutPanelMain.Controls.Add(this.lblProperties, 0, 4);
            this.tableLayoutPanelMain.Controls.Add(this.lblAnswer, 0, 3);
            this.tableLayoutPanelMain.Controls.Add(this.cbxTargetType, 1, 0);
            this.tableLayoutPanelMain.Controls.Add(this.lblQuestion, 0, 2);
            this.tableLayoutPanelMain.Controls.Add(this.lblGroup, 0, 1);
            this.tableLayoutPanelMain.Controls.Add(this.lblTargetType, 0, 0);
            this.tableLayoutPanelMain.Controls.Add(this.cbxQuestionGroups, 1, 1);
            this.tableLayoutPanelMain.Name = "tableLayoutPanelMain";
            // 
            // QnATargetControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tableLayoutPanelMain);
            this.Name = "QnATargetControl";
            this.tableLayoutPanelMain.ResumeLayout(false);
            this.tableLayoutPanelMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox cbxQuestionGroups;
        private System.Windows.Forms.Label lblGroup;
        private System.Windows.Forms.ComboBox cbxQuestions;
        private System.Windows.Forms.Label lblQuestion;
        private System.Windows.Forms.ComboBox cbxAnswers;
        private System.Windows.Forms.Label lblAnswer;
        private System.Windows.Forms.ComboBox cbxTargetType;
        private System.Windows.Forms.Label lblTargetType;
        private System.Windows.Forms.ComboBox cbxProperties;
        private System.Windows.Forms.Label lblProperties;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelMain;
    }
}
