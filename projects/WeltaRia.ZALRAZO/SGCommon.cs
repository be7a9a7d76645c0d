/*
 * A Windows Forms user control that shows a summary of the configuration held in oSG in a property
 * grid and writes a few edits back to it. Initialize takes the shared model, renderer and data
 * access objects from SGHelper, picks display units, then calls Reload, which clears the grid and
 * rebuilds the Configuration, Glass, Cluster, Caming, box, Spacer and Backer categories. Edits to
 * unit type, status, total thickness and design name go through OnPropChanged into the model; unit
 * type and thickness edits also raise ConfChanged, and thickness edits reload the grid. A Part
 * Number button opens a selection dialog, raises PartNumberChanged and reloads. UpdatePartNumber
 * and UpdateConfigurationStatuses let outside code patch rows in place.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using WeltaRia;
using TormeVex;

using ZALDETIA.Controls.PropControl;

namespace WeltaRia.ZALRAZO
{
    public class SGCommon : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Grid that holds every category and row; Reload clears and refills it, and the three
        /// handlers wired in InitializeComponent react to its events.
        /// </summary>
        private ZALDETIA.Controls.PropControl.PropControl propControl1;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panel1;
        /// <summary>
        /// Shared configuration model, bound in Initialize; every displayed value is read from it
        /// and grid edits are written back to it.
        /// </summary>
        private WeltaRia.AStainedGlass oSG;
        private ZALDETIA.Controls.RenderControl.RenderControl oRD;
        private System.Windows.Forms.ImageList imageList1;
        /// <summary>
        /// Used here only to check DebugMode before showing an error in UpdatePartNumber; the part
        /// dialog reads SGHelper.oDA directly.
        /// </summary>
        private WeltaRia.Data.IDataAccess oDA;
        /// <summary>
        /// Set when the user picks Other for Total Thickness. While it is true, Reload blanks the
        /// thickness combo and adds an editable Other row. It is cleared once a thickness value is
        /// stored.
        /// </summary>
        private bool bAddEditTotalThickness;

        /// <summary>
        /// Configuration Status row, created on the first Reload and reused by later ones, so
        /// options that UpdateConfigurationStatuses adds or removes survive a rebuild. It is null
        /// until Reload has run, and until then UpdateConfigurationStatuses does nothing.
        /// </summary>
        private PropAttributeItem m_oPAIConfStatus;

        /// <summary>
        /// Display units chosen in Initialize for each part type and passed to SGHelper.Text when
        /// lengths and areas are formatted.
        /// </summary>
        public SGHelper.Unit eBackerLengthUnit;
        public SGHelper.Unit eBackerAreaUnit;
        public SGHelper.Unit eSpacerLengthUnit;
        public SGHelper.Unit eSpacerAreaUnit;
        public SGHelper.Unit eChannelLengthUnit;
        public SGHelper.Unit eChannelAreaUnit;
        public SGHelper.Unit eCamingLengthUnit;
        public SGHelper.Unit eGlassLengthUnit;
        public SGHelper.Unit eGlassAreaUnit;

        /// <summary>
        /// UpdateStatus is invoked without a null check in Reload and OnButtonClick, so a handler
        /// must be attached before either runs.
        /// </summary>
        public delegate void OnUpdateStatus(string status);
        public event OnUpdateStatus UpdateStatus;
        /// <summary>
        /// Raised after a part is confirmed in the selection dialog, with the layer name stored in
        /// the row's Values[0]; it is invoked without a null check.
        /// </summary>
        public delegate void OnPartNumberChanged(string sLayerName, SGPiece oSelectedPiece);
        public event OnPartNumberChanged PartNumberChanged;
        /// <summary>
        /// Raised after unit type or total thickness edits; each call site checks it for null
        /// first.
        /// </summary>
        public delegate void OnConfChanged();
        public event OnConfChanged ConfChanged;

        public SGCommon()
        {
            // Builds the child controls and attaches OnPropChanged, OnButtonClick and
            // OnPropSelected to the grid. oSG and the other model fields stay null until
            // Initialize runs.
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only when called from Dispose(); the finalizer path
            // skips managed cleanup.
            if (disposing)
                if (components != null) components.Dispose();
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SGCommon));
            this.propControl1 = new ZALDETIA.Controls.PropControl.PropControl();
            this.panel1 = new System.Windows.Forms.Panel();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // propControl1
            // 
            this.propControl1.AutoAdvanceToAnyProperty = false;
            this.propControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            resources.ApplyResources(this.propControl1, "propControl1");
            this.propControl1.EnableAutoAdvance = false;
            this.propControl1.GoToNextControlOnEnter = true;
            this.propControl1.HelpDisabled = false;
            this.propControl1.HideSelection = true;
            this.propControl1.Name = "propControl1";
            this.propControl1.SelectedID = new System.Guid("00000000-0000-0000-0000-000000000000");
            this.propControl1.PropertyChanged += new ZALDETIA.Controls.PropControl.PropControl.OnPropertyChangeHandler(this.OnPropChanged);
            this.propControl1.ButtonClick += new ZALDETIA.Controls.PropControl.PropControl.OnPropControlButtonClick(this.OnButtonClick);
            this.propControl1.PropertySelected += new ZALDETIA.Controls.PropControl.PropControl.OnPropertyChangeHandler(this.OnPropSelected);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.propControl1);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            this.imageList1.Images.SetKeyName(1, "");
            this.imageList1.Images.SetKeyName(2, "");
            this.imageList1.Images.SetKeyName(3, "");
            this.imageList1.Images.SetKeyName(4, "");
            this.imageList1.Images.SetKeyName(5, "");
            this.imageList1.Images.SetKeyName(6, "");
            this.imageList1.Images.SetKeyName(7, "");
            this.imageList1.Images.SetKeyName(8, "");
            this.imageList1.Images.SetKeyName(9, "");
            this.imageList1.Images.SetKeyName(10, "");
            this.imageList1.Images.SetKeyName(11, "");
            // 
            // SGCommon
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Name = "SGCommon";
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Must run before Reload. It binds oSG, oRD and oDA from SGHelper, leaves Other thickness
        /// mode, and asks SGHelper.GetDisplayUnit for each part type's unit, passing Inch or SqIn
        /// as the second argument, before it builds the grid.
        /// </summary>
        public void Initialize()
        {
            oSG = SGHelper.oSG;
            oRD = SGHelper.oRD;
            oDA = SGHelper.oDA;
            bAddEditTotalThickness = false;

            eBackerLengthUnit = SGHelper.GetDisplayUnit(oSG.Backer, SGHelper.Unit.Inch);
            eBackerAreaUnit = SGHelper.GetDisplayUnit(oSG.Backer, SGHelper.Unit.SqIn);
            eSpacerLengthUnit = SGHelper.GetDisplayUnit(oSG.Spacer, SGHelper.Unit.Inch);
            eSpacerAreaUnit = SGHelper.GetDisplayUnit(oSG.Spacer, SGHelper.Unit.SqIn);
            eChannelLengthUnit = SGHelper.GetDisplayUnit(oSG.Box, SGHelper.Unit.Inch);
            eChannelAreaUnit = SGHelper.GetDisplayUnit(oSG.Box, SGHelper.Unit.SqIn);
            eCamingLengthUnit = SGHelper.GetDisplayUnit(oSG.Caming, SGHelper.Unit.Inch);
            eGlassAreaUnit = SGHelper.GetDisplayUnit(oSG.SGList, SGHelper.Unit.SqIn);

            this.Reload();
        }

        /// <summary>
        /// Keeps the Complete option and the model status in step with the completeness flag. When
        /// bIncomplete is false and Complete is not yet offered, Complete is added and selected.
        /// When bIncomplete is true and Complete is offered, Complete is removed and a Complete
        /// model status drops to Incomplete. The grid refreshes only when the option list changes,
        /// so repeated calls with the same flag do nothing.
        /// </summary>
        public void UpdateConfigurationStatuses(bool bIncomplete)
        {
            //Update status attribute
            if(m_oPAIConfStatus == null)
                return;
            if(!bIncomplete)     //Complete
            {
                if(!m_oPAIConfStatus.Values.Contains(ConfigurationStatus.Complete.ToString()))
                {
                    m_oPAIConfStatus.Values.Add(ConfigurationStatus.Complete.ToString());
                    oSG.Status = ConfigurationStatus.Complete;
                    m_oPAIConfStatus.Attribute = oSG.Status.ToString();

                    this.propControl1.Refresh();
                }
            }


            if(bIncomplete)    //Incomplete
            {
                if(m_oPAIConfStatus.Values.Contains(ConfigurationStatus.Complete.ToString()))
                {
                    m_oPAIConfStatus.Values.Remove(ConfigurationStatus.Complete.ToString());
                    if(oSG.Status == ConfigurationStatus.Complete)
                        oSG.Status = ConfigurationStatus.Incomplete;
                    m_oPAIConfStatus.Attribute = oSG.Status.ToString();

                    this.propControl1.Refresh();
                }
            }
        }

        /// <summary>
        /// Rebuilds the whole grid from oSG in a fixed category order. Optional categories appear
        /// only when their part is non-null or their list is non-empty. Each row's Tag holds the
        /// owning layer or part name, and indented labels mark child rows.
        /// </summary>
        public void Reload()
        {
            UpdateStatus("Loading Common tab ...");
            this.propControl1.ClearMe();

            Guid gCmn = propControl1.AddCategory("Configuration");
            // Category Configuration
            // Unit Type
            PropAttributeItem paiUT = new PropAttributeItem("Unit Type", oSG.UnitType.ToString());
            paiUT.Tag = "";
            paiUT.Type = PropAttributeType.DropDownList;
            paiUT.Locked = true;

            foreach(SGUnitType value in Enum.GetValues(typeof(SGUnitType)))
                paiUT.Values.Add(value.ToString());

            propControl1.AddCategoryAttribute(gCmn, ref paiUT);
            // Configuration Status
            if(m_oPAIConfStatus == null)
            {
                m_oPAIConfStatus = new PropAttributeItem("Configuration Status", oSG.Status.ToString());
                m_oPAIConfStatus.Tag = "";
                m_oPAIConfStatus.Type = PropAttributeType.DropDownList;

                foreach(ConfigurationStatus cs in Enum.GetValues(typeof(ConfigurationStatus)))
                    m_oPAIConfStatus.Values.Add(cs.ToString());
            }
            propControl1.AddCategoryAttribute(gCmn, ref m_oPAIConfStatus);

            // Total Thickness
            ArrayList arlTh = SGHelper.GetTotalThickness();
            // The current thickness is shown as the value even when it is not among the options
            // returned by SGHelper.GetTotalThickness.
            PropAttributeItem paiTT = new PropAttributeItem("Total Thickness", oSG.TotalThickness);
            paiTT.Tag = "";
            paiTT.Type = PropAttributeType.DropDownList;

            foreach(string str in arlTh)
                paiTT.Values.Add(str);

            propControl1.AddCategoryAttribute(gCmn, ref paiTT);

            // In Other mode the combo is emptied and an editable row follows it. That row's label,
            // six spaces then Other, must match the case label in OnPropChanged exactly.
            if(bAddEditTotalThickness)
            {
                paiTT.Attribute = "";      //Make combo blank
                PropAttributeItem paiTTO = new PropAttributeItem("      Other", "");
                paiTTO.Tag = "";
                paiTTO.Type = PropAttributeType.Edit;
                propControl1.AddCategoryAttribute(gCmn, ref paiTTO);
            }

            // Design Name
            PropAttributeItem paiProImgName = new PropAttributeItem("Design Name", oSG.DesignName);
            paiProImgName.Tag = String.Empty;
            paiProImgName.Type = PropAttributeType.Edit;
            propControl1.AddCategoryAttribute(gCmn, ref paiProImgName);

            // Matches any layer whose name contains CONNECTED anywhere, in any letter case. Such a
            // layer gets one summary row instead of detail rows.
            Regex reg = new Regex("CONNECTED", RegexOptions.IgnoreCase | RegexOptions.IgnorePatternWhitespace);

            if(oSG.SGList.Count > 0)
            {

                Guid gGlass = propControl1.AddCategory("Glass");
                foreach(SGLayer oSGLayer in oSG.SGList)
                {
                    if(reg.IsMatch(oSGLayer.Name))
                    {
                        PropAttributeItem paiGl = new PropAttributeItem(oSGLayer.Name,
                            "Click the Glass tab for more detail.");
                        paiGl.Tag = oSGLayer.Name;
                        propControl1.AddCategoryAttribute(gGlass, ref paiGl);
                    }
                    else
                    {
                        // Glass
                        PropAttributeItem paiGl = new PropAttributeItem(oSGLayer.Name, "");
                        paiGl.Tag = oSGLayer.Name;
                        propControl1.AddCategoryAttribute(gGlass, ref paiGl);

                        // Part Number
                        PropAttributeItem paiPN = new PropAttributeItem("    Part Number", SGHelper.CheckGlassPartNumber(oSGLayer.Name));
                        paiPN.Tag = oSGLayer.Name;
                        paiPN.Values.Add(oSGLayer.Name);
                        paiPN.Type = PropAttributeType.ButtonEdit;
                        propControl1.AddCategoryAttribute(gGlass, ref paiPN);

                        // Grain Direction
                        string gdir = SGHelper.CheckGlassGrainDirection(oSGLayer.Name);

                        PropAttributeItem paiGD = new PropAttributeItem("    Grain Direction", gdir);
                        try
                        {
                            paiGD.Type = PropAttributeType.DropDownImageList;
                            // The angle in degrees is folded into 0 to 179 and split into
                            // 15-degree steps, giving an index from 0 to 11 into the twelve
                            // images. For example, 45 gives 45 % 180 = 45 and 45 / 15 = 3, and 200
                            // gives 20 and then 1. Text that is not a whole number, or a negative
                            // angle that yields a negative index, throws and is swallowed. The row
                            // then keeps the image-list Type but gets no icon or Tag.
                            paiGD.ImageListIcon.Images.Add(imageList1.Images[int.Parse(gdir) % 180 / 15]);
                            paiGD.Tag = new DropDownImageItem(gdir + "°", 0);
                        }
                        catch
                        {
                        }
                        paiGD.Locked = true;
                        // Values[0] gives this row a layer name, so a click on it passes the count
                        // check in OnButtonClick, though only Part Number rows act on it.
                        paiGD.Values.Add(oSGLayer.Name);
                        propControl1.AddCategoryAttribute(gGlass, ref paiGD);

                        // Glass Area
                        PropAttributeItem paiArea = new PropAttributeItem("    Glass Area Total", SGHelper.Text(oSGLayer.TotalGlassArea, eGlassAreaUnit));
                        paiArea.Tag = oSGLayer.Name;
                        propControl1.AddCategoryAttribute(gGlass, ref paiArea);

                        // Glass Box Area
                        PropAttributeItem paiBoxArea = new PropAttributeItem("    Glass BoxArea Total", SGHelper.Text(oSGLayer.TotalGlassBoxArea, eGlassAreaUnit));
                        paiBoxArea.Tag = oSGLayer.Name;
                        propControl1.AddCategoryAttribute(gGlass, ref paiBoxArea);
                    }
                }
            }

            if(oSG.ClusterList.Count > 0)
            {
                Guid gCluster = propControl1.AddCategory("Cluster");
                foreach(ClusterLayer oClLayer in oSG.ClusterList)
                {
                    // Cluster
                    PropAttributeItem paiGl = new PropAttributeItem(oClLayer.Name, "");
                    paiGl.Tag = oClLayer.Name;
                    propControl1.AddCategoryAttribute(gCluster, ref paiGl);

                    // Part Number
                    PropAttributeItem paiPN = new PropAttributeItem("    Part Number", SGHelper.CheckClusterPartNumber(oClLayer.Name));
                    paiPN.Tag = oClLayer.Name;
                    // Cluster Part Number rows get no Values entry, so OnButtonClick ignores
                    // clicks on them.
                    propControl1.AddCategoryAttribute(gCluster, ref paiPN);
                }
            }

            // Category Caming
            if(oSG.Caming != null)
            {
                Guid gCam = propControl1.AddCategory("Caming");
                string sType = oSG.Caming.Name;

                PropAttributeItem paiLength = new PropAttributeItem(sType, "Total Length: " + SGHelper.Text(oSG.Caming.TotalLength, eCamingLengthUnit));
                paiLength.Tag = sType;
                propControl1.AddCategoryAttribute(gCam, ref paiLength);
            }

            // Category Box
            if(oSG.Box != null)
            {
                // The category caption comes from SGHelper.sBoxChannel, not from a literal.
                Guid gChnl = propControl1.AddCategory(SGHelper.sBoxChannel);
                string sBoxName = oSG.Box.Name;

                // Box name
                PropAttributeItem paiBox = new PropAttributeItem(sBoxName, "Box Area: " + SGHelper.Text(oSG.Box.Area, eChannelAreaUnit));
                paiBox.Tag = sBoxName;
                propControl1.AddCategoryAttribute(gChnl, ref paiBox);

                // Box perimeter
                PropAttributeItem paiCBPeri = new PropAttributeItem("", "Perimeter: " + SGHelper.Text(oSG.Box.Perimeter, eChannelLengthUnit));
                paiCBPeri.Tag = sBoxName;
                propControl1.AddCategoryAttribute(gChnl, ref paiCBPeri);

                // Limitation rows appear only for non-empty text, and reading Length requires
                // LimitationType to be non-null.
                if(oSG.Box.LimitationType.Length > 0)
                {
                    // Box limitation type
                    PropAttributeItem paiBType = new PropAttributeItem("", "Type: " + oSG.Box.LimitationType + " only");

                    paiBType.Tag = sBoxName;
                    propControl1.AddCategoryAttribute(gChnl, ref paiBType);
                }
                if(oSG.Box.LimitationWidth.Length > 0)
                {
                    // Box limitation width
                    PropAttributeItem paiBWidth = new PropAttributeItem("", "Width: " + oSG.Box.LimitationWidth + " only");

                    paiBWidth.Tag = sBoxName;
                    propControl1.AddCategoryAttribute(gChnl, ref paiBWidth);
                }


            }

            // Category Spacer
            if(oSG.Spacer != null)
            {
                Guid gSpc = propControl1.AddCategory("Spacer");
                string sType = oSG.Spacer.Name;

                // Spacer name
                PropAttributeItem paiSpc = new PropAttributeItem(sType, "Area: " + SGHelper.Text(oSG.Spacer.Area, eSpacerAreaUnit));
                paiSpc.Tag = sType;
                propControl1.AddCategoryAttribute(gSpc, ref paiSpc);

                // Spacer perimeter
                PropAttributeItem paiSPeri = new PropAttributeItem("", "Perimeter: " + SGHelper.Text(oSG.Spacer.Perimeter, eSpacerLengthUnit));
                paiSPeri.Tag = sType;
                propControl1.AddCategoryAttribute(gSpc, ref paiSPeri);

                // Same rule as the box: each limitation row is added only when its text is
                // non-empty.
                if(oSG.Spacer.LimitationType.Length > 0)
                {
                    // Spacer limitation type
                    PropAttributeItem paiSType = new PropAttributeItem("", "Type: " + oSG.Spacer.LimitationType + " only");

                    paiSType.Tag = sType;
                    propControl1.AddCategoryAttribute(gSpc, ref paiSType);
                }
                if(oSG.Spacer.LimitationWidth.Length > 0)
                {
                    // Spacer limitation width
                    PropAttributeItem paiSWidth = new PropAttributeItem("", "Width: " + oSG.Spacer.LimitationWidth + " only");

                    paiSWidth.Tag = sType;
                    propControl1.AddCategoryAttribute(gSpc, ref paiSWidth);
                }
            }

            // Category Backer
            if(oSG.Backer != null)
            {
                Guid gBck = propControl1.AddCategory("Backer");
                string sType = oSG.Backer.Name;

                // Backer name
                PropAttributeItem paiBck = new PropAttributeItem(sType, "Area: " + SGHelper.Text(oSG.Backer.Area, eBackerAreaUnit));
                paiBck.Tag = sType;
                propControl1.AddCategoryAttribute(gBck, ref paiBck);

                // Backer perimeter
                PropAttributeItem paiBPeri = new PropAttributeItem("", "Perimeter: " + SGHelper.Text(oSG.Backer.Perimeter, eBackerLengthUnit));
                paiBPeri.Tag = sType;
                propControl1.AddCategoryAttribute(gBck, ref paiBPeri);
            }

            // Clears the status text set at the start of the rebuild.
            UpdateStatus("");
        }

        /// <summary>
        /// Patches the Part Number and Grain Direction rows of one layer in place instead of
        /// calling Reload; labels are compared after trimming.
        /// </summary>
        public void UpdatePartNumber(string LayerName, string PartNumber, string GrainDirection)
        {
            try
            {
                // Row labels are matched in order. A row labelled with the layer name switches the
                // flag on until the next unindented row, and the Part Number and Grain Direction
                // rows in between are overwritten. This depends on Reload adding each layer header
                // before its own rows. Only the first matching category is refreshed. If nothing
                // matches, nothing changes.
                foreach(PropCategoryItem oCategory in propControl1.Categories)
                {
                    bool bRequiredCategory = false;

                    foreach(PropAttributeItem oAttribute in oCategory.AttributePropItems)
                    {
                        if(oAttribute.Label == LayerName)
                            bRequiredCategory = true;
                        else if(bRequiredCategory && !oAttribute.Label.StartsWith(" "))
                            break;

                        if(bRequiredCategory && oAttribute.Label.Trim() == "Part Number")
                        {
                            oAttribute.Attribute = PartNumber;
                        }
                        if(bRequiredCategory && oAttribute.Label.Trim() == "Grain Direction")
                        {
                            oAttribute.Attribute = GrainDirection;
                        }
                    }

                    if(bRequiredCategory)
                    {
                        this.propControl1.Refresh();
                        return;
                    }
                }
            }
            catch
            {
                // Any exception during the search is swallowed. A message naming the layer appears
                // only when oDA is set and in debug mode.
                if(oDA != null && oDA.DebugMode)
                    MessageBox.Show(ZALRAZOResources.Strings.Layer + LayerName + ZALRAZOResources.Strings.IsNotAvailable);
            }
        }

        /// <summary>
        /// Handles the grid's button clicks. Rows with no Values are ignored, only rows labelled
        /// Part Number open the dialog, and other rows just clear the status text.
        /// </summary>
        private void OnButtonClick(object o, PropChangeEventArgs e)
        {
            if(e.Attribute.Values.Count <= 0)
                return;

            if(e.Attribute.Label.Trim() == "Part Number")
            {
                UpdateStatus("Loading glass types ...");
                Cursor.Current = Cursors.WaitCursor;

                // The part list is loaded before the dialog opens, under a wait cursor that is
                // reset before ShowDialog blocks.
                SGSelectPart ofrm = new SGSelectPart(WeltaRia.ZALRAZO.SGHelper.oDA.GetStainedGlassList(), SGSelectPart.Type.StainedGlass);
                UpdateStatus("");
                Cursor.Current = Cursors.Default;
                if(ofrm.ShowDialog() == DialogResult.OK)
                {
                    UpdateStatus("Updating modified glasses ...");
                    Cursor.Current = Cursors.WaitCursor;

                    // The new part number is written to the row first, then listeners get the
                    // layer name and the chosen piece, and Reload afterwards re-reads every row
                    // from oSG.
                    e.Attribute.Attribute = ofrm.SelectedPartNumber;
                    PartNumberChanged((string)e.Attribute.Values[0], (SGPiece)ofrm.SelectedPiece);

                    this.Reload();

                    Cursor.Current = Cursors.Default;
                }
                // Disposed whether or not the user confirmed the dialog.
                ofrm.Dispose();
            }
            UpdateStatus("");
        }

        /// <summary>
        /// Writes grid edits back to oSG, chosen by exact row label text, so these labels must
        /// match the ones set in Reload. Changes with a null Answer are ignored.
        /// </summary>
        private void OnPropChanged(object o, PropChangeEventArgs e)
        {
            if(e.Answer == null)
                return;

            switch(e.Attribute.Label)
            {
                case "Unit Type":
                    {
                        // Enum.Parse throws if the shown text is not a SGUnitType member name.
                        oSG.UnitType = (SGUnitType)Enum.Parse(typeof(SGUnitType), e.Attribute.Attribute);
                        if(ConfChanged != null)
                        {
                            this.ConfChanged();
                        }
                    }
                    break;
                case "Configuration Status":
                    {
                        // Only the model is set here; the grid is not reloaded and ConfChanged is
                        // not raised.
                        oSG.Status = (ConfigurationStatus)Enum.Parse(typeof(ConfigurationStatus), e.Attribute.Attribute);
                    }
                    break;
                case "Total Thickness":
                    {
                        // Picking Other stores nothing. It switches on Other mode and reloads so
                        // the edit row appears. Any other choice is trimmed and stored, which ends
                        // Other mode.
                        if(e.Attribute.Attribute.Equals("Other"))
                        {
                            bAddEditTotalThickness = true;
                            this.Reload();
                            if(ConfChanged != null)
                            {
                                this.ConfChanged();
                            }
                        }
                        else
                        {
                            oSG.TotalThickness = e.Attribute.Attribute.Trim();
                            bAddEditTotalThickness = false;

                            this.Reload();
                            if(ConfChanged != null)
                            {
                                this.ConfChanged();
                            }

                        }
                    }
                    break;
                case "      Other":
                    {
                        // Text typed into the Other row becomes the thickness after trimming, with
                        // no format check. The reload then drops the edit row and shows the new
                        // value in the combo.
                        oSG.TotalThickness = e.Attribute.Attribute.Trim();
                        bAddEditTotalThickness = false;

                        this.Reload();
                        if(ConfChanged != null)
                        {
                            this.ConfChanged();
                        }
                    }
                    break;
                case "Design Name":
                    {
                        // Stored trimmed, with no reload and no ConfChanged.
                        oSG.DesignName = e.Attribute.Attribute.Trim();
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Forwards every row selection to SGHelper.HighlightImage with the event arguments
        /// unchanged.
        /// </summary>
        private void OnPropSelected(object o, PropChangeEventArgs e)
        {
            SGHelper.HighlightImage(e);
        }
    }
}
