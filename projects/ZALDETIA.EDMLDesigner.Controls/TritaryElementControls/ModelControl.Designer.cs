namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    partial class ModelControl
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ModelControl));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainer4 = new System.Windows.Forms.SplitContainer();
            this.oPropertyList = new PropertyListControl();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.btnEditProperty = new System.Windows.Forms.ToolStripButton();
            this.toolStripDropDownButton3 = new System.Windows.Forms.ToolStripDropDownButton();
            this.btnImportProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.exportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.label3 = new System.Windows.Forms.Label();
            this.splitContainer5 = new System.Windows.Forms.SplitContainer();
            this.oAnchorPointList = new ConnectionPointListControl();
            this.toolStrip3 = new System.Windows.Forms.ToolStrip();
            this.btnAddAnchorPoint = new System.Windows.Forms.ToolStripButton();
            this.btnEditAnchorPoint = new System.Windows.Forms.ToolStripButton();
            this.btnRemoveAnchorPoint = new System.Windows.Forms.ToolStripButton();
            this.label4 = new System.Windows.Forms.Label();
            this.oConnectionPointList = new ConnectionPointListControl();
            this.toolStrip4 = new System.Windows.Forms.ToolStrip();
            this.btnAddConnectionPoint = new System.Windows.Forms.ToolStripButton();
            this.btnEditConnectionPoint = new System.Windows.Forms.ToolStripButton();
            this.btnRemoveConnectionPoint = new System.Windows.Forms.ToolStripButton();
            this.label5 = new System.Windows.Forms.Label();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.pnlLoading = new System.Windows.Forms.Panel();
            this.pbLoadingImage = new System.Windows.Forms.PictureBox();
            this.lblLoadingMessage = new System.Windows.Forms.Label();
            this.oComponentRenderer = new ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl();
            this.lbComponents = new System.Windows.Forms.ListBox();
            this.toolStrip2 = new System.Windows.Forms.ToolStrip();
            this.btnRemoveComponent = new System.Windows.Forms.ToolStripButton();
            this.btnEditComponentDetails = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripDropDownButton1 = new System.Windows.Forms.ToolStripDropDownButton();
            this.lineToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnAddSPEPLine = new System.Windows.Forms.ToolStripMenuItem();
            this.btnAddSPALLine = new System.Windows.Forms.ToolStripMenuItem();
            this.btnAddLPALLine = new System.Windows.Forms.ToolStripMenuItem();
            this.radiusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnAddCPRSAEARadiusLine = new System.Windows.Forms.ToolStripMenuItem();
            this.btnAddSPREPRadiusComponent = new System.Windows.Forms.ToolStripMenuItem();
            this.btnAddLPREPRadiusComponent = new System.Windows.Forms.ToolStripMenuItem();
            this.label6 = new System.Windows.Forms.Label();
            this.scMain = new System.Windows.Forms.SplitContainer();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.pnlDefaultFamilyType = new System.Windows.Forms.Panel();
            this.tbxDefaultFamilyType = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cbxFamilyModel = new System.Windows.Forms.CheckBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.tbxInheritedType = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tbxID = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.bwCompileModel = new System.ComponentModel.BackgroundWorker();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer4)).BeginInit();
            this.splitContainer4.Panel1.SuspendLayout();
            this.splitContainer4.Panel2.SuspendLayout();
            this.splitContainer4.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer5)).BeginInit();
            this.splitContainer5.Panel1.SuspendLayout();
            this.splitContainer5.Panel2.SuspendLayout();
            this.splitContainer5.SuspendLayout();
            this.toolStrip3.SuspendLayout();
            this.toolStrip4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).BeginInit();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.pnlLoading.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLoadingImage)).BeginInit();
            this.toolStrip2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.scMain)).BeginInit();
            this.scMain.Panel1.SuspendLayout();
            this.scMain.Panel2.SuspendLayout();
            this.scMain.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel4.SuspendLayout();
            this.pnlDefaultFamilyType.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.splitContainer4);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            this.splitContainer1.Panel2.Controls.Add(this.toolStrip2);
            this.splitContainer1.Panel2.Controls.Add(this.label6);
            // 
            // splitContainer4
            // 
            this.splitContainer4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.splitContainer4, "splitContainer4");
            this.splitContainer4.Name = "splitContainer4";
            // 
            // splitContainer4.Panel1
            // 
            this.splitContainer4.Panel1.Controls.Add(this.oPropertyList);
            this.splitContainer4.Panel1.Controls.Add(this.toolStrip1);
            this.splitContainer4.Panel1.Controls.Add(this.label3);
            // 
            // splitContainer4.Panel2
            // 
            this.splitContainer4.Panel2.Controls.Add(this.splitContainer5);
            // 
            // oPropertyList
            // 
            this.oPropertyList.AllowMultiSelect = false;
            resources.ApplyResources(this.oPropertyList, "oPropertyList");
            this.oPropertyList.Name = "oPropertyList";
            this.oPropertyList.PropertyValueChanged += new PropertyListControl.PropertyValueChangedHandler(this.oPropertyList_PropertyValueChanged);
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnEditProperty,
            this.toolStripDropDownButton3});
            resources.ApplyResources(this.toolStrip1, "toolStrip1");
            this.toolStrip1.Name = "toolStrip1";
            // 
            // btnEditProperty
            // 
            this.btnEditProperty.Image = global::EDMLDesigner.Controls.Properties.Resources.XPEdit;
            resources.ApplyResources(this.btnEditProperty, "btnEditProperty");
            this.btnEditProperty.Name = "btnEditProperty";
            this.btnEditProperty.Click += new System.EventHandler(this.btnEditProperty_Click);
            // 
            // toolStripDropDownButton3
            // 
            this.toolStripDropDownButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolStripDropDownButton3.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnImportProperties,
            this.exportToolStripMenuItem});
            resources.ApplyResources(this.toolStripDropDownButton3, "toolStripDropDownButton3");
            this.toolStripDropDownButton3.Name = "toolStripDropDownButton3";
            // 
            // btnImportProperties
            // 
            this.btnImportProperties.Name = "btnImportProperties";
            resources.ApplyResources(this.btnImportProperties, "btnImportProperties");
            this.btnImportProperties.Click += new System.EventHandler(this.btnImportProperties_Click);
            // 
            // exportToolStripMenuItem
            // 
            this.exportToolStripMenuItem.Name = "exportToolStripMenuItem";
            resources.ApplyResources(this.exportToolStripMenuItem, "exportToolStripMenuItem");
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // splitContainer5
            // 
            this.splitContainer5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.splitContainer5, "splitContainer5");
            this.splitContainer5.Name = "splitContainer5";
            // 
            // splitContainer5.Panel1
            // 
            this.splitContainer5.Panel1.Controls.Add(this.oAnchorPointList);
            this.splitContainer5.Panel1.Controls.Add(this.toolStrip3);
            this.splitContainer5.Panel1.Controls.Add(this.label4);
            this.splitContainer5.Panel1Collapsed = true;
            // 
            // splitContainer5.Panel2
            // 
            this.splitContainer5.Panel2.Controls.Add(this.oConnectionPointList);
            this.splitContainer5.Panel2.Controls.Add(this.toolStrip4);
            this.splitContainer5.Panel2.Controls.Add(this.label5);
            // 
            // oAnchorPointList
            // 
            this.oAnchorPointList.AllowMultiSelect = false;
            resources.ApplyResources(this.oAnchorPointList, "oAnchorPointList");
            this.oAnchorPointList.Name = "oAnchorPointList";
            // 
            // toolStrip3
            // 
            this.toolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip3.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAddAnchorPoint,
            this.btnEditAnchorPoint,
            this.btnRemoveAnchorPoint});
            resources.ApplyResources(this.toolStrip3, "toolStrip3");
            this.toolStrip3.Name = "toolStrip3";
            // 
            // btnAddAnchorPoint
            // 
            this.btnAddAnchorPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.btnAddAnchorPoint, "btnAddAnchorPoint");
            this.btnAddAnchorPoint.Name = "btnAddAnchorPoint";
            this.btnAddAnchorPoint.Click += new System.EventHandler(this.btnAddAnchorPoint_Click);
            // 
            // btnEditAnchorPoint
            // 
            this.btnEditAnchorPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.btnEditAnchorPoint, "btnEditAnchorPoint");
            this.btnEditAnchorPoint.Name = "btnEditAnchorPoint";
            this.btnEditAnchorPoint.Click += new System.EventHandler(this.btnEditAnchorPoint_Click);
            // 
            // btnRemoveAnchorPoint
            // 
            this.btnRemoveAnchorPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.btnRemoveAnchorPoint, "btnRemoveAnchorPoint");
            this.btnRemoveAnchorPoint.Name = "btnRemoveAnchorPoint";
            this.btnRemoveAnchorPoint.Click += new System.EventHandler(this.btnRemoveAnchorPoint_Click);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // oConnectionPointList
            // 
            this.oConnectionPointList.AllowMultiSelect = false;
            resources.ApplyResources(this.oConnectionPointList, "oConnectionPointList");
            this.oConnectionPointList.Name = "oConnectionPointList";
            this.oConnectionPointList.SelectionChanged += new System.EventHandler(this.oConnectionPointList_SelectionChanged);
            // 
            // toolStrip4
            // 
            this.toolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip4.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAddConnectionPoint,
            this.btnEditConnectionPoint,
            this.btnRemoveConnectionPoint});
            resources.ApplyResources(this.toolStrip4, "toolStrip4");
            this.toolStrip4.Name = "toolStrip4";
            // 
            // btnAddConnectionPoint
            // 
            this.btnAddConnectionPoint.Image = global::EDMLDesigner.Controls.Properties.Resources.XPNew;
            resources.ApplyResources(this.btnAddConnectionPoint, "btnAddConnectionPoint");
            this.btnAddConnectionPoint.Name = "btnAddConnectionPoint";
            this.btnAddConnectionPoint.Click += new System.EventHandler(this.btnAddConnectionPoint_Click);
            // 
            // btnEditConnectionPoint
            // 
            this.btnEditConnectionPoint.Image = global::EDMLDesigner.Controls.Properties.Resources.XPEdit;
            resources.ApplyResources(this.btnEditConnectionPoint, "btnEditConnectionPoint");
            this.btnEditConnectionPoint.Name = "btnEditConnectionPoint";
            this.btnEditConnectionPoint.Click += new System.EventHandler(this.btnEditConnectionPoint_Click);
            this.btnEditConnectionPoint.EnabledChanged += new System.EventHandler(this.btnEditConnectionPoint_EnabledChanged);
            // 
            // btnRemoveConnectionPoint
            // 
            this.btnRemoveConnectionPoint.Image = global::EDMLDesigner.Controls.Properties.Resources.XPDelete;
            resources.ApplyResources(this.btnRemoveConnectionPoint, "btnRemoveConnectionPoint");
            this.btnRemoveConnectionPoint.Name = "btnRemoveConnectionPoint";
            this.btnRemoveConnectionPoint.Click += new System.EventHandler(this.btnRemoveConnectionPoint_Click);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // splitContainer2
            // 
            resources.ApplyResources(this.splitContainer2, "splitContainer2");
            this.splitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.splitContainer2.Name = "splitContainer2";
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.pnlLoading);
            this.splitContainer2.Panel1.Controls.Add(this.oComponentRenderer);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.lbComponents);
            this.splitContainer2.Panel2Collapsed = true;
            // 
            // pnlLoading
            // 
            this.pnlLoading.Controls.Add(this.pbLoadingImage);
            this.pnlLoading.Controls.Add(this.lblLoadingMessage);
            resources.ApplyResources(this.pnlLoading, "pnlLoading");
            this.pnlLoading.Name = "pnlLoading";
            // 
            // pbLoadingImage
            // 
            resources.ApplyResources(this.pbLoadingImage, "pbLoadingImage");
            this.pbLoadingImage.Name = "pbLoadingImage";
            this.pbLoadingImage.TabStop = false;
            // 
            // lblLoadingMessage
            // 
            resources.ApplyResources(this.lblLoadingMessage, "lblLoadingMessage");
            this.lblLoadingMessage.Name = "lblLoadingMessage";
            // 
            // oComponentRenderer
            // 
            this.oComponentRenderer.AutoFocus = true;
            this.oComponentRenderer.AutoFocusMargin = 2F;
            this.oComponentRenderer.BackColor = System.Drawing.Color.FromArgb(64, 64, 64);
            resources.ApplyResources(this.oComponentRenderer, "oComponentRenderer");
            this.oComponentRenderer.LastClickedPoint = ((System.Drawing.PointF)(resources.GetObject("oComponentRenderer.LastClickedPoint")));
            this.oComponentRenderer.Name = "oComponentRenderer";
            this.oComponentRenderer.RedrawInterval = 25;
            this.oComponentRenderer.ShowGuide = false;
            this.oComponentRenderer.ZoomFactor = 1F;
            this.oComponentRenderer.EditComponentClicked += new ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl.EditComponentClickedHandler(this.oComponentRenderer_EditComponentClicked);
            this.oComponentRenderer.RemoveComponentClicked += new System.EventHandler(this.oComponentRenderer_RemoveComponentClicked);
            this.oComponentRenderer.SelectionChanged += new ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl.SelectionChangedHandler(this.oComponentRenderer_SelectionChanged);
            this.oComponentRenderer.DrawRegionClicked += new ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl.DrawRegionClickedHandler(this.oComponentRenderer_DrawRegionClicked);
            this.oComponentRenderer.PointMoved += new System.EventHandler<ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.PointMovedEventArgs>(this.oComponentRenderer_PointMoved);
            // 
            // lbComponents
            // 
            this.lbComponents.DisplayMember = "ID";
            resources.ApplyResources(this.lbComponents, "lbComponents");
            this.lbComponents.FormattingEnabled = true;
            this.lbComponents.Name = "lbComponents";
            this.lbComponents.SelectedValueChanged += new System.EventHandler(this.oComponentList_SelectionChanged);
            // 
            // toolStrip2
            // 
            this.toolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnRemoveComponent,
            this.btnEditComponentDetails,
            this.toolStripDropDownButton1});
            resources.ApplyResources(this.toolStrip2, "toolStrip2");
            this.toolStrip2.Name = "toolStrip2";
            // 
            // btnRemoveComponent
            // 
            this.btnRemoveComponent.Image = global::EDMLDesigner.Controls.Properties.Resources.XPDelete;
            resources.ApplyResources(this.btnRemoveComponent, "btnRemoveComponent");
            this.btnRemoveComponent.Name = "btnRemoveComponent";
            this.btnRemoveComponent.Click += new System.EventHandler(this.btnRemoveComponent_Click);
            // 
            // btnEditComponentDetails
            // 
            this.btnEditComponentDetails.Image = global::EDMLDesigner.Controls.Properties.Resources.XPEdit;
            this.btnEditComponentDetails.Name = "btnEditComponentDetails";
            resources.ApplyResources(this.btnEditComponentDetails, "btnEditComponentDetails");
            this.btnEditComponentDetails.Click += new System.EventHandler(this.btnEditComponentDetails_Click);
            // 
            // toolStripDropDownButton1
            // 
            this.toolStripDropDownButton1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lineToolStripMenuItem,
            this.radiusToolStripMenuItem});
            this.toolStripDropDownButton1.Image = global::EDMLDesigner.Controls.Properties.Resources.XPNew;
            resources.ApplyResources(this.toolStripDropDownButton1, "toolStripDropDownButton1");
            this.toolStripDropDownButton1.Name = "toolStripDropDownButton1";
            // 
            // lineToolStripMenuItem
            // 
            this.lineToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAddSPEPLine,
            this.btnAddSPALLine,
            this.btnAddLPALLine});
            this.lineToolStripMenuItem.Name = "lineToolStripMenuItem";
            resources.ApplyResources(this.lineToolStripMenuItem, "lineToolStripMenuItem");
            // 
            // btnAddSPEPLine
            // 
            this.btnAddSPEPLine.Name = "btnAddSPEPLine";
            resources.ApplyResources(this.btnAddSPEPLine, "btnAddSPEPLine");
            this.btnAddSPEPLine.Click += new System.EventHandler(this.btnAddSPEPLine_Click);
            // 
            // btnAddSPALLine
            // 
            this.btnAddSPALLine.Name = "btnAddSPALLine";
            resources.ApplyResources(this.btnAddSPALLine, "btnAddSPALLine");
            this.btnAddSPALLine.Click += new System.EventHandler(this.btnAddSPALLine_Click);
            // 
            // btnAddLPALLine
            // 
            this.btnAddLPALLine.Name = "btnAddLPALLine";
            resources.ApplyResources(this.btnAddLPALLine, "btnAddLPALLine");
            this.btnAddLPALLine.Click += new System.EventHandler(this.btnAddLPALLine_Click);
            // 
            // radiusToolStripMenuItem
            // 
            this.radiusToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAddCPRSAEARadiusLine,
            this.btnAddSPREPRadiusComponent,
            this.btnAddLPREPRadiusComponent});
            this.radiusToolStripMenuItem.Name = "radiusToolStripMenuItem";
            resources.ApplyResources(this.radiusToolStripMenuItem, "radiusToolStripMenuItem");
            // 
            // btnAddCPRSAEARadiusLine
            // 
            this.btnAddCPRSAEARadiusLine.Name = "btnAddCPRSAEARadiusLine";
            resources.ApplyResources(this.btnAddCPRSAEARadiusLine, "btnAddCPRSAEARadiusLine");
            this.btnAddCPRSAEARadiusLine.Click += new System.EventHandler(this.btnAddCPRSAEARadiusLine_Click);
            // 
            // btnAddSPREPRadiusComponent
            // 
            this.btnAddSPREPRadiusComponent.Name = "btnAddSPREPRadiusComponent";
            resources.ApplyResources(this.btnAddSPREPRadiusComponent, "btnAddSPREPRadiusComponent");
            this.btnAddSPREPRadiusComponent.Click += new System.EventHandler(this.btnAddSPREPRadiusComponent_Click);
            // 
            // btnAddLPREPRadiusComponent
            // 
            this.btnAddLPREPRadiusComponent.Name = "btnAddLPREPRadiusComponent";
            resources.ApplyResources(this.btnAddLPREPRadiusComponent, "btnAddLPREPRadiusComponent");
            this.btnAddLPREPRadiusComponent.Click += new System.EventHandler(this.btnAddLPREPRadiusComponent_Click);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // scMain
            // 
            resources.ApplyResources(this.scMain, "scMain");
            this.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.scMain.Name = "scMain";
            // 
            // scMain.Panel1
            // 
            this.scMain.Panel1.Controls.Add(this.panel3);
            this.scMain.Panel1.Controls.Add(this.panel2);
            this.scMain.Panel1.Controls.Add(this.panel1);
            // 
            // scMain.Panel2
            // 
            this.scMain.Panel2.Controls.Add(this.splitContainer1);
            // 
            // panel3
            // 
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Controls.Add(this.panel4);
            this.panel3.Name = "panel3";
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.pnlDefaultFamilyType);
            this.panel4.Controls.Add(this.cbxFamilyModel);
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Name = "panel4";
            // 
            // pnlDefaultFamilyType
            // 
            resources.ApplyResources(this.pnlDefaultFamilyType, "pnlDefaultFamilyType");
            this.pnlDefaultFamilyType.Controls.Add(this.tbxDefaultFamilyType);
            this.pnlDefaultFamilyType.Controls.Add(this.label7);
            this.pnlDefaultFamilyType.Name = "pnlDefaultFamilyType";
            // 
            // tbxDefaultFamilyType
            // 
            resources.ApplyResources(this.tbxDefaultFamilyType, "tbxDefaultFamilyType");
            this.tbxDefaultFamilyType.Name = "tbxDefaultFamilyType";
            this.tbxDefaultFamilyType.Validated += new System.EventHandler(this.tbxDefaultFamilyType_Validated);
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // cbxFamilyModel
            // 
            resources.ApplyResources(this.cbxFamilyModel, "cbxFamilyModel");
            this.cbxFamilyModel.Name = "cbxFamilyModel";
            this.cbxFamilyModel.UseVisualStyleBackColor = true;
            this.cbxFamilyModel.CheckedChanged += new System.EventHandler(this.cbxFamilyModel_CheckedChanged);
            // 
            // panel2
            // 
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Controls.Add(this.tbxInheritedType);
            this.panel2.Controls.Add(this.label2);
            this.panel2.Name = "panel2";
            // 
            // tbxInheritedType
            // 
            resources.ApplyResources(this.tbxInheritedType, "tbxInheritedType");
            this.tbxInheritedType.Name = "tbxInheritedType";
            this.tbxInheritedType.Validated += new System.EventHandler(this.tbxInheritedType_Validated);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Controls.Add(this.tbxID);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Name = "panel1";
            // 
            // tbxID
            // 
            resources.ApplyResources(this.tbxID, "tbxID");
            this.tbxID.Name = "tbxID";
            this.tbxID.Validating += new System.ComponentModel.CancelEventHandler(this.tbxID_Validating);
            this.tbxID.Validated += new System.EventHandler(this.tbxID_Validated);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // bwCompileModel
            // 
            this.bwCompileModel.WorkerSupportsCancellation = true;
            this.bwCompileModel.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bwCompileModel_DoWork);
            this.bwCompileModel.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bwCompileModel_RunWorkerCompleted);
            // 
            // ModelControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.scMain);
            this.Name = "ModelControl";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.splitContainer4.Panel1.ResumeLayout(false);
            this.splitContainer4.Panel1.PerformLayout();
            this.splitContainer4.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer4)).EndInit();
            this.splitContainer4.ResumeLayout(false);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.splitContainer5.Panel1.ResumeLayout(false);
            this.splitContainer5.Panel1.PerformLayout();
            this.splitContainer5.Panel2.ResumeLayout(false);
            this.splitContainer5.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer5)).EndInit();
            this.splitContainer5.ResumeLayout(false);
            this.toolStrip3.ResumeLayout(false);
            this.toolStrip3.PerformLayout();
            this.toolStrip4.ResumeLayout(false);
            this.toolStrip4.PerformLayout();
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).EndInit();
            this.splitContainer2.ResumeLayout(false);
            this.pnlLoading.ResumeLayout(false);
            this.pnlLoading.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLoadingImage)).EndInit();
            this.toolStrip2.ResumeLayout(false);
            this.toolStrip2.PerformLayout();
            this.scMain.Panel1.ResumeLayout(false);
            this.scMain.Panel1.PerformLayout();
            this.scMain.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.scMain)).EndInit();
            this.scMain.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.pnlDefaultFamilyType.ResumeLayout(false);
            this.pnlDefaultFamilyType.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer1;
        private PropertyListControl oPropertyList;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton btnEditProperty;
        private System.Windows.Forms.ToolStrip toolStrip2;
        private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton1;
        private System.Windows.Forms.ToolStripButton btnRemoveComponent;
        private ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl oComponentRenderer;
        private System.Windows.Forms.ToolStripMenuItem lineToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem btnAddSPEPLine;
        private System.Windows.Forms.ToolStripMenuItem btnAddSPALLine;
        private System.Windows.Forms.ToolStripMenuItem radiusToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem btnAddCPRSAEARadiusLine;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.SplitContainer scMain;
        private System.Windows.Forms.TextBox tbxID;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ToolStripMenuItem btnAddLPALLine;
        private System.Windows.Forms.SplitContainer splitContainer4;
        private System.Windows.Forms.ToolStrip toolStrip3;
        private System.Windows.Forms.ToolStripButton btnAddAnchorPoint;
        private System.Windows.Forms.ToolStripButton btnEditAnchorPoint;
        private System.Windows.Forms.ToolStripButton btnRemoveAnchorPoint;
        private ConnectionPointListControl oAnchorPointList;
        private System.Windows.Forms.SplitContainer splitContainer5;
        private System.Windows.Forms.ToolStrip toolStrip4;
        private System.Windows.Forms.ToolStripButton btnAddConnectionPoint;
        private System.Windows.Forms.ToolStripButton btnEditConnectionPoint;
        private System.Windows.Forms.ToolStripButton btnRemoveConnectionPoint;
        private ConnectionPointListControl oConnectionPointList;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.TextBox tbxInheritedType;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton3;
        private System.Windows.Forms.ToolStripMenuItem btnImportProperties;
        private System.Windows.Forms.ToolStripMenuItem exportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem btnAddSPREPRadiusComponent;
        private System.Windows.Forms.ToolStripMenuItem btnAddLPREPRadiusComponent;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel pnlDefaultFamilyType;
        private System.Windows.Forms.TextBox tbxDefaultFamilyType;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.CheckBox cbxFamilyModel;
        private System.Windows.Forms.ToolStripMenuItem btnEditComponentDetails;
        private System.Windows.Forms.ListBox lbComponents;
        private System.Windows.Forms.Panel panel4;
        private System.ComponentModel.BackgroundWorker bwCompileModel;
        private System.Windows.Forms.PictureBox pbLoadingImage;
        private System.Windows.Forms.Panel pnlLoading;
        private System.Windows.Forms.Label lblLoadingMessage;
    }
}
