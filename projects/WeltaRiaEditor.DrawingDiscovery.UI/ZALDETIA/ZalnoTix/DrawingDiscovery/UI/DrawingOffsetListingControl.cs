using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace ZALDETIA.ZalnoTix.DrawingDiscovery.UI
{
    /// <summary>
    /// This control provides a tabular listing of drawing offsets and associated controls to facilitate adding new offsets.
    /// </summary>
    public partial class DrawingOffsetListingControl : GC_DrawingOffsetListingControl
    {
        /// <summary>
        /// Class constructor.
        /// </summary>
        public DrawingOffsetListingControl()
        {
            InitializeComponent();

            // Only the two designer columns are shown; they bind to the OffsetType and Value
            // properties of each offset.
            dgvOffsets.AutoGenerateColumns = false;

            dgvOffsets.Columns["colmOffsetType"].DataPropertyName = "OffsetType";
            dgvOffsets.Columns["colmOffset"].DataPropertyName = "Value";
            using(Graphics graphics = CreateGraphics())
            {
                // Scales a 60 pixel width at 96 DPI to the screen's DPI. For example, at 144 DPI
                // the width is 60 * 1.5 = 90 pixels.
                colmOffset.Width = Convert.ToInt32(60 * (graphics.DpiY/96)); 
            }  
        }

        /// <summary>
        /// Commits any uncommited data edits in the drawing offset group datagrid.
        /// </summary>
        public void CommitEdits()
        {
            // Pushes a pending cell edit into the bound offset, so a caller that saves right
            // afterwards sees the typed value.
            if(dgvOffsets.IsCurrentCellDirty)
            {
                dgvOffsets.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }
        /// <summary>
        /// Gets/Sets the listing header test.
        /// </summary>
        public String ListingHeader
        {
            get
            {
                return lblListingHeader.Text;
            }
            set
            {
                if(lblListingHeader.Text != value)
                {
                    lblListingHeader.Text = value;
                }
            }
        }
        /// <summary>
        /// Method raised when the DataContext property is set.
        /// </summary>
        protected override void OnDataContextChanged()
        {
            // A null DataContext leaves the grid bound to the previous list.
            if(DataContext != null)
            {
                dgvOffsets.DataSource = DataContext;
            }
            base.OnDataContextChanged();
        }

        /// <summary>
        /// Occurs when the value of a datagridview cell changes.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        void dgvOffsets_CellValueChanged(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
        }
        /// <summary>
        /// Occurs when the dgvOffsets datagridview's cell is formatting.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void dgvOffsets_CellFormatting(object sender, System.Windows.Forms.DataGridViewCellFormattingEventArgs e)
        {
            //this event is just for formatting the cell value of the the first column containing the drawing offset type
            if(dgvOffsets.Columns[e.ColumnIndex].Name == "colmOffsetType")
            {
                if(e.Value != null)
                {
                    // Attempt to use the localized string, otherwise use the display name that was hardcoded for SL
                    var displayName = ((DrawingOffsetType)e.Value).DisplayName;
                    // Builds the resource key from the backend name: colons become underscores and
                    // spaces are removed. For example, "Frame: Top" becomes "Frame_Top".
                    var resourceName = ((DrawingOffsetType)e.Value).BackendName.Replace(":", "_").Replace(" ", "");
                    var localizedName = string.Empty;
                    // Catching resource exception if a name is not in our resource file
                    try
                    {
                        // Any lookup failure is swallowed. A missing key or an empty result falls
                        // back to DisplayName.
                        localizedName = Strings.ResourceManager.GetString(resourceName);
                    }
                    catch
                    {
                    }
                    if (!string.IsNullOrEmpty(localizedName))
                    {
                        displayName = localizedName;
                    }                   
                    //make the sublabel name part of the usual display name to avoid unnecesary confusion
                    if(string.IsNullOrEmpty(((DrawingOffsetType)e.Value).SubLabelName))
                    {
                        e.Value = displayName;
                    }
                    else
                    {
                        // A non-empty sublabel is appended after a single space, for example "Head
                        // Left".
                        e.Value = String.Format("{0} {1}", displayName, ((DrawingOffsetType)e.Value).SubLabelName);
                    }
                }
            }
        }

        /// <summary>
        /// Occurs when the cell of the datagrid view is validating.
        /// This method checks to see if the offset value provided is a valid numeric value before allowing validation to proceed.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void dgvOffsets_CellValidating(object sender, System.Windows.Forms.DataGridViewCellValidatingEventArgs e)
        {
            if(dgvOffsets.Columns[e.ColumnIndex].Name == "colmOffset")
            {
                float offsetValue = 0;
                //check to see if the value provided is a float first. if it is not, show an error and cancel validation
                if(!float.TryParse(e.FormattedValue.ToString(), out offsetValue))
                {
                    // The text is parsed with the current culture, and an empty cell fails the
                    // parse. Cancelling keeps the user in the cell until the value parses as a
                    // float.
                    MessageBox.Show(this, Strings.OffsetValuesExpectNumeric, Strings.ValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                    return;
                }
            }
        }
    }
}
