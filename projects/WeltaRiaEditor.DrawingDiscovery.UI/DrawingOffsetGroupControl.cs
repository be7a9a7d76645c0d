using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;

using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.DrawingDiscovery.UI
{
    /// <summary>
    /// A control to display and allow for editing <see cref="M:DrawingOffsetGroup"/> objects.
    /// </summary>
    public partial class DrawingOffsetGroupControl : GC_DrawingOffsetGroupControl
    {
        #region Fields (2)

        // Object representing the 'original' (unmodified) version of the dataContext object
        private DrawingOffsetGroup oOriginalDrawingOffsetGroup = null;

        // DataAccess object for getting data from the database
        private IEditorDataAccess _dataAccess;

        #endregion Fields

        #region Properties (1) 
        /// <summary>
        /// Gets or sets the 'original' <see cref="M:DrawingOffsetGroup"/> for comparing to the current instance to determine
        /// if instance has been changed.
        /// </summary>
        /// <value>The original drawing offset group.</value>
        protected virtual DrawingOffsetGroup OriginalDrawingOffsetGroup
        {
            get { return oOriginalDrawingOffsetGroup; }
            set
            {
                if (oOriginalDrawingOffsetGroup != value)
                {
                    oOriginalDrawingOffsetGroup = value;
                }
            }
        }
        #endregion Properties 

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="DrawingOffsetGroupControl"/> class.
        /// </summary>
        public DrawingOffsetGroupControl()
        {
            InitializeComponent();

            // Only the five designer columns are shown; with auto-generation each public property
            // of a case would add its own column.
            dgvCases.AutoGenerateColumns = false;
            // A cell value not found in its column's list raises DataError; the handler below
            // suppresses the default error.
            dgvCases.DataError += new DataGridViewDataErrorEventHandler(DataGridViewCases_DataError);
        }

        #endregion Constructor

        #region Initialization Methods

        public void Initialize(IEditorDataAccess dataAccess)
        {
            // Must be set before the column setup below, because reading AvailableSeries while
            // that list is empty queries this data access object. In each column Key is shown and
            // Value is written to the case property named by DataPropertyName. The columns keep
            // these list instances, so later refills clear and add to them instead of replacing
            // them.
            this._dataAccess = dataAccess;

            // Add available Series to Series column
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmSeries"]).DisplayMember = "Key";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmSeries"]).ValueMember = "Value";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmSeries"]).DataSource = this.AvailableSeries;
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmSeries"]).DataPropertyName = "SeriesID";

            // Add available ProductTypes to ProductType column
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductType"]).DisplayMember = "Key";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductType"]).ValueMember = "Value";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductType"]).DataSource = this.AvailableProductTypes;
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductType"]).DataPropertyName = "ProductType";

            // Add available Shapes to Shape column
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmShape"]).DisplayMember = "Key";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmShape"]).ValueMember = "Value";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmShape"]).DataSource = this.AvailableShapes;
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmShape"]).DataPropertyName = "Shape";

            // Add available ProductTypes to BaseProductType column
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmBaseProductType"]).DisplayMember = "Key";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmBaseProductType"]).ValueMember = "Value";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmBaseProductType"]).DataSource = this.AvailableBaseProductTypes;
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmBaseProductType"]).DataPropertyName = "BaseProductType";

            // Add available ProductConfigurations to ProductConfiguration column
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductConfiguration"]).DisplayMember = "Key";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductConfiguration"]).ValueMember = "Value";
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductConfiguration"]).DataSource = this.AvailableProductConfigurations;
            ((DataGridViewComboBoxColumn)dgvCases.Columns["colmProductConfiguration"]).DataPropertyName = "ProductConfiguration";
        }

        #endregion Initialization Methods

        #region Public Methods

        /// <summary>
        /// Commits the edits on the UI to the UI's datasource(s).
        /// </summary>
        public void CommitEdits()
        {
            // A cell still being edited has not reached its case object yet; committing it first
            // lets IsDataContextChanged see the new value.
            if (dgvCases.IsCurrentCellDirty)
            {
                dgvCases.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }

            // Every child of pnlOffsets must be a DrawingOffsetListingControl, or this cast
            // throws.
            foreach (DrawingOffsetListingControl control in this.pnlOffsets.Controls)
            {
                control.CommitEdits();
            }
        }

        #endregion Public Methods

        #region Events

        /// <summary>
        /// Called when [data context changed].
        /// </summary>
        protected override void OnDataContextChanged()
        {
            // The snapshot is cloned before any binding is attached, so edits made through the UI
            // reach only DataContext.
            if (DataContext != null)
            {
                // Make a good clone of the current object to keep track
                this.OriginalDrawingOffsetGroup = (DrawingOffsetGroup)DataContext.DeepClone();
                // Clearing first avoids a second Text binding on the same control, which Windows
                // Forms rejects. OnPropertyChanged writes Name back on every keystroke.
                this.tbxGroupName.DataBindings.Clear();
                this.tbxGroupName.DataBindings.Add(new Binding("Text", this.DataContext, "Name", false, DataSourceUpdateMode.OnPropertyChanged));
                // The grid edits the group's own case objects directly.
                this.dgvCases.DataSource = this.DataContext.DrawingOffsetCases;
                // GroupType must not be null here.
                this.picImage.Image = this.DataContext.GroupType.Image;

                // Layout is suspended while listings are added and positioned, then applied once
                // by the ResumeLayout below.
                this.pnlOffsets.SuspendLayout();
                foreach (Control oldListing in this.pnlOffsets.Controls.Cast<Control>().ToList())
                {
                    oldListing.Dispose();
                }
                this.pnlOffsets.Controls.Clear();

                // Get drawing offsets that are assigned to this group and put them in their respective catagory on the UI
                foreach (var item in this.DataContext.GroupType.GetCatagorizedDrawingOffsetTypes())
                {
                    // One listing per category, in the order GetCatagorizedDrawingOffsetTypes
                    // returns them.
                    DrawingOffsetListingControl control = new DrawingOffsetListingControl();
                    control.BorderStyle = BorderStyle.FixedSingle;
                    // A fresh list per listing. It holds the group's own offset objects, so edits
                    // in a listing change the items of DataContext.DrawingOffsets.
                    control.DataContext = new BindingList<ADrawingOffset>();

                    // Label the UI from the catagory name
                    switch (item.Key)
                    {
                        case DrawingOffsetTypeCatagories.GlassOffset:
                            control.ListingHeader = Strings.GlassOffsets;
                            break;
                        case DrawingOffsetTypeCatagories.DLOOffset:
                            control.ListingHeader = Strings.DaylightOpeningOffsets;
                            break;
                        case DrawingOffsetTypeCatagories.Detail:
                            control.ListingHeader = Strings.AdditionalDetailOffsets;
                            break;
                        case DrawingOffsetTypeCatagories.Prefit:
                            control.ListingHeader = Strings.PrefitOffsets;
                            break;
                        case DrawingOffsetTypeCatagories.FrameToSlab:
                            control.ListingHeader = Strings.FrameToSlabOffsets;
                            break;
                        // UNDEFINED and any category not listed here fall back to the enum name as
                        // the header.
                        case DrawingOffsetTypeCatagories.UNDEFINED:
                        default:
                            control.ListingHeader = item.Key.ToString();
                            break;
                    }

                    // Get the offsets from the current object and populate the listing control with it
                    foreach (DrawingOffsetType offsetType in item.Value)
                    {
                        // The first offset whose OffsetType.ID matches is used. A type with no
                        // offset on the group adds nothing, so a category can show an empty
                        // listing.
                        ADrawingOffset existingDrawingOffset = null;
                        foreach (ADrawingOffset drawingOffset in this.DataContext.DrawingOffsets)
                        {
                            if (drawingOffset.OffsetType.ID == offsetType.ID)
                            {
                                existingDrawingOffset = drawingOffset;
                                break;
                            }
                        }

                        // Must have found an existing DrawingOffset on the group
                        if (existingDrawingOffset != null)
                        {
                            control.DataContext.Add(existingDrawingOffset);
                        }
                    }

                    // Configure the control
                    control.Top = this.pnlOffsets.Padding.Top;
                    // Fills the panel's height inside its padding, e.g. Height 200 with top and
                    // bottom padding 5 gives 190.
                    control.Height = this.pnlOffsets.Height - control.Top - this.pnlOffsets.Padding.Bottom;
                    // Controls.Count is read before Add, so listings sit side by side from left to
                    // right. For example, Padding.Left 3, Width 150 and Margin.Right 3 put the
                    // third listing (Count 2) at 3 + 153 × 2 = 309. This assumes every listing has
                    // the same width.
                    control.Left = this.pnlOffsets.Padding.Left + ((control.Width + control.Margin.Right) * this.pnlOffsets.Controls.Count);
                    // Anchored to top and bottom so the listings stretch with the panel's height
                    // but keep their width.
                    control.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Bottom;

                    // Add the control to the parent UI
                    this.pnlOffsets.Controls.Add(control);
                }

                // Adjust the sizes of the DrawingGroupOffsetListings in this UI
                this.pnlOffsets.ResumeLayout(true);
            }
            else
            {
                // Bindings are cleared first so that setting Text to empty is not written back
                // into the previous object.
                this.tbxGroupName.DataBindings.Clear();
                this.tbxGroupName.Text = string.Empty;
                this.dgvCases.DataSource = null;
                this.picImage.Image = null;
                foreach (Control oldListing in this.pnlOffsets.Controls.Cast<Control>().ToList())
                {
                    oldListing.Dispose();
                }
                this.pnlOffsets.Controls.Clear();
            }

            // Raised after the UI is rebuilt, so DataContextChanged handlers see the filled
            // control.
            base.OnDataContextChanged();
        }

        #region Event Handlers

        /// <summary>
        /// Handles the DataError event of the dgvCases control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="M:System.Windows.Forms.DataGridViewDataErrorEventArgs" /> instance containing the event data.</param>
        public void DataGridViewCases_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Prevent this custom DataGridView from popping a default error
            e.ThrowException = false;
        }

        #endregion Event Handlers

        #endregion Events

        #region Properties (5) 
        private BindingList<KeyValuePair<string, int>> oAvailableSeries = new BindingList<KeyValuePair<string, int>>();
        /// <summary>
        /// Gets the available series.
        /// </summary>
        /// <value>The available series.</value>
        public BindingList<KeyValuePair<string, int>> AvailableSeries
        {
            get
            {
                // Filled lazily on first read with Any (value 0) and then every series, which
                // needs Initialize to have set the data access object. Once the list holds any
                // entry it is not reloaded here, including after
                // GetGroupsAvailableAndAssignedOffSsetCases refills it.
                if (oAvailableSeries.Count == 0)
                {
                    oAvailableSeries.Add(new KeyValuePair<string, int>(Strings.DefaultSelectionAny, 0));

                    foreach (KeyValuePair<string, int> item in this._dataAccess.GetSeries(false))
                    {
                        oAvailableSeries.Add(item);
                    }
                }

                return oAvailableSeries;
            }
        }

        /// <summary>
        /// This list and the three below start empty and are filled only by
        /// GetGroupsAvailableAndAssignedOffSsetCases.
        /// </summary>
        private BindingList<KeyValuePair<string, ProductTypes>> oAvailableProductTypes = new BindingList<KeyValuePair<string, ProductTypes>>();
        /// <summary>
        /// Gets the available product types.
        /// </summary>
        /// <value>The available product types.</value>
        public BindingList<KeyValuePair<string, ProductTypes>> AvailableProductTypes
        {
            get
            {
                return oAvailableProductTypes;
            }
        }

        private BindingList<KeyValuePair<string, WindowTypes>> oAvailableShapes = new BindingList<KeyValuePair<string, WindowTypes>>();
        /// <summary>
        /// Gets the available shapes.
        /// </summary>
        /// <value>The available shapes.</value>
        public BindingList<KeyValuePair<string, WindowTypes>> AvailableShapes
        {
            get
            {
                return oAvailableShapes;
            }
        }

        private BindingList<KeyValuePair<string, ProductTypes>> oAvailableBaseProductTypes = new BindingList<KeyValuePair<string, ProductTypes>>();
        /// <summary>
        /// Gets the available base product types.
        /// </summary>
        /// <value>The available base product types.</value>
        public BindingList<KeyValuePair<string, ProductTypes>> AvailableBaseProductTypes
        {
            get
            {
                return oAvailableBaseProductTypes;
            }
        }

        BindingList<KeyValuePair<string, ProductConfigurations>> oAvailableProductConfigurations = new BindingList<KeyValuePair<string, ProductConfigurations>>();
        /// <summary>
        /// Gets the available product configurations.
        /// </summary>
        /// <value>The available product configurations.</value>
        public BindingList<KeyValuePair<string, ProductConfigurations>> AvailableProductConfigurations
        {
            get
            {
                return oAvailableProductConfigurations;
            }
        }
        #endregion Properties 

        #region Public Methods

        /// <summary>
        /// Determines whether [is data context changed].
        /// </summary>
        /// <returns><c>true</c> if [is data context changed]; otherwise, <c>false</c>.</returns>
        public bool IsDataContextChanged()
        {
            // Don't assume good intent... so check 'as if' this function was called first
            if (DataContext == null)
            {
                // A control showing no group counts as unchanged.
                return false;
            }

            // Without a snapshot the result is false. Offsets and cases are compared pairwise by
            // position, so reordering counts as a change. Only the offset Value and the five case
            // fields bound to the grid are compared.
            if (OriginalDrawingOffsetGroup != null)
            {
                // Check ID
                if (DataContext.ID != OriginalDrawingOffsetGroup.ID)
                {
                    return true;
                }

                // Check Name
                if (DataContext.Name != OriginalDrawingOffsetGroup.Name)
                {
                    return true;
                }

                // Check GroupType
                if (DataContext.GroupType.ID != OriginalDrawingOffsetGroup.GroupType.ID)
                {
                    return true;
                }

                // Check number of DrawingOffsets
                if (DataContext.DrawingOffsets.Count != OriginalDrawingOffsetGroup.DrawingOffsets.Count)
                {
                    return true;
                }

                // Check each offset
                for (int i = 0; i < DataContext.DrawingOffsets.Count; i++)
                {
                    if (DataContext.DrawingOffsets[i].Value != OriginalDrawingOffsetGroup.DrawingOffsets[i].Value)
                    {
                        return true;
                    }
                }

                // Check number of DrawingOffsetCases
                if (DataContext.DrawingOffsetCases.Count != OriginalDrawingOffsetGroup.DrawingOffsetCases.Count)
                {
                    return true;
                }

                // Check each case
                for (int i = 0; i < DataContext.DrawingOffsetCases.Count; i++)
                {
                    
                    // Check SeriesID
                    if (DataContext.DrawingOffsetCases[i].SeriesID != OriginalDrawingOffsetGroup.DrawingOffsetCases[i].SeriesID)
                    {
                        return true;
                    }

                    // Check ProductType
                    if (DataContext.DrawingOffsetCases[i].ProductType != OriginalDrawingOffsetGroup.DrawingOffsetCases[i].ProductType)
                    {
                        return true;
                    }

                    // Check Shape
                    if (DataContext.DrawingOffsetCases[i].Shape != OriginalDrawingOffsetGroup.DrawingOffsetCases[i].Shape)
                    {
                        return true;
                    }

                    // Check BaseProductType
                    if (DataContext.DrawingOffsetCases[i].BaseProductType != OriginalDrawingOffsetGroup.DrawingOffsetCases[i].BaseProductType)
                    {
                        return true;
                    }

                    // Check ProductConfiguration
                    if (DataContext.DrawingOffsetCases[i].ProductConfiguration != OriginalDrawingOffsetGroup.DrawingOffsetCases[i].ProductConfiguration)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the available and assigned off set cases.
        /// </summary>
        /// <param name="groupID">The group ID.</param>
        public void GetGroupsAvailableAndAssignedOffSsetCases(int groupID)
        {
            // The lists are cleared, not replaced, because the grid columns hold these instances
            // as their DataSource. BindingList change notices refresh the columns.
            oAvailableSeries.Clear();
            oAvailableProductTypes.Clear();
            oAvailableShapes.Clear();
            oAvailableBaseProductTypes.Clear();
            oAvailableProductConfigurations.Clear();

            // Add ANYs to the non-required lists
            oAvailableSeries.Add(new KeyValuePair<string, int>(Strings.DefaultSelectionAny, 0));
            // In these columns UNDEFINED stands for Any, as 0 does for series.
            oAvailableProductTypes.Add(new KeyValuePair<string, ProductTypes>(Strings.DefaultSelectionAny, ProductTypes.UNDEFINED));
            oAvailableShapes.Add(new KeyValuePair<string, WindowTypes>(Strings.DefaultSelectionAny, WindowTypes.NotSet));
            oAvailableBaseProductTypes.Add(new KeyValuePair<string, ProductTypes>(Strings.DefaultSelectionAny, ProductTypes.UNDEFINED));
            // The unset product configuration is labelled Standard rather than Any.
            oAvailableProductConfigurations.Add(new KeyValuePair<string, ProductConfigurations>(Strings.DefaultSelectionStandard, ProductConfigurations.UNDEFINED));

            // Get a list of the template keys and their associated list of values
            foreach (var item in _dataAccess.GetOffsetGroupAvailableTemplates(groupID))
            {
                // Template types other than these four are ignored.
                switch (item.Key)
                {
                    case TemplateTypes.Series:
                        foreach (var value in item.Value)
                        {
                            oAvailableSeries.Add(value);
                        }
                        break;

                    case TemplateTypes.ProductType:
                        foreach (var value in item.Value)
                        {
                            // Product type values fill both the ProductType and BaseProductType
                            // lists with the same entries. The int is cast straight to the enum,
                            // so a number with no named member is still added.
                            KeyValuePair<string, ProductTypes> newValue = new KeyValuePair<string, ProductTypes>(value.Key, (ProductTypes)value.Value);
                            oAvailableProductTypes.Add(newValue);
                            oAvailableBaseProductTypes.Add(newValue);
                        }
                        break;

                    case TemplateTypes.Shape:
                        foreach (var value in item.Value)
                        {
                            oAvailableShapes.Add(new KeyValuePair<string, WindowTypes>(value.Key, (WindowTypes)value.Value));
                        }
                        break;

                    case TemplateTypes.ProductConfiguration:
                        foreach (var value in item.Value)
                        {
                            oAvailableProductConfigurations.Add(new KeyValuePair<string, ProductConfigurations>(value.Key, (ProductConfigurations)value.Value));
                        }
                        break;
                }
            }
        }

        #endregion Public Methods
    }
}
