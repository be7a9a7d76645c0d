/*
 * Edits a complex model built from child simple models and the connections between them, and shows
 * the compiled result in a render view. The edit handlers (toolbar buttons, the ID box, dragging a
 * connection point in the renderer) change SourceModel and then call OnSourceModelChanged, which
 * rebuilds the lists and, after optional validation, starts a background compile. The worker
 * compiles the model with a Visual Basic code provider into a temporary DLL, creates the model
 * type and assigns CompiledModel, whose setter recalculates it; the Recalculated handler then
 * refills the renderer's components, points and render groups, marshalled to the UI thread. A
 * compile request made while one is running cancels it and sets a restart flag, so
 * RunWorkerCompleted starts one fresh compile. Initialize must supply the script parameters and
 * data access before any compile or database lookup.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using WeltaRia.PKLibrary;
using static WeltaRia.PKLibrary.SharedLibrary;
using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using System.CodeDom.Compiler;
using WeltaRiaEditor.PKScriptGenerator;
using System.IO;
using WeltaRiaEditor;
using System.Runtime.InteropServices;
using ZALDETIA.EDMLDesigner.Controls.Forms;
using AEDMLElement = WeltaRia.PKLibrary.AEDMLElement;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ComplexModelControl : UserControl
    {
        /// <summary>
        /// Turns window repainting off and on through the Win32 WM_SETREDRAW message, so a control
        /// can be filled item by item without repainting after each addition.
        /// </summary>
        private class DrawingControl
        {

            [DllImport("user32.dll")]
            public static extern int SendMessage(IntPtr hWnd,
                                                 int wMsg, bool wParam, int lParam);

            /// <summary>
            /// WM_SETREDRAW; a false wParam stops the window from redrawing and a true wParam
            /// allows it again.
            /// </summary>
            private const int WM_SETREDRAW = 11;

            /// <summary>
            /// Reading Handle creates the window handle if it does not exist yet, so this also
            /// works on a control that has not been shown. Calls must be paired with ResumeDrawing,
            /// or the control stays unpainted.
            /// </summary>
            public static void SuspendDrawing(Control parent)
            {
                SendMessage(parent.Handle, WM_SETREDRAW, false, 0);
            }

            public static void ResumeDrawing(Control parent)
            {
                // Re-enabling redraw does not repaint what changed while it was off, so Refresh is
                // needed to bring the control up to date.
                SendMessage(parent.Handle, WM_SETREDRAW, true, 0);
                parent.Refresh();
            }
        }

        /// <summary>
        /// Stored and returned by ParentSceneControl; nothing else here reads it.
        /// </summary>
        private SceneControl oParentSceneControl = null;
        private ComplexModel oSourceModel = null;
        /// <summary>
        /// The model instance created from the compiled assembly. Its Recalculated event is
        /// subscribed only while it is the current value, through the CompiledModel setter.
        /// </summary>
        private AEDMLElement oCompiledModel = null;
        private bool bReadOnly = false;
        /// <summary>
        /// Passed to ModelControl.CompileModel on every compile; set by Initialize.
        /// </summary>
        private ScriptGenerationParameters m_oScriptGenerationParameters = null;
        /// <summary>
        /// These delegates let SetLoadingState and UpdateCompliedModelProperties call themselves
        /// through Control.Invoke when reached from the compile worker thread.
        /// </summary>
        private delegate void SetLoadingStateDelegate(bool Loading, string Message);
        private delegate void UpdateCompliedModelPropertiesDelegate(AEDMLElement CompiledModel);
        /// <summary>
        /// Set when a compile is requested while the worker is busy; RunWorkerCompleted reads it to
        /// decide between hiding the loading panel and starting a new compile.
        /// </summary>
        private bool bIsRecompileModelRestartRequired = false;
        /// <summary>
        /// Used for every database lookup here: name checks in RunValidation and the model lists in
        /// the add and edit dialogs. Set by Initialize.
        /// </summary>
        private WeltaRiaEditor.Data.IEditorDataAccess _dataAccess;

        /// <summary>
        /// Raised at the end of every OnSourceModelChanged, including when SourceModel is set to
        /// null.
        /// </summary>
        public event EventHandler SourceModelChanged = null;
        /// <summary>
        /// Raised after each assignment of a different CompiledModel, on the thread that made the
        /// assignment; after a compile that is the worker thread.
        /// </summary>
        public event EventHandler CompiledModelUpdated = null;
        /// <summary>
        /// Raised after the renderer has been refilled from a recalculated model, unless a
        /// cancellation was pending first.
        /// </summary>
        public event EventHandler CompiledModelRecalculated = null;
        public event EventHandler ReadOnlyStateChanged = null;

        private bool IsRecompileModelRestartRequired
        {
            get
            {
                return this.bIsRecompileModelRestartRequired;
            }
            set
            {
                this.bIsRecompileModelRestartRequired = value;
            }
        }
        /// <summary>
        /// Backend IDs of simple models that btnAddModel_Click leaves out of its selection dialog.
        /// Callers change the contents through LockedSimpleModelIDs; the list object itself is
        /// never replaced.
        /// </summary>
        private System.ComponentModel.BindingList<int> oLockedSimpleModelIDs = new System.ComponentModel.BindingList<int>();


        /// <summary>
        /// The splitter distance of 196 is scaled from the 96 DPI design baseline to the screen's
        /// vertical DPI.
        /// </summary>
        public ComplexModelControl()
        {
            InitializeComponent();
            // Create a Graphics object so the following code can scale it approprately
            using (Graphics g = this.CreateGraphics())
            {
                float fDpiScale = g.DpiY;
                // For example at 144 DPI: 196 * 144 / 96 = 294 pixels; at 96 DPI it stays 196.
                scDetails.SplitterDistance = Convert.ToInt32((float)196 * fDpiScale / (float)96);
            }
        }

        /// <summary>
        /// Must run before the first compile or database lookup: RecompileModelThread reads the
        /// script parameters, and validation and the add and edit dialogs read the data access.
        /// </summary>
        public void Initialize(ScriptGenerationParameters ScriptGenerationParameters, WeltaRiaEditor.Data.IEditorDataAccess dataAccess)
        {
            this.m_oScriptGenerationParameters = ScriptGenerationParameters;
            this._dataAccess = dataAccess;
        }

        public SceneControl ParentSceneControl
        {
            get
            {
                return this.oParentSceneControl;
            }
            set
            {
                // The comparison only skips the redundant assignment; setting this raises no
                // event.
                if (this.oParentSceneControl != value)
                {
                    this.oParentSceneControl = value;
                }
            }
        }

        public ComplexModel SourceModel
        {
            get
            {
                return this.oSourceModel;
            }
            set
            {
                // The refresh runs on every assignment, even of the same model, and passes false,
                // so a new model is compiled without running RunValidation.
                this.oSourceModel = value;
                this.OnSourceModelChanged(false);
            }
        }

        public AEDMLElement CompiledModel
        {
            get
            {
                return this.oCompiledModel;
            }
            // Only a different reference triggers anything; assigning the current model again does
            // not recalculate or raise CompiledModelUpdated.
            set
            {
                if (this.oCompiledModel != value)
                {
                    if (this.oCompiledModel != null)
                    {
                        // The old instance is unhooked first so a model that is replaced can no
                        // longer push its recalculations into the renderer.
                        this.oCompiledModel.Recalculated -= new AAdvacnedDrawingParametric.RecalculatedEventHandler(oCompiledModel_Recalculated);
                    }
                    this.oCompiledModel = value;
                    if (this.CompiledModel != null)
                    {
                        this.oCompiledModel.Recalculated += new AAdvacnedDrawingParametric.RecalculatedEventHandler(oCompiledModel_Recalculated);
                    }

                    // Recalculates the new model; for a non-null model this leads to the
                    // Recalculated handler that refills the renderer.
                    this.OnCompiledModelUpdated();
                }
            }
        }

        public bool ReadOnly
        {
            get
            {
                return this.bReadOnly;
            }
            set
            {
                if (this.bReadOnly != value)
                {
                    this.bReadOnly = value;
                    this.OnReadOnlyStateChanged();
                }
            }
        }

        /// <summary>
        /// Read-only reference; callers add or remove backend IDs in the returned list to lock
        /// models.
        /// </summary>
        public System.ComponentModel.BindingList<int> LockedSimpleModelIDs
        {
            get
            {
                return this.oLockedSimpleModelIDs;
            }
        }

        /// <summary>
        /// Shows or hides the loading overlay with a message. Safe to call from the compile worker
        /// because it re-enters itself on the UI thread when either control needs it.
        /// </summary>
        protected void SetLoadingState(bool Loading, string Message)
        {
            if (this.pnlLoading.InvokeRequired || this.lblLoadingMessage.InvokeRequired)
            {
                SetLoadingStateDelegate poDelegate = new SetLoadingStateDelegate(SetLoadingState);
                // Invoke blocks until the UI thread has run the call, so the overlay is updated
                // before the worker continues.
                this.Invoke(poDelegate, new object[] { Loading, Message });
            }
            else
            {
                this.pnlLoading.Visible = Loading;
                this.lblLoadingMessage.Text = Message;
            }
        }

        /// <summary>
        /// Rebuilds the renderer's render groups, components, points and snap points from a
        /// compiled model, leaving out what belongs to children hidden in the detail list. Keys
        /// have the form "ChildID ID", for example child "PumpModel" with component 3 gives
        /// "PumpModel 3"; they must match the IDs and keys the compiled model reports. Called from
        /// the recalculation path on the worker thread and from the visibility toggle on the UI
        /// thread.
        /// </summary>
        protected void UpdateCompliedModelProperties(AEDMLElement CompiledModel)
        {
            if (this.oComponentRenderer.InvokeRequired || this.oComplexModelDetailList.InvokeRequired)
            {
                UpdateCompliedModelPropertiesDelegate poDelegate = new UpdateCompliedModelPropertiesDelegate(UpdateCompliedModelProperties);
                this.Invoke(poDelegate, new object[] { CompiledModel });
            }
            else
            {
                List<string> poSimpleComponentIDs = new List<string>();
                List<string> poSimpleConnectionPointKeys = new List<string>();
                // Children are matched to the hidden list by ChildID, not by reference.
                ComplexModelChildModelDetail[] poHiddenModelDetails = this.oComplexModelDetailList.GetHiddenModelDetails();

                this.oComponentRenderer.RenderGroups.Clear();
                // Every child gets a render group, hidden or not; only children found in the
                // hidden list contribute keys to the exclusion lists below.
                foreach (ComplexModelChildModelDetail poModelDetail in this.SourceModel.Models)
                {
                    bool bFoundDetail = false;

                    foreach (ComplexModelChildModelDetail poDetail in poHiddenModelDetails)
                    {
                        if (poModelDetail.ChildID == poDetail.ChildID)
                        {
                            bFoundDetail = true;
                            break;
                        }
                    }

                    // For a hidden child every component key and connection point key is recorded,
                    // so those items are filtered out of the renderer's sources further down.
                    if (bFoundDetail == true && poModelDetail.Model != null)
                    {
                        foreach (AComponent poComponent in poModelDetail.Model.Components)
                        {
                            poSimpleComponentIDs.Add(poModelDetail.ChildID + " " + poComponent.ID.ToString());
                        }
                        foreach (AConnectionPoint poPoint in poModelDetail.Model.ConnectionPoints)
                        {
                            poSimpleConnectionPointKeys.Add(poModelDetail.ChildID + " " + poPoint.ID);
                        }
                    }

                    // We'll still go through and generate the render prototypes because we need to use that for the render group.
                    // We just won't include those points in the rendering because they will eventually be added to the complex model render list.
                    EDMLRenderControl.RenderGroup poNewRenderGroup = new EDMLRenderControl.RenderGroup();
                    // The group lists a child's keys so that selecting one component of the child
                    // can select the whole child in the renderer.
                    foreach (AComponent poComponent in poModelDetail.Model.Components)
                    {
                        poNewRenderGroup.ComponentIDs.Add(poModelDetail.ChildID + " " + poComponent.ID.ToString());
                    }
                    foreach (AConnectionPoint poPoint in poModelDetail.Model.ConnectionPoints)
                    {
                        poNewRenderGroup.PointKeys.Add(poModelDetail.ChildID + " " + poPoint.ID.ToString());
                    }
                    this.oComponentRenderer.RenderGroups.Add(poNewRenderGroup);
                }

                #region Determine Components
                this.oComponentRenderer.SourceComponents.Clear();

                Dictionary<string, bool> poComponentDisplayHelper = new Dictionary<string, bool>();
                // Each key must be distinct, since Dictionary.Add throws on a repeated key; only
                // the keys are used, the false values are never read.
                foreach (string sKey in poSimpleComponentIDs)
                {
                    poComponentDisplayHelper.Add(sKey, false);
                }
                // Add the components
                foreach (IComponent poComponent in CompiledModel.GetAllComponents(new System.Drawing.Drawing2D.Matrix()))
                {
                    // We need to check the added display helper above because there are duplicates of components because some of the simple model children may share break points.
                    if (!poComponentDisplayHelper.Keys.Contains(poComponent.ID))
                    {
                        // A compiled component is shown only if its ID is not one of the hidden
                        // children's keys.
                        this.oComponentRenderer.SourceComponents.Add(poComponent);
                    }
                }
                #endregion
                #region Determine Points
                // Source points are built from anchor points and connection points together; snap
                // points are filled separately below.
                this.oComponentRenderer.SourcePoints.Clear();

                // Add the anchor points
                foreach (KeyValuePair<string, PointD> poKeyValuePair in CompiledModel.GetAllAnchorPoints(new System.Drawing.Drawing2D.Matrix()))
                {
                    // Anchor points are added without filtering, so hidden children's anchor
                    // points still appear.
                    this.oComponentRenderer.SourcePoints.Add(new KeyValuePair<string, PointF>(poKeyValuePair.Key, poKeyValuePair.Value.GeneratePointF()));
                }
                // Add the connection points
                foreach (KeyValuePair<string, PointD> poKeyValuePair in CompiledModel.GetAllConnectionPoints(new System.Drawing.Drawing2D.Matrix()))
                {
                    // We need to check the added display helper above because there are duplicates of components because some of the simple model children may share break points.
                    if (!poSimpleConnectionPointKeys.Contains(poKeyValuePair.Key))
                    {
                        // Connection points of hidden children are left out of the drawn points.
                        this.oComponentRenderer.SourcePoints.Add(new KeyValuePair<string, PointF>(poKeyValuePair.Key, poKeyValuePair.Value.GeneratePointF()));
                    }
                }

                // Snap points take every connection point, including those of hidden children, so
                // dragging can still attach to a hidden child's point.
                this.oComponentRenderer.SnapPoints.Clear();

                // Get the visual line attachement pointss
                foreach (KeyValuePair<string, PointD> poKeyValuePair in CompiledModel.GetAllConnectionPoints(new System.Drawing.Drawing2D.Matrix()))
                {
                    this.oComponentRenderer.SnapPoints.Add(poKeyValuePair.Value.GeneratePointF());
                }
                #endregion
            }
        }

        /// <summary>
        /// Starts a compile when the worker is idle. When it is busy it only requests cancellation
        /// and sets the restart flag; RunWorkerCompleted then starts the next compile, so several
        /// requests during one run lead to a single restart.
        /// </summary>
        private void RecompileModel()
        {
            if (!this.bwCompileModel.IsBusy)
            {
                this.bwCompileModel.RunWorkerAsync();
            }
            else
            {
                this.IsRecompileModelRestartRequired = true;
                this.bwCompileModel.CancelAsync();
            }
        }

        /// <summary>
        /// Runs on the worker thread. Compiles SourceModel into a DLL at a temporary path, checks
        /// for cancellation, then either assigns the new model instance (which recalculates and
        /// refills the renderer on this thread) or shows the compiler errors.
        /// </summary>
        private void RecompileModelThread()
        {
            this.SetLoadingState(true, "Compiling model...");
            // GetTempFileName creates an empty file; its path with ".tmp" replaced by ".dll"
            // becomes the output path, for example "tmpAB12.tmp" becomes "tmpAB12.dll", and the
            // placeholder file is then deleted.
            string sTempFilePath = Path.GetTempFileName();
            string sDLLPath = sTempFilePath.Replace(".tmp", ".dll");
            File.Delete(sTempFilePath);
            CompilerResults oOutputResults = null;
            Dictionary<string, string> oOptions = new Dictionary<string, string>();

            // The code provider is told which compiler version to use through the
            // "CompilerVersion" option.
            oOptions.Add("CompilerVersion", WeltaRiaEditor.Data.SourceCodeHelper.CompilerVersion);

            if (ModelControl.CompileModel(this.SourceModel, new Microsoft.VisualBasic.VBCodeProvider(oOptions), CoreRoutines.GenerateCompileParameters(sDLLPath),
                m_oScriptGenerationParameters, out oOutputResults))
            {
                // A compile that was cancelled meanwhile is discarded, so an outdated model never
                // replaces the current one; RunWorkerCompleted then handles the restart.
                if (this.bwCompileModel.CancellationPending)
                {
                    return;
                }
                // The type name is the library namespace plus the model ID, so a model with ID
                // "Valve2" is created from "WeltaRia.PKLibrary.Valve2". Setting
                // CompiledModel here runs OnCompiledModelUpdated and the recalculation on the
                // worker thread.
                this.CompiledModel = (AEDMLElement)oOutputResults.CompiledAssembly.CreateInstance("WeltaRia.PKLibrary." + this.SourceModel.ID);
            }
            else
            {
                // Errors from a cancelled run are dropped as well, since the restarted compile
                // will report on the newer model.
                if (this.bwCompileModel.CancellationPending)
                {
                    return;
                }
                // Every compiler error text goes on its own line below the heading, shown in a
                // scrollable box so long error lists stay readable.
                StringBuilder oError = new StringBuilder();
                oError.AppendLine("An error occurred while compiling model:\r\n\r\n");
                foreach (CompilerError oCompilerError in oOutputResults.Errors)
                {
                    oError.AppendLine(oCompilerError.ErrorText);
                }
                EDMLDesigner.Controls.Forms.ScrollableMessageBoxForm.Show("Compile Error", oError.ToString());
            }
        }

        /// <summary>
        /// Requests cancellation without setting the restart flag, so when the worker stops,
        /// RunWorkerCompleted hides the loading panel instead of compiling again. The worker stops
        /// only at its CancellationPending checks.
        /// </summary>
        public void CancelRecompile()
        {
            if (this.bwCompileModel.IsBusy)
            {
                this.bwCompileModel.CancelAsync();
            }
        }

        /// <summary>
        /// Checks the ID text and the model, in this order: name format, at least one child model,
        /// no simple model with the same name, no other complex model with the same name. The first
        /// failing check shows its message and later checks are skipped, though each matching
        /// database entry in one check shows its own message.
        /// </summary>
        public bool RunValidation()
        {
            bool bIsValid = true;
            // Validating the focused control first lets tbxID_Validated copy typed text into
            // SourceModel.ID before the checks run.
            this.Validate();

            // One letter followed by letters or digits: "Valve2" passes, "2Valve" and "Valve 2"
            // fail.
            Regex oModelValidationRegex = new Regex("^[a-zA-Z][0-9a-zA-Z]*$");
            if (!oModelValidationRegex.IsMatch(this.tbxID.Text))
            {
                MessageBox.Show(this, "Model names cannot start with a number, can only contain alphanumeric values, and cannot have spaces.", "Validation Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                bIsValid = false;
            }
            else if (this.SourceModel.Models.Count <= 0)
            {
                MessageBox.Show(this, "The complex model needs to have at least one simple model assigned.", "Validation Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                bIsValid = false;
            }
            else
            {
                // Check existing simple models
                List<ModelOverview> poDBModelOverviewList = new List<ModelOverview>();
                // If the overviews cannot be loaded, this check is skipped and the name counts as
                // unique among simple models.
                if (CoreRoutines.LoadModelOverviewsFromDB(poDBModelOverviewList, EdmlModelTypes.SimpleModel, false, this._dataAccess))
                {
                    foreach (ModelOverview poModelOverview in poDBModelOverviewList)
                    {
                        // Names are compared case-insensitively through ToUpper; no simple model
                        // is exempt, since the model being edited is a complex model.
                        if (poModelOverview.Name.ToUpper() == this.tbxID.Text.ToUpper())
                        {
                            MessageBox.Show(this, "A model called \"" + poModelOverview.Name + "\" already exists in the system.  Please change the name of the current model to be unique.", "Validation Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                            bIsValid = false;
                        }
                    }
                }
                if (bIsValid == true)
                {
                    // Check existing complex models
                    if (CoreRoutines.LoadModelOverviewsFromDB(poDBModelOverviewList, EdmlModelTypes.ComplexModel, false, this._dataAccess))
                    {
                        foreach (ModelOverview poModelOverview in poDBModelOverviewList)
                        {
                            // The complex model being edited is skipped by its BackendID, so
                            // saving it under its own name passes.
                            if (this.SourceModel.BackendID != poModelOverview.ID && poModelOverview.Name.ToUpper() == this.tbxID.Text.ToUpper())
                            {
                                MessageBox.Show(this, "A model called \"" + poModelOverview.Name + "\" already exists in the system.  Please change the name of the current model to be unique.", "Validation Error",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                                bIsValid = false;
                            }
                        }
                    }
                }
            }

            return bIsValid;
        }

        /// <summary>
        /// Copies the ID text into SourceModel when they differ. The button handlers pass false so
        /// a typed but not yet validated ID is kept before they run their own refresh;
        /// tbxID_Validated passes true to refresh and recompile immediately.
        /// </summary>
        private void UpdateModelID(bool CallChanged)
        {
            if (this.SourceModel != null)
            {
                if (this.SourceModel.ID != this.tbxID.Text)
                {
                    this.SourceModel.ID = this.tbxID.Text;
                    if (CallChanged)
                    {
                        this.OnSourceModelChanged(true);
                    }
                }
            }
        }
        /// <summary>
        /// Docks the loading overlay over the whole details panel and hides it until a compile
        /// starts.
        /// </summary>
        private void InitializeUI()
        {
            pnlLoading.Dock = DockStyle.Fill;
            pnlLoading.Visible = false;
        }

        /// <summary>
        /// Clears every list and the renderer's sources and selections, then refills the child and
        /// connection lists from SourceModel. With CheckValidation true a failed RunValidation
        /// skips the compile, and the renderer's components and points stay cleared until a later
        /// refill. Raised events run last, after the compile has been started.
        /// </summary>
        protected virtual void OnSourceModelChanged(bool CheckValidation)
        {
            // Clearing first means a null SourceModel leaves the whole control empty.
            this.tbxID.ResetText();
            this.oComplexModelDetailList.SourceItems.Clear();
            this.oModelToModelList.SourceModelConnectionDetails.Clear();
            this.oComponentRenderer.SourceComponents.Clear();
            this.oComponentRenderer.SourcePoints.Clear();
            this.oComponentRenderer.SelectedComponentIDs.Clear();
            this.oComponentRenderer.SelectedPointKeys.Clear();

            if (this.SourceModel != null)
            {
                // Layout and redraw are suspended while the child list is filled and resumed once
                // it is full, so it is laid out and painted once instead of once per item.
                this.oComplexModelDetailList.SuspendPanelLayout();
                DrawingControl.SuspendDrawing(this.oComplexModelDetailList);
                foreach (ComplexModelChildModelDetail oModelDetail in this.SourceModel.Models)
                {
                    this.oComplexModelDetailList.SourceItems.Add(oModelDetail);
                }
                foreach (ModelToModelDetail oModelToModelDetail in this.SourceModel.ModelConnections)
                {
                    this.oModelToModelList.SourceModelConnectionDetails.Add(oModelToModelDetail);
                }
                this.oComplexModelDetailList.ResumePanelLayout();
                DrawingControl.ResumeDrawing(this.oComplexModelDetailList);

                // The list has just been rebuilt, so edit and remove are enabled only if the
                // rebuilt list reports a selection.
                this.btnEditModel.Enabled = this.oComplexModelDetailList.GetSelectedItems().Length > 0;
                this.btnRemoveModel.Enabled = this.oComplexModelDetailList.GetSelectedItems().Length > 0;

                // Setting Text in code does not raise Validated, so this does not call
                // UpdateModelID again.
                this.tbxID.Text = this.SourceModel.ID;

                // Validation runs only when asked for; a model assigned through the SourceModel
                // property compiles without it.
                if (!CheckValidation || this.RunValidation())
                {
                    this.RecompileModel();
                }
            }

            if (this.SourceModelChanged != null)
            {
                this.SourceModelChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Recalculates a newly assigned model. When the assignment comes from the compile worker,
        /// the recalculation, its Recalculated handler and this event all run on the worker thread.
        /// </summary>
        protected virtual void OnCompiledModelUpdated()
        {
            if (this.CompiledModel != null)
            {
                try
                {
                    this.SetLoadingState(true, "Recalculating model...");
                    // The overlay message is set before Recalculate so it is visible while the
                    // model recalculates.
                    this.CompiledModel.Recalculate();
                }
                catch (Exception ex)
                {
                    // A failed recalculation is reported, and CompiledModelUpdated is still raised
                    // afterwards.
                    MessageBox.Show("An error occurred while trying to recalculate the complex model.  This usually occurs when the ID of a model or connection point has changed.\r\n\r\n" + ex.Message, "Recalculate Error");
                }
            }

            if (this.CompiledModelUpdated != null)
            {
                this.CompiledModelUpdated(this, new EventArgs());
            }
        }

        /// <summary>
        /// Refreshes the renderer from the recalculated model and hides the overlay. Each early
        /// return on a pending cancellation leaves the overlay visible, because the restarted
        /// compile will show it again and RunWorkerCompleted hides it once no restart is pending.
        /// </summary>
        protected virtual void OnCompiledModelRecalculated()
        {
            this.SetLoadingState(true, "Updating properties...");
            if (this.bwCompileModel.CancellationPending)
            {
                // Exit thread if another property change has come through.
                return;
            }
            // Marshals to the UI thread when needed, so this is safe from the worker.
            this.UpdateCompliedModelProperties(this.CompiledModel);
            if (this.bwCompileModel.CancellationPending)
            {
                // Exit thread if another property change has come through.
                return;
            }
            if (this.CompiledModelRecalculated != null)
            {
                this.CompiledModelRecalculated(this, new EventArgs());
            }
            // Reached only when no cancellation was pending at either check.
            this.SetLoadingState(false, string.Empty);
        }

        /// <summary>
        /// Enables or disables every editing control together, including the renderer, so a
        /// read-only control accepts no edits and no point drags.
        /// </summary>
        protected virtual void OnReadOnlyStateChanged()
        {
            this.tbxID.Enabled = !this.ReadOnly;
            this.tsModelConnectionDetailCommands.Enabled = !this.ReadOnly;
            this.tsModelDetailCommands.Enabled = !this.ReadOnly;
            this.oComplexModelDetailList.Enabled = !this.ReadOnly;
            this.oModelToModelList.Enabled = !this.ReadOnly;
            this.oComponentRenderer.Enabled = !this.ReadOnly;
            if (this.ReadOnlyStateChanged != null)
            {
                this.ReadOnlyStateChanged(this, new EventArgs());
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            // The base OnLoad runs first so Load handlers see the designer layout before the
            // overlay is docked and hidden.
            base.OnLoad(e);

            InitializeUI();
        }

        /// <summary>
        /// Subscribed only to the current compiled model by the CompiledModel setter.
        /// </summary>
        private void oCompiledModel_Recalculated(object sender, EventArgs e)
        {
            this.OnCompiledModelRecalculated();
        }

        /// <summary>
        /// Lets the user pick simple models from the database and adds each one as a new child with
        /// a unique ChildID, then refreshes with validation and recompiles.
        /// </summary>
        private void btnAddModel_Click(object sender, EventArgs e)
        {
            // Saves any typed ID first, since OnSourceModelChanged below resets the text box from
            // SourceModel.ID.
            this.UpdateModelID(false);

            if (this.SourceModel != null)
            {
                SelectModelForm poSelectForm = new SelectModelForm();
                poSelectForm.AllowMultiSelect = true;

                // Check existing simple models
                List<ModelOverview> poModelOverviewList = new List<ModelOverview>();
                CoreRoutines.LoadModelOverviewsFromDB(poModelOverviewList, EdmlModelTypes.SimpleModel, false, this._dataAccess);
                foreach (ModelOverview poModelOverview in poModelOverviewList)
                {
                    // Locked models are matched by backend ID and never offered. The dialog gets
                    // lightweight models holding only backend ID and name; the full model is
                    // loaded after selection.
                    if (!this.LockedSimpleModelIDs.Contains(poModelOverview.ID))
                    {
                        SimpleModel oModel = new SimpleModel();
                        oModel.BackendID = poModelOverview.ID;
                        oModel.ID = poModelOverview.Name;
                        poSelectForm.SourceItems.Add(oModel);
                    }
                }

                if (poSelectForm.ShowDialog(this) == DialogResult.OK)
                {
                    foreach (AModel poModel in poSelectForm.GetSelectedItems())
                    {
                        SimpleModel poSimpleModel = new SimpleModel();
                        // A selected model that cannot be loaded is skipped without a message.
                        if (CoreRoutines.LoadSimpleModelFromDB(poSimpleModel, poModel.BackendID, this._dataAccess))
                        {
                            ComplexModelChildModelDetail poDetail = new ComplexModelChildModelDetail();
                            poDetail.ParentScene = this.SourceModel.ParentScene;
                            poDetail.ModelBackendID = poSimpleModel.BackendID;
                            poDetail.ModelID = poSimpleModel.ID;
                            poDetail.Model = poSimpleModel;

                            // The first candidate is the model ID plus "Model", then a counter is
                            // appended: for model "Pump" the candidates are "PumpModel",
                            // "PumpModel1", "PumpModel2" until one is unused. Children added
                            // earlier in this loop are already in SourceModel.Models, so picking
                            // the same model twice still gives distinct IDs.
                            string sNewChildID = poDetail.Model.ID + "Model";
                            bool bChildIDIsInUse = true;
                            int iAddedChildIDCount = 1;
                            while (bChildIDIsInUse)
                            {
                                bChildIDIsInUse = false;
                                foreach (ComplexModelChildModelDetail poCheckDetail in SourceModel.Models)
                                {
                                    if (poCheckDetail.ChildID == sNewChildID)
                                    {
                                        bChildIDIsInUse = true;
                                        break;
                                    }
                                }

                                if (bChildIDIsInUse)
                                {
                                    sNewChildID = poDetail.Model.ID + "Model" + iAddedChildIDCount.ToString();
                                    ++iAddedChildIDCount;
                                }
                            }

                            poDetail.ChildID = sNewChildID;
                            this.SourceModel.Models.Add(poDetail);
                        }
                    }
                    // Runs once after all selected models are added, not once per model.
                    this.OnSourceModelChanged(true);
                }
            }
        }

        /// <summary>
        /// Adds a new connection between two children; both sides of the dialog are offered every
        /// current child, and nothing changes if the dialog is cancelled.
        /// </summary>
        private void btnAddModelConnection_Click(object sender, EventArgs e)
        {
            this.UpdateModelID(false);

            EditModelToModelDetailForm oForm = new EditModelToModelDetailForm();
            foreach (ComplexModelChildModelDetail oDetail in this.SourceModel.Models)
            {
                oForm.ModelAOptions.Add(oDetail);
                oForm.ModelBOptions.Add(oDetail);
            }
            oForm.SourceModelDetail = new ModelToModelDetail();

            if (oForm.ShowDialog(this) == DialogResult.OK)
            {
                this.SourceModel.ModelConnections.Add(oForm.SourceModelDetail);
                this.OnSourceModelChanged(true);
            }
        }

        /// <summary>
        /// Edits the first selected connection. The dialog works on a deep clone, so cancelling
        /// leaves the original untouched, and on OK the clone replaces the original in the list.
        /// </summary>
        private void btnEditModelConnection_Click(object sender, EventArgs e)
        {
            this.UpdateModelID(false);

            ModelToModelDetail[] oSelectedDetails = this.oModelToModelList.GetSelectedItems();
            if (oSelectedDetails.Length > 0)
            {
                EditModelToModelDetailForm oForm = new EditModelToModelDetailForm();
                foreach (ComplexModelChildModelDetail oDetail in this.SourceModel.Models)
                {
                    oForm.ModelAOptions.Add(oDetail);
                    oForm.ModelBOptions.Add(oDetail);
                }
                oForm.SourceModelDetail = (ModelToModelDetail)oSelectedDetails[0].DeepClone();

                if (oForm.ShowDialog(this) == DialogResult.OK)
                {
                    for (int iIndex = 0; iIndex < this.SourceModel.ModelConnections.Count; ++iIndex)
                    {
                        // The original is found by reference, so the replacement keeps its
                        // position in ModelConnections.
                        if (this.SourceModel.ModelConnections[iIndex] == oSelectedDetails[0])
                        {
                            this.SourceModel.ModelConnections[iIndex] = oForm.SourceModelDetail;
                        }
                    }

                    this.OnSourceModelChanged(true);
                }
            }
        }

        /// <summary>
        /// Runs when the ID box loses focus after validation; a changed ID refreshes the control,
        /// validates and recompiles.
        /// </summary>
        private void tbxID_Validated(object sender, EventArgs e)
        {
            this.UpdateModelID(true);
        }

        /// <summary>
        /// Asks for confirmation before looking at the selection; if nothing is selected after a
        /// Yes, nothing changes and no refresh happens.
        /// </summary>
        private void btnRemoveModel_Click(object sender, EventArgs e)
        {
            this.UpdateModelID(false);

            if (MessageBox.Show(this, "Are you sure you want to remove the selected child model detail?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                ComplexModelChildModelDetail[] oSelectedDetails = this.oComplexModelDetailList.GetSelectedItems();
                if (oSelectedDetails.Length > 0)
                {
                    foreach (ComplexModelChildModelDetail oDetail in oSelectedDetails)
                    {
                        // Only the child entries are removed; connections are left as they are
                        // here.
                        this.SourceModel.Models.Remove(oDetail);
                    }

                    this.OnSourceModelChanged(true);
                }
            }
        }

        private void btnRemoveModelConnection_Click(object sender, EventArgs e)
        {
            this.UpdateModelID(false);

            if (MessageBox.Show(this, "Are you sure you want to remove the selected model connection detail?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                ModelToModelDetail[] oSelectedDetails = this.oModelToModelList.GetSelectedItems();
                if (oSelectedDetails.Length > 0)
                {
                    foreach (ModelToModelDetail oDetail in oSelectedDetails)
                    {
                        this.SourceModel.ModelConnections.Remove(oDetail);
                    }

                    this.OnSourceModelChanged(true);
                }
            }
        }

        /// <summary>
        /// Edits the first selected child in a dialog offering every simple model from the
        /// database. On OK it adjusts the connections that depend on the old child, replaces the
        /// child, passes the old and new ChildID to ElementsValidationHelper.UpdateChildID, then
        /// refreshes and reselects the edited child.
        /// </summary>
        private void btnEditModel_Click(object sender, EventArgs e)
        {
            this.UpdateModelID(false);

            ComplexModelChildModelDetail[] oSelectedDetails = this.oComplexModelDetailList.GetSelectedItems();
            if (oSelectedDetails.Length > 0)
            {
                EditComplexModelChildModelDetailForm oForm = new EditComplexModelChildModelDetailForm();
                List<SimpleModel> poModelList = new List<SimpleModel>();
                CoreRoutines.LoadSimpleModelsFromDB(poModelList, this._dataAccess);
                foreach (AModel poModel in poModelList)
                {
                    oForm.ModelOptions.Add(poModel);
                }
                // The dialog edits a deep clone so a cancelled dialog leaves the child unchanged
                // and the old values stay available for comparison below.
                oForm.SourceModelDetail = (ComplexModelChildModelDetail)oSelectedDetails[0].DeepClone();

                if (oForm.ShowDialog(this) == DialogResult.OK)
                {
                    for (int iIndex = 0; iIndex < this.SourceModel.Models.Count; ++iIndex)
                    {
                        if (this.SourceModel.Models[iIndex] == oSelectedDetails[0])
                        {
                            // A different backend model invalidates the connection points used by
                            // its connections, so those connections are removed rather than
                            // updated.
                            if (oSelectedDetails[0].ModelBackendID != oForm.SourceModelDetail.ModelBackendID)
                            {
                                List<ModelToModelDetail> poModelToModelDetails = new List<ModelToModelDetail>();
                                foreach (ModelToModelDetail oModelToModelDetail in SourceModel.ModelConnections)
                                {
                                    // Matching is by backend ID, so connections of every child
                                    // that uses the same simple model as the edited child are
                                    // removed too.
                                    if (oModelToModelDetail.ModelA.ModelBackendID == SourceModel.Models[iIndex].ModelBackendID ||
                                        oModelToModelDetail.ModelB.ModelBackendID == SourceModel.Models[iIndex].ModelBackendID)
                                    {
                                        poModelToModelDetails.Add(oModelToModelDetail);
                                    }
                                }
                                foreach (ModelToModelDetail oModelToModelDetail in poModelToModelDetails)
                                {
                                    SourceModel.ModelConnections.Remove(oModelToModelDetail);
                                }
                            }
                            else if (oSelectedDetails[0].ChildID != oForm.SourceModelDetail.ChildID)
                            {
                                // Update the ChildID of the model connections.
                                foreach (ModelToModelDetail oModelToModelDetail in SourceModel.ModelConnections)
                                {
                                    if (oModelToModelDetail.ModelA.ChildID == oSelectedDetails[0].ChildID)
                                    {
                                        oModelToModelDetail.ModelA.ChildID = oForm.SourceModelDetail.ChildID;
                                    }
                                    else if (oModelToModelDetail.ModelB.ChildID == oSelectedDetails[0].ChildID)
                                    {
                                        oModelToModelDetail.ModelB.ChildID = oForm.SourceModelDetail.ChildID;
                                    }
                                }
                            }

                            // The clone takes the original's place by index, keeping the child
                            // order.
                            this.SourceModel.Models[iIndex] = oForm.SourceModelDetail;
                            ElementsValidationHelper.UpdateChildID(this.SourceModel.ParentScene, this.SourceModel, oSelectedDetails[0].ChildID, oForm.SourceModelDetail.ChildID);
                        }
                    }

                    // The list is rebuilt from SourceModel.Models by OnSourceModelChanged, so the
                    // selection array must hold the new object for the reselection below to find
                    // it.
                    oSelectedDetails[0] = oForm.SourceModelDetail;
                    this.OnSourceModelChanged(true);

                    // Reselect all selected items.
                    foreach (ComplexModelChildModelDetail oDetail in oSelectedDetails)
                    {
                        this.oComplexModelDetailList.SetSelection(oDetail, true);
                    }
                }
            }
        }

        /// <summary>
        /// A hidden or shown child only changes what is drawn, so the existing compiled model is
        /// refiltered without recompiling.
        /// </summary>
        private void oComplexModelDetailList_DetailVisibleStateChanged(object sender, EventArgs e)
        {
            if (this.CompiledModel != null)
            {
                this.UpdateCompliedModelProperties(CompiledModel);
            }
        }

        /// <summary>
        /// When the renderer reports no directly selected components or points, a selected render
        /// group may still be active; the first child owning a component in that group is selected
        /// in the list and the search stops there.
        /// </summary>
        private void oComponentRenderer_SelectionChanged(object sender, EventArgs e)
        {
            if (this.oComponentRenderer.SelectedComponentIDs.Count == 0 && this.oComponentRenderer.SelectedPointKeys.Count == 0)
            {
                this.oComplexModelDetailList.ClearSelection();
                foreach (ComplexModelChildModelDetail oDetail in this.SourceModel.Models)
                {
                    if (oDetail.Model != null)
                    {
                        foreach (AComponent oComponent in oDetail.Model.Components)
                        {
                            // Keys are built as "ChildID ComponentID", the same form used for the
                            // render groups.
                            if (oComponentRenderer.IsComponentInSelectedRenderGroup(oDetail.ChildID + " " + oComponent.ID))
                            {
                                this.oComplexModelDetailList.SetSelection(oDetail, true);
                                return;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Runs after a connection point is dragged in the renderer. It finds the child that owns
        /// the dragged point, then the first compiled connection point lying at the drop location,
        /// replaces the dragged child's connections with one to that point, refreshes with
        /// validation, recompiles and reselects the dragged child.
        /// </summary>
        private void oComponentRenderer_PointMoved(object sender, EDMLRenderControl.PointMovedEventArgs e)
        {
            if (this.SourceModel != null)
            {
                #region Find Model
                // The dragged point is identified by e.Name, whose form "ChildID PointID" matches
                // the keys built in UpdateCompliedModelProperties.
                ComplexModelChildModelDetail poTargetModelDetail = null;
                AConnectionPoint poTargetConnectionPoint = null;
                foreach (ComplexModelChildModelDetail oDetail in this.SourceModel.Models)
                {
                    foreach (AConnectionPoint oPoint in oDetail.Model.ConnectionPoints)
                    {
                        if (oDetail.ChildID + " " + oPoint.ID == e.Name)
                        {
                            poTargetModelDetail = oDetail;
                            poTargetConnectionPoint = oPoint;
                            break;
                        }
                    }
                    if (poTargetConnectionPoint != null)
                    {
                        break;
                    }
                }
                #endregion
                #region Find Model B
                // The point found at the drop location becomes side A of the new connection.
                ComplexModelChildModelDetail poModelBModel = null;
                AConnectionPoint poModelBConnectionPoint = null;
                // Get the locations of all connection points in the model.
                foreach (KeyValuePair<string, PointD> oPoint in this.CompiledModel.GetAllConnectionPoints(new System.Drawing.Drawing2D.Matrix()))
                {
                    // Check if the point is close to the location the target point was moved to.
                    if (MathHelpers.PointsAreEqual(new PointD(e.Point), oPoint.Value))
                    {
                        // Locations come from the compiled model, so the key found must be mapped
                        // back to a child and its connection point to build a connection.
                        foreach (ComplexModelChildModelDetail oDetailB in this.SourceModel.Models)
                        {
                            foreach (AConnectionPoint oPointB in oDetailB.Model.ConnectionPoints)
                            {
                                if (oDetailB.ChildID + " " + oPointB.ID == oPoint.Key)
                                {
                                    // We are handling the case where two points can be closer then our custom MathHelpers.PointsAreEqual() range is.
                                    // In that case, we just want to select one of them, so we use the first one we determined that would match.
                                    poModelBModel = oDetailB;
                                    poModelBConnectionPoint = oPointB;
                                    break;
                                }
                            }
                            if (poModelBConnectionPoint != null)
                            {
                                break;
                            }
                        }
                        break;  // We found a model point that is close to the "moved" point, but for some reason it doesn't match any of our added models'
                                // connection points.  Thats probably an anchor point or a connection point that has been session imported from another file and not added to our list.
                                // We will break here because we cannot do anything with this point anyways.
                    }
                }
                #endregion
                // Add new model connection detail if point moves account for model B changes.
                if (poTargetModelDetail != null && poTargetConnectionPoint != null)
                {
                    // Every connection in which the dragged child is side B is removed, not only
                    // those using the dragged point, so dropping a point on an empty spot
                    // disconnects that child.
                    List<ModelToModelDetail> oModelToModelDetailsToRemove = new List<ModelToModelDetail>();
                    foreach (ModelToModelDetail oDetail in SourceModel.ModelConnections)
                    {
                        if (oDetail.ModelB.ChildID == poTargetModelDetail.ChildID)
                        {
                            oModelToModelDetailsToRemove.Add(oDetail);
                        }
                    }
                    foreach (ModelToModelDetail oDetail in oModelToModelDetailsToRemove)
                    {
                        SourceModel.ModelConnections.Remove(oDetail);
                    }
                }

                // A connection is added only when both the dragged point and a point at the drop
                // location were found.
                if (poTargetModelDetail != null && poTargetConnectionPoint != null && poModelBModel != null && poModelBConnectionPoint != null)
                {
                    ModelToModelDetail poNewMTMDetail = new ModelToModelDetail();
                    // Example: dragging "PipeModel Out" onto the location of "ValveModel In" gives
                    // ModelB = PipeModel with point Out and ModelA = ValveModel with point In.
                    poNewMTMDetail.ModelB = poTargetModelDetail;
                    poNewMTMDetail.ModelBConnectionPoint = poTargetConnectionPoint;

                    poNewMTMDetail.ModelA = poModelBModel;
                    poNewMTMDetail.ModelAConnectionPoint = poModelBConnectionPoint;
                    SourceModel.ModelConnections.Add(poNewMTMDetail);
                }

                // Runs even when no point was matched, so every drag triggers validation and a
                // recompile.
                this.OnSourceModelChanged(true);

                // Reselects after the refresh because OnSourceModelChanged rebuilds the list and
                // drops the previous selection.
                if (poTargetModelDetail != null)
                {
                    this.oComplexModelDetailList.SetSelection(poTargetModelDetail, true);
                }
            }
        }

        /// <summary>
        /// Keeps the edit and remove buttons in step with the list selection and mirrors the
        /// selection into the renderer.
        /// </summary>
        private void oComplexModelDetailList_SelectionChanged(object sender, EventArgs e)
        {
            ComplexModelChildModelDetail[] oSelectedDetails = this.oComplexModelDetailList.GetSelectedItems();
            this.btnEditModel.Enabled = oSelectedDetails.Length > 0;
            this.btnRemoveModel.Enabled = oSelectedDetails.Length > 0;

            // Renderer selections are cleared first so only the children selected now stay
            // highlighted.
            this.oComponentRenderer.ClearAllSelections();
            if (oSelectedDetails.Length > 0)
            {
                foreach (ComplexModelChildModelDetail oDetail in oSelectedDetails)
                {
                    if (oDetail.Model != null && oDetail.Model.Components.Count > 0)
                    {
                        // Selecting by the first component's key selects that child's whole render
                        // group; a child with no model or no components is not highlighted.
                        this.oComponentRenderer.SelectRenderGroupFromComponent(oDetail.ChildID + " " + oDetail.Model.Components[0].ID);
                    }
                }
            }
        }
        /// <summary>
        /// Runs on the worker thread; an exception thrown by the compile ends the run and reaches
        /// RunWorkerCompleted through e.Error.
        /// </summary>
        private void bwCompileModel_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            this.RecompileModelThread();
        }

        /// <summary>
        /// Runs on the thread that started the worker. On a restart the flag is cleared before
        /// recompiling, so the new run can set it again. The loading panel stays visible across the
        /// restart and is hidden only when no restart is pending. A run that threw is reported while
        /// the control is on a form.
        /// </summary>
        private void bwCompileModel_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            if (!IsRecompileModelRestartRequired)
            {
                this.SetLoadingState(false, string.Empty);

                if (e.Error != null && FindForm() != null)
                {
                    MessageBox.Show(this, "An error occurred while compiling model:\r\n\r\n" + e.Error.Message,
                        "Compile Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                this.IsRecompileModelRestartRequired = false;
                this.RecompileModel();
            }
        }
    }
}
