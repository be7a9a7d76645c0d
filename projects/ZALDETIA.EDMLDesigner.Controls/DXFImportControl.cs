/*
 * Lets the user pick one or more DXF files and converts their drawing primitives into EDML
 * components on a background thread. Browsing or typing sets a semicolon-separated path list,
 * which is checked for existing files to enable Import. Import copies the current options into
 * fields and then runs LoadDXFComponents through an asynchronous delegate. Each file is read into
 * prime containers, which are wrapped as library components, optionally sorted, and mapped to EDML
 * line, arc, text and region components with per-file IDs. Progress and completion are marshalled
 * back to the UI thread, and the result is delivered through the DXFImportComplete event.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using ZALDETIA.EDMLCore.Elements.Component.RegionComponent;
using ZALDETIA.EDMLCore.Elements.Component.TextComponent;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using WeltaRia.PKLibrary;
using ComponentTypes = WeltaRia.PKLibrary.ComponentTypes;

namespace ZALDETIA.EDMLDesigner.Controls
{
    public partial class DXFImportControl : UserControl
    {
        /// <summary>
        /// Matches LoadDXFComponents so that it can run through delegate BeginInvoke and EndInvoke.
        /// The other four delegates match the status updaters and the completion raiser, so each of
        /// them can re-invoke itself on the control's thread.
        /// </summary>
        public delegate DXFImportItem[] LoadDXFComponentsDelegate(String[] FileNames);
        public delegate void UpdateImportStatusVisibilityDelegate(Boolean Visible);
        public delegate void UpdateImportStatusMessageDelegate(String StatusMessage);
        public delegate void UpdateImportStatusProgressBarDelegate(Int32 MinValue, Int32 MaxValue, Int32 Value);
        public delegate void RaiseDXFImportedEventDelegate(DXFImportItem[] ImportedModels);

        #region Constructors
        /// <summary>
        /// Setting the path text here fires TextChanged, so OnFilePathChanged runs during
        /// construction.
        /// </summary>
        public DXFImportControl()
        {
            InitializeComponent();

            // The default is the Desktop folder. File.Exists returns false for a directory, so
            // Import starts disabled until real files are chosen.
            tbxDXFPath.Text = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
        }
        #endregion

        #region Properties
        /// <summary>
        /// Read-only pass-through of the auto-calculate-shape checkbox state; there is no setter
        /// despite the name.
        /// </summary>
        public Boolean SetAutoCalculateShapeChecked
        {
            get { return cbxAutoCalculateShape.Checked; }
        }

        /// <summary>
        /// Read-only pass-through of the close-shapes checkbox state.
        /// </summary>
        public Boolean SetCloseShapeChecked
        {
            get { return cbxCloseShapes.Checked; }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Snapshot of the option controls, written by BeginLoadDXFComponents before the worker
        /// starts and read only by LoadDXFComponents. This way the worker never touches the
        /// controls.
        /// </summary>
        private Boolean AutoSortOption, LineStandardOption, LinkedEndPointOption, LinkedLengthAngleOption, RadiusStandardOption, ImportColorOption, ImportTextOption;

        /// <summary>
        /// Entry point of an import. It captures the options and then starts the file loop on a
        /// thread-pool thread. The method returns at once, and the result comes back through
        /// EndLoadDXFComponents.
        /// </summary>
        private void BeginLoadDXFComponents(String[] FileNames)
        {
            LoadDXFComponentsDelegate Async = (LoadDXFComponentsDelegate)LoadDXFComponents;

            // The options are read here on the UI thread so that one import uses one set of options.
            AutoSortOption = cbxAutoSort.Checked;
            LineStandardOption = radLineStandardImport.Checked;
            LinkedEndPointOption = radLineLinkedEndPointImport.Checked;
            LinkedLengthAngleOption = radLinkedLengthAngleImport.Checked;
            RadiusStandardOption = radRadiusStandardImport.Checked;
            ImportColorOption = cbxImportColor.Checked;
            ImportTextOption = cbxImportText.Checked;

            // The delegate itself is passed as the async state, so the callback can recover it and
            // call EndInvoke on the same instance.
            Async.BeginInvoke(FileNames, EndLoadDXFComponents, Async);
        }

        /// <summary>
        /// Runs on the worker thread. For each file, in input order, it builds one DXFImportItem
        /// holding the converted components. Any exception thrown here is rethrown by EndInvoke in
        /// the callback.
        /// </summary>
        private DXFImportItem[] LoadDXFComponents(String[] FileNames)
        {
            List<DXFImportItem> LoadedModels = new List<DXFImportItem>();
            Int32 CurrentFile = 0;

            foreach (String Filename in FileNames)
            {
                CurrentFile++;
                // The progress value is the 1-based index of the file now being loaded. With 4
                // files, the bar runs 0 to 4 and shows 2 while the second file is processed.
                UpdateLoadStatus(true, 0, FileNames.Length, CurrentFile, "Importing \"" + Filename + "\"...");

                // This list is rebuilt for every file. Any Count check made on it during
                // conversion therefore refers to the current file only.
                List<AComponent> LoadedComponents = new List<AComponent>();
                ArrayList Primes = CoreRoutines.GeneratePrimeContainersFromDXF(Filename);
                // A null result skips conversion entirely, but an item with an empty component
                // array is still added for that file below.
                if (Primes != null)
                {
                    #region Import Primes
                    LoadedComponents.Clear();
                    // Acts as a temporary container: primes from every container and layer of the
                    // file are collected here, so sorting works across the whole file.
                    GeneralShapeParametric Shape = new GeneralShapeParametric();

                    // Primes are matched by their runtime type's simple name. A type not listed
                    // below is ignored without error.
                    foreach (PrimeContainer PContainer in Primes)
                        foreach (LayerContainer LContainer in PContainer.oLayers)
                            foreach (Object _Prime in LContainer.oPrimes)
                                switch (_Prime.GetType().Name)
                                {
                                    #region DrawLine
                                    case "DrawLine":
                                        {
                                            DrawLine Prime = (DrawLine)_Prime;
                                            Shape.Components.Add(new LineComponent(Prime));
                                            break;
                                        }
                                    #endregion
                                    #region DrawArc
                                    case "DrawArc":
                                        {
                                            DrawArc Prime = (DrawArc)_Prime;
                                            Shape.Components.Add(new RadiusComponent(Prime, true));
                                            break;
                                        }
                                    #endregion
                                    #region DrawText
                                    case "DrawText":
                                        {
                                            DrawText Prime = (DrawText)_Prime;
                                            Shape.Components.Add(new WeltaRia.PKLibrary.TextComponent(Prime));
                                            break;
                                        }
                                    #endregion
                                    #region DrawDimensionLine
                                    case "DrawDimensionLine":
                                        {
                                            DrawDimensionLine Prime = (DrawDimensionLine)_Prime;
                                            // Dimension lines are wrapped as the same library
                                            // TextComponent as plain text.
                                            Shape.Components.Add(new WeltaRia.PKLibrary.TextComponent(Prime));
                                            break;
                                        }
                                    #endregion
                                    #region DrawRegion
                                    case "DrawRegion":
                                        {
                                            DrawRegion Prime = (DrawRegion)_Prime;
                                            Shape.Components.Add(new WeltaRia.PKLibrary.RegionComponent(Prime));
                                            break;
                                        }
                                        #endregion
                                }

                    // Clockwise sorting is what the linked line modes depend on.
                    // OnComponentImportOptionsModified turns this option on whenever a linked mode
                    // is selected.
                    if (AutoSortOption)
                        Shape.SortComponentsClockwise();

                    Int32 LineCounter = 1;
                    Int32 ArcCounter = 1;
                    Int32 TextCounter = 1;
                    Int32 RegionCounter = 1;

                    foreach (IComponent IC in Shape.Components)
                    {
                        AComponent EDMLObject = null;

                        switch (IC.ComponentType)
                        {
                            #region Line
                            case ComponentTypes.Line:
                                {
                                    LineComponent Line = (LineComponent)IC;
                                    // A linked end point line is a start and end point line: the
                                    // sorting that the linked modes turn on starts each line at
                                    // the last one's end point.
                                    if (LineStandardOption || LinkedEndPointOption)
                                        EDMLObject = new StartPointEndPointLineComponent(
                                            new TwoDimensionalPoint(new StaticValue(Line.StartPoint.X.ToString(), "Double"), 
                                                                    new StaticValue(Line.StartPoint.Y.ToString(), "Double")),
                                            new TwoDimensionalPoint(new StaticValue(Line.EndPoint.X.ToString(), "Double"), 
                                                                    new StaticValue(Line.EndPoint.Y.ToString(), "Double")));
                                    else if (LinkedLengthAngleOption)
                                    {
                                        // Converts the line's endpoints into a length (Magnitude)
                                        // and a direction, which are the only values the
                                        // length/angle components store.
                                        VectorComponent Chord = new VectorComponent();
                                        Chord.GenerateFromStartPointEndPoint(Line.StartPoint, Line.EndPoint);

                                        // The count includes any component already added for this
                                        // file, not only lines. Only the very first converted
                                        // component starts explicitly at the origin (0,0); later
                                        // lines continue from the last point.
                                        if (LoadedComponents.Count > 0)
                                            EDMLObject = new LastPointLengthAngleLineComponent(new StaticValue(Chord.Magnitude.ToString(), "Double"), 
                                                                                               new StaticValue(Chord.Direction.ToString(), "Double"));
                                        else
                                            EDMLObject = new StartPointLengthAngleLineComponent(new TwoDimensionalPoint(new StaticValue("0", "Double"), 
                                                                                                                        new StaticValue("0", "Double")), 
                                                                                                new StaticValue(Chord.Magnitude.ToString(), "Double"), 
                                                                                                new StaticValue(Chord.Direction.ToString(), "Double"));
                                    }

                                    // Color is stored as its ARGB integer in text form. White is
                                    // left unset, so the component keeps its own default color.
                                    if (ImportColorOption)
                                        if (!Line.Color.Equals(Color.White))
                                            ((ALineComponent)EDMLObject).Color = new StaticValue(Line.Color.ToArgb().ToString(), "Integer");

                                    EDMLObject.ID = "Line " + LineCounter.ToString();
                                    LineCounter++;
                                    break;
                                }
                            #endregion
                            #region Radius (Arc | Circle)
                            case ComponentTypes.Radius:
                                {
                                    RadiusComponent Arc = (RadiusComponent)IC;
                                    // Arcs are converted only when the standard radius option is
                                    // selected. The centre, radius, start angle and end angle are
                                    // copied as text values.
                                    if (RadiusStandardOption)
                                        EDMLObject = new BrabeRenRadiusStartEndRadiusComponentRadiusComponent(
                                            new TwoDimensionalPoint(new StaticValue(Arc.BrabeRen.X.ToString(), "Double"), 
                                                                    new StaticValue(Arc.BrabeRen.Y.ToString(), "Double")),
                                            new StaticValue(Arc.Radius.ToString(), "Double"), 
                                            new StaticValue(Arc.StartAngle.ToString(), "Double"), 
                                            new StaticValue(Arc.EndAngle.ToString(), "Double"));

                                    if (ImportColorOption)
                                        if (!Arc.Color.Equals(Color.White))
                                            ((ARadiusComponent)EDMLObject).Color = new StaticValue(Arc.Color.ToArgb().ToString(), "Integer");

                                    EDMLObject.ID = "Arc " + ArcCounter.ToString();
                                    ArcCounter++;
                                    break;
                                }
                            #endregion
                            #region Text
                            case ComponentTypes.Text:
                                {
                                    // With text import off, EDMLObject stays null for this entry,
                                    // so it is dropped by the null check below and TextCounter
                                    // does not advance.
                                    if (ImportTextOption)
                                    {
                                        WeltaRia.PKLibrary.TextComponent Text = (WeltaRia.PKLibrary.TextComponent)IC;

                                        // The angle is tagged as "Integer" and the size as
                                        // "Single", while positions use "Double".
                                        EDMLObject = new ZALDETIA.EDMLCore.Elements.Component.TextComponent.TextComponent(new TwoDimensionalPoint(new StaticValue(Text.StartPoint.X.ToString(), "Double"), 
                                                                                               new StaticValue(Text.StartPoint.Y.ToString(), "Double")), 
                                                                       new StaticValue(Text.Text, "String"), 
                                                                       new StaticValue(Text.Angle.ToString(), "Integer"), 
                                                                       new StaticValue(Text.Size.ToString(), "Single"));
                                        EDMLObject.ID = "Text " + TextCounter.ToString();

                                        if (ImportColorOption)
                                            if (!Text.Color.Equals(Color.White))
                                                ((ZALDETIA.EDMLCore.Elements.Component.TextComponent.TextComponent)EDMLObject).Color = new StaticValue(Text.Color.ToArgb().ToString(), "Integer");

                                        TextCounter++;
                                    }
                                    break;
                                }
                            #endregion
                            #region Region
                            case ComponentTypes.Region:
                                {
                                    WeltaRia.PKLibrary.RegionComponent Region = (WeltaRia.PKLibrary.RegionComponent)IC;

                                    // The region's inner components are passed through as they
                                    // are, and no further conversion is done here.
                                    EDMLObject = new ZALDETIA.EDMLCore.Elements.Component.RegionComponent.RegionComponent(Region.Components, null);
                                    EDMLObject.ID = "Region " + RegionCounter.ToString();

                                    if (ImportColorOption)
                                        if (!Region.FillColor.Equals(Color.White))
                                            ((ZALDETIA.EDMLCore.Elements.Component.RegionComponent.RegionComponent)EDMLObject).Color = new StaticValue(Region.FillColor.ToArgb().ToString(), "Integer");

                                    RegionCounter++;
                                    break;
                                }
                                #endregion
                        }

                        // Null means the entry's kind was not converted under the current options,
                        // so it is left out of the file's result.
                        if (EDMLObject != null)
                            LoadedComponents.Add(EDMLObject);
                    }
                    #endregion
                }
                LoadedModels.Add(new DXFImportItem(Filename, LoadedComponents.ToArray()));
            }

            // The array holds one item per input path, in the same order, including files that
            // produced no components.
            return LoadedModels.ToArray();
        }

        /// <summary>
        /// Runs as the async callback on a worker thread. That is why every UI touch below goes
        /// through Invoke or BeginInvoke.
        /// </summary>
        private void EndLoadDXFComponents(IAsyncResult Result)
        {
            // The status panel is hidden before EndInvoke. It therefore disappears whether the
            // load succeeded or threw.
            UpdateLoadStatus(false, 0, 0, 0, String.Empty);

            LoadDXFComponentsDelegate Async = (LoadDXFComponentsDelegate)Result.AsyncState;

            try
            {
                // EndInvoke returns the array from LoadDXFComponents, or rethrows whatever that
                // method threw, which lands in the catch.
                RaiseDXFImportedCompleteEvent(Async.EndInvoke(Result));
            }
            catch (Exception Ex)
            {
                // The error box is posted to the control's thread without waiting, because this
                // callback is not on the UI thread.
                BeginInvoke((MethodInvoker)delegate { MessageBox.Show(this, Ex.Message, "Import Error"); });
            }
        }


        /// <summary>
        /// Uses synchronous Invoke, so DXFImportComplete handlers always run on the UI thread and
        /// finish before the callback returns.
        /// </summary>
        private void RaiseDXFImportedCompleteEvent(DXFImportItem[] ImportedModels)
        {
            if (InvokeRequired)
            {
                RaiseDXFImportedEventDelegate D = new RaiseDXFImportedEventDelegate(RaiseDXFImportedCompleteEvent);
                Invoke(D, new Object[] { ImportedModels });
            }
            else
                OnDXFImportComplete(ImportedModels);
        }

        /// <summary>
        /// Applies visibility, then the message, then the progress range and value. Each part
        /// marshals separately, so one call can make up to three cross-thread Invokes.
        /// </summary>
        private void UpdateLoadStatus(Boolean Visible, 
                                      Int32 ProgressMinValue, 
                                      Int32 ProgressMaxValue, 
                                      Int32 ProgressValue, 
                                      String StatusMessage)
        {
            UpdateLoadStatusVisibility(Visible);
            UpdateLoadStatusMessage(StatusMessage);
            UpdateLoadStatusProgressBar(ProgressMinValue, ProgressMaxValue, ProgressValue);
        }

        private void UpdateLoadStatusVisibility(Boolean Visible)
        {
            if (pnlImportingStatus.InvokeRequired)
            {
                UpdateImportStatusVisibilityDelegate D = new UpdateImportStatusVisibilityDelegate(UpdateLoadStatusVisibility);
                pnlImportingStatus.Invoke(D, new Object[] { Visible });
            }
            else
                pnlImportingStatus.Visible = Visible;
        }

        private void UpdateLoadStatusMessage(String StatusMessage)
        {
            if (lblImportStatusMessage.InvokeRequired)
            {
                UpdateImportStatusMessageDelegate D = new UpdateImportStatusMessageDelegate(UpdateLoadStatusMessage);
                lblImportStatusMessage.Invoke(D, new Object[] { StatusMessage });
            }
            else
                lblImportStatusMessage.Text = StatusMessage;
        }

        /// <summary>
        /// Minimum and Maximum are set before Value. If Value were set first, it could fall outside
        /// the old range, and the progress bar rejects out-of-range values.
        /// </summary>
        private void UpdateLoadStatusProgressBar(Int32 MinValue, Int32 MaxValue, Int32 Value)
        {
            if (pbImportProgress.InvokeRequired)
            {
                UpdateImportStatusProgressBarDelegate D = new UpdateImportStatusProgressBarDelegate(UpdateLoadStatusProgressBar);
                pbImportProgress.Invoke(D, new Object[] { MinValue, MaxValue, Value });
            }
            else
            {
                pbImportProgress.Minimum = MinValue;
                pbImportProgress.Maximum = MaxValue;
                pbImportProgress.Value = Value;
            }
        }
        #endregion

        #region Raised Event Handlers
        /// <summary>
        /// Import is enabled only when every non-empty entry names an existing file. For example,
        /// "a.dxf;;b.dxf;" checks just a.dxf and b.dxf. An empty path list leaves Import enabled.
        /// </summary>
        protected virtual void OnFilePathChanged()
        {
            btnImport.Enabled = true;
            String[] Files = tbxDXFPath.Text.Split(new String[] { ";" }, StringSplitOptions.RemoveEmptyEntries);

            foreach (String Filename in Files)
                if (!File.Exists(Filename))
                    btnImport.Enabled = false;

            if (FilePathChanged != null)
                FilePathChanged(this, new EventArgs());
        }

        protected virtual void OnBeginingDXFImport()
        {
            // Uses the same semicolon split as OnFilePathChanged, so empty entries never reach the
            // loader.
            BeginLoadDXFComponents(tbxDXFPath.Text.Split(new String[] { ";" }, StringSplitOptions.RemoveEmptyEntries));

            if (BeginingDXFImport != null)
                BeginingDXFImport(this, new EventArgs());
        }

        /// <summary>
        /// Raises DXFImported for a single file's components, wrapped in DXFImportedEventArgs.
        /// </summary>
        protected virtual void OnDXFImported(String FileName, AComponent[] LoadedComponents)
        {
            if (DXFImported != null)
                DXFImported(this, new DXFImportedEventArgs(FileName, LoadedComponents));
        }

        protected virtual void OnDXFImportComplete(DXFImportItem[] ImportedModels)
        {
            if (DXFImportComplete != null)
                DXFImportComplete(this, new DXFImportCompleteEventArgs(ImportedModels));
        }

        /// <summary>
        /// Choosing a linked line mode forces auto-sort on. Radio buttons raise CheckedChanged for
        /// both the button being cleared and the one being set, so a single switch runs this twice.
        /// </summary>
        protected virtual void OnComponentImportOptionsModified()
        {
            if (radLineLinkedEndPointImport.Checked || radLinkedLengthAngleImport.Checked)
                cbxAutoSort.Checked = true;

            if (ComponentImportOptionsModified != null)
                ComponentImportOptionsModified(this, new EventArgs());
        }

        /// <summary>
        /// Only clearing auto-sort while a linked mode is active triggers the prompt. Answering No
        /// re-checks the box, which fires CheckedChanged again, so AutoSortChanged is raised a
        /// second time.
        /// </summary>
        protected virtual void OnAutoSortChanged()
        {
            if (!cbxAutoSort.Checked)
            {
                if (radLineLinkedEndPointImport.Checked || radLinkedLengthAngleImport.Checked)
                {
                    if (MessageBox.Show(this, "Sorting DXF lines during import is highly recommended when using a \"Linked\" import option.  Are you sure you want to remove auto sorting?", "Import Warning", MessageBoxButtons.YesNo) == DialogResult.No)
                        cbxAutoSort.Checked = true;
                }
            }

            if (AutoSortChanged != null)
                AutoSortChanged(this, new EventArgs());
        }

        protected virtual void OnCanceled()
        {
            if (Canceled != null)
                Canceled(this, new EventArgs());
        }
        #endregion

        #region ControlEvent Handlers
        private void btnBrowse_Click(object sender, EventArgs e)
        {
            // With Multiselect on, all chosen files are joined with ";". Setting the text fires
            // TextChanged and revalidates the list.
            if (ofdBrowse.ShowDialog(this) == DialogResult.OK)
                tbxDXFPath.Text = String.Join(";", ofdBrowse.FileNames);
        }

        /// <summary>
        /// Starts the background load and raises BeginingDXFImport. The import result arrives later
        /// through DXFImportComplete.
        /// </summary>
        private void btnImport_Click(object sender, EventArgs e)
        {
            OnBeginingDXFImport();
        }

        private void tbxDXFPath_TextChanged(object sender, EventArgs e)
        {
            OnFilePathChanged();
        }

        private void radLineStandardImport_CheckedChanged(object sender, EventArgs e)
        {
            OnComponentImportOptionsModified();
        }

        private void radLineLinkedEndPointImport_CheckedChanged(object sender, EventArgs e)
        {
            OnComponentImportOptionsModified();
        }

        private void radLinkedLengthAngleImport_CheckedChanged(object sender, EventArgs e)
        {
            OnComponentImportOptionsModified();
        }

        private void radRadiusStandardImport_CheckedChanged(object sender, EventArgs e)
        {
            OnComponentImportOptionsModified();
        }

        private void cbxAutoSort_CheckedChanged(object sender, EventArgs e)
        {
            OnAutoSortChanged();
        }

        /// <summary>
        /// Only raises Canceled. It does not stop a load that is already running.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            OnCanceled();
        }
        #endregion

        #region Events

        public event EventHandler FilePathChanged;
        public event EventHandler BeginingDXFImport;
        public event EventHandler<DXFImportedEventArgs> DXFImported;
        /// <summary>
        /// Raised once per import on the UI thread, carrying one DXFImportItem per requested file.
        /// </summary>
        public event EventHandler<DXFImportCompleteEventArgs> DXFImportComplete;
        public event EventHandler ComponentImportOptionsModified;
        public event EventHandler AutoSortChanged;
        public event EventHandler Canceled;
        #endregion
    }
}
