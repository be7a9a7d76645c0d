/*
 * Lists the simple and complex model overviews from the database in a checkable grid, then loads
 * each checked model and saves it back, logging every step and advancing a progress bar. Two
 * BackgroundWorkers share the bound Models list: bwLoadModels clears and refills it, simple models
 * first, and bwCompress walks its checked items. Worker code touches controls only through the
 * methods that re-enter themselves on the UI thread with Invoke. A request made while a worker is
 * busy sets a restart flag and cancels it, and the completed handler then starts the work again. A
 * finished compression run reloads the list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements.Model;

namespace WeltaRiaEditor
{
    public partial class CompressEDMLDefinitionsForm : Form
    {
        /// <summary>
        /// Bound as dgvModels' DataSource, so adding or clearing items updates the grid; changes go
        /// through ClearAvailableModels and SetAvailableModels so they happen on the UI thread.
        /// </summary>
        private BindingList<ModelCompressionItem> _models = new BindingList<ModelCompressionItem>();

        /// <summary>
        /// Set when a load is requested while bwLoadModels is still running;
        /// bwLoadModels_RunWorkerCompleted clears it and starts a new load instead of hiding the
        /// loading image.
        /// </summary>
        private bool _isLoadModelsRestartRequired = false;
        /// <summary>
        /// Same restart rule for bwCompress; CancelCompressModels clears it so a user cancel ends
        /// the run instead of restarting it.
        /// </summary>
        private bool _isCompressModelsRestartRequired = false;
        /// <summary>
        /// Supplies the DataAccess object passed to every CoreRoutines load and save call.
        /// </summary>
        private EditorAppObject _appObject;

        #region Public access members

        public BindingList<ModelCompressionItem> Models
        {
            get { return _models; }
        }

        public bool IsLoadModelsRestartRequired
        {
            get { return _isLoadModelsRestartRequired; }
            set { _isLoadModelsRestartRequired = value; }
        }

        public bool IsCompressModelsRestartRequired
        {
            get { return _isCompressModelsRestartRequired; }
            set { _isCompressModelsRestartRequired = value; }
        }

        #endregion

        #region Public interface members

        public CompressEDMLDefinitionsForm(EditorAppObject appObject)
        {
            InitializeComponent();

            _appObject = appObject;

            // Must be false before DataSource is set, otherwise binding would add columns for
            // every public property, such as SourceModel and ModelType, beside the three designer
            // columns.
            dgvModels.AutoGenerateColumns = false;
            dgvModels.DataSource = Models;
        }

        /// <summary>
        /// RunWorkerAsync throws while the worker is busy, so a busy worker is cancelled and
        /// flagged instead; the restart in the completed handler passes true, so the
        /// closeOnNoModels value given here is not carried over.
        /// </summary>
        public void BeginLoadModels(bool closeOnNoModels)
        {
            if (!bwLoadModels.IsBusy)
            {
                bwLoadModels.RunWorkerAsync(closeOnNoModels);
            }
            else
            {
                IsLoadModelsRestartRequired = true;
                bwLoadModels.CancelAsync();
            }
        }

        /// <summary>
        /// Returns without effect while bwLoadModels is busy, so compression never iterates Models
        /// while a load is clearing or refilling it.
        /// </summary>
        public void BeginCompressModels()
        {
            if (bwLoadModels.IsBusy)
            {
                return;
            }
            if (!bwCompress.IsBusy)
            {
                bwCompress.RunWorkerAsync();
            }
            else
            {
                IsCompressModelsRestartRequired = true;
                bwCompress.CancelAsync();
            }
        }

        /// <summary>
        /// Has no effect when no compression is running; clearing the flag first makes the
        /// completed handler log the cancel rather than start over.
        /// </summary>
        public void CancelCompressModels()
        {
            if (bwCompress.IsBusy)
            {
                IsCompressModelsRestartRequired = false;
                bwCompress.CancelAsync();
            }
        }

        #endregion

        #region Private UI thread delegates

        /// <summary>
        /// Each delegate matches the signature of one method below, letting that method hand itself
        /// to Control.Invoke.
        /// </summary>
        private delegate void SetModelLoadingStateDelegate(bool loading);
        private delegate void AddCompressionLogMessageDelegate(string message, bool appendPreviousMessage);
        private delegate void SetCompressionProgressDelegate(int minValue, int maxValue, int currentValue);
        private delegate void ClearAvailableModelsDelegate();
        private delegate void SetAvailableModelsDelegate(IEnumerable<ModelOverview> models, EdmlModelTypes modelsType);
        private delegate void SetModelListingEnabledDelegate(bool enabled);
        private delegate void SetCancelCloseStateDelegate(bool enableCancel);
        private delegate void NoModelsCloseFormDelegate();

        #endregion

        #region Private UI thread control methods

        /// <summary>
        /// Called from a worker thread, Invoke runs the same method again on the UI thread and
        /// blocks the worker until it returns; on the UI thread the else branch does the work.
        /// </summary>
        protected void SetModelLoadingState(bool loading)
        {
            if (pbLoadingImage.InvokeRequired) {
                SetModelLoadingStateDelegate invoker = new SetModelLoadingStateDelegate(SetModelLoadingState);
                this.Invoke(invoker, loading);
            }
            else{
                pbLoadingImage.Visible = loading;
            }

        }

        /// <summary>
        /// With appendPreviousMessage true the text is concatenated onto the last entry, so
        /// "Loading model from database..." followed by "Done" reads "Loading model from
        /// database...Done".
        /// </summary>
        protected void AddCompressionLogMessage(string message, bool appendPreviousMessage)
        {
            if (lbxLog.InvokeRequired)
            {
                AddCompressionLogMessageDelegate invoker = new AddCompressionLogMessageDelegate(AddCompressionLogMessage);
                this.Invoke(invoker, message, appendPreviousMessage);
            }
            else
            {
                if (appendPreviousMessage)
                {
                    // An append with an empty list is dropped; nothing is added.
                    if (lbxLog.Items.Count > 0)
                    {
                        lbxLog.Items[lbxLog.Items.Count - 1] += message;
                        return;
                    }
                }
                else
                {
                    lbxLog.Items.Add(message);
                    // Selecting the new last entry scrolls it into view, and resetting to -1
                    // leaves nothing highlighted.
                    lbxLog.SelectedIndex = lbxLog.Items.Count - 1;
                    lbxLog.SelectedIndex = -1;
                }
            }

        }

        /// <summary>
        /// Value must fall between Minimum and Maximum or ProgressBar throws; the compression loop
        /// passes 0, the checked count, and a 1-based index within it.
        /// </summary>
        protected void SetCompressionProgress(int minValue, int maxValue, int currentValue)
        {
            if (pbProgress.InvokeRequired)
            {
                SetCompressionProgressDelegate invoker = new SetCompressionProgressDelegate(SetCompressionProgress);
                this.Invoke(invoker, minValue, maxValue, currentValue);
            }
            else
            {
                pbProgress.Minimum = minValue;
                pbProgress.Maximum = maxValue;
                pbProgress.Value = currentValue;
            }

        }

        protected void ClearAvailableModels()
        {
            if (dgvModels.InvokeRequired)
            {
                ClearAvailableModelsDelegate invoker = new ClearAvailableModelsDelegate(ClearAvailableModels);
                this.Invoke(invoker);
            }
            else
            {
                Models.Clear();
            }
        }

        /// <summary>
        /// Each overview is wrapped with the model type it was loaded as; Compress starts true, so
        /// every listed model begins checked.
        /// </summary>
        protected void SetAvailableModels(IEnumerable<ModelOverview> models, EdmlModelTypes modelsType)
        {
            if (dgvModels.InvokeRequired)
            {
                SetAvailableModelsDelegate invoker = new SetAvailableModelsDelegate(SetAvailableModels);
                this.Invoke(invoker, models, modelsType);
            }
            else
            {
                foreach (ModelOverview model in models)
                {
                    Models.Add(new ModelCompressionItem(model, modelsType));
                }
            }
        }

        protected void SetModelListingEnabled(bool enabled)
        {
            if (dgvModels.InvokeRequired)
            {
                SetModelListingEnabledDelegate invoker = new SetModelListingEnabledDelegate(SetModelListingEnabled);
                this.Invoke(invoker, enabled);
            }
            else
            {
                dgvModels.Enabled = enabled;
            }
        }

        /// <summary>
        /// Cancel and Close occupy the same place and swap: true shows Cancel during compression,
        /// false shows Close.
        /// </summary>
        protected void SetCancelCloseState(bool enableCancel)
        {
            if (btnCancel.InvokeRequired || btnClose.InvokeRequired)
            {
                SetCancelCloseStateDelegate invoker = new SetCancelCloseStateDelegate(SetCancelCloseState);
                this.Invoke(invoker, enableCancel);
            }
            else
            {
                btnCancel.Visible = enableCancel;
                btnClose.Visible = !enableCancel;
            }
        }

        /// <summary>
        /// Runs on the UI thread, so the calling worker waits until the message box is dismissed
        /// and the form is closed.
        /// </summary>
        protected void NoModelsCloseForm()
        {
            if (this.InvokeRequired)
            {
                NoModelsCloseFormDelegate invoker = new NoModelsCloseFormDelegate(NoModelsCloseForm);
                this.Invoke(invoker);
            }
            else
            {
                MessageBox.Show(this, "There are no uncompressed models in the system.  Compression is not required.", "No Uncompressed Models", MessageBoxButtons.OK, MessageBoxIcon.Information);
                this.Close();
            }
        }

        #endregion

        /// <summary>
        /// Adds a new log line, then updates the progress bar, each marshalled separately.
        /// </summary>
        protected void SetCompressionProgressAndLogMessage(string message, int minValue, int maxValue, int currentValue)
        {
            AddCompressionLogMessage(message, false);
            SetCompressionProgress(minValue, maxValue, currentValue);
        }

        #region Private helpers

        /// <summary>
        /// The loading picture is docked to fill groupBox1 so, when visible, it covers the grid; it
        /// starts hidden.
        /// </summary>
        private void _initializeUI()
        {
            pbLoadingImage.Dock = DockStyle.Fill;
            pbLoadingImage.Visible = false;
            SetCancelCloseState(false);
        }

        /// <summary>
        /// Cancellation is checked between steps, so a cancelled load can leave Models partly
        /// filled; the restarted load clears it first. A type whose LoadModelOverviewsFromDB call
        /// returns false is skipped and the other type still loads. The loading picture is hidden
        /// only by the completed handler.
        /// </summary>
        private void _loadModelsThread(bool closeOnNoModels)
        {
            SetModelLoadingState(true);
            if (bwLoadModels.CancellationPending)
            {
                return;
            }

            ClearAvailableModels();
            if (bwLoadModels.CancellationPending)
            {
                return;
            }

            List<ModelOverview> simpleModels = new List<ModelOverview>();
            if (CoreRoutines.LoadModelOverviewsFromDB(simpleModels, EdmlModelTypes.Simple, true, _appObject.DataAccess))
            {
                if (bwLoadModels.CancellationPending)
                {
                    return;
                }
                else
                {
                    SetAvailableModels(simpleModels, EdmlModelTypes.Simple);
                }
            }
            if (bwLoadModels.CancellationPending)
            {
                return;
            }

            List<ModelOverview> complexModels = new List<ModelOverview>();
            if (CoreRoutines.LoadModelOverviewsFromDB(complexModels, EdmlModelTypes.Complex, true, _appObject.DataAccess))
            {
                if (bwLoadModels.CancellationPending)
                {
                    return;
                }
                else
                {
                    SetAvailableModels(complexModels, EdmlModelTypes.Complex);
                }
            }

            // OnLoad passes true, so opening the form with nothing to list shows a message and
            // closes it; the reload after compression passes false and keeps the form open.
            if ((closeOnNoModels) && (Models.Count <= 0))
            {
                NoModelsCloseForm();
            }
        }

        /// <summary>
        /// The grid is disabled first so checkboxes cannot change while the loop enumerates Models.
        /// </summary>
        private void _compressModelsThread()
        {
            SetModelListingEnabled(false);
            SetCancelCloseState(true);
            if (bwCompress.CancellationPending)
            {
                return;
            }

            int index = 1;
            // The total counts checked items only; with three checked the bar reads 1 of 3, 2 of
            // 3, then 3 of 3 after each item ends.
            int count = Models.Count((vModel) => vModel.Compress);
            foreach (ModelCompressionItem item in Models.Where((vModel) => vModel.Compress))
            {
                //Log beginning process for item
                AddCompressionLogMessage("Processing " + item.Name + " model...", false);

                //Process item based on model type
                switch (item.ModelType)
                {
                    // Simple and complex models load through different routines but are saved
                    // through the same SaveModelToDB; an exception in either step leaves the
                    // worker and reaches the completed handler as e.Error.
                    case EdmlModelTypes.Simple:
                        //Load item from database
                        AddCompressionLogMessage("Loading model from database...", false);
                        SimpleModel loadedSimpleModel = CoreRoutines.LoadSimpleModelFromDB(item.ID, _appObject.DataAccess);
                        AddCompressionLogMessage("Done", true);

                        //Save item to database, flags set on items being loaded will cause bits to be stripped for entities that support it and no longer need those bits
                        AddCompressionLogMessage("Saving model to database...", false);
                        CoreRoutines.SaveModelToDB(loadedSimpleModel, _appObject.DataAccess);
                        AddCompressionLogMessage("Done", true);

                        break;
                    case EdmlModelTypes.Complex:
                        //Load item from database
                        AddCompressionLogMessage("Loading model from database...", false);
                        ComplexModel loadedComplexModel = CoreRoutines.LoadComplexModelFromDB(item.ID, _appObject.DataAccess);
                        AddCompressionLogMessage("Done", true);

                        //Save item to database, flags set on items being loaded will cause bits to be stripped for entities that support it and no longer need those bits
                        AddCompressionLogMessage("Saving model to database...", false);
                        CoreRoutines.SaveModelToDB(loadedComplexModel, _appObject.DataAccess);
                        AddCompressionLogMessage("Done", true);

                        break;
                }

                // Set after the item's save, so the bar shows finished items, not started ones.
                SetCompressionProgress(0, count, index);

                //Log ending process for item
                AddCompressionLogMessage(String.Empty, false);

                index++;

                // Cancellation is honoured only between models, so the model being saved always
                // finishes its load and save.
                if (bwCompress.CancellationPending)
                {
                    return;
                }
            }
        }
        #endregion

        #region Overridden methods

        /// <summary>
        /// Hides the loading picture and Cancel, then starts a load that closes the form if no
        /// models are found.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            _initializeUI();
            BeginLoadModels(true);
        }

        #endregion

        #region Event handlers

        private void bwLoadModels_DoWork(object sender, DoWorkEventArgs e)
        {
            // The argument is the bool given to RunWorkerAsync in BeginLoadModels.
            _loadModelsThread((bool)e.Argument);
        }

        /// <summary>
        /// Raised on the UI thread after DoWork returns, when IsBusy is already false, so a new
        /// load can start here.
        /// </summary>
        private void bwLoadModels_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (IsLoadModelsRestartRequired)
            {
                IsLoadModelsRestartRequired = false;
                BeginLoadModels(true);
            }
            else
            {
                SetModelLoadingState(false);
            }
        }

        private void bwCompress_DoWork(object sender, DoWorkEventArgs e)
        {
            _compressModelsThread();
            // Marks the result cancelled when the loop stopped on a cancel request, which the
            // completed handler reports as a user cancel; an exception from the loop is reported
            // as e.Error instead.
            e.Cancel = bwCompress.CancellationPending;
        }

        /// <summary>
        /// The bar is filled to 100 of 100 whatever the outcome; a failure logs the exception
        /// message, then the grid is enabled again, Close replaces Cancel, and the list reloads
        /// without closing on empty.
        /// </summary>
        private void bwCompress_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (IsCompressModelsRestartRequired)
            {
                IsCompressModelsRestartRequired = false;
                BeginCompressModels();
            }
            else
            {
                SetCompressionProgress(0, 100, 100);
                if (e.Error != null)
                {
                    AddCompressionLogMessage("Process failed: " + e.Error.Message, false);
                }
                else if (e.Cancelled)
                {
                    AddCompressionLogMessage("User canceled.", false);
                }
                else
                {
                    AddCompressionLogMessage("Process completed.", false);
                }
                SetModelListingEnabled(true);
                SetCancelCloseState(false);

                BeginLoadModels(false);
            }
        }

        private void btnBeginCompression_Click(object sender, EventArgs e)
        {
            BeginCompressModels();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            CancelCompressModels();
        }
        
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }


        #endregion
    }

    /// <summary>
    /// Grid row for one model: Compress is the editable checkbox, while ID and Name are read
    /// through the wrapped overview. Raising PropertyChanged lets the BindingList pass changes on
    /// to the grid.
    /// </summary>
    public class ModelCompressionItem : INotifyPropertyChanged
    {
        #region Private members

        private ModelOverview _sourceModel;
        private EdmlModelTypes _modelType;

        #endregion

        #region INotifyPropertyChanged members

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// With no handlers attached the event is null and nothing is raised.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Both values are set once here; their setters are private, so only Compress can change
        /// later.
        /// </summary>
        public ModelCompressionItem(ModelOverview sourceModel, EdmlModelTypes modelType)
        {
            SourceModel = sourceModel;
            ModelType = modelType;
        }

        #endregion

        #region Public access members

        /// <summary>
        /// ID and Name read from this, so a null overview makes them throw when the grid reads
        /// them.
        /// </summary>
        public ModelOverview SourceModel
        {
            get { return _sourceModel; }
            private set {
                if (_sourceModel != value)
                {
                    _sourceModel = value;
                    OnPropertyChanged("SourceModel");
                }
            }
        }

        public EdmlModelTypes ModelType
        {
            get { return _modelType; }
            private set {
                if (_modelType != value)
                {
                    _modelType = value;
                    OnPropertyChanged("ModelType");
                }
            }
        }

        /// <summary>
        /// Defaults to true so every loaded model is selected for compression until unchecked.
        /// </summary>
        private bool _compress = true;
        public bool Compress 
        {
            get { return _compress; }
            set {
                if (_compress != value)
                {
                    _compress = value;
                    OnPropertyChanged("Compress");
                }
            }
        }

        /// <summary>
        /// Pass-through with no change notification; the grid shows the value read when the row
        /// binds.
        /// </summary>
        public int ID
        {
            get { return SourceModel.ID; }
        }

        public string Name
        {
            get { return SourceModel.Name; }
        }

        #endregion
    }
}
