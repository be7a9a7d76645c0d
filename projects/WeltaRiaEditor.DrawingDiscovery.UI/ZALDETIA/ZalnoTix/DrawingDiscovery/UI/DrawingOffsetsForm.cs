using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.ZalnoTix.TemplatesLogicCore;

namespace ZALDETIA.ZalnoTix.DrawingDiscovery.UI
{
    /// <summary>
    /// This form allows the user to view and edit drawing offsets.
    /// </summary>
    public partial class DrawingOffsetsForm : Form
    {
        private WeltaRiaEditor.TemplatesLogicCore.PKChangeControl m_oChangeControl;
        private Boolean m_bReadOnly;
        WeltaRiaEditor.Data.IEditorDataAccess _dataAccess;
   
        /// <summary>
        /// Class constructor.
        /// </summary>
        public DrawingOffsetsForm()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Initializes the form.
        /// </summary>
        /// <param name="appIcon">The form's icon.</param>
        /// <param name="changeControl">The application change control.</param>
        /// <param name="readOnly">Flag to indicate whether the form controls are read-only or not.</param>
        public void Initialize(Icon appIcon, WeltaRiaEditor.TemplatesLogicCore.PKChangeControl changeControl, Boolean readOnly, WeltaRiaEditor.Data.IEditorDataAccess dataAccess)
        {
            // This must be called before the form loads: Load and the save, remove and reload
            // handlers use the data access and change control set here.
            this.Icon = appIcon;
            m_oChangeControl = changeControl;
            m_bReadOnly = readOnly;
            _dataAccess = dataAccess;
            ctlDrawingOffsetGroupListing.Initialize(_dataAccess);
        }
        /// <summary>
        /// Loads/Reloads available drawing offset groups.
        /// </summary>
        private void ReloadDrawingOffsetGroupListing()
        {
            // A new list replaces the old one rather than clearing it. The groups are then added
            // through the DataContext getter, so they go into that new list.
            ctlDrawingOffsetGroupListing.DataContext = new BindingList<DrawingOffsetGroup>();
            //get available drawing offset groups
            foreach(DrawingOffsetGroup offsetGroup in _dataAccess.GetAllDrawingOffsetGroups(false))
            {
                ctlDrawingOffsetGroupListing.DataContext.Add(offsetGroup);
            }
        }
        /// <summary>
        /// Occurs when the form is loaded. This method loads the lookup data for series, product types, configurations and offset types from the backend database into memory.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void DrawingOffsetsForm_Load(object sender, EventArgs e)
        {
            Cursor oldCursor = Cursor;
            this.Cursor = Cursors.WaitCursor;

            // Introduce the "Any" option for drawing offset series.
            KeyValuePair<String, Int32> series = new KeyValuePair<String, int>(Strings.DefaultSelectionAny, 0);
            // The series list is only extended when the exact name and ID pair is not already
            // present. ID 0 is the "Any" entry.
            if (!ctlDrawingOffsetGroupListing.AvailableSeries.Contains(series))
            {
                ctlDrawingOffsetGroupListing.AvailableSeries.Add(series);
            }
            foreach(KeyValuePair<String, Int32> seriesListing in _dataAccess.GetSeries(false))
            {
                if(!ctlDrawingOffsetGroupListing.AvailableSeries.Contains(seriesListing))
                {
                    ctlDrawingOffsetGroupListing.AvailableSeries.Add(seriesListing);
                }
            }

            // Introducing the "Any" product type.
            ctlDrawingOffsetGroupListing.AvailableProductTypes.Add(new KeyValuePair<string, ProductTypes>(Strings.DefaultSelectionAny, 0));
            
            // Product types are fetched once for this list and again for the base product type
            // list. Each list gets its own "Any" entry with value 0.
            foreach(KeyValuePair<String, ProductTypes> productTypeListing in _dataAccess.GetProductTypes(false))
            {
                ctlDrawingOffsetGroupListing.AvailableProductTypes.Add(productTypeListing);
            }

            // Add shape for the "Any" option
            ctlDrawingOffsetGroupListing.AvailableShapes.Add(new KeyValuePair<String, WindowTypes>(Strings.DefaultSelectionAny, 0));

            foreach(KeyValuePair<String, WindowTypes> windowTypeListing in _dataAccess.GetShapes(false))
            {
                ctlDrawingOffsetGroupListing.AvailableShapes.Add(windowTypeListing);
            }

            // Introduce the "Any" option for the base product type.
            ctlDrawingOffsetGroupListing.AvailableBaseProductTypes.Add(new KeyValuePair<string, ProductTypes>(Strings.DefaultSelectionAny, 0));

            foreach(KeyValuePair<String, ProductTypes> baseProductTypeListing in _dataAccess.GetProductTypes(false))
            {
                ctlDrawingOffsetGroupListing.AvailableBaseProductTypes.Add(baseProductTypeListing);
            }

            // Introduce the default "Standard" option for the product configuration.
            ctlDrawingOffsetGroupListing.AvailableProductConfigurations.Add(new KeyValuePair<String, ProductConfigurations>(Strings.DefaultSelectionStandard, 0));

            // Configuration value 0 is labelled "Standard" rather than "Any".
            foreach(KeyValuePair<String, ProductConfigurations> configurationListing in _dataAccess.GetProductConfigurations(false))
            {
                ctlDrawingOffsetGroupListing.AvailableProductConfigurations.Add(configurationListing);
            }
            // load the available offset group types
            foreach(DrawingOffsetGroupType dopType in _dataAccess.GetAllDrawingOffsetGroupTypes())
            {
                // Known backend names are replaced with localized text on the group type object
                // itself. Matching is exact and case-sensitive, and names not listed keep their
                // backend text.
                switch(dopType.Name)
                {
                    case "Rectangle":
                        dopType.Name = Strings.Rectangle;
                        break;

                    case "Double Hung":
                        dopType.Name = Strings.DoubleHung;
                        break;

                    case "Horizontal Slider":
                        dopType.Name = Strings.HorizontalSlider;
                        break;

                    case "Triple Slider":
                        dopType.Name = Strings.TripleSlider;
                        break;

                    case "Quad Patio Door":
                        dopType.Name = Strings.QuadPatioDoor;
                        break;

                    case "Stile & Rail Door":
                        dopType.Name = Strings.StilenRailDoor;
                        break;

                    case "Entry Door":
                        dopType.Name = Strings.EntryDoor;
                        break;

                    case "Triple Hung":
                        dopType.Name = Strings.TripleHung;
                        break;

                    case "Multi - Panel Sliding Door":
                        dopType.Name = Strings.MultiPanelSlidingDoor;
                        break;

                    case "Multi Bifold Door":
                        dopType.Name = Strings.MultiBifoldDoor;
                        break;

                    case "Louver":
                        dopType.Name = Strings.Louver;
                        break;

                    case "MultiPanelDoor":
                        dopType.Name = Strings.MultiPanelDoor;
                        break;
                }

                ctlDrawingOffsetGroupListing.AvailableDrawingOffsetGroupTypes.Add(dopType);
            }
            // Read-only is applied after all lookup lists are filled.
            this.InitializeForTestMode();
            this.Cursor = oldCursor;
        }
        /// <summary>
        /// Occurs when an external form initiates a save drawing offset group operation. This method persists the changes to the backend database and notifies the global change control about it.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        void ctlDrawingOffsetGroupListing_SaveGroupRequested(object sender, EventArgs e)
        {
            // The ID is read before saving so the Create or Alter choice reflects the state
            // before the save. An ID of -1 marks a group not yet stored.
            int dropspecID = ((ADrawingOffsetGroup)ctlDrawingOffsetGroupListing.CurrentOffsetGroup).ID;
            _dataAccess.SaveDrawingOffsetGroup((ADrawingOffsetGroup)ctlDrawingOffsetGroupListing.CurrentOffsetGroup);
            ChangeControlActions opType = (dropspecID == -1 ? ChangeControlActions.Create : ChangeControlActions.Alter);
            // The change is recorded only after the save returns. If the save throws, nothing is
            // recorded.
            m_oChangeControl.SaveDrawingOffsetChange(ctlDrawingOffsetGroupListing.CurrentOffsetGroup, opType);
        }
        /// <summary>
        /// Occurs when an external form initiates a remove drawing offset group operation. This method removes the specified group from the backend database and notifies the global change control about it.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        void ctlDrawingOffsetGroupListing_RemoveGroupRequested(object sender, EventArgs e)
        {
            // The quote character is passed as the first and third format arguments, around the
            // group name. Answering No leaves the database and the change record untouched.
            if(MessageBox.Show(this, String.Format(Strings.OffsetGroupRemoveConfirm, "\"", ((ADrawingOffsetGroup)ctlDrawingOffsetGroupListing.CurrentOffsetGroup).Name, "\""), Strings.DeleteDrawingOffsets, MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.Yes)
            {
                //delete the offset group
                _dataAccess.DeleteDrawingOffsetGroup(((ADrawingOffsetGroup)ctlDrawingOffsetGroupListing.CurrentOffsetGroup).ID);
                //notify the global change control
                m_oChangeControl.SaveDrawingOffsetChange(ctlDrawingOffsetGroupListing.CurrentOffsetGroup, ChangeControlActions.Delete);
            }
        }
        /// <summary>
        /// Occurs when an external form initiates a reload/refresh offset groups operation. This method reloads the available offset groups from the backend database and populates the UI.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        void ctlDrawingOffsetGroupListing_ListReloadRequested(object sender, EventArgs e)
        {
            ReloadDrawingOffsetGroupListing();
        }
        /// <summary>
        /// Occurs when the form is closing. This method validates all user inputs before closing them.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void DrawingOffsetsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Validate commits pending edits in the listing first, so the change check sees them.
            ctlDrawingOffsetGroupListing.Validate();
            // Closing is blocked only when the user closes the form. Other close reasons, such as
            // shutdown or Application.Exit, proceed even if validation fails.
            if(ctlDrawingOffsetGroupListing.RunCurrentOffsetGroupChangedValidation() == false && e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                return;
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            // Closing still goes through FormClosing, so validation can keep the form open.
            this.Close();
        }
        /// <summary>
        /// Applies the read-only setting to the form controls.
        /// </summary>
        private void InitializeForTestMode()
        {
            // Only a true value is pushed to the listing. When it is false, the listing keeps its
            // own ReadOnly setting.
            if (m_bReadOnly)
            {
                this.ctlDrawingOffsetGroupListing.ReadOnly = this.m_bReadOnly;
            }
        }
    }
}
