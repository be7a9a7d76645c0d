using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    /// <summary>
    /// Provides basic UI to support attaching/removing a connection point in the parent parameter set, as well as 
    /// UI to select or deselect a given connection point in a collection of connection points.
    /// </summary>
    public partial class ConnectionPointControl : UserControl
    {
        /// <summary>
        /// Indicates the source connection point for this UI
        /// </summary>
        private AConnectionPoint oSourcePoint = null;
        /// <summary>
        /// The selected color of the selector
        /// </summary>
        private Color oSelectedColor = Color.LightSalmon;
        /// <summary>
        /// The unselected color of the selector
        /// </summary>
        private Color oUnselectedColor = Color.LightSteelBlue;
        /// <summary>
        /// Tracks the selection state of this control
        /// </summary>
        private Boolean bSelected = false;
        /// <summary>
        /// Initializes a new instance of the ConnectionPointControl class.
        /// </summary>
        public ConnectionPointControl()
        {
            InitializeComponent();
        }

        #region SourcePoint
        /// <summary>
        /// Gets or sets the current source point for this ConnectionPointControl.
        /// </summary>
        public AConnectionPoint SourcePoint
        {
            get
            {
                return oSourcePoint;
            }
            set
            {
                oSourcePoint = value;
                OnSourcePointChanged();
            }
        }
        /// <summary>
        /// Delegate that defines the signature of the event handler for the SourcePointChanged event.
        /// </summary>
        /// <param name="sender">Indicates the object that caused the event to fire.</param>
        /// <param name="e">Optional event data for the event.</param>
        public delegate void SourcePointChangedHandler(Object sender, EventArgs e);
        /// <summary>
        /// Fires when the SourcePoint property is changed.
        /// </summary>
        public event SourcePointChangedHandler SourcePointChanged;
        /// <summary>
        /// Raises the SourcePointChanged event.
        /// </summary>
        protected virtual void OnSourcePointChanged()
        {
            // A null source point leaves the label showing the previous ID.
            if (SourcePoint != null)
            {
                lblID.Text = SourcePoint.ID;
            }
            if (SourcePointChanged != null)
            {
                SourcePointChanged(this, new EventArgs());
            }
        }
        #endregion
        #region Selected
        /// <summary>
        /// Gets and sets the current selection state for this control.
        /// </summary>
        public Boolean Selected
        {
            get
            {
                return bSelected;
            }
            set
            {
                bSelected = value;
                // The event is raised on every assignment, even when the value is unchanged, so
                // listeners must tolerate repeated notifications.
                OnSelectedStateChanged();
            }
        }
        /// <summary>
        /// Delegate that defines the signature of the event handler for the SelectedStateChanged event.
        /// </summary>
        /// <param name="sender">Indicates the object that caused the event to fire.</param>
        /// <param name="e">Optional event data for the event.</param>
        public delegate void SelectedStateChangedHandler(Object sender, EventArgs e);
        /// <summary>
        /// Fires when the SelectedState property is changed.
        /// </summary>
        public event SelectedStateChangedHandler SelectedStateChanged;
        /// <summary>
        /// Raises the SelectedStateChanged event.
        /// </summary>
        protected virtual void OnSelectedStateChanged()
        {
            if (Selected == true)
            {
                // The unselected color matches the panel's initial color set in the designer, so a
                // new control already looks unselected.
                pnlSelect.BackColor = oSelectedColor;
            }
            else
            {
                pnlSelect.BackColor = oUnselectedColor;
            }
            if (SelectedStateChanged != null)
            {
                SelectedStateChanged(this, new EventArgs());
            }
        }
        #endregion

        /// <summary>
        /// Toggles the selected state of this control
        /// </summary>
        private void pnlSelect_Click(object sender, EventArgs e)
        {
            // Clicking the panel or the ID label toggles the state. A list control in
            // single-select mode then clears the other rows.
            if (Selected == true)
            {
                Selected = false;
            }
            else
            {
                Selected = true;
            }
        }

        /// <summary>
        /// Toggles the selected state of this control
        /// </summary>
        private void lblID_Click(object sender, EventArgs e)
        {
            if (Selected == true)
            {
                Selected = false;
            }
            else
            {
                Selected = true;
            }

        }
    }
}
