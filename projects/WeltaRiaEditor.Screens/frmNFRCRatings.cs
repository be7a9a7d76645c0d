/*
 * Creates the ratings screen's controls, loads their text and layout from the form's resources,
 * and hooks their events to the handlers in the other part of the class.
 */
using System;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmNFRCRatings : Form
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmNFRCRatings));
            this.gbOptions = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cboPageSize = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cboProductLine = new System.Windows.Forms.ComboBox();
            this.btnDelete = new System.Windows.Forms.Button();
            this.igNFRCRatings = new TenTec.Windows.iGridLib.iGrid();
            this.btnNext = new System.Windows.Forms.Button();
            this.btnPrev = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.lblPage = new System.Windows.Forms.Label();
            this.lblSelected = new System.Windows.Forms.Label();
            this.btnSelectAllRatings = new System.Windows.Forms.Button();
            this.btnClearAllRatings = new System.Windows.Forms.Button();
            this.gbOptions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.igNFRCRatings)).BeginInit();
            this.SuspendLayout();
            // 
            // gbOptions
            // 
            resources.ApplyResources(this.gbOptions, "gbOptions");
            this.gbOptions.Controls.Add(this.label2);
            this.gbOptions.Controls.Add(this.cboPageSize);
            this.gbOptions.Controls.Add(this.label1);
            this.gbOptions.Controls.Add(this.cboProductLine);
            this.gbOptions.Name = "gbOptions";
            this.gbOptions.TabStop = false;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // cboPageSize
            // 
            resources.ApplyResources(this.cboPageSize, "cboPageSize");
            this.cboPageSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboPageSize.FormattingEnabled = true;
            this.cboPageSize.Items.AddRange(new object[] {
            resources.GetString("cboPageSize.Items"),
            resources.GetString("cboPageSize.Items1"),
            resources.GetString("cboPageSize.Items2"),
            resources.GetString("cboPageSize.Items3"),
            resources.GetString("cboPageSize.Items4")});
            this.cboPageSize.Name = "cboPageSize";
            this.cboPageSize.SelectedIndexChanged += new System.EventHandler(this.cboPageSize_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // cboProductLine
            // 
            resources.ApplyResources(this.cboProductLine, "cboProductLine");
            this.cboProductLine.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboProductLine.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboProductLine.FormattingEnabled = true;
            this.cboProductLine.Name = "cboProductLine";
            this.cboProductLine.SelectedIndexChanged += new System.EventHandler(this.cboProductLine_SelectedIndexChanged);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDeleteOrUndelete_Click);
            // 
            // igNFRCRatings
            // 
            resources.ApplyResources(this.igNFRCRatings, "igNFRCRatings");
            this.igNFRCRatings.GridLines.GroupRows = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.Color.Gray, 1, System.Drawing.Drawing2D.DashStyle.Solid);
            this.igNFRCRatings.GridLines.Horizontal = new TenTec.Windows.iGridLib.iGPenStyle(System.Drawing.Color.Gray, 1, System.Drawing.Drawing2D.DashStyle.Solid);
            ((System.Windows.Forms.Control)this.igNFRCRatings).Name = "igNFRCRatings";
            this.igNFRCRatings.RowSelectionInCellMode = TenTec.Windows.iGridLib.iGRowSelectionInCellModeTypes.MultipleRows;
            this.igNFRCRatings.SearchAsType.DisplayKeyboardHint = false;
            this.igNFRCRatings.SearchAsType.DisplaySearchText = false;
            this.igNFRCRatings.SearchAsType.MatchRule = TenTec.Windows.iGridLib.iGMatchRule.Equals;
            this.igNFRCRatings.SearchAsType.StartFromCurRow = true;
            this.igNFRCRatings.SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiExtended;
            this.igNFRCRatings.SingleClickEdit = true;
            this.igNFRCRatings.SortByLevels = true;
            this.igNFRCRatings.VScrollBar.Visibility = TenTec.Windows.iGridLib.iGScrollBarVisibility.Always;
            // 
            // btnNext
            // 
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.Name = "btnNext";
            this.btnNext.UseVisualStyleBackColor = true;
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            // 
            // btnPrev
            // 
            resources.ApplyResources(this.btnPrev, "btnPrev");
            this.btnPrev.Name = "btnPrev";
            this.btnPrev.UseVisualStyleBackColor = true;
            this.btnPrev.Click += new System.EventHandler(this.btnPrev_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lblPage
            // 
            resources.ApplyResources(this.lblPage, "lblPage");
            this.lblPage.Name = "lblPage";
            // 
            // lblSelected
            // 
            resources.ApplyResources(this.lblSelected, "lblSelected");
            this.lblSelected.Name = "lblSelected";
            // 
            // btnSelectAllRatings
            // 
            resources.ApplyResources(this.btnSelectAllRatings, "btnSelectAllRatings");
            this.btnSelectAllRatings.Name = "btnSelectAllRatings";
            this.btnSelectAllRatings.UseVisualStyleBackColor = true;
            this.btnSelectAllRatings.Click += new System.EventHandler(this.btnSelectOrClearAllRatings_Click);
            // 
            // btnClearAllRatings
            // 
            resources.ApplyResources(this.btnClearAllRatings, "btnClearAllRatings");
            this.btnClearAllRatings.Name = "btnClearAllRatings";
            this.btnClearAllRatings.UseVisualStyleBackColor = true;
            this.btnClearAllRatings.Click += new System.EventHandler(this.btnSelectOrClearAllRatings_Click);
            // 
            // frmNFRCRatings
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnClearAllRatings);
            this.Controls.Add(this.btnSelectAllRatings);
            this.Controls.Add(this.lblSelected);
            this.Controls.Add(this.lblPage);
            this.Controls.Add(this.btnPrev);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.igNFRCRatings);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.gbOptions);
            this.Name = "frmNFRCRatings";
            this.gbOptions.ResumeLayout(false);
            this.gbOptions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.igNFRCRatings)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private GroupBox gbOptions;
        private Label label2;
        private ComboBox cboPageSize;
        private Label label1;
        private ComboBox cboProductLine;
        private Button btnDelete;
        private TenTec.Windows.iGridLib.iGrid igNFRCRatings;
        private Button btnNext;
        private Button btnPrev;
        private Button btnClose;
        private Label lblPage;
        private Label lblSelected;
        /// <summary>
        /// The select-all and clear-all buttons share one click handler, which reads each button's
        /// Tag to choose between checking and clearing.
        /// </summary>
        private System.Windows.Forms.Button btnSelectAllRatings;
        private System.Windows.Forms.Button btnClearAllRatings;
    }
}
