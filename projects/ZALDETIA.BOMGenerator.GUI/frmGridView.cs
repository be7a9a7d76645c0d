/*
 * Builds a bill-of-materials summary report. When the form loads, it shows a properties dialog. On
 * OK it takes the chosen base units, shows a progress dialog, and starts a background thread to
 * fill the grid. For each selected product, the thread pulls its inherited assemblies, then each
 * assembly's instructions, parts and routing codes, and each part's instructions. It stores
 * rule-comment dictionaries as UserData on those items and copies clones of them into a separate
 * assembly list keyed by ID. That list becomes the grid's Assemblies, and the progress dialog is
 * closed. Cancel Refresh and Dispose abort the thread while it is alive.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using ZALDETIA.BOMGenerator.Logic;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;
using WeltaRiaEditor;
using BaseUnit = ZALDETIA.BOMGenerator.Logic.BaseObjects.BaseUnit;

namespace ZALDETIA.BOMGenerator.GUI
{
    /// <summary>
    /// Displays a split form with a data grid view on top and a Close \ Cancel Refresh button below
    /// </summary>
    public class frmGridView : Form
    {
        ///<summary>The helper class for all the advanced class functions</summary>
        private AdvancedHelperClass AHC;
        /// <summary>
        /// Replaced in the Load handler by the base units chosen in the properties dialog; the
        /// loader thread reads it, so it must be set before the thread starts.
        /// </summary>
        private BaseUnitList oGridProducts = new BaseUnitList();
        private AssemblyList oGridAssemblies = new AssemblyList();
        /// <summary>
        /// Stays null until the user confirms the properties dialog, which is why the cancel
        /// handler and Dispose check it for null.
        /// </summary>
        private Thread tGridLoaded;
        /// <summary>
        /// Shared with the loader thread, which reports progress through it and closes it when
        /// loading finishes.
        /// </summary>
        private frmThreadedTaskDialog frmLoadingDialog = new frmThreadedTaskDialog();
        private EditorAppObject m_oAppObject;

        private IContainer components;
        private SplitContainer splitContainer1;
        private GridOverview grdoMain;
        private Button btnCancelRefresh;
        private Button btnClose;

        #region Constructor
        /// <summary>
        /// Sets up the grid view with the helper and the application object
        /// </summary>
        public frmGridView(AdvancedHelperClass helper, EditorAppObject appObject)
        {
            InitializeComponent();

            this.AHC = helper;

            // The icon is copied only when both the helper and its icon exist; otherwise the form
            // keeps its default icon.
            if (this.AHC != null && this.AHC.AppIcon != null)
                this.Icon = this.AHC.AppIcon;

            this.m_oAppObject = appObject;
        }
        #endregion

        #region Data Member Functions
        
        #region LoadDataGrid
        /// <summary>
        /// Gets the data for the grid view
        /// </summary>
        private void t_LoadDataGrid()
        {
            AssemblyList oTemp = new AssemblyList(); 
            BaseUnitList oPTemp = new BaseUnitList();
            string sPTempIDs = string.Empty;
            Dictionary<BOMRuleCategories, string[]> dRuleComments = null;

            // The top-level progress runs in three steps, numbered 0 to 3, with the per-product
            // and per-assembly updates reported in between.
            frmLoadingDialog.UpdateStatus(0, 3, 0, "Getting all products..", StatusLevel.Information);
            grdoMain.Products = oGridProducts;
            frmLoadingDialog.UpdateStatus(0, 3, 1, "Products Loaded", StatusLevel.Information);
            frmLoadingDialog.UpdateStatus(0, 3, 2, "Loading BOM Item To Product Assignments...", StatusLevel.Information);

            foreach (BaseUnit oPTempAssignment in grdoMain.Products)
            {
                // IndexOf plus one turns the zero-based position into a count for the user; for
                // the second of five products this reports 2 of 5 with the text "Updating
                // Assignments For Product 2 of 5".
                frmLoadingDialog.UpdateStatus(0, grdoMain.Products.Count, grdoMain.Products.IndexOf(oPTempAssignment) + 1,
                    "Updating Assignments For Product " + (grdoMain.Products.IndexOf(oPTempAssignment) + 1).ToString() +
                    " of " + grdoMain.Products.Count.ToString(), StatusLevel.Verbose);
                oPTemp = AHC.GetInheritedBaseUnits(oPTempAssignment, true);
                
                // A product with no inherited base units gets no assemblies here and triggers the
                // message in the else branch instead.
                if (oPTemp != null && oPTemp.Count > 0)
                {
                    sPTempIDs = string.Empty;
                    foreach (BaseUnit oGetIDs in oPTemp)
                    {
                        sPTempIDs += oGetIDs.ID + ",";
                    }
                    // Drops the trailing comma; IDs 12 and 30 build "12,30," and end as "12,30".
                    // The Count check above guarantees at least one comma, so the length is never
                    // too short.
                    sPTempIDs = sPTempIDs.Substring(0, sPTempIDs.Length - 1);

                    // Replaces the product's assembly list with the inherited one, sorted by Name,
                    // so progress updates and the clones follow alphabetical order.
                    oPTempAssignment.AssignedAssemblies = AHC.GetInheritedAssemblies(oPTempAssignment, true);
                    oPTempAssignment.AssignedAssemblies.SortColumn = "Name";
                    oPTempAssignment.AssignedAssemblies.Sort();
                    foreach (Assembly oATempAssignment in oPTempAssignment.AssignedAssemblies)
                    {
                        frmLoadingDialog.UpdateStatus(0, oPTempAssignment.AssignedAssemblies.Count, oPTempAssignment.AssignedAssemblies.IndexOf(oATempAssignment) + 1,
                            "Updating Assignments For Assembly " + (oPTempAssignment.AssignedAssemblies.IndexOf(oATempAssignment) + 1).ToString() +
                            " of " + oPTempAssignment.AssignedAssemblies.Count.ToString(), StatusLevel.Detailed);
                        // The clone is taken before UserData and the assigned lists are set on the
                        // original; the cloned list, not the originals, is what the grid receives
                        // at the end.
                        oTemp.Add((Assembly)oATempAssignment.Clone(), false);

                        // A new dictionary is built for every item, so no two objects share one
                        // rule-comment map.
                        dRuleComments = new Dictionary<BOMRuleCategories, string[]>();
                        dRuleComments.Add(BOMRuleCategories.AssemblyExclusion,
                            AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, null, null, null, sPTempIDs, BOMRuleCategories.AssemblyExclusion));
                        oATempAssignment.UserData = dRuleComments;

                        // Routing codes are not sorted after fetching, unlike instructions and
                        // parts, so they keep the order the helper returns.
                        oATempAssignment.AssignedInstructions = AHC.GetInheritedAssemblyInstructions(oPTempAssignment, oATempAssignment, true);
                        oATempAssignment.AssignedParts = AHC.GetInheritedAssemblyParts(oPTempAssignment, oATempAssignment, true);
                        oATempAssignment.AssignedRoutingCodes = AHC.GetInheritedAssemblyRoutingCodes(oPTempAssignment, oATempAssignment, true);
                        oATempAssignment.AssignedInstructions.SortColumn = "Name";
                        oATempAssignment.AssignedInstructions.Sort();
                        oATempAssignment.AssignedParts.SortColumn = "Name";
                        oATempAssignment.AssignedParts.Sort();

                        foreach (Instruction oITempAssignment in oATempAssignment.AssignedInstructions)
                        {
                            // The indexer looks up the assembly clone by ID so that the cloned
                            // instruction is attached under the same assembly in the copied tree.
                            oTemp[oATempAssignment.ID].AssignedInstructions.Add((Instruction)oITempAssignment.Clone(), false);

                            // Each instruction holds its exclusion and value rule comments, keyed
                            // by category, for the grid to read from UserData.
                            dRuleComments = new Dictionary<BOMRuleCategories, string[]>();
                            dRuleComments.Add(BOMRuleCategories.AssemblyInstructionExclusion,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, null, oITempAssignment, null, sPTempIDs, BOMRuleCategories.AssemblyInstructionExclusion));
                            dRuleComments.Add(BOMRuleCategories.AssemblyInstructionValue,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, null, oITempAssignment, null, sPTempIDs, BOMRuleCategories.AssemblyInstructionValue));
                            oITempAssignment.UserData = dRuleComments;
                        }
                        foreach (RoutingCode oRTempAssignment in oATempAssignment.AssignedRoutingCodes)
                        {
                            // Routing codes are cloned under the assembly clone the same way, with
                            // only the exclusion category collected for them.
                            oTemp[oATempAssignment.ID].AssignedRoutingCodes.Add((RoutingCode)oRTempAssignment.Clone(), false);

                            dRuleComments = new Dictionary<BOMRuleCategories, string[]>();
                            dRuleComments.Add(BOMRuleCategories.RoutingCodeExclusion,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, null, null, oRTempAssignment, sPTempIDs, BOMRuleCategories.RoutingCodeExclusion));
                            oRTempAssignment.UserData = dRuleComments;
                        }

                        foreach (Part oPTempItemInAssignment in oATempAssignment.AssignedParts)
                        {
                            // The part clone is added before its own instructions are fetched, so
                            // it receives them only through the nested loop below.
                            oTemp[oATempAssignment.ID].AssignedParts.Add((Part)oPTempItemInAssignment.Clone(), false);

                            // Parts collect four rule categories: exclusion, code, value and
                            // warehouse location, each from a separate helper call.
                            dRuleComments = new Dictionary<BOMRuleCategories, string[]>();
                            dRuleComments.Add(BOMRuleCategories.PartExclusion,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, null, null, sPTempIDs, BOMRuleCategories.PartExclusion));
                            dRuleComments.Add(BOMRuleCategories.PartCode,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, null, null, sPTempIDs, BOMRuleCategories.PartCode));
                            dRuleComments.Add(BOMRuleCategories.PartValue,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, null, null, sPTempIDs, BOMRuleCategories.PartValue));
                            dRuleComments.Add(BOMRuleCategories.PartWarehouseLocation,
                                AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, null, null, sPTempIDs, BOMRuleCategories.PartWarehouseLocation));
                            oPTempItemInAssignment.UserData = dRuleComments;

                            oPTempItemInAssignment.AssignedInstructions = AHC.GetInheritedPartInstructions(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, true);
                            oPTempItemInAssignment.AssignedInstructions.SortColumn = "Name";
                            oPTempItemInAssignment.AssignedInstructions.Sort();

                            foreach (Instruction oIAInPTempAssignment in oPTempItemInAssignment.AssignedInstructions)
                            {
                                // Two lookups, first by assembly ID and then by part ID, reach the
                                // part clone added just above and attach the cloned instruction to
                                // it.
                                oTemp[oATempAssignment.ID].AssignedParts[oPTempItemInAssignment.ID].AssignedInstructions.Add((Instruction)oIAInPTempAssignment.Clone(), false);

                                dRuleComments = new Dictionary<BOMRuleCategories, string[]>();
                                dRuleComments.Add(BOMRuleCategories.PartInstructionExclusion,
                                    AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, oIAInPTempAssignment, null, sPTempIDs, BOMRuleCategories.PartInstructionExclusion));
                                dRuleComments.Add(BOMRuleCategories.PartInstructionValue,
                                    AHC.GetAllSimpleRuleComments(oPTempAssignment, oATempAssignment, oPTempItemInAssignment, oIAInPTempAssignment, null, sPTempIDs, BOMRuleCategories.PartInstructionValue));
                                oIAInPTempAssignment.UserData = dRuleComments;
                            }
                        }
                    }
                }
                else
                {
                    // The loop runs on the worker thread, so the message box is marshalled to the
                    // UI thread. Invoke blocks the loader until the user dismisses it, then moves
                    // on to the next product.
                    this.Invoke((MethodInvoker)delegate
                    {
                        MessageBox.Show("There were no BOM templates found for the " + oPTempAssignment.ShortDescription +
                            " BOM template so no BOM will display.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.None);
                    });
                }
            }
            frmLoadingDialog.UpdateStatus(0, 3, 3, "BOM Item Assignments Loaded", StatusLevel.Information);
            // The grid receives the cloned tree only after every product has been processed; an
            // aborted load never gets this far.
            grdoMain.Assemblies = oTemp;
            frmLoadingDialog.CloseTaskDialog();
        }
        #endregion

        #endregion

        #region Control Events

        #region frmGridView - Form events

        /// <summary>
        /// Loads the data grid for the user after processing all the advanced properties
        /// </summary>
        private void frmGridView_Load(object sender, EventArgs e)
        {
            // The properties dialog decides which base units are loaded; without OK the grid form
            // closes and no thread is started.
            using (frmGridViewProperties frmGridProperties = new frmGridViewProperties(AHC, m_oAppObject))
            {
                if (frmGridProperties.ShowDialog(this) == DialogResult.OK)
                {
                    oGridProducts = frmGridProperties.SelectedBaseUnits;
                    // The result is stored in a field that the loader thread does not read; the
                    // grid's assemblies come from the thread's own cloned list.
                    oGridAssemblies = frmGridProperties.GenerateBaseBOMStructure();

                    frmLoadingDialog.DetailLevel = TaskDialogDetail.Product;
                    // Shown non-modally so that Load can return and the UI stays responsive while
                    // the thread fills the grid.
                    frmLoadingDialog.Show(this);

                    // The thread reads oGridProducts, so the assignment above has to happen before
                    // Start.
                    tGridLoaded = new Thread(new ThreadStart(t_LoadDataGrid));
                    // As a background thread, it does not keep the process alive after the
                    // application's foreground threads end.
                    tGridLoaded.IsBackground = true;
                    tGridLoaded.Start();
                }
                else
                    this.BeginInvoke((MethodInvoker)delegate { this.Close(); });
            }
        }
        #endregion

        #region btnClose_Click
        /// <summary>
        /// Closes the currently open grid view
        /// </summary>
        private void btnClose_Click(Object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion

        #region btnCancelRefresh_Click
        /// <summary>
        /// Aborts the loading of the grid if it is still running
        /// </summary>
        private void btnCancelRefresh_Click(Object sender, EventArgs e)
        {
            // Only acts while the loader thread is alive. Before it starts or after it
            // ends, the click does nothing.
            if (tGridLoaded != null && tGridLoaded.IsAlive)
            {
                // Abort stops the loader before it reaches CloseTaskDialog, so the progress dialog
                // is closed here instead, and the grid keeps whatever it had been given.
                tGridLoaded.Abort();
                frmLoadingDialog.Close();
            }
        }
        #endregion

        #endregion

        #region Designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            // A loader still running when the form is disposed is aborted, so it stops updating
            // controls that are being torn down.
            if (disposing && tGridLoaded != null && tGridLoaded.IsAlive)
            {
                tGridLoaded.Abort();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a horizontal split with the grid filling the top panel and two right-anchored
        /// buttons in the bottom panel. Cancel Refresh starts hidden.
        /// </summary>
        private void InitializeComponent()
        {
            this.splitContainer1 = new SplitContainer();
            this.grdoMain = new GridOverview();
            this.btnCancelRefresh = new Button();
            this.btnClose = new Button();
            ((ISupportInitialize)this.splitContainer1).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.BorderStyle = BorderStyle.Fixed3D;
            this.splitContainer1.Dock = DockStyle.Fill;
            this.splitContainer1.Location = new Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = Orientation.Horizontal;
            this.splitContainer1.Panel1.Controls.Add(this.grdoMain);
            this.splitContainer1.Panel2.Controls.Add(this.btnCancelRefresh);
            this.splitContainer1.Panel2.Controls.Add(this.btnClose);
            this.splitContainer1.Size = new Size(1021, 618);
            this.splitContainer1.SplitterDistance = 578;
            this.splitContainer1.TabIndex = 0;
            // 
            // grdoMain
            // 
            this.grdoMain.Dock = DockStyle.Fill;
            this.grdoMain.Location = new Point(0, 0);
            this.grdoMain.Name = "grdoMain";
            this.grdoMain.Size = new Size(1017, 574);
            this.grdoMain.TabIndex = 1;
            // 
            // btnCancelRefresh
            // 
            this.btnCancelRefresh.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnCancelRefresh.Location = new Point(828, 6);
            this.btnCancelRefresh.Name = "btnCancelRefresh";
            this.btnCancelRefresh.Size = new Size(105, 23);
            this.btnCancelRefresh.TabIndex = 1;
            this.btnCancelRefresh.Text = "Cancel Refresh";
            this.btnCancelRefresh.UseVisualStyleBackColor = true;
            this.btnCancelRefresh.Visible = false;
            this.btnCancelRefresh.Click += new EventHandler(this.btnCancelRefresh_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnClose.Location = new Point(939, 6);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new Size(75, 23);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            // 
            // frmGridView
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(1021, 618);
            this.Controls.Add(this.splitContainer1);
            this.Name = "frmGridView";
            this.Text = "BOM Template Summary Report";
            this.Load += new EventHandler(this.frmGridView_Load);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((ISupportInitialize)this.splitContainer1).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
