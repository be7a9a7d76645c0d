namespace WeltaRiaEditor
{
	partial class FormNFRCConfiguration
	{
		/// <summary>
		/// Component designer variable
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">A value indicating whether the managed resources should be disposed.</param>
		protected override void Dispose (bool disposing)
		{
			if (disposing && (components != null))
				components.Dispose();

			base.Dispose (disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		void InitializeComponent ()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNFRCConfiguration));
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.pnlDescription = new System.Windows.Forms.Panel();
			this.lblDescription = new System.Windows.Forms.Label();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.tcConfiguration = new System.Windows.Forms.TabControl();
			this.tpExtraCodeRules = new System.Windows.Forms.TabPage();
			this.dgvExtraCodeRules = new System.Windows.Forms.DataGridView();
			this.colSource = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colSearch = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colSave = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colExtraCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colReplace = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colFilter = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.tpColumnMapping = new System.Windows.Forms.TabPage();
			this.dgvColumnMapping = new System.Windows.Forms.DataGridView();
			this.colColumnMappingType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colColumnMappingBeforeText = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colAfterText = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.tpMiscellaneous = new System.Windows.Forms.TabPage();
			this.grpExtraCodeDisplayNames = new System.Windows.Forms.GroupBox();
			this.pnlExtraCodeNames = new System.Windows.Forms.Panel();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.txtExtraCode12 = new System.Windows.Forms.TextBox();
			this.lblExtraCode1 = new System.Windows.Forms.Label();
			this.lblExtraCode12 = new System.Windows.Forms.Label();
			this.txtExtraCode1 = new System.Windows.Forms.TextBox();
			this.txtExtraCode11 = new System.Windows.Forms.TextBox();
			this.lblExtraCode2 = new System.Windows.Forms.Label();
			this.lblExtraCode11 = new System.Windows.Forms.Label();
			this.txtExtraCode2 = new System.Windows.Forms.TextBox();
			this.txtExtraCode10 = new System.Windows.Forms.TextBox();
			this.lblExtraCode3 = new System.Windows.Forms.Label();
			this.lblExtraCode10 = new System.Windows.Forms.Label();
			this.txtExtraCode3 = new System.Windows.Forms.TextBox();
			this.txtExtraCode9 = new System.Windows.Forms.TextBox();
			this.lblExtraCode4 = new System.Windows.Forms.Label();
			this.lblExtraCode9 = new System.Windows.Forms.Label();
			this.txtExtraCode4 = new System.Windows.Forms.TextBox();
			this.txtExtraCode8 = new System.Windows.Forms.TextBox();
			this.lblExtraCode5 = new System.Windows.Forms.Label();
			this.txtExtraCode7 = new System.Windows.Forms.TextBox();
			this.lblExtraCode8 = new System.Windows.Forms.Label();
			this.txtExtraCode5 = new System.Windows.Forms.TextBox();
			this.lblExtraCode6 = new System.Windows.Forms.Label();
			this.lblExtraCode7 = new System.Windows.Forms.Label();
			this.txtExtraCode6 = new System.Windows.Forms.TextBox();
			this.pnlMiscRight = new System.Windows.Forms.Panel();
			this.chkUseEmissivitySurface = new System.Windows.Forms.CheckBox();
			this.chkUseFrameAbsorptance = new System.Windows.Forms.CheckBox();
			this.chkUseFrameEmissivity = new System.Windows.Forms.CheckBox();
			this.tsMenu = new System.Windows.Forms.ToolStrip();
			this.tsbUp = new System.Windows.Forms.ToolStripButton();
			this.tsbDown = new System.Windows.Forms.ToolStripButton();
			this.tsbNew = new System.Windows.Forms.ToolStripButton();
			this.tsbEdit = new System.Windows.Forms.ToolStripButton();
			this.tsbCopy = new System.Windows.Forms.ToolStripButton();
			this.tsbDelete = new System.Windows.Forms.ToolStripButton();
			this.tsbAdditional = new System.Windows.Forms.ToolStripButton();
			this.pnlBottom.SuspendLayout();
			this.pnlDescription.SuspendLayout();
			this.tcConfiguration.SuspendLayout();
			this.tpExtraCodeRules.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.dgvExtraCodeRules).BeginInit();
			this.tpColumnMapping.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.dgvColumnMapping).BeginInit();
			this.tpMiscellaneous.SuspendLayout();
			this.grpExtraCodeDisplayNames.SuspendLayout();
			this.pnlExtraCodeNames.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.pnlMiscRight.SuspendLayout();
			this.tsMenu.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.pnlDescription);
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Controls.Add(this.btnOK);
			resources.ApplyResources(this.pnlBottom, "pnlBottom");
			this.pnlBottom.Name = "pnlBottom";
			// 
			// pnlDescription
			// 
			this.pnlDescription.Controls.Add(this.lblDescription);
			resources.ApplyResources(this.pnlDescription, "pnlDescription");
			this.pnlDescription.Name = "pnlDescription";
			// 
			// lblDescription
			// 
			resources.ApplyResources(this.lblDescription, "lblDescription");
			this.lblDescription.Name = "lblDescription";
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// tcConfiguration
			// 
			this.tcConfiguration.Controls.Add(this.tpExtraCodeRules);
			this.tcConfiguration.Controls.Add(this.tpColumnMapping);
			this.tcConfiguration.Controls.Add(this.tpMiscellaneous);
			resources.ApplyResources(this.tcConfiguration, "tcConfiguration");
			this.tcConfiguration.Name = "tcConfiguration";
			this.tcConfiguration.SelectedIndex = 0;
			this.tcConfiguration.SelectedIndexChanged += new System.EventHandler(this.tcConfiguration_SelectedIndexChanged);
			// 
			// tpExtraCodeRules
			// 
			this.tpExtraCodeRules.Controls.Add(this.dgvExtraCodeRules);
			resources.ApplyResources(this.tpExtraCodeRules, "tpExtraCodeRules");
			this.tpExtraCodeRules.Name = "tpExtraCodeRules";
			this.tpExtraCodeRules.UseVisualStyleBackColor = true;
			// 
			// dgvExtraCodeRules
			// 
			this.dgvExtraCodeRules.AllowUserToAddRows = false;
			this.dgvExtraCodeRules.AllowUserToDeleteRows = false;
			this.dgvExtraCodeRules.AllowUserToResizeRows = false;
			this.dgvExtraCodeRules.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvExtraCodeRules.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colSource,
            this.colType,
            this.colSearch,
            this.colSave,
            this.colExtraCode,
            this.colReplace,
            this.colFilter});
			resources.ApplyResources(this.dgvExtraCodeRules, "dgvExtraCodeRules");
			this.dgvExtraCodeRules.Name = "dgvExtraCodeRules";
			this.dgvExtraCodeRules.ReadOnly = true;
			this.dgvExtraCodeRules.RowHeadersVisible = false;
			this.dgvExtraCodeRules.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvExtraCodeRules.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridView_CellDoubleClick);
			this.dgvExtraCodeRules.SelectionChanged += new System.EventHandler(this.DataGridView_SelectionChanged);
			// 
			// colSource
			// 
			resources.ApplyResources(this.colSource, "colSource");
			this.colSource.Name = "colSource";
			this.colSource.ReadOnly = true;
			this.colSource.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colType
			// 
			resources.ApplyResources(this.colType, "colType");
			this.colType.Name = "colType";
			this.colType.ReadOnly = true;
			this.colType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colSearch
			// 
			resources.ApplyResources(this.colSearch, "colSearch");
			this.colSearch.Name = "colSearch";
			this.colSearch.ReadOnly = true;
			this.colSearch.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colSave
			// 
			resources.ApplyResources(this.colSave, "colSave");
			this.colSave.Name = "colSave";
			this.colSave.ReadOnly = true;
			this.colSave.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colExtraCode
			// 
			resources.ApplyResources(this.colExtraCode, "colExtraCode");
			this.colExtraCode.Name = "colExtraCode";
			this.colExtraCode.ReadOnly = true;
			this.colExtraCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colReplace
			// 
			resources.ApplyResources(this.colReplace, "colReplace");
			this.colReplace.Name = "colReplace";
			this.colReplace.ReadOnly = true;
			this.colReplace.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colFilter
			// 
			resources.ApplyResources(this.colFilter, "colFilter");
			this.colFilter.Name = "colFilter";
			this.colFilter.ReadOnly = true;
			this.colFilter.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// tpColumnMapping
			// 
			this.tpColumnMapping.Controls.Add(this.dgvColumnMapping);
			resources.ApplyResources(this.tpColumnMapping, "tpColumnMapping");
			this.tpColumnMapping.Name = "tpColumnMapping";
			this.tpColumnMapping.UseVisualStyleBackColor = true;
			// 
			// dgvColumnMapping
			// 
			this.dgvColumnMapping.AllowUserToAddRows = false;
			this.dgvColumnMapping.AllowUserToDeleteRows = false;
			this.dgvColumnMapping.AllowUserToResizeRows = false;
			this.dgvColumnMapping.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvColumnMapping.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colColumnMappingType,
            this.colColumnMappingBeforeText,
            this.colAfterText});
			resources.ApplyResources(this.dgvColumnMapping, "dgvColumnMapping");
			this.dgvColumnMapping.Name = "dgvColumnMapping";
			this.dgvColumnMapping.ReadOnly = true;
			this.dgvColumnMapping.RowHeadersVisible = false;
			this.dgvColumnMapping.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvColumnMapping.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridView_CellDoubleClick);
			this.dgvColumnMapping.SelectionChanged += new System.EventHandler(this.DataGridView_SelectionChanged);
			// 
			// colColumnMappingType
			// 
			resources.ApplyResources(this.colColumnMappingType, "colColumnMappingType");
			this.colColumnMappingType.Name = "colColumnMappingType";
			this.colColumnMappingType.ReadOnly = true;
			this.colColumnMappingType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colColumnMappingBeforeText
			// 
			resources.ApplyResources(this.colColumnMappingBeforeText, "colColumnMappingBeforeText");
			this.colColumnMappingBeforeText.Name = "colColumnMappingBeforeText";
			this.colColumnMappingBeforeText.ReadOnly = true;
			this.colColumnMappingBeforeText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// colAfterText
			// 
			resources.ApplyResources(this.colAfterText, "colAfterText");
			this.colAfterText.Name = "colAfterText";
			this.colAfterText.ReadOnly = true;
			this.colAfterText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// tpMiscellaneous
			// 
			this.tpMiscellaneous.Controls.Add(this.grpExtraCodeDisplayNames);
			this.tpMiscellaneous.Controls.Add(this.pnlMiscRight);
			resources.ApplyResources(this.tpMiscellaneous, "tpMiscellaneous");
			this.tpMiscellaneous.Name = "tpMiscellaneous";
			this.tpMiscellaneous.UseVisualStyleBackColor = true;
			// 
			// grpExtraCodeDisplayNames
			// 
			this.grpExtraCodeDisplayNames.Controls.Add(this.pnlExtraCodeNames);
			resources.ApplyResources(this.grpExtraCodeDisplayNames, "grpExtraCodeDisplayNames");
			this.grpExtraCodeDisplayNames.Name = "grpExtraCodeDisplayNames";
			this.grpExtraCodeDisplayNames.TabStop = false;
			// 
			// pnlExtraCodeNames
			// 
			resources.ApplyResources(this.pnlExtraCodeNames, "pnlExtraCodeNames");
			this.pnlExtraCodeNames.Controls.Add(this.tableLayoutPanel1);
			this.pnlExtraCodeNames.Name = "pnlExtraCodeNames";
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode12, 1, 11);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode1, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode12, 0, 11);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode1, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode11, 1, 10);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode2, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode11, 0, 10);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode2, 1, 1);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode10, 1, 9);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode3, 0, 2);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode10, 0, 9);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode3, 1, 2);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode9, 1, 8);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode4, 0, 3);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode9, 0, 8);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode4, 1, 3);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode8, 1, 7);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode5, 0, 4);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode7, 1, 6);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode8, 0, 7);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode5, 1, 4);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode6, 0, 5);
			this.tableLayoutPanel1.Controls.Add(this.lblExtraCode7, 0, 6);
			this.tableLayoutPanel1.Controls.Add(this.txtExtraCode6, 1, 5);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// txtExtraCode12
			// 
			resources.ApplyResources(this.txtExtraCode12, "txtExtraCode12");
			this.txtExtraCode12.Name = "txtExtraCode12";
			// 
			// lblExtraCode1
			// 
			resources.ApplyResources(this.lblExtraCode1, "lblExtraCode1");
			this.lblExtraCode1.Name = "lblExtraCode1";
			// 
			// lblExtraCode12
			// 
			resources.ApplyResources(this.lblExtraCode12, "lblExtraCode12");
			this.lblExtraCode12.Name = "lblExtraCode12";
			// 
			// txtExtraCode1
			// 
			resources.ApplyResources(this.txtExtraCode1, "txtExtraCode1");
			this.txtExtraCode1.Name = "txtExtraCode1";
			// 
			// txtExtraCode11
			// 
			resources.ApplyResources(this.txtExtraCode11, "txtExtraCode11");
			this.txtExtraCode11.Name = "txtExtraCode11";
			// 
			// lblExtraCode2
			// 
			resources.ApplyResources(this.lblExtraCode2, "lblExtraCode2");
			this.lblExtraCode2.Name = "lblExtraCode2";
			// 
			// lblExtraCode11
			// 
			resources.ApplyResources(this.lblExtraCode11, "lblExtraCode11");
			this.lblExtraCode11.Name = "lblExtraCode11";
			// 
			// txtExtraCode2
			// 
			resources.ApplyResources(this.txtExtraCode2, "txtExtraCode2");
			this.txtExtraCode2.Name = "txtExtraCode2";
			// 
			// txtExtraCode10
			// 
			resources.ApplyResources(this.txtExtraCode10, "txtExtraCode10");
			this.txtExtraCode10.Name = "txtExtraCode10";
			// 
			// lblExtraCode3
			// 
			resources.ApplyResources(this.lblExtraCode3, "lblExtraCode3");
			this.lblExtraCode3.Name = "lblExtraCode3";
			// 
			// lblExtraCode10
			// 
			resources.ApplyResources(this.lblExtraCode10, "lblExtraCode10");
			this.lblExtraCode10.Name = "lblExtraCode10";
			// 
			// txtExtraCode3
			// 
			resources.ApplyResources(this.txtExtraCode3, "txtExtraCode3");
			this.txtExtraCode3.Name = "txtExtraCode3";
			// 
			// txtExtraCode9
			// 
			resources.ApplyResources(this.txtExtraCode9, "txtExtraCode9");
			this.txtExtraCode9.Name = "txtExtraCode9";
			// 
			// lblExtraCode4
			// 
			resources.ApplyResources(this.lblExtraCode4, "lblExtraCode4");
			this.lblExtraCode4.Name = "lblExtraCode4";
			// 
			// lblExtraCode9
			// 
			resources.ApplyResources(this.lblExtraCode9, "lblExtraCode9");
			this.lblExtraCode9.Name = "lblExtraCode9";
			// 
			// txtExtraCode4
			// 
			resources.ApplyResources(this.txtExtraCode4, "txtExtraCode4");
			this.txtExtraCode4.Name = "txtExtraCode4";
			// 
			// txtExtraCode8
			// 
			resources.ApplyResources(this.txtExtraCode8, "txtExtraCode8");
			this.txtExtraCode8.Name = "txtExtraCode8";
			// 
			// lblExtraCode5
			// 
			resources.ApplyResources(this.lblExtraCode5, "lblExtraCode5");
			this.lblExtraCode5.Name = "lblExtraCode5";
			// 
			// txtExtraCode7
			// 
			resources.ApplyResources(this.txtExtraCode7, "txtExtraCode7");
			this.txtExtraCode7.Name = "txtExtraCode7";
			// 
			// lblExtraCode8
			// 
			resources.ApplyResources(this.lblExtraCode8, "lblExtraCode8");
			this.lblExtraCode8.Name = "lblExtraCode8";
			// 
			// txtExtraCode5
			// 
			resources.ApplyResources(this.txtExtraCode5, "txtExtraCode5");
			this.txtExtraCode5.Name = "txtExtraCode5";
			// 
			// lblExtraCode6
			// 
			resources.ApplyResources(this.lblExtraCode6, "lblExtraCode6");
			this.lblExtraCode6.Name = "lblExtraCode6";
			// 
			// lblExtraCode7
			// 
			resources.ApplyResources(this.lblExtraCode7, "lblExtraCode7");
			this.lblExtraCode7.Name = "lblExtraCode7";
			// 
			// txtExtraCode6
			// 
			resources.ApplyResources(this.txtExtraCode6, "txtExtraCode6");
			this.txtExtraCode6.Name = "txtExtraCode6";
			// 
			// pnlMiscRight
			// 
			this.pnlMiscRight.Controls.Add(this.chkUseEmissivitySurface);
			this.pnlMiscRight.Controls.Add(this.chkUseFrameAbsorptance);
			this.pnlMiscRight.Controls.Add(this.chkUseFrameEmissivity);
			resources.ApplyResources(this.pnlMiscRight, "pnlMiscRight");
			this.pnlMiscRight.Name = "pnlMiscRight";
			// 
			// chkUseEmissivitySurface
			// 
			resources.ApplyResources(this.chkUseEmissivitySurface, "chkUseEmissivitySurface");
			this.chkUseEmissivitySurface.Name = "chkUseEmissivitySurface";
			this.chkUseEmissivitySurface.UseVisualStyleBackColor = true;
			// 
			// chkUseFrameAbsorptance
			// 
			resources.ApplyResources(this.chkUseFrameAbsorptance, "chkUseFrameAbsorptance");
			this.chkUseFrameAbsorptance.Name = "chkUseFrameAbsorptance";
			this.chkUseFrameAbsorptance.UseVisualStyleBackColor = true;
			// 
			// chkUseFrameEmissivity
			// 
			resources.ApplyResources(this.chkUseFrameEmissivity, "chkUseFrameEmissivity");
			this.chkUseFrameEmissivity.Name = "chkUseFrameEmissivity";
			this.chkUseFrameEmissivity.UseVisualStyleBackColor = true;
			// 
			// tsMenu
			// 
			resources.ApplyResources(this.tsMenu, "tsMenu");
			this.tsMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbUp,
            this.tsbDown,
            this.tsbNew,
            this.tsbEdit,
            this.tsbCopy,
            this.tsbDelete,
            this.tsbAdditional});
			this.tsMenu.Name = "tsMenu";
			// 
			// tsbUp
			// 
			this.tsbUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsbUp.Image = global::WeltaRiaEditor.Properties.Resources.XPArrowUp;
			resources.ApplyResources(this.tsbUp, "tsbUp");
			this.tsbUp.Name = "tsbUp";
			this.tsbUp.Click += new System.EventHandler(this.tsbUp_Click);
			// 
			// tsbDown
			// 
			this.tsbDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsbDown.Image = global::WeltaRiaEditor.Properties.Resources.XPArrowDown;
			resources.ApplyResources(this.tsbDown, "tsbDown");
			this.tsbDown.Name = "tsbDown";
			this.tsbDown.Click += new System.EventHandler(this.tsbDown_Click);
			// 
			// tsbNew
			// 
			this.tsbNew.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
			resources.ApplyResources(this.tsbNew, "tsbNew");
			this.tsbNew.Name = "tsbNew";
			this.tsbNew.Click += new System.EventHandler(this.tsbNew_Click);
			// 
			// tsbEdit
			// 
			this.tsbEdit.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
			resources.ApplyResources(this.tsbEdit, "tsbEdit");
			this.tsbEdit.Name = "tsbEdit";
			this.tsbEdit.Click += new System.EventHandler(this.tsbEdit_Click);
			// 
			// tsbCopy
			// 
			this.tsbCopy.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
			resources.ApplyResources(this.tsbCopy, "tsbCopy");
			this.tsbCopy.Name = "tsbCopy";
			this.tsbCopy.Click += new System.EventHandler(this.tsbCopy_Click);
			// 
			// tsbDelete
			// 
			this.tsbDelete.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
			resources.ApplyResources(this.tsbDelete, "tsbDelete");
			this.tsbDelete.Name = "tsbDelete";
			this.tsbDelete.Click += new System.EventHandler(this.tsbDelete_Click);
			// 
			// tsbAdditional
			// 
			this.tsbAdditional.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			resources.ApplyResources(this.tsbAdditional, "tsbAdditional");
			this.tsbAdditional.Name = "tsbAdditional";
			this.tsbAdditional.Click += new System.EventHandler(this.tsbAdditional_Click);
			// 
			// FormNFRCConfiguration
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.tcConfiguration);
			this.Controls.Add(this.tsMenu);
			this.Controls.Add(this.pnlBottom);
			this.Name = "FormNFRCConfiguration";
			this.pnlBottom.ResumeLayout(false);
			this.pnlDescription.ResumeLayout(false);
			this.tcConfiguration.ResumeLayout(false);
			this.tpExtraCodeRules.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.dgvExtraCodeRules).EndInit();
			this.tpColumnMapping.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.dgvColumnMapping).EndInit();
			this.tpMiscellaneous.ResumeLayout(false);
			this.grpExtraCodeDisplayNames.ResumeLayout(false);
			this.pnlExtraCodeNames.ResumeLayout(false);
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.pnlMiscRight.ResumeLayout(false);
			this.pnlMiscRight.PerformLayout();
			this.tsMenu.ResumeLayout(false);
			this.tsMenu.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.TabControl tcConfiguration;
		private System.Windows.Forms.TabPage tpColumnMapping;
		private System.Windows.Forms.TabPage tpExtraCodeRules;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.DataGridView dgvColumnMapping;
		private System.Windows.Forms.DataGridView dgvExtraCodeRules;
		private System.Windows.Forms.DataGridViewTextBoxColumn colSource;
		private System.Windows.Forms.DataGridViewTextBoxColumn colType;
		private System.Windows.Forms.DataGridViewTextBoxColumn colSearch;
		private System.Windows.Forms.DataGridViewTextBoxColumn colSave;
		private System.Windows.Forms.DataGridViewTextBoxColumn colExtraCode;
		private System.Windows.Forms.DataGridViewTextBoxColumn colReplace;
		private System.Windows.Forms.DataGridViewTextBoxColumn colFilter;
		private System.Windows.Forms.DataGridViewTextBoxColumn colColumnMappingType;
		private System.Windows.Forms.DataGridViewTextBoxColumn colColumnMappingBeforeText;
		private System.Windows.Forms.DataGridViewTextBoxColumn colAfterText;
		private System.Windows.Forms.TabPage tpMiscellaneous;
		private System.Windows.Forms.GroupBox grpExtraCodeDisplayNames;
		private System.Windows.Forms.TextBox txtExtraCode12;
		private System.Windows.Forms.Label lblExtraCode12;
		private System.Windows.Forms.TextBox txtExtraCode11;
		private System.Windows.Forms.Label lblExtraCode11;
		private System.Windows.Forms.TextBox txtExtraCode10;
		private System.Windows.Forms.Label lblExtraCode10;
		private System.Windows.Forms.TextBox txtExtraCode9;
		private System.Windows.Forms.Label lblExtraCode9;
		private System.Windows.Forms.TextBox txtExtraCode8;
		private System.Windows.Forms.Label lblExtraCode8;
		private System.Windows.Forms.TextBox txtExtraCode7;
		private System.Windows.Forms.Label lblExtraCode7;
		private System.Windows.Forms.TextBox txtExtraCode6;
		private System.Windows.Forms.Label lblExtraCode6;
		private System.Windows.Forms.TextBox txtExtraCode5;
		private System.Windows.Forms.Label lblExtraCode5;
		private System.Windows.Forms.TextBox txtExtraCode4;
		private System.Windows.Forms.Label lblExtraCode4;
		private System.Windows.Forms.TextBox txtExtraCode3;
		private System.Windows.Forms.Label lblExtraCode3;
		private System.Windows.Forms.TextBox txtExtraCode2;
		private System.Windows.Forms.Label lblExtraCode2;
		private System.Windows.Forms.TextBox txtExtraCode1;
		private System.Windows.Forms.Label lblExtraCode1;
		private System.Windows.Forms.CheckBox chkUseFrameAbsorptance;
		private System.Windows.Forms.CheckBox chkUseFrameEmissivity;
		private System.Windows.Forms.CheckBox chkUseEmissivitySurface;
		private System.Windows.Forms.ToolStrip tsMenu;
		private System.Windows.Forms.ToolStripButton tsbUp;
		private System.Windows.Forms.ToolStripButton tsbDown;
		private System.Windows.Forms.ToolStripButton tsbNew;
		private System.Windows.Forms.ToolStripButton tsbEdit;
		private System.Windows.Forms.ToolStripButton tsbDelete;
		private System.Windows.Forms.ToolStripButton tsbAdditional;
		private System.Windows.Forms.ToolStripButton tsbCopy;
		private System.Windows.Forms.Label lblDescription;
		private System.Windows.Forms.Panel pnlDescription;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.Panel pnlExtraCodeNames;
		private System.Windows.Forms.Panel pnlMiscRight;
	}
}
