/*
 * Hosts the editor for one SimpleModel: text boxes for its ID, inherited type and family settings,
 * lists of its properties, anchor points, connection points and components, and a renderer that
 * draws the compiled result. Almost every edit changes SourceModel first and then calls
 * OnSourceModelChanged, which clears and refills every view and, once the control has been
 * created, starts a background compile. The compile turns the model into a VB script and builds it
 * into a temporary assembly. It creates an instance from that assembly and assigns it to
 * CompiledModel, which asks for a recalculation; the Recalculated event then pushes property
 * values, components, points and snap data into the renderer through the UI thread. Selections are
 * kept in step between the list box, the point list and the renderer, guarded by two flags against
 * re-entry. Initialize must run before compiling or RunValidation, since both read the parameters
 * and data access it stores.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Value;
using WeltaRia.PKLibrary;
using WeltaRiaEditor;
using WeltaRiaEditor.PKScriptGenerator;
using WeltaRiaEditor.Data;

using ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl;
using ZALDETIA.EDMLDesigner.Controls.Forms;

using AEDMLElement = ZALDETIA.EDMLCore.AEDMLElement;
using IComponent = WeltaRia.PKLibrary.IComponent;

#pragma warning disable IDE1006 // Naming Styles
namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ModelControl : UserControl
    {
        #region Member Variables

        /// <summary>
        /// Stored and returned by ParentSceneControl; nothing else in this class reads it.
        /// </summary>
        private SceneControl oParentSceneControl;
        /// <summary>
        /// The editable model. The SourceModel setter moves the FamilyModelChanged subscription
        /// from the old instance to the new one so only the current model can toggle the family
        /// panel.
        /// </summary>
        private SimpleModel oSourceModel;
        /// <summary>
        /// Instance created from the freshly compiled assembly. Every use casts it to
        /// AAdvacnedDrawingParametric, so any value assigned here must derive from that type.
        /// </summary>
        private WeltaRia.PKLibrary.AEDMLElement oCompiledModel;
        private bool bReadOnly;
        /// <summary>
        /// Re-entry guard: while true, changes made to the list box or renderer selection by
        /// OnSelectedComponentsChanged are ignored by the selection handlers instead of feeding
        /// back into SelectedComponents.
        /// </summary>
        private bool bComponentSelectionChanging;
        /// <summary>
        /// Same guard as above, for connection point selection between oConnectionPointList and the
        /// renderer.
        /// </summary>
        private bool bConnectionPointSelectionChanging;

        /// <summary>
        /// True only while RunValidation runs, so tbxID_Validated copies the ID into the model
        /// without rebuilding the whole view in the middle of validation.
        /// </summary>
        private bool bRunningValidation;

        /// <summary>
        /// Passed to CompileModel on every compile; stays null until Initialize is called.
        /// </summary>
        private ScriptGenerationParameters m_oScriptGenerationParameters = null;

        /// <summary>
        /// Set when a compile is requested while the worker is busy;
        /// bwCompileModel_RunWorkerCompleted reads it to start one more compile after the cancelled
        /// run ends.
        /// </summary>
        private bool bIsRecompileModelRestartRequired;

        /// <summary>
        /// Used by RunValidation to load existing model and base component names for the uniqueness
        /// check.
        /// </summary>
        private IEditorDataAccess _dataAccess = null;

        #endregion

        #region Delegates

        /// <summary>
        /// Each of these delegates has the standard sender and EventArgs shape; they exist only to
        /// type the matching public events below.
        /// </summary>
        public delegate void SourceModelChangedHandler(object sender, EventArgs e);
        public delegate void CompiledModelUpdatedHandler(object sender, EventArgs e);
        public delegate void CompiledModelRecalculatedHandler(object sender, EventArgs e);
        public delegate void SourceModelPropertiesChangedHandler(object sender, EventArgs e);
        public delegate void SourceModelComponentsChangedHandler(object sender, EventArgs e);

        #endregion

        #region Public Events

        /// <summary>
        /// Raised at the end of OnSourceModelChanged, after every view has been refilled, including
        /// when the model was set to null.
        /// </summary>
        public event SourceModelChangedHandler SourceModelChanged;
        public event CompiledModelUpdatedHandler CompiledModelUpdated;
        public event CompiledModelRecalculatedHandler CompiledModelRecalculated;
        public event SourceModelPropertiesChangedHandler SourceModelPropertiesChanged;
        public event SourceModelComponentsChangedHandler SourceModelComponentsChanged;
        public event EventHandler ReadOnlyStateChanged;
        public event EventHandler SelectedComponentsChanged;
        public event EventHandler SelectedConnectionPointsChanged;

        #endregion

        #region Constructors

        /// <summary>
        /// Builds the child controls, then scales the top panel height to the screen DPI.
        /// </summary>
        public ModelControl()
        {
            InitializeComponent();

            using (Graphics g = CreateGraphics())
            {
                // 25 pixels at 96 DPI, scaled linearly. At 120 DPI: 25 * 120 / 96 = 31.25, which
                // Convert.ToInt32 rounds to 31.
                scMain.SplitterDistance = Convert.ToInt32(25 * g.DpiY / 96);
            }
        }

        /// <summary>
        /// Stores the script parameters and data access; call it before the first compile or
        /// validation, since both pass these values on.
        /// </summary>
        public void Initialize(ScriptGenerationParameters ScriptGenerationParameters, IEditorDataAccess dataAccess)
        {
            m_oScriptGenerationParameters = ScriptGenerationParameters;
            _dataAccess = dataAccess;
        }
        #endregion

        #region Public Properties

        public SceneControl ParentSceneControl
        {
            get
            {
                return oParentSceneControl;
            }
            set
            {
                // The comparison only skips a redundant assignment; setting this property has no
                // other effect.
                if (oParentSceneControl != value)
                {
                    oParentSceneControl = value;
                }
            }
        }

        public SimpleModel SourceModel
        {
            get
            {
                return oSourceModel;
            }
            set
            {
                // Nothing happens when the same instance is assigned again, so reassigning the
                // current model does not refresh the view; call paths that need a refresh use
                // OnSourceModelChanged directly.
                if (oSourceModel != value)
                {
                    // Unsubscribe before replacing so the previous model can no longer toggle the
                    // family panel of this control.
                    if (oSourceModel != null)
                    {
                        oSourceModel.FamilyModelChanged -= new EventHandler(
                            oSourceModel_FamilyModelChanged);
                    }

                    oSourceModel = value;

                    if (oSourceModel != null)
                    {
                        oSourceModel.FamilyModelChanged += new EventHandler(
                            oSourceModel_FamilyModelChanged);
                    }

                    // Clears all views and, if the new model is not null, refills them and starts
                    // a compile.
                    OnSourceModelChanged();
                }
            }
        }

        public WeltaRia.PKLibrary.AEDMLElement CompiledModel
        {
            get
            {
                return oCompiledModel;
            }
            set
            {
                // Only a different instance moves the Recalculated subscription and triggers a
                // recalculation.
                if (oCompiledModel != value)
                {
                    // Detach from the old compiled instance so its late recalculations do not
                    // overwrite the renderer with stale data.
                    if (oCompiledModel != null)
                    {
                        ((AAdvacnedDrawingParametric)oCompiledModel).Recalculated -= new AAdvacnedDrawingParametric.RecalculatedEventHandler(
                            oCompiledModel_Recalculated);
                    }

                    oCompiledModel = value;

                    // Reads the property, which already returns the new value, so this tests the
                    // freshly assigned instance.
                    if (CompiledModel != null)
                    {
                        ((AAdvacnedDrawingParametric)oCompiledModel).Recalculated += new AAdvacnedDrawingParametric.RecalculatedEventHandler(
                            oCompiledModel_Recalculated);
                    }

                    // Runs Recalculate on the new instance, which in turn raises Recalculated and
                    // fills the renderer.
                    OnCompiledModelUpdated();
                }
            }
        }

        public bool ReadOnly
        {
            get
            {
                return bReadOnly;
            }
            set
            {
                // No equality check: every assignment re-applies the enabled state and raises
                // ReadOnlyStateChanged.
                bReadOnly = value;

                OnReadOnlyStateChanged();
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Shows or hides the overlay panel with a message. When called from the compile worker,
        /// the call is re-posted to the UI thread with Invoke, which blocks the worker until the UI
        /// thread has applied it.
        /// </summary>
        protected void SetLoadingState(bool Loading, string Message)
        {
            //This may be called on a background thread
            //that didn't create the control

            if (pnlLoading.InvokeRequired || lblLoadingMessage.InvokeRequired)
            {
                // Wraps this same method so the second call, now on the UI thread, takes the else
                // branch.
                SetLoadingStateDelegate d = new
                    SetLoadingStateDelegate(SetLoadingState);

                Invoke(d, new object[] { Loading,Message });
            }
            else
            {
                // The panel is docked to fill by InitializeUI, so showing it covers the editor
                // while work is pending.
                pnlLoading.Visible = Loading;
                lblLoadingMessage.Text = Message;
            }
        }

        delegate void SetLoadingStateDelegate(bool Loading, string Message);

        /// <summary>
        /// Copies results of the compiled instance into the views: each source property's current
        /// value into the property list, then components, anchor points and connection points into
        /// the renderer, then snap points and snap lines. Like SetLoadingState, it re-invokes
        /// itself on the UI thread when called from the compile worker.
        /// </summary>
        protected void UpdateCompliedModelProperties(WeltaRia.PKLibrary.AEDMLElement CompiledModel)
        {
            if (oComponentRenderer.InvokeRequired ||
                oPropertyList.InvokeRequired)
            {
                UpdateCompliedModelPropertiesDelegate d = new
                    UpdateCompliedModelPropertiesDelegate(
                    UpdateCompliedModelProperties);

                this.Invoke(d, new object[] { CompiledModel });
            }
            else
            {
                // Values are looked up by the source property ID, so a property renamed in the
                // source but not yet recompiled is read under its new ID from the old instance.
                foreach (AProperty p in SourceModel.Properties)
                {
                    string sValue = CompiledModel.GetPropertyValue(p.ID);

                    oPropertyList.SetPropertyValue(p, sValue);
                }


                // Each list is cleared before refilling so repeated recalculations replace the
                // drawing instead of adding to it.
                oComponentRenderer.SourceComponents.Clear();
                // An identity matrix is passed, so components come back in the model's own
                // coordinates.
                foreach (IComponent l in CompiledModel.GetAllComponents(new System.Drawing.Drawing2D.Matrix()))
                {
                    oComponentRenderer.SourceComponents.Add(l);
                }

                oComponentRenderer.SourcePoints.Clear();
                // Anchor and connection points share one SourcePoints list keyed by name;
                // selection code later matches connection point IDs against these keys.
                foreach (KeyValuePair<string, PointD> p in CompiledModel.GetAllAnchorPoints(new System.Drawing.Drawing2D.Matrix()))
                {
                    oComponentRenderer.SourcePoints.Add(new KeyValuePair<string, PointF>(
                        p.Key, p.Value.GeneratePointF()));
                }

                foreach (KeyValuePair<string, PointD> p in CompiledModel.GetAllConnectionPoints(new System.Drawing.Drawing2D.Matrix()))
                {
                    oComponentRenderer.SourcePoints.Add(new KeyValuePair<string, PointF>(
                        p.Key, p.Value.GeneratePointF()));
                }

                // Snap targets are every vertex of the compiled shape plus the midpoint of each of
                // its components.
                oComponentRenderer.SnapPoints.Clear();
                foreach (PointD p in ((AAdvacnedDrawingParametric)CompiledModel).GetAllVerticies())
                {
                    oComponentRenderer.SnapPoints.Add(p.GeneratePointF());
                }

                foreach (IComponent l in ((AAdvacnedDrawingParametric)CompiledModel).Components)
                {
                    oComponentRenderer.SnapPoints.Add(l.MidPoint.GeneratePointF());
                }

                // Every compiled component is also offered as a line to snap to.
                oComponentRenderer.SnapLines.Clear();
                foreach (IComponent l in ((AAdvacnedDrawingParametric)CompiledModel).Components)
                {
                    oComponentRenderer.SnapLines.Add(l);
                }
            }
        }

        delegate void UpdateCompliedModelPropertiesDelegate(WeltaRia.PKLibrary.AEDMLElement CompiledModel);

        public bool ComponentSelectionChanging
        {
            get
            {
                return bComponentSelectionChanging;
            }
            // Only this class can set the flag; callers outside can only observe whether a
            // selection sync is in progress.
            protected set
            {
                if (bComponentSelectionChanging != value)
                {
                    bComponentSelectionChanging = value;
                }
            }
        }

        public bool ConnectionPointSelectionChanging
        {
            get
            {
                return bConnectionPointSelectionChanging;
            }
            protected set
            {
                if (bConnectionPointSelectionChanging != value)
                {
                    bConnectionPointSelectionChanging = value;
                }
            }
        }

        protected bool RunningValidation
        {
            get
            {
                return bRunningValidation;
            }
            set
            {
                if (bRunningValidation != value)
                {
                    bRunningValidation = value;
                }
            }
        }

        /// <summary>
        /// Read and cleared only by bwCompileModel_RunWorkerCompleted, which runs on the UI thread.
        /// </summary>
        private bool IsRecompileModelRestartRequired
        {
            get
            {
                return bIsRecompileModelRestartRequired;
            }
            set
            {
                bIsRecompileModelRestartRequired = value;
            }
        }

        /// <summary>
        /// Starts a compile, or if one is running, marks a restart and cancels it. Several edits
        /// during one compile collapse into a single restart: three quick edits set the flag three
        /// times, and only one new compile follows.
        /// </summary>
        private void RecompileModel()
        {
            if (!bwCompileModel.IsBusy)
            {
                bwCompileModel.RunWorkerAsync();
            }
            else
            {
                // The flag is set before cancelling so the completion handler sees it and restarts
                // instead of hiding the overlay.
                IsRecompileModelRestartRequired = true;

                bwCompileModel.CancelAsync();
            }
        }

        /// <summary>
        /// Body of DoWork, so it runs on the worker thread; UI updates go through SetLoadingState
        /// and UpdateCompliedModelProperties, which re-post themselves.
        /// </summary>
        private void RecompileModelThread()
        {
            SetLoadingState(true, "Compiling model...");

            // GetTempFileName creates an empty .tmp file, deleted once its name is taken, and the
            // compiler writes under a .dll name. For example, "tmp4A2B.tmp" becomes "tmp4A2B.dll".
            string sTempFilePath = Path.GetTempFileName();
            string sDLLLocation = sTempFilePath.Replace(
                ".tmp", ".dll");
            File.Delete(sTempFilePath);
            // Filled by CompileModel; stays null only if the compiler call throws.
            CompilerResults oResults = null;

            // Asks the CodeDom provider for the compiler version named by SourceCodeHelper.
            Dictionary<string, string> oProviderParams = new Dictionary<string, string>();
            oProviderParams.Add("CompilerVersion", SourceCodeHelper.CompilerVersion);

            // The model is rendered as VB source and built to the temporary DLL path computed
            // above.
            if (ModelControl.CompileModel(SourceModel, CodeDomProvider.CreateProvider("VB", oProviderParams),
                CoreRoutines.GenerateCompileParameters(sDLLLocation), m_oScriptGenerationParameters, out oResults))
            {
                // A cancel requested during the compile is honoured only here; the compile itself
                // runs to completion and its result is discarded so the restarted compile can
                // replace it.
                if (bwCompileModel.CancellationPending)
                {
                    return;
                }

                // The generated script must declare a type named after the model ID in this
                // namespace. For example, ID "Bracket" is looked up as
                // "WeltaRia.PKLibrary.Bracket", which is why RunValidation restricts
                // IDs to identifier-like names. Setting CompiledModel here runs
                // OnCompiledModelUpdated and Recalculate on the worker thread.
                CompiledModel = (WeltaRia.PKLibrary.AEDMLElement)oResults.CompiledAssembly.CreateInstance(
                    "WeltaRia.PKLibrary." + SourceModel.ID);
            }
            else
            {
                // A cancelled run shows no error, because the restart will compile the newer
                // source.
                if (bwCompileModel.CancellationPending)
                {
                    return;
                }

                // Lists every compiler message, one per line, after a fixed header.
                StringBuilder sbMessage = new StringBuilder();

                sbMessage.AppendLine("An error occurred while compiling model:\r\n\r\n");

                foreach (CompilerError e in oResults.Errors)
                {
                    sbMessage.AppendLine(e.ErrorText);
                }

                ScrollableMessageBoxForm.Show(
                    "Compile Error", sbMessage.ToString());
            }
        }

        /// <summary>
        /// Builds the standalone script of SourceModel and compiles it with the given provider and
        /// parameters. Results is always assigned when no exception escapes. Returns true only when
        /// Results.Errors is empty; that collection also holds warnings, so a warning alone yields
        /// false.
        /// </summary>
        internal static bool CompileModel(AModel SourceModel, CodeDomProvider CodeProvider,
            CompilerParameters SourceCompileParameters, 
            ScriptGenerationParameters ScriptGenerationParameters, 
            out CompilerResults Results)
        {
            Results = null;
            // The current directory is process-wide. It is switched to the application start
            // folder for the compile, and the finally block restores it even when script
            // generation or compiling throws.
            string aCurrentDirectory = Directory.GetCurrentDirectory();
            Directory.SetCurrentDirectory(System.Windows.Forms.Application.StartupPath);

            try
            {
                Results = CodeProvider.CompileAssemblyFromSource(SourceCompileParameters,
                        SourceModel.GenerateStandaloneScript(CodeProvider, ScriptGenerationParameters));
            }
            finally
            {
                Directory.SetCurrentDirectory(aCurrentDirectory);
            }

            if (Results.Errors.Count > 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Requests a cancel of a running compile; when the worker is idle nothing happens.
        /// </summary>
        public void CancelRecompile()
        {
            if (bwCompileModel.IsBusy)
            {
                bwCompileModel.CancelAsync();
            }
        }

        /// <summary>
        /// Checks the ID typed in tbxID and returns false on the first kind of failure found,
        /// showing a message box for each clash. The regex accepts "Bracket2" but rejects
        /// "2Bracket", "Bracket 2" and an empty box, since the pattern needs a leading letter.
        /// </summary>
        public bool RunValidation()
        {
            bool isValid = true;

            // Makes the Validated handler of tbxID, triggered by Validate below, write the ID
            // without rebuilding the view.
            RunningValidation = true;

            // Forces pending edits in the focused child control through its Validating and
            // Validated events before the text is checked.
            this.Validate();

            //Model ID can not start with a number
            //Model ID can only contain alpha-numeric characters
            Regex r = new Regex("^[a-zA-Z][0-9a-zA-Z]*$");
            if (!r.IsMatch(tbxID.Text))
            {
                MessageBox.Show(this, "Model names cannot start with a number, " +
                    "can only contain alphanumeric values, and cannot have spaces.",
                    "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                isValid = false;
            }
            else
            {
                //Model IDs in the library must 
                //be unique (and be different from 
                //base component names)
                List<ModelOverview> aDataModels = new List<ModelOverview>();
                // The name check is skipped entirely if loading the overviews reports failure.
                if (CoreRoutines.LoadModelOverviewsFromDB(
                    aDataModels, EdmlModelTypes.Model, false, _dataAccess))
                {
                    foreach (ModelOverview o in aDataModels)
                    {
                        // Comparison ignores case, so "bracket" clashes with an existing
                        // "Bracket"; the record with this model's own BackendID is excluded so
                        // re-validating a saved model does not clash with itself.
                        if (o.ID != SourceModel.BackendID &&
                            o.Name.ToUpper() == tbxID.Text.ToUpper())
                        {
                            MessageBox.Show(this,
                                "A model called \"" + o.Name +
                                "\" already exists in the system.  Please " +
                                "change the name of the current model to be unique.",
                                "Validation Error",
                                MessageBoxButtons.OK, 
                                MessageBoxIcon.Error);
                            isValid = false;
                        }
                    }
                }

                // Base component names are only checked when the model names passed, so at most
                // one group of clash messages is shown per run.
                if (isValid && CoreRoutines.LoadModelOverviewsFromDB(
                    aDataModels, EdmlModelTypes.BaseComponent, false, _dataAccess))
                {
                    foreach (ModelOverview o in aDataModels)
                    {
                        if (o.ID != SourceModel.BackendID &&
                            o.Name.ToUpper() == tbxID.Text.ToUpper())
                        {
                            MessageBox.Show(this,
                                "A model called \"" + o.Name +
                                "\" already exists in the system.  Please " +
                                "change the name of the current model to be unique.",
                                "Validation Error",
                                MessageBoxButtons.OK, 
                                MessageBoxIcon.Error);
                            isValid = false;
                        }
                    }
                }
            }

            // Cleared before returning so later Validated events rebuild the view again.
            RunningValidation = false;

            return isValid;
        }

        /// <summary>
        /// Copies the tbxID text into the model when it differs. Button handlers call it with false
        /// before editing, because their own OnSourceModelChanged call rewrites tbxID from the
        /// model and would otherwise drop text typed but not yet validated.
        /// </summary>
        private void UpdateModelID(bool CallChanged)
        {
            if (SourceModel != null)
            {
                if (SourceModel.ID != tbxID.Text)
                {
                    SourceModel.ID = tbxID.Text;

                    if (CallChanged)
                    {
                        OnSourceModelChanged();
                    }
                }
            }
        }

        /// <summary>
        /// Called from OnLoad, so the overlay panel starts hidden and fills the control when shown.
        /// </summary>
        private void InitializeUI()
        {
            pnlLoading.Dock = DockStyle.Fill;
            pnlLoading.Visible = false;
        }

        /// <summary>
        /// Removes items from the last index down, so each RemoveAt leaves the indexes still to be
        /// visited unchanged.
        /// </summary>
        public void SafeClearListBox(System.Windows.Forms.ListBox listBox)
        {
            for (int i = listBox.Items.Count - 1; i >= 0; i--)
            {
                listBox.Items.RemoveAt(i);
            }
        }
        #endregion

        #region Protected Methods

        /// <summary>
        /// Rebuilds the view from SourceModel: clears every list, selection and renderer
        /// collection, refills them from the model, then compiles if the control has been created,
        /// and finally raises SourceModelChanged. A model assigned before the control is created is
        /// shown but not compiled by this call.
        /// </summary>
        protected virtual void OnSourceModelChanged()
        {
            tbxID.ResetText();
            tbxInheritedType.ResetText();
            cbxFamilyModel.ResetText();
            tbxDefaultFamilyType.ResetText();
            oPropertyList.SourceProperties.Clear();

            SafeClearListBox(lbComponents);
            oAnchorPointList.SourcePoints.Clear();
            oConnectionPointList.SourcePoints.Clear();
            // The selection lists are cleared directly without calling the change methods, so the
            // list and renderer highlights are not re-synced here.
            SelectedComponents.Clear();
            SelectedConnectionPoints.Clear();
            oComponentRenderer.SourceComponents.Clear();
            oComponentRenderer.SourcePoints.Clear();
            oComponentRenderer.SelectedComponentIDs.Clear();
            oComponentRenderer.SelectedPointKeys.Clear();

            if (SourceModel != null)
            {
                oPropertyList.AddItems(SourceModel.Properties.ToArray());
                lbComponents.Items.AddRange(SourceModel.Components.ToArray());
                oAnchorPointList.AddItems(SourceModel.AnchorPoints.ToArray());
				oConnectionPointList.AddItems(SourceModel.ConnectionPoints.ToArray());
                // SelectedConnectionPoints was cleared just above, so both buttons are disabled
                // after every rebuild until a point is selected again.
                btnEditConnectionPoint.Enabled = SelectedConnectionPoints.Count > 0;
                btnRemoveConnectionPoint.Enabled = SelectedConnectionPoints.Count > 0;

                tbxID.Text = SourceModel.ID;
                tbxInheritedType.Text = SourceModel.InheritedType;
                // Setting Checked raises CheckedChanged when the value differs; that handler
                // writes the same value back and re-enters this method once, and the nested pass
                // finds the box already matching.
                cbxFamilyModel.Checked = SourceModel.FamilyModel;
                tbxDefaultFamilyType.Text = SourceModel.DefaultFamilyType;

                // Set directly as well, because FamilyModelChanged only fires when the model's
                // value changes.
                pnlDefaultFamilyType.Visible = SourceModel.FamilyModel;

                // Created is false until the window handle exists, so no compile starts during
                // early setup.
                if (this.Created)
                {
                    RecompileModel();
                }
            }

            if (SourceModelChanged != null)
            {
                SourceModelChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// For a non-null instance, shows the overlay, resets the renderer view and recalculates;
        /// the Recalculated event then leads to OnCompiledModelRecalculated. When called from the
        /// compile worker this runs on the worker thread.
        /// </summary>
        protected virtual void OnCompiledModelUpdated()
        {
            if (CompiledModel != null)
            {
                SetLoadingState(true, "Recalculating model...");

                oComponentRenderer.ResetView();
                ((AAdvacnedDrawingParametric)CompiledModel).Recalculate();
            }

            if (CompiledModelUpdated != null)
            {
                CompiledModelUpdated(this, new EventArgs());
            }
        }
        
        /// <summary>
        /// Runs after each recalculation, from the compile worker or from property edits on the UI
        /// thread. The cancel checks before and after the update skip the rest of the work when a
        /// restart is pending, leaving the overlay visible for the next compile.
        /// </summary>
        protected virtual void OnCompiledModelRecalculated()
        {
            SetLoadingState(true, "Updating properties...");

            if (bwCompileModel.CancellationPending)
            {
                return;
            }

            UpdateCompliedModelProperties(CompiledModel);

            if (bwCompileModel.CancellationPending)
            {
                return;
            }

            if (CompiledModelRecalculated != null)
            {
                CompiledModelRecalculated(this, new System.EventArgs());
            }

            // Hides the overlay only after the views were refreshed and the event raised.
            SetLoadingState(false, string.Empty);
        }

        protected virtual void OnSourceModelPropertiesChanged()
        {
            if (SourceModelPropertiesChanged != null)
            {
                SourceModelPropertiesChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSourceModelComponentsChanged()
        {
            if (SourceModelComponentsChanged != null)
            {
                SourceModelComponentsChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Enables or disables the editing controls together; the inherited type box, the family
        /// controls and the anchor point list are not changed here.
        /// </summary>
        protected virtual void OnReadOnlyStateChanged()
        {
            tbxID.Enabled = !ReadOnly;
            toolStrip1.Enabled = !ReadOnly;
            toolStrip2.Enabled = !ReadOnly;
            toolStrip3.Enabled = !ReadOnly;
            toolStrip4.Enabled = !ReadOnly;
            oPropertyList.Enabled = !ReadOnly;
            oConnectionPointList.Enabled = !ReadOnly;
            oComponentRenderer.Enabled = !ReadOnly;

            if (ReadOnlyStateChanged != null)
            {
                ReadOnlyStateChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Components chosen in either the list box or the renderer; OnSelectedComponentsChanged
        /// mirrors this list into both views.
        /// </summary>
        private BindingList<AComponent> oSelectedComponents = new BindingList<AComponent>();
        public BindingList<AComponent> SelectedComponents
        {
            get
            {
                return oSelectedComponents;
            }
        }

        /// <summary>
        /// Pushes SelectedComponents into the list box and the renderer while the guard is set, so
        /// the selection events these changes raise are ignored. SelectedComponentsChanged is
        /// raised whether or not the sync ran.
        /// </summary>
        protected virtual void OnSelectedComponentsChanged()
        {
            if (!ComponentSelectionChanging)
            {
                ComponentSelectionChanging = true;

                // Clearing the list box raises its selection event; the guard set just above makes
                // the handler return without touching SelectedComponents.
                lbComponents.ClearSelected();
                oComponentRenderer.SelectedComponentIDs.Clear();
                foreach (AComponent l in SelectedComponents)
                {

                    foreach (AComponent l2 in lbComponents.Items)
                    {
                        // Matched by the string form of UniqueID; the renderer uses the same
                        // string as each compiled component ID, compared below.
                        if (l.UniqueID.ToString() == l2.UniqueID.ToString())
                        {
                            lbComponents.SelectedItems.Add(l2);
                            break;
                        }
                    }

                    foreach (IComponent l2 in oComponentRenderer.SourceComponents)
                    {
                        if (l.UniqueID.ToString() == l2.ID)
                        {
                            oComponentRenderer.SelectedComponentIDs.Add(l2.ID);
                        }
                    }
                }

                ComponentSelectionChanging = false;
            }

            if (SelectedComponentsChanged != null)
            {
                SelectedComponentsChanged(this, new EventArgs());
            }
        }

        private BindingList<AConnectionPoint> oSelectedConnectionPoints = 
            new BindingList<AConnectionPoint>();
        public BindingList<AConnectionPoint> SelectedConnectionPoints
        {
            get
            {
                return oSelectedConnectionPoints;
            }
        }

        /// <summary>
        /// Pushes SelectedConnectionPoints into the point list and the renderer under the guard,
        /// and enables the edit and remove buttons only when at least one point is selected.
        /// </summary>
        protected virtual void OnSelectedConnectionPointsChanged()
        {
            if (!ConnectionPointSelectionChanging)
            {
                ConnectionPointSelectionChanging = true;

                btnEditConnectionPoint.Enabled = SelectedConnectionPoints.Count > 0;
                btnRemoveConnectionPoint.Enabled = SelectedConnectionPoints.Count > 0;

                oConnectionPointList.ClearSelection();
                oComponentRenderer.SelectedPointKeys.Clear();
                foreach (AConnectionPoint p in SelectedConnectionPoints)
                {

                    foreach (AConnectionPoint p2 in oConnectionPointList.SourcePoints)
                    {
                        // Matched by ID, so every list entry sharing that ID is selected.
                        if (p.ID == p2.ID)
                        {
                            oConnectionPointList.SetSelection(p2, true);
                        }
                    }

                    // Renderer keys cover anchor and connection points alike; only keys equal to a
                    // selected connection point ID are highlighted.
                    foreach (KeyValuePair<string, PointF> p2 in oComponentRenderer.SourcePoints)
                    {
                        if (p.ID == p2.Key)
                        {
                            oComponentRenderer.SelectedPointKeys.Add(p2.Key);
                        }
                    }
                }

                ConnectionPointSelectionChanging = false;
            }

            if (SelectedConnectionPointsChanged != null)
            {
                SelectedConnectionPointsChanged(this, new EventArgs());
            }
        }

        #endregion

        #region Overridden Methods

        protected override void OnLoad(EventArgs e)
        {
            // The base call runs first so Load subscribers see the control before the overlay is
            // reset.
            base.OnLoad(e);

            InitializeUI();
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Applies the new value to the compiled instance and recalculates without changing
        /// SourceModel or recompiling, so the drawing reflects the value only until the next
        /// compile.
        /// </summary>
        private void oPropertyList_PropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
        {
            if (CompiledModel != null)
            {
                CompiledModel.SetPropertyValue(e.SourceProperty.ID, e.NewValue);
                ((AAdvacnedDrawingParametric)CompiledModel).Recalculate();
            }
        }

        /// <summary>
        /// Raised by the compiled instance after each Recalculate; subscribed in the CompiledModel
        /// setter.
        /// </summary>
        private void oCompiledModel_Recalculated(object sender, EventArgs e)
        {
            OnCompiledModelRecalculated();
        }
                
        /// <summary>
        /// Starts from a default Double property with a static value of 0, lets the dialog edit it,
        /// and adds every edited value to the model only when the dialog returns OK.
        /// </summary>
        private void btnAddProperty_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            StandardProperty oNewProperty = new StandardProperty("NewProperty", "Double",
                "dNewProperty", new StaticValue("0", "Double"));

            AdvancedGraphicalEditPropertyDetailsForm oPropertyEditor =
                new AdvancedGraphicalEditPropertyDetailsForm();

            oPropertyEditor.SourceProperties.Add(new KeyValuePair<AEDMLElement, AEDMLElement>(
                oNewProperty, oNewProperty));

            if (oPropertyEditor.ShowDialog(this) == DialogResult.OK)
            {
                foreach (KeyValuePair<AEDMLElement, AEDMLElement> p in oPropertyEditor.SourceProperties)
                {
                    // The dialog list holds pairs of original and edited element; the edited one,
                    // in Value, is what gets stored.
                    SourceModel.Properties.Add((AProperty)p.Value);
                }

                OnSourceModelPropertiesChanged();
                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// Passes the model's property list to the dialog and, on OK, replaces the whole list with
        /// the dialog's result, so its order and contents become the model's.
        /// </summary>
        private void btnEditProperty_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            EditPropertiesForm oEditPropertiesForm = new EditPropertiesForm();
            // ParentForm must be set, as the dialog icon is taken from it.
            oEditPropertiesForm.Icon = this.ParentForm.Icon;

            foreach (AProperty p in SourceModel.Properties)
            {
                oEditPropertiesForm.Properties.Add(p);
            }

            if (oEditPropertiesForm.ShowDialog(this) == DialogResult.OK)
            {
                SourceModel.Properties.Clear();

                foreach (AProperty p in oEditPropertiesForm.Properties)
                {
                    SourceModel.Properties.Add(p);
                }

                OnSourceModelPropertiesChanged();
                OnSourceModelChanged();
            }
        }

        private void btnRemoveProperty_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            // Removes every selected property after one confirmation, then refreshes and
            // recompiles.
            if (MessageBox.Show(this, "Are you sure you want to remove the selected property?",
                "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                foreach (AProperty p in oPropertyList.GetSelectedProperties())
                {
                    SourceModel.Properties.Remove(p);
                }

                OnSourceModelPropertiesChanged();
                OnSourceModelChanged();
            }
        }

        private void btnRemoveComponent_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            // Every component selected in the list box is removed after a single confirmation; the
            // rebuild that follows clears the selection.
            if(MessageBox.Show(this, "Are you sure you want to remove the selected component?",
                "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                foreach (AComponent c in lbComponents.SelectedItems)
                {
                    SourceModel.Components.Remove(c);
                }

                OnSourceModelComponentsChanged();
                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// Translates the renderer's selection into model objects: components by UniqueID string,
        /// points by key against connection point IDs. Selected anchor points have no matching
        /// connection point, so they add nothing to SelectedConnectionPoints.
        /// </summary>
        private void oComponentRenderer_SelectionChanged(object sender, EventArgs e)
        {
            if (!ComponentSelectionChanging)
            {
                SelectedComponents.Clear();

                foreach (IComponent l in oComponentRenderer.GetSelectedComponents())
                {
                    foreach (AComponent l2 in SourceModel.Components)
                    {
                        if (l.ID == l2.UniqueID.ToString())
                        {
                            SelectedComponents.Add(l2);
                        }
                    }
                }

                OnSelectedComponentsChanged();
            }

            if (!ConnectionPointSelectionChanging)
            {
                SelectedConnectionPoints.Clear();

                foreach (KeyValuePair<string, PointF> p in oComponentRenderer.GetSelectedPoints())
                {
                    foreach (AConnectionPoint p2 in SourceModel.ConnectionPoints)
                    {
                        if (p.Key == p2.ID)
                        {
                            SelectedConnectionPoints.Add(p2);
                        }
                    }
                }

                OnSelectedConnectionPointsChanged();
            }
        }

        /// <summary>
        /// During RunValidation the ID is stored without a rebuild; otherwise a changed ID rebuilds
        /// the view and starts a recompile.
        /// </summary>
        private void tbxID_Validated(object sender, EventArgs e)
        {
            if (RunningValidation)
            {
                UpdateModelID(false);
            }
            else
            {
                UpdateModelID(true);
            }
        }

        /// <summary>
        /// Only a changed value is stored, and only then is the view rebuilt and recompiled.
        /// </summary>
        private void tbxInheritedType_Validated(object sender, EventArgs e)
        {
            if (SourceModel != null)
            {
                if (SourceModel.InheritedType != tbxInheritedType.Text)
                {
                    SourceModel.InheritedType = tbxInheritedType.Text;

                    OnSourceModelChanged();
                }
            }
        }

        #endregion

        private void oComponentRenderer_DrawRegionClicked(object sender, DrawRegionLocationEventArgs e)
        {
        }

        /// <summary>
        /// Opens the add dialog for this component kind, giving it the compiled components as a
        /// backdrop, and adds the result only when the dialog returns OK with a component.
        /// </summary>
        private void btnAddSPEPLine_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            AddComponentForm f = new AddComponentForm();
            f.NewComponentType = AddComponentControl.NewComponentTypes.
                StartPointEndPointLine;

            // Without braces the if covers the foreach, so with no compiled model the dialog
            // starts with no backdrop.
            if (CompiledModel != null)
			foreach (IComponent l in ((AAdvacnedDrawingParametric)CompiledModel).Components)
            {
                f.RenderComponents.Add(l);
            }

            if (f.ShowDialog(this) == DialogResult.OK &&
                f.NewComponent != null)
            {
                SourceModel.Components.Add(f.NewComponent);

                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// Same flow as the handler above, for the other line kind the dialog offers.
        /// </summary>
        private void btnAddSPALLine_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            AddComponentForm f = new AddComponentForm();
            f.NewComponentType = AddComponentControl.NewComponentTypes.
                StartPointLengthAngleLine;

            if (CompiledModel != null)
			foreach (IComponent l in ((AAdvacnedDrawingParametric)CompiledModel).Components)
            {
                f.RenderComponents.Add(l);
            }

            if (f.ShowDialog(this) == DialogResult.OK &&
                f.NewComponent != null)
            {
                SourceModel.Components.Add(f.NewComponent);

                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// This kind is refused while the model has no components yet; otherwise the flow matches
        /// the two line handlers above.
        /// </summary>
        private void btnAddLPALLine_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            if (SourceModel.Components.Count > 0)
            {
                AddComponentForm f = new AddComponentForm();
                f.NewComponentType = AddComponentControl.NewComponentTypes.
                    LastPointLengthAngleLine;
                
                if (CompiledModel != null)
                foreach (IComponent l in ((AAdvacnedDrawingParametric)CompiledModel).Components)
                {
                    f.RenderComponents.Add(l);
                }

                if (f.ShowDialog(this) == DialogResult.OK &&
                    f.NewComponent != null)
                {
                    SourceModel.Components.Add(f.NewComponent);

                    OnSourceModelChanged();
                }
            }
            else
            {
                MessageBox.Show(this, "You cannot add this type of component until " +
                    "one or more standard components have been added.",
                    "Component Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Edits clones of the selected anchor points; on OK each original is replaced in the model
        /// by its edited clone, and on cancel the originals stay untouched.
        /// </summary>
        private void btnEditAnchorPoint_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            AConnectionPoint[] paPoints = oAnchorPointList.GetSelectedPoints();

            if (paPoints.Length > 0)
            {
                AdvancedGraphicalEditPropertyDetailsForm f = new AdvancedGraphicalEditPropertyDetailsForm();

                foreach (AnchorConnectionPoint p in paPoints)
                {
                    f.SourceProperties.Add(new KeyValuePair<AEDMLElement, AEDMLElement>(
                        p, (AEDMLElement)p.DeepClone()));
                }

                if (f.ShowDialog(this) == DialogResult.OK)
                {
                    foreach (KeyValuePair<AEDMLElement, AEDMLElement> p in f.SourceProperties)
                    {
                        for (int i = 0; i < SourceModel.AnchorPoints.Count; i++)
                        {
                            // Compared by reference, so only the exact instance passed to the
                            // dialog is replaced.
                            if (SourceModel.AnchorPoints[i] == (AEDMLElement)p.Key)
                            {
                                SourceModel.AnchorPoints[i] = (AnchorConnectionPoint)p.Value;
                            }
                        }
                    }

                    OnSourceModelChanged();
                }
            }
        }

        /// <summary>
        /// Adds the anchor point returned by the dialog; the cast requires the dialog to have
        /// produced an AnchorConnectionPoint.
        /// </summary>
        private void btnAddAnchorPoint_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            AddConnectionPointForm f = new AddConnectionPointForm();
            f.NewConnectionPointType = AddConnectionPointControl.NewConnectionPointTypes.
                AnchorConnectionPoint;

            if (CompiledModel != null)
			foreach (IComponent l in ((AAdvacnedDrawingParametric)CompiledModel).Components)
            {
                f.RenderComponents.Add(l);
            }

            if (f.ShowDialog(this) == DialogResult.OK &&
                f.NewConnectionPoint != null)
            {
                SourceModel.AnchorPoints.Add((AnchorConnectionPoint)f.NewConnectionPoint);

                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// Removes the selected anchor points without a confirmation prompt, then rebuilds the
        /// view.
        /// </summary>
        private void btnRemoveAnchorPoint_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            foreach (AnchorConnectionPoint p in oAnchorPointList.GetSelectedPoints())
            {
                SourceModel.AnchorPoints.Remove(p);
            }

            OnSourceModelChanged();
        }

        /// <summary>
        /// Adds a connection point without a dialog, placed at the compiled start coordinates or at
        /// 0,0 when nothing is compiled, under the first free name of the form NewPoint, NewPoint1,
        /// NewPoint2 and so on.
        /// </summary>
        private void btnAddConnectionPoint_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            UpdateModelID(false);

            AConnectionPoint oPoint = new GenericConnectionPoint();
            if (CompiledModel != null)
            {
                oPoint.Point.X = new StaticValue(((AAdvacnedDrawingParametric)CompiledModel).StartX.ToString(), "Single");
                oPoint.Point.Y = new StaticValue(((AAdvacnedDrawingParametric)CompiledModel).StartY.ToString(), "Single");
            }
            else
            {
                oPoint.Point.X = new StaticValue("0", "Single");
                oPoint.Point.Y = new StaticValue("0", "Single");
            }

            string sName = "NewPoint";
            bool bUnique = false;
            int iCount = 1;

            // With NewPoint and NewPoint1 taken: the first pass clashes and tries NewPoint1, the
            // second clashes and tries NewPoint2, the third finds no clash and stops.
            while (!bUnique)
            {
                bUnique = true;

                foreach (AConnectionPoint p in SourceModel.ConnectionPoints)
                {
                    if (p.ID == sName)
                    {
                        bUnique = false;
                        break;
                    }
                }

                if (!bUnique)
                {
                    sName = "NewPoint" + iCount.ToString();
                    iCount++;
                }
            }

            oPoint.ID = sName;

            SourceModel.ConnectionPoints.Add(oPoint);

            OnSourceModelChanged();
        }

        /// <summary>
        /// Edits clones of the selected connection points and, on OK, replaces each original and
        /// renames references to its ID across the parent scene.
        /// </summary>
        private void btnEditConnectionPoint_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            AConnectionPoint[] paPoints = oConnectionPointList.GetSelectedPoints();

            if (paPoints.Length > 0)
            {
                AdvancedGraphicalEditPropertyDetailsForm f = new AdvancedGraphicalEditPropertyDetailsForm();

                foreach (AConnectionPoint p in paPoints)
                {
                    f.SourceProperties.Add(new KeyValuePair<AEDMLElement, AEDMLElement>(
                        p, (AEDMLElement)p.DeepClone()));
                }

                if (f.ShowDialog(this) == DialogResult.OK)
                {
                    foreach (KeyValuePair<AEDMLElement, AEDMLElement> p in f.SourceProperties)
                    {
                        for (int i = 0; i < SourceModel.ConnectionPoints.Count; i++)
                        {
                            if (SourceModel.ConnectionPoints[i] == (AEDMLElement)p.Key)
                            {
                                SourceModel.ConnectionPoints[i] = (AConnectionPoint)p.Value;
                                // Called with the old ID from the original and the new ID from the
                                // clone, so links elsewhere in the scene follow a rename.
                                ElementsValidationHelper.UpdateConnectionPointID(
                                    SourceModel.ParentScene, SourceModel, ((AConnectionPoint)p.Key).ID, ((AConnectionPoint)p.Value).ID);
                            }
                        }
                    }

                    OnSourceModelChanged();
                }
            }
        }

        private void btnRemoveConnectionPoint_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            // Removal happens only after confirmation, for every selected point at once.
            if (MessageBox.Show(this, "Are you sure you want to remove the " +
                "selected connection point?", "Confirm", MessageBoxButtons.YesNo, 
                MessageBoxIcon.Question) == DialogResult.Yes)
            {
                foreach (AConnectionPoint p in oConnectionPointList.GetSelectedPoints())
                {
                    SourceModel.ConnectionPoints.Remove(p);
                }

                OnSourceModelChanged();
            }
        }

        private void btnImportProperties_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);
        }

        /// <summary>
        /// Adds a component built from fixed default values, without any dialog; its values are
        /// changed later through the component editors.
        /// </summary>
        private void btnAddCPRSAEARadiusLine_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            SourceModel.Components.Add(new BrabeRenRadiusStartEndRadiusComponentRadiusComponent(
                new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double")),
                new StaticValue("10", "Double"), new StaticValue("0", "Double"), new StaticValue("3", "Double")));

            OnSourceModelChanged();
        }

        /// <summary>
        /// Adds a default component from 0,0 to 1,1 with radius 1, without a dialog.
        /// </summary>
        private void btnAddSPREPRadiusComponent_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            StartPointRadiusEndPointRadiusComponent c = new StartPointRadiusEndPointRadiusComponent();
            c.StartPoint = new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double"));
            c.EndPoint = new TwoDimensionalPoint(new StaticValue("1", "Double"), new StaticValue("1", "Double"));
            c.Radius = new StaticValue("1", "Double");

            SourceModel.Components.Add(c);

            OnSourceModelChanged();
        }

        /// <summary>
        /// Like the handler above, but this kind sets only the end point and radius, and is refused
        /// while the model has no components.
        /// </summary>
        private void btnAddLPREPRadiusComponent_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            if (SourceModel.Components.Count > 0)
            {
                LastPointRadiusEndPointRadiusComponent c = new LastPointRadiusEndPointRadiusComponent();
                c.EndPoint = new TwoDimensionalPoint(new StaticValue("1", "Double"), new StaticValue("1", "Double"));
                c.Radius = new StaticValue("1", "Double");

                SourceModel.Components.Add(c);

                OnSourceModelChanged();
            }
            else
            {
                MessageBox.Show(this, "You cannot add this type of component until " +
                    "one or more standard components have been added.",
                    "Component Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Moves a component by removing it and reinserting it at NewIndex in the shortened list.
        /// With four items, moving the first to NewIndex 3 puts it last, since three items remain
        /// after removal.
        /// </summary>
        private void oComponentList_ItemMoved(object sender, ItemMovedEventArgs e)
        {
            if (SourceModel.Components.Contains(e.MovedItem))
            {
                AComponent c = (AComponent)e.MovedItem;

                SourceModel.Components.Remove(c);
                SourceModel.Components.Insert(e.NewIndex, c);

                OnSourceModelChanged();
            }
        }

        private void oSourceModel_FamilyModelChanged(object sender, EventArgs e)
        {
            // Keeps the default family type panel visible only for family models.
            if (((AModel)oSourceModel).FamilyModel)
            {
                pnlDefaultFamilyType.Visible = true;
            }
            else
            {
                pnlDefaultFamilyType.Visible = false;
            }
        }

        /// <summary>
        /// Stores the checkbox state in the model, which can raise FamilyModelChanged, then
        /// rebuilds and recompiles.
        /// </summary>
        private void cbxFamilyModel_CheckedChanged(object sender, EventArgs e)
        {
            UpdateModelID(false);

            if (SourceModel != null)
            {
                SourceModel.FamilyModel = cbxFamilyModel.Checked;

                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// Stores the text and rebuilds on every validation, even when the value is unchanged.
        /// </summary>
        private void tbxDefaultFamilyType_Validated(object sender, EventArgs e)
        {
            UpdateModelID(false);

            if (SourceModel != null)
            {
                SourceModel.DefaultFamilyType = tbxDefaultFamilyType.Text;

                OnSourceModelChanged();
            }
        }

        /// <summary>
        /// Turns the list box selection into model components, matched by UniqueID string, then
        /// mirrors it to the renderer; ignored while a sync is already running.
        /// </summary>
        private void oComponentList_SelectionChanged(object sender, EventArgs e)
        {
            if (!ComponentSelectionChanging)
            {
                SelectedComponents.Clear();

                foreach (AComponent l in lbComponents.SelectedItems)
                {
                    foreach (AComponent l2 in SourceModel.Components)
                    {
                        if (l.UniqueID.ToString() == l2.UniqueID.ToString())
                        {
                            SelectedComponents.Add(l2);
                        }
                    }
                }

                OnSelectedComponentsChanged();
            }
        }

        /// <summary>
        /// Turns the point list selection into model connection points by ID, then mirrors it to
        /// the renderer and the buttons; ignored while a sync is already running.
        /// </summary>
        private void oConnectionPointList_SelectionChanged(object sender, EventArgs e)
        {
            if (!ConnectionPointSelectionChanging)
            {
                SelectedConnectionPoints.Clear();

                foreach (AConnectionPoint p in oConnectionPointList.GetSelectedPoints())
                {
                    foreach (AConnectionPoint p2 in SourceModel.ConnectionPoints)
                    {
                        if (p.ID == p2.ID)
                        {
                            SelectedConnectionPoints.Add(p2);
                        }
                    }
                }

                OnSelectedConnectionPointsChanged();
            }
        }

        /// <summary>
        /// Edits clones of the components selected in the list box; on OK each original is replaced
        /// by its clone at the same index, and on cancel nothing changes.
        /// </summary>
        private void btnEditComponentDetails_Click(object sender, EventArgs e)
        {
            UpdateModelID(false);

            if (lbComponents.SelectedItems.Count > 0)
            {
                AdvancedGraphicalEditPropertyDetailsForm f = new AdvancedGraphicalEditPropertyDetailsForm();

                foreach (AComponent c in lbComponents.SelectedItems)
                {
                    f.SourceProperties.Add(new KeyValuePair<AEDMLElement, AEDMLElement>(
                        c, (AEDMLElement)c.DeepClone()));
                }

                if (f.ShowDialog(this) == DialogResult.OK)
                {
                    foreach (KeyValuePair<AEDMLElement, AEDMLElement> p in f.SourceProperties)
                    {
                        for (int i = 0; i < SourceModel.Components.Count; i++)
                        {
                            if (SourceModel.Components[i] == (AEDMLElement)p.Key)
                            {
                                SourceModel.Components[i] = (AComponent)p.Value;
                            }
                        }
                    }

                    OnSourceModelComponentsChanged();
                    OnSourceModelChanged();
                }
            }
        }

        private void tbxID_Validating(object sender, CancelEventArgs e)
        {
            
        }

        /// <summary>
        /// Writes a dragged point's new location into the connection point with that ID as static
        /// Single values. No rebuild or recompile follows, so the change reaches the compiled
        /// drawing at the next compile.
        /// </summary>
        private void oComponentRenderer_PointMoved(object sender, PointMovedEventArgs e)
        {
            if (SourceModel != null)
            {
                foreach (AConnectionPoint p in SourceModel.ConnectionPoints)
                {
                    // Stops at the first matching ID; dragged anchor points find no connection
                    // point and change nothing.
                    if (p.ID == e.Name)
                    {
                        p.Point.X = new StaticValue(e.Point.X.ToString(), "Single");
                        p.Point.Y = new StaticValue(e.Point.Y.ToString(), "Single");
                        break;
                    }
                }
            }
        }

        private void btnEditConnectionPoint_EnabledChanged(object sender, EventArgs e)
        {

        }

        #region Background Compile Events

        /// <summary>
        /// Runs on a thread pool thread; the whole compile and the first recalculation happen
        /// inside this call.
        /// </summary>
        private void bwCompileModel_DoWork(object sender, DoWorkEventArgs e)
        {
            RecompileModelThread();
        }

        /// <summary>
        /// Runs on the thread that started the worker. The flag is cleared before restarting, so a
        /// cancel during the new run can set it again. During a restart the loading panel stays
        /// visible instead of being hidden. A run that threw is reported while the control is on a
        /// form.
        /// </summary>
        private void bwCompileModel_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (IsRecompileModelRestartRequired)
            {
                IsRecompileModelRestartRequired = false;
                RecompileModel();
            }
            else
            {
                SetLoadingState(false, string.Empty);

                if (e.Error != null && FindForm() != null)
                {
                    MessageBox.Show(this, "An error occurred while compiling model:\r\n\r\n" + e.Error.Message,
                        "Compile Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }
        #endregion

        /// <summary>
        /// Opens the component editor focused on the component whose ID equals the last selected
        /// renderer ID, passing null when none matches. On OK the model's component list is
        /// replaced by the editor's list.
        /// </summary>
        private void oComponentRenderer_EditComponentClicked(object sender, EventArgs e)
        {
            if (oComponentRenderer.SelectedComponentIDs.Count > 0)
            {
                AComponent oSelectedComponent = null;

                foreach (AComponent c in SourceModel.Components)
                {
                    // The last entry in SelectedComponentIDs is used, so with several components
                    // selected the most recently added ID decides the focus.
                    if (c.ID == oComponentRenderer.SelectedComponentIDs[oComponentRenderer.SelectedComponentIDs.Count - 1])
                    {
                        oSelectedComponent = c;
                        break;
                    }
                }

                EditComponentsForm f = new EditComponentsForm(true, oSelectedComponent);

                foreach (AComponent c in SourceModel.Components)
                {
                    f.Components.Add(c);
                }

                foreach (AProperty p in SourceModel.Properties)
                {
                    f.Properties.Add(p);
                }

                if (f.ShowDialog(this) == DialogResult.OK)
                {
                    SourceModel.Components.Clear();

                    foreach (AComponent c in f.Components)
                    {
                        SourceModel.Components.Add(c);
                    }

                    OnSourceModelComponentsChanged();
                    OnSourceModelChanged();
                }
            }
            else
            {
                MessageBox.Show(this, "Please select a component to edit.",
                    "No Component Selected", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Removes every model component whose ID matches a selected renderer ID, without
        /// confirmation, then refreshes and recompiles.
        /// </summary>
        private void oComponentRenderer_RemoveComponentClicked(object sender, EventArgs e)
        {
            if (oComponentRenderer.SelectedComponentIDs.Count > 0)
            {
                List<AComponent> aRemove = new List<AComponent>();

                // Matches are gathered first and removed afterwards, since removing from
                // SourceModel.Components while enumerating it would break the loop.
                foreach (string s in oComponentRenderer.SelectedComponentIDs)
                {
                    foreach (AComponent c in SourceModel.Components)
                    {
                        if (c.ID == s)
                        {
                            aRemove.Add(c);
                            break;
                        }
                    }
                }

                foreach (AComponent c in aRemove)
                {
                    SourceModel.Components.Remove(c);
                }

                OnSourceModelComponentsChanged();
                OnSourceModelChanged();
            }
            else
            {
                MessageBox.Show(this, "Please select a component to remove.",
                    "No Component Selected", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
#pragma warning restore IDE1006 // Naming Styles
