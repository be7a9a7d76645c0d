namespace WeltaRiaEditor
{
	partial class FormNomenclatureProductTreeMapping
	{
		private System.ComponentModel.IContainer components = null;

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNomenclatureProductTreeMapping));
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.pnlMain = new System.Windows.Forms.Panel();
			this.iGridMain = new TenTec.Windows.iGridLib.iGrid();
			this.toolStrip1 = new System.Windows.Forms.ToolStrip();
			this.tsbExpand = new System.Windows.Forms.ToolStripButton();
			this.tsbCollapse = new System.Windows.Forms.ToolStripButton();
			this.pnlBottom.SuspendLayout();
			this.pnlMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iGridMain)).BeginInit();
			this.toolStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.label1);
			this.pnlBottom.Controls.Add(this.btnSave);
			this.pnlBottom.Controls.Add(this.btnClose);
			resources.ApplyResources(this.pnlBottom, "pnlBottom");
			this.pnlBottom.Name = "pnlBottom";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// btnSave
			// 
			resources.ApplyResources(this.btnSave, "btnSave");
			this.btnSave.Name = "btnSave";
			this.btnSave.UseVisualStyleBackColor = true;
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.iGridMain);
			this.pnlMain.Controls.Add(this.toolStrip1);
			resources.ApplyResources(this.pnlMain, "pnlMain");
			this.pnlMain.Name = "pnlMain";
			// 
			// iGridMain
			// 
			resources.ApplyResources(this.iGridMain, "iGridMain");
			this.iGridMain.Header.AllowPress = false;
			this.iGridMain.Header.HotTrackFlags = TenTec.Windows.iGridLib.iGHdrHotTrackFlags.None;
			this.iGridMain.Name = "iGridMain";
			this.iGridMain.RowHeader.Visible = true;
			this.iGridMain.RowSelectionInCellMode = TenTec.Windows.iGridLib.iGRowSelectionInCellModeTypes.MultipleRows;
			this.iGridMain.SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiExtended;
			this.iGridMain.CellDoubleClick += new TenTec.Windows.iGridLib.iGCellDoubleClickEventHandler(this.iGridMain_CellDoubleClick);
			this.iGridMain.BeforeRowStateChanged += new TenTec.Windows.iGridLib.iGBeforeRowStateChangedEventHandler(this.iGridMain_BeforeRowStateChanged);
			// 
			// toolStrip1
			// 
			this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.tsbExpand,
			this.tsbCollapse});
			resources.ApplyResources(this.toolStrip1, "toolStrip1");
			this.toolStrip1.Name = "toolStrip1";
			// 
			// tsbExpand
			// 
			this.tsbExpand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbExpand, "tsbExpand");
			this.tsbExpand.Name = "tsbExpand";
			this.tsbExpand.Click += new System.EventHandler(this.tsbExpand_Click);
			// 
			// tsbCollapse
			// 
			this.tsbCollapse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbCollapse, "tsbCollapse");
			this.tsbCollapse.Name = "tsbCollapse";
			this.tsbCollapse.Click += new System.EventHandler(this.tsbCollapse_Click);
			// 
			// FormNomenclatureProductTreeMapping
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.pnlBottom);
			this.Name = "FormNomenclatureProductTreeMapping";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormNomenclatureProductTreeMapping_FormClosing);
			this.pnlBottom.ResumeLayout(false);
			this.pnlBottom.PerformLayout();
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.iGridMain)).EndInit();
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion

		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Panel pnlMain;
		private TenTec.Windows.iGridLib.iGrid iGridMain;
		private System.Windows.Forms.ToolStrip toolStrip1;
		private System.Windows.Forms.ToolStripButton tsbExpand;
		private System.Windows.Forms.ToolStripButton tsbCollapse;
		private System.Windows.Forms.Label label1;
	}
}
