namespace WeltaRiaEditor
{
  partial class frmGrilleGeneral
  {
    private System.ComponentModel.IContainer components = null;

    protected override void Dispose( bool disposing )
    {
      if( disposing && ( components != null ) )
      {
        components.Dispose();
      }
      base.Dispose( disposing );
    }

    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( frmGrilleGeneral ) );
      this.pnlMain = new System.Windows.Forms.Panel();
      this.gbxPattern = new System.Windows.Forms.GroupBox();
      this.pnlGrillePatternExtraFields = new System.Windows.Forms.Panel();
      this.btnGrillePatternAssignExtraFields = new System.Windows.Forms.Button();
      this.lblGrillePatternExtraFields = new System.Windows.Forms.Label();
      this.pnlGrillePatternBoneyard = new System.Windows.Forms.Panel();
      this.cboGrillePatternBoneyardMatchingLevel = new System.Windows.Forms.ComboBox();
      this.lblGrillePatternBoneyardMatching = new System.Windows.Forms.Label();
      this.pnlGrillPatternMain = new System.Windows.Forms.Panel();
      this.lblGrillePatternMarketingText = new System.Windows.Forms.Label();
      this.txtGrillePatternMarketingText = new System.Windows.Forms.TextBox();
      this.cboGrillePatternStopType = new System.Windows.Forms.ComboBox();
      this.lblGrillePatternStopType = new System.Windows.Forms.Label();
      this.txtGrillePatternNoneSelectedValue = new System.Windows.Forms.TextBox();
      this.chkGrillePatternDefaultVisible = new System.Windows.Forms.CheckBox();
      this.lblGrillePatternDefaultVisible = new System.Windows.Forms.Label();
      this.lblGrillePatternNoneSelectedValue = new System.Windows.Forms.Label();
      this.lblGrillePatternName = new System.Windows.Forms.Label();
      this.txtGrillePatternName = new System.Windows.Forms.TextBox();
      this.gbxType = new System.Windows.Forms.GroupBox();
      this.pnlGrilleTypeExtraFields = new System.Windows.Forms.Panel();
      this.btnGrilleTypeAssignExtraFields = new System.Windows.Forms.Button();
      this.lblGrilleTypeExtraFields = new System.Windows.Forms.Label();
      this.pnlGrilleTypeBoneyard = new System.Windows.Forms.Panel();
      this.cboGrilleTypeBoneyardMatchingLevel = new System.Windows.Forms.ComboBox();
      this.lblGrilleTypeBoneyardMatching = new System.Windows.Forms.Label();
      this.pnlGrilleTypeMain = new System.Windows.Forms.Panel();
      this.lblGrilleTypeMarketingText = new System.Windows.Forms.Label();
      this.txtGrilleTypeMarketingText = new System.Windows.Forms.TextBox();
      this.cboGrilleTypeStopType = new System.Windows.Forms.ComboBox();
      this.lblGrilleTypeStopType = new System.Windows.Forms.Label();
      this.txtGrilleTypeNoneSelectedValue = new System.Windows.Forms.TextBox();
      this.chkGrilleTypeDefaultVisible = new System.Windows.Forms.CheckBox();
      this.lblGrilleTypeDefaultVisible = new System.Windows.Forms.Label();
      this.lblGrilleTypeNoneSelectedValue = new System.Windows.Forms.Label();
      this.lblGrilleTypeName = new System.Windows.Forms.Label();
      this.txtGrilleTypeName = new System.Windows.Forms.TextBox();
      this.gbxGroup = new System.Windows.Forms.GroupBox();
      this.chkGrillesGroupDefaultVisible = new System.Windows.Forms.CheckBox();
      this.lblGrillesGroupDefaultVisible = new System.Windows.Forms.Label();
      this.lblGrillesGroupDefaultExpanded = new System.Windows.Forms.Label();
      this.chkGrillesGroupDefaultExpanded = new System.Windows.Forms.CheckBox();
      this.lblGrillesGroupName = new System.Windows.Forms.Label();
      this.txtGrillesGroupName = new System.Windows.Forms.TextBox();
      this.pnlButtons = new System.Windows.Forms.Panel();
      this.btnCancel = new System.Windows.Forms.Button();
      this.btnSave = new System.Windows.Forms.Button();
      this.pnlMain.SuspendLayout();
      this.gbxPattern.SuspendLayout();
      this.pnlGrillePatternExtraFields.SuspendLayout();
      this.pnlGrillePatternBoneyard.SuspendLayout();
      this.pnlGrillPatternMain.SuspendLayout();
      this.gbxType.SuspendLayout();
      this.pnlGrilleTypeExtraFields.SuspendLayout();
      this.pnlGrilleTypeBoneyard.SuspendLayout();
      this.pnlGrilleTypeMain.SuspendLayout();
      this.gbxGroup.SuspendLayout();
      this.pnlButtons.SuspendLayout();
      this.SuspendLayout();
      // 
      // pnlMain
      // 
      resources.ApplyResources( this.pnlMain, "pnlMain" );
      this.pnlMain.Controls.Add( this.gbxPattern );
      this.pnlMain.Controls.Add( this.gbxType );
      this.pnlMain.Controls.Add( this.gbxGroup );
      this.pnlMain.Name = "pnlMain";
      // 
      // gbxPattern
      // 
      resources.ApplyResources( this.gbxPattern, "gbxPattern" );
      this.gbxPattern.Controls.Add( this.pnlGrillePatternExtraFields );
      this.gbxPattern.Controls.Add( this.pnlGrillePatternBoneyard );
      this.gbxPattern.Controls.Add( this.pnlGrillPatternMain );
      this.gbxPattern.Name = "gbxPattern";
      this.gbxPattern.TabStop = false;
      // 
      // pnlGrillePatternExtraFields
      // 
      resources.ApplyResources( this.pnlGrillePatternExtraFields, "pnlGrillePatternExtraFields" );
      this.pnlGrillePatternExtraFields.Controls.Add( this.btnGrillePatternAssignExtraFields );
      this.pnlGrillePatternExtraFields.Controls.Add( this.lblGrillePatternExtraFields );
      this.pnlGrillePatternExtraFields.Name = "pnlGrillePatternExtraFields";
      // 
      // btnGrillePatternAssignExtraFields
      // 
      resources.ApplyResources( this.btnGrillePatternAssignExtraFields, "btnGrillePatternAssignExtraFields" );
      this.btnGrillePatternAssignExtraFields.Name = "btnGrillePatternAssignExtraFields";
      this.btnGrillePatternAssignExtraFields.UseVisualStyleBackColor = true;
      this.btnGrillePatternAssignExtraFields.Click += new System.EventHandler( this.btnGrillePatternAssignExtraFields_Click );
      // 
      // lblGrillePatternExtraFields
      // 
      resources.ApplyResources( this.lblGrillePatternExtraFields, "lblGrillePatternExtraFields" );
      this.lblGrillePatternExtraFields.Name = "lblGrillePatternExtraFields";
      // 
      // pnlGrillePatternBoneyard
      // 
      resources.ApplyResources( this.pnlGrillePatternBoneyard, "pnlGrillePatternBoneyard" );
      this.pnlGrillePatternBoneyard.Controls.Add( this.cboGrillePatternBoneyardMatchingLevel );
      this.pnlGrillePatternBoneyard.Controls.Add( this.lblGrillePatternBoneyardMatching );
      this.pnlGrillePatternBoneyard.Name = "pnlGrillePatternBoneyard";
      // 
      // cboGrillePatternBoneyardMatchingLevel
      // 
      resources.ApplyResources( this.cboGrillePatternBoneyardMatchingLevel, "cboGrillePatternBoneyardMatchingLevel" );
      this.cboGrillePatternBoneyardMatchingLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboGrillePatternBoneyardMatchingLevel.Items.AddRange( new object[] {
        resources.GetString( "cboGrillePatternBoneyardMatchingLevel.Items" ),
        resources.GetString( "cboGrillePatternBoneyardMatchingLevel.Items1" )} );
      this.cboGrillePatternBoneyardMatchingLevel.Name = "cboGrillePatternBoneyardMatchingLevel";
      // 
      // lblGrillePatternBoneyardMatching
      // 
      resources.ApplyResources( this.lblGrillePatternBoneyardMatching, "lblGrillePatternBoneyardMatching" );
      this.lblGrillePatternBoneyardMatching.Name = "lblGrillePatternBoneyardMatching";
      // 
      // pnlGrillPatternMain
      // 
      this.pnlGrillPatternMain.Controls.Add( this.lblGrillePatternMarketingText );
      this.pnlGrillPatternMain.Controls.Add( this.txtGrillePatternMarketingText );
      this.pnlGrillPatternMain.Controls.Add( this.cboGrillePatternStopType );
      this.pnlGrillPatternMain.Controls.Add( this.lblGrillePatternStopType );
      this.pnlGrillPatternMain.Controls.Add( this.txtGrillePatternNoneSelectedValue );
      this.pnlGrillPatternMain.Controls.Add( this.chkGrillePatternDefaultVisible );
      this.pnlGrillPatternMain.Controls.Add( this.lblGrillePatternDefaultVisible );
      this.pnlGrillPatternMain.Controls.Add( this.lblGrillePatternNoneSelectedValue );
      this.pnlGrillPatternMain.Controls.Add( this.lblGrillePatternName );
      this.pnlGrillPatternMain.Controls.Add( this.txtGrillePatternName );
      resources.ApplyResources( this.pnlGrillPatternMain, "pnlGrillPatternMain" );
      this.pnlGrillPatternMain.Name = "pnlGrillPatternMain";
      // 
      // lblGrillePatternMarketingText
      // 
      resources.ApplyResources( this.lblGrillePatternMarketingText, "lblGrillePatternMarketingText" );
      this.lblGrillePatternMarketingText.Name = "lblGrillePatternMarketingText";
      // 
      // txtGrillePatternMarketingText
      // 
      resources.ApplyResources( this.txtGrillePatternMarketingText, "txtGrillePatternMarketingText" );
      this.txtGrillePatternMarketingText.Name = "txtGrillePatternMarketingText";
      // 
      // cboGrillePatternStopType
      // 
      resources.ApplyResources( this.cboGrillePatternStopType, "cboGrillePatternStopType" );
      this.cboGrillePatternStopType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboGrillePatternStopType.Name = "cboGrillePatternStopType";
      // 
      // lblGrillePatternStopType
      // 
      resources.ApplyResources( this.lblGrillePatternStopType, "lblGrillePatternStopType" );
      this.lblGrillePatternStopType.Name = "lblGrillePatternStopType";
      // 
      // txtGrillePatternNoneSelectedValue
      // 
      resources.ApplyResources( this.txtGrillePatternNoneSelectedValue, "txtGrillePatternNoneSelectedValue" );
      this.txtGrillePatternNoneSelectedValue.Name = "txtGrillePatternNoneSelectedValue";
      // 
      // chkGrillePatternDefaultVisible
      // 
      resources.ApplyResources( this.chkGrillePatternDefaultVisible, "chkGrillePatternDefaultVisible" );
      this.chkGrillePatternDefaultVisible.Name = "chkGrillePatternDefaultVisible";
      this.chkGrillePatternDefaultVisible.UseVisualStyleBackColor = true;
      // 
      // lblGrillePatternDefaultVisible
      // 
      resources.ApplyResources( this.lblGrillePatternDefaultVisible, "lblGrillePatternDefaultVisible" );
      this.lblGrillePatternDefaultVisible.Name = "lblGrillePatternDefaultVisible";
      // 
      // lblGrillePatternNoneSelectedValue
      // 
      resources.ApplyResources( this.lblGrillePatternNoneSelectedValue, "lblGrillePatternNoneSelectedValue" );
      this.lblGrillePatternNoneSelectedValue.Name = "lblGrillePatternNoneSelectedValue";
      // 
      // lblGrillePatternName
      // 
      resources.ApplyResources( this.lblGrillePatternName, "lblGrillePatternName" );
      this.lblGrillePatternName.Name = "lblGrillePatternName";
      // 
      // txtGrillePatternName
      // 
      resources.ApplyResources( this.txtGrillePatternName, "txtGrillePatternName" );
      this.txtGrillePatternName.Name = "txtGrillePatternName";
      // 
      // gbxType
      // 
      resources.ApplyResources( this.gbxType, "gbxType" );
      this.gbxType.Controls.Add( this.pnlGrilleTypeExtraFields );
      this.gbxType.Controls.Add( this.pnlGrilleTypeBoneyard );
      this.gbxType.Controls.Add( this.pnlGrilleTypeMain );
      this.gbxType.Name = "gbxType";
      this.gbxType.TabStop = false;
      // 
      // pnlGrilleTypeExtraFields
      // 
      resources.ApplyResources( this.pnlGrilleTypeExtraFields, "pnlGrilleTypeExtraFields" );
      this.pnlGrilleTypeExtraFields.Controls.Add( this.btnGrilleTypeAssignExtraFields );
      this.pnlGrilleTypeExtraFields.Controls.Add( this.lblGrilleTypeExtraFields );
      this.pnlGrilleTypeExtraFields.Name = "pnlGrilleTypeExtraFields";
      // 
      // btnGrilleTypeAssignExtraFields
      // 
      resources.ApplyResources( this.btnGrilleTypeAssignExtraFields, "btnGrilleTypeAssignExtraFields" );
      this.btnGrilleTypeAssignExtraFields.Name = "btnGrilleTypeAssignExtraFields";
      this.btnGrilleTypeAssignExtraFields.UseVisualStyleBackColor = true;
      this.btnGrilleTypeAssignExtraFields.Click += new System.EventHandler( this.btnGrilleTypeAssignExtraFields_Click );
      // 
      // lblGrilleTypeExtraFields
      // 
      resources.ApplyResources( this.lblGrilleTypeExtraFields, "lblGrilleTypeExtraFields" );
      this.lblGrilleTypeExtraFields.Name = "lblGrilleTypeExtraFields";
      // 
      // pnlGrilleTypeBoneyard
      // 
      resources.ApplyResources( this.pnlGrilleTypeBoneyard, "pnlGrilleTypeBoneyard" );
      this.pnlGrilleTypeBoneyard.Controls.Add( this.cboGrilleTypeBoneyardMatchingLevel );
      this.pnlGrilleTypeBoneyard.Controls.Add( this.lblGrilleTypeBoneyardMatching );
      this.pnlGrilleTypeBoneyard.Name = "pnlGrilleTypeBoneyard";
      // 
      // cboGrilleTypeBoneyardMatchingLevel
      // 
      resources.ApplyResources( this.cboGrilleTypeBoneyardMatchingLevel, "cboGrilleTypeBoneyardMatchingLevel" );
      this.cboGrilleTypeBoneyardMatchingLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboGrilleTypeBoneyardMatchingLevel.Items.AddRange( new object[] {
        resources.GetString( "cboGrilleTypeBoneyardMatchingLevel.Items" ),
        resources.GetString( "cboGrilleTypeBoneyardMatchingLevel.Items1" )} );
      this.cboGrilleTypeBoneyardMatchingLevel.Name = "cboGrilleTypeBoneyardMatchingLevel";
      // 
      // lblGrilleTypeBoneyardMatching
      // 
      resources.ApplyResources( this.lblGrilleTypeBoneyardMatching, "lblGrilleTypeBoneyardMatching" );
      this.lblGrilleTypeBoneyardMatching.Name = "lblGrilleTypeBoneyardMatching";
      // 
      // pnlGrilleTypeMain
      // 
      this.pnlGrilleTypeMain.Controls.Add( this.lblGrilleTypeMarketingText );
      this.pnlGrilleTypeMain.Controls.Add( this.txtGrilleTypeMarketingText );
      this.pnlGrilleTypeMain.Controls.Add( this.cboGrilleTypeStopType );
      this.pnlGrilleTypeMain.Controls.Add( this.lblGrilleTypeStopType );
      this.pnlGrilleTypeMain.Controls.Add( this.txtGrilleTypeNoneSelectedValue );
      this.pnlGrilleTypeMain.Controls.Add( this.chkGrilleTypeDefaultVisible );
      this.pnlGrilleTypeMain.Controls.Add( this.lblGrilleTypeDefaultVisible );
      this.pnlGrilleTypeMain.Controls.Add( this.lblGrilleTypeNoneSelectedValue );
      this.pnlGrilleTypeMain.Controls.Add( this.lblGrilleTypeName );
      this.pnlGrilleTypeMain.Controls.Add( this.txtGrilleTypeName );
      resources.ApplyResources( this.pnlGrilleTypeMain, "pnlGrilleTypeMain" );
      this.pnlGrilleTypeMain.Name = "pnlGrilleTypeMain";
      // 
      // lblGrilleTypeMarketingText
      // 
      resources.ApplyResources( this.lblGrilleTypeMarketingText, "lblGrilleTypeMarketingText" );
      this.lblGrilleTypeMarketingText.Name = "lblGrilleTypeMarketingText";
      // 
      // txtGrilleTypeMarketingText
      // 
      resources.ApplyResources( this.txtGrilleTypeMarketingText, "txtGrilleTypeMarketingText" );
      this.txtGrilleTypeMarketingText.Name = "txtGrilleTypeMarketingText";
      // 
      // cboGrilleTypeStopType
      // 
      resources.ApplyResources( this.cboGrilleTypeStopType, "cboGrilleTypeStopType" );
      this.cboGrilleTypeStopType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboGrilleTypeStopType.Name = "cboGrilleTypeStopType";
      // 
      // lblGrilleTypeStopType
      // 
      resources.ApplyResources( this.lblGrilleTypeStopType, "lblGrilleTypeStopType" );
      this.lblGrilleTypeStopType.Name = "lblGrilleTypeStopType";
      // 
      // txtGrilleTypeNoneSelectedValue
      // 
      resources.ApplyResources( this.txtGrilleTypeNoneSelectedValue, "txtGrilleTypeNoneSelectedValue" );
      this.txtGrilleTypeNoneSelectedValue.Name = "txtGrilleTypeNoneSelectedValue";
      // 
      // chkGrilleTypeDefaultVisible
      // 
      resources.ApplyResources( this.chkGrilleTypeDefaultVisible, "chkGrilleTypeDefaultVisible" );
      this.chkGrilleTypeDefaultVisible.Name = "chkGrilleTypeDefaultVisible";
      this.chkGrilleTypeDefaultVisible.UseVisualStyleBackColor = true;
      // 
      // lblGrilleTypeDefaultVisible
      // 
      resources.ApplyResources( this.lblGrilleTypeDefaultVisible, "lblGrilleTypeDefaultVisible" );
      this.lblGrilleTypeDefaultVisible.Name = "lblGrilleTypeDefaultVisible";
      // 
      // lblGrilleTypeNoneSelectedValue
      // 
      resources.ApplyResources( this.lblGrilleTypeNoneSelectedValue, "lblGrilleTypeNoneSelectedValue" );
      this.lblGrilleTypeNoneSelectedValue.Name = "lblGrilleTypeNoneSelectedValue";
      // 
      // lblGrilleTypeName
      // 
      resources.ApplyResources( this.lblGrilleTypeName, "lblGrilleTypeName" );
      this.lblGrilleTypeName.Name = "lblGrilleTypeName";
      // 
      // txtGrilleTypeName
      // 
      resources.ApplyResources( this.txtGrilleTypeName, "txtGrilleTypeName" );
      this.txtGrilleTypeName.Name = "txtGrilleTypeName";
      // 
      // gbxGroup
      // 
      resources.ApplyResources( this.gbxGroup, "gbxGroup" );
      this.gbxGroup.Controls.Add( this.chkGrillesGroupDefaultVisible );
      this.gbxGroup.Controls.Add( this.lblGrillesGroupDefaultVisible );
      this.gbxGroup.Controls.Add( this.lblGrillesGroupDefaultExpanded );
      this.gbxGroup.Controls.Add( this.chkGrillesGroupDefaultExpanded );
      this.gbxGroup.Controls.Add( this.lblGrillesGroupName );
      this.gbxGroup.Controls.Add( this.txtGrillesGroupName );
      this.gbxGroup.Name = "gbxGroup";
      this.gbxGroup.TabStop = false;
      // 
      // chkGrillesGroupDefaultVisible
      // 
      resources.ApplyResources( this.chkGrillesGroupDefaultVisible, "chkGrillesGroupDefaultVisible" );
      this.chkGrillesGroupDefaultVisible.Name = "chkGrillesGroupDefaultVisible";
      this.chkGrillesGroupDefaultVisible.UseVisualStyleBackColor = true;
      // 
      // lblGrillesGroupDefaultVisible
      // 
      resources.ApplyResources( this.lblGrillesGroupDefaultVisible, "lblGrillesGroupDefaultVisible" );
      this.lblGrillesGroupDefaultVisible.Name = "lblGrillesGroupDefaultVisible";
      // 
      // lblGrillesGroupDefaultExpanded
      // 
      resources.ApplyResources( this.lblGrillesGroupDefaultExpanded, "lblGrillesGroupDefaultExpanded" );
      this.lblGrillesGroupDefaultExpanded.Name = "lblGrillesGroupDefaultExpanded";
      // 
      // chkGrillesGroupDefaultExpanded
      // 
      resources.ApplyResources( this.chkGrillesGroupDefaultExpanded, "chkGrillesGroupDefaultExpanded" );
      this.chkGrillesGroupDefaultExpanded.Name = "chkGrillesGroupDefaultExpanded";
      this.chkGrillesGroupDefaultExpanded.UseVisualStyleBackColor = true;
      // 
      // lblGrillesGroupName
      // 
      resources.ApplyResources( this.lblGrillesGroupName, "lblGrillesGroupName" );
      this.lblGrillesGroupName.Name = "lblGrillesGroupName";
      // 
      // txtGrillesGroupName
      // 
      resources.ApplyResources( this.txtGrillesGroupName, "txtGrillesGroupName" );
      this.txtGrillesGroupName.Name = "txtGrillesGroupName";
      // 
      // pnlButtons
      // 
      resources.ApplyResources( this.pnlButtons, "pnlButtons" );
      this.pnlButtons.Controls.Add( this.btnCancel );
      this.pnlButtons.Controls.Add( this.btnSave );
      this.pnlButtons.Name = "pnlButtons";
      // 
      // btnCancel
      // 
      resources.ApplyResources( this.btnCancel, "btnCancel" );
      this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.UseVisualStyleBackColor = true;
      this.btnCancel.Click += new System.EventHandler( this.btnCancel_Click );
      // 
      // btnSave
      // 
      resources.ApplyResources( this.btnSave, "btnSave" );
      this.btnSave.Name = "btnSave";
      this.btnSave.UseVisualStyleBackColor = true;
      this.btnSave.Click += new System.EventHandler( this.btnSave_Click );
      // 
      // frmGrilleGeneral
      // 
      resources.ApplyResources( this, "$this" );
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add( this.pnlButtons );
      this.Controls.Add( this.pnlMain );
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "frmGrilleGeneral";
      this.pnlMain.ResumeLayout( false );
      this.gbxPattern.ResumeLayout( false );
      this.gbxPattern.PerformLayout();
      this.pnlGrillePatternExtraFields.ResumeLayout( false );
      this.pnlGrillePatternExtraFields.PerformLayout();
      this.pnlGrillePatternBoneyard.ResumeLayout( false );
      this.pnlGrillePatternBoneyard.PerformLayout();
      this.pnlGrillPatternMain.ResumeLayout( false );
      this.pnlGrillPatternMain.PerformLayout();
      this.gbxType.ResumeLayout( false );
      this.gbxType.PerformLayout();
      this.pnlGrilleTypeExtraFields.ResumeLayout( false );
      this.pnlGrilleTypeExtraFields.PerformLayout();
      this.pnlGrilleTypeBoneyard.ResumeLayout( false );
      this.pnlGrilleTypeBoneyard.PerformLayout();
      this.pnlGrilleTypeMain.ResumeLayout( false );
      this.pnlGrilleTypeMain.PerformLayout();
      this.gbxGroup.ResumeLayout( false );
      this.gbxGroup.PerformLayout();
      this.pnlButtons.ResumeLayout( false );
      this.pnlButtons.PerformLayout();
      this.ResumeLayout( false );
      this.PerformLayout();
    }

    private System.Windows.Forms.Panel pnlMain;
    private System.Windows.Forms.GroupBox gbxPattern;
    private System.Windows.Forms.Panel pnlGrillePatternExtraFields;
    private System.Windows.Forms.Button btnGrillePatternAssignExtraFields;
    private System.Windows.Forms.Label lblGrillePatternExtraFields;
    private System.Windows.Forms.Panel pnlGrillePatternBoneyard;
    private System.Windows.Forms.ComboBox cboGrillePatternBoneyardMatchingLevel;
    private System.Windows.Forms.Label lblGrillePatternBoneyardMatching;
    private System.Windows.Forms.Panel pnlGrillPatternMain;
    private System.Windows.Forms.ComboBox cboGrillePatternStopType;
    private System.Windows.Forms.Label lblGrillePatternStopType;
    private System.Windows.Forms.TextBox txtGrillePatternNoneSelectedValue;
    private System.Windows.Forms.CheckBox chkGrillePatternDefaultVisible;
    private System.Windows.Forms.Label lblGrillePatternDefaultVisible;
    private System.Windows.Forms.Label lblGrillePatternNoneSelectedValue;
    private System.Windows.Forms.Label lblGrillePatternName;
    private System.Windows.Forms.TextBox txtGrillePatternName;
    private System.Windows.Forms.GroupBox gbxType;
    private System.Windows.Forms.Panel pnlGrilleTypeExtraFields;
    private System.Windows.Forms.Button btnGrilleTypeAssignExtraFields;
    private System.Windows.Forms.Label lblGrilleTypeExtraFields;
    private System.Windows.Forms.Panel pnlGrilleTypeBoneyard;
    private System.Windows.Forms.ComboBox cboGrilleTypeBoneyardMatchingLevel;
    private System.Windows.Forms.Label lblGrilleTypeBoneyardMatching;
    private System.Windows.Forms.Panel pnlGrilleTypeMain;
    private System.Windows.Forms.ComboBox cboGrilleTypeStopType;
    private System.Windows.Forms.Label lblGrilleTypeStopType;
    private System.Windows.Forms.TextBox txtGrilleTypeNoneSelectedValue;
    private System.Windows.Forms.CheckBox chkGrilleTypeDefaultVisible;
    private System.Windows.Forms.Label lblGrilleTypeDefaultVisible;
    private System.Windows.Forms.Label lblGrilleTypeNoneSelectedValue;
    private System.Windows.Forms.Label lblGrilleTypeName;
    private System.Windows.Forms.TextBox txtGrilleTypeName;
    private System.Windows.Forms.GroupBox gbxGroup;
    private System.Windows.Forms.CheckBox chkGrillesGroupDefaultVisible;
    private System.Windows.Forms.Label lblGrillesGroupDefaultVisible;
    private System.Windows.Forms.Label lblGrillesGroupDefaultExpanded;
    private System.Windows.Forms.CheckBox chkGrillesGroupDefaultExpanded;
    private System.Windows.Forms.Label lblGrillesGroupName;
    private System.Windows.Forms.TextBox txtGrillesGroupName;
    private System.Windows.Forms.Panel pnlButtons;
    private System.Windows.Forms.Button btnCancel;
    private System.Windows.Forms.Button btnSave;
    private System.Windows.Forms.Label lblGrillePatternMarketingText;
    private System.Windows.Forms.TextBox txtGrillePatternMarketingText;
    private System.Windows.Forms.Label lblGrilleTypeMarketingText;
    private System.Windows.Forms.TextBox txtGrilleTypeMarketingText;
  }
}
