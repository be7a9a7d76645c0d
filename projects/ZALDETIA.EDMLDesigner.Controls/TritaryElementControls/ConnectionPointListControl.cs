using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    /// <summary>
    /// Provides a list of connection points bound to a list of ConnectionPointControls.
    /// </summary>
    public partial class ConnectionPointListControl : UserControl
    {
        /// <summary>
        /// Indicates whether or not more than 1 selection control can be selected on this control.
        /// </summary>
        private Boolean bAllowMultiSelect = false;
        /// <summary>
        /// Indicates what the underlying connection points are in this list control.
        /// </summary>
        private BindingList<AConnectionPoint> oSourcePoints = new BindingList<AConnectionPoint>();
        /// <summary>
        /// Indicates whether or not the changes to the control are based on automatic state changes or UI state changes.
        /// </summary>
        private Boolean bSelectionChanging = false;

        /// <summary>
        /// Initializes a new instance of the ConnectionPointListControl class.
        /// </summary>
        public ConnectionPointListControl()
        {
            InitializeComponent();
            // The list instance is never replaced, so this single subscription covers every point
            // added through SourcePoints or AddItems.
            oSourcePoints.ListChanged += new ListChangedEventHandler(oSourcePoints_ListChanged);
        }

        #region SourcePoints
        /// <summary>
        /// Gets the current collection of source points bound to this UI element
        /// </summary>
        public BindingList<AConnectionPoint> SourcePoints
        {
            get
            {
                return oSourcePoints;
            }
        }
        #endregion
        #region AllowMultiSelect
        /// <summary>
        /// Gets or sets the current state used to determine if more than 1 connection point can be selected at any time.
        /// </summary>
        public Boolean AllowMultiSelect
        {
            get
            {
                return bAllowMultiSelect;
            }
            set
            {
                // Only a real change raises the event. Turning multi-select off leaves current
                // selections in place until the next selection change collapses them to one.
                if (bAllowMultiSelect != value)
                {
                    bAllowMultiSelect = value;
                    OnAllowMultiSelectChanged();
                }
            }
        }
        /// <summary>
        /// Delegate that defines the signature of the event handler for the AllowMultiSelectChanged event.
        /// </summary>
        /// <param name="sender">Indicates the object that caused the event to fire.</param>
        /// <param name="e">Optional event data for the event.</param>
        public delegate void AllowMultiSelectChangedHandler(Object sender, EventArgs e);
        /// <summary>
        /// Fires when the AllowMultiSelect property is changed.
        /// </summary>
        public event AllowMultiSelectChangedHandler AllowMultiSelectChanged;
        /// <summary>
        /// Raises the AllowMultiSelectChanged event.
        /// </summary>
        protected virtual void OnAllowMultiSelectChanged()
        {
            if (AllowMultiSelectChanged != null)
            {
                AllowMultiSelectChanged(this, new EventArgs());
            }
        }
        #endregion

        #region SelectionChanged
        /// <summary>
        /// Fires when the selected items are changed
        /// </summary>
        public event EventHandler SelectionChanged;
        /// <summary>
        /// Raises the SelectionChanged event.
        /// </summary>
        protected virtual void OnSelectionChanged()
        {
            if (SelectionChanged != null)
            {
                SelectionChanged(this, new EventArgs());
            }
        }
        #endregion

        /// <summary>
        /// Gets the list of currently selected points
        /// </summary>
        /// <returns>An array of connection point objects</returns>
        public AConnectionPoint[] GetSelectedPoints()
        {
            List<AConnectionPoint> oReturn = new List<AConnectionPoint>();
            // The newest row sits at index 0 in Controls, so the points are returned newest first.
            foreach (ConnectionPointControl oCurrentControl in pnlControls.Controls)
            {
                if (oCurrentControl.Selected == true)
                {
                    oReturn.Add(oCurrentControl.SourcePoint);
                }
            }
            return oReturn.ToArray();
        }
        /// <summary>
        /// Sets all selection controls to an unselected state.
        /// </summary>
        public void ClearSelection()
        {
            // Each assignment raises SelectedStateChanged, even for rows that are already
            // unselected.
            foreach (Object oCurrentControl in pnlControls.Controls)
            {
                ((ConnectionPointControl)oCurrentControl).Selected = false;
            }
        }
        /// <summary>
        /// Given a source point, attempt to find the control
        /// and set the selection state
        /// </summary>
        /// <param name="SourcePoint">Source AConnectionPoint to find in the selection controls</param>
        /// <param name="Selected">State to set the selection state to</param>
        public void SetSelection(AConnectionPoint SourcePoint, Boolean Selected)
        {
            foreach (ConnectionPointControl oCurrentControl in pnlControls.Controls)
            {
                // If a point was added more than once, every row bound to it is updated. In
                // single-select mode, selecting a row clears the others through the selection
                // handler.
                if (oCurrentControl.SourcePoint == SourcePoint)
                {
                    oCurrentControl.Selected = Selected;
                }
            }
        }
        /// <summary>
        /// Adds connection point to module level collection
        /// </summary>
        public void AddItems(AConnectionPoint[] SourceItems)
        {
            // Layout is suspended so the rows created one by one are arranged once at the end.
            // SourceItems must not be null.
            pnlControls.SuspendLayout();
            foreach (AConnectionPoint oCurrentItem in SourceItems)
            {
                SourcePoints.Add(oCurrentItem);
            }
            pnlControls.ResumeLayout(true);
        }

        /// <summary>
        /// When the connection points are changing, adjust the bindings for control creation and removal
        /// </summary>
        private void oSourcePoints_ListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemAdded:
                    // Add a new connection point to pnlControls
                    ConnectionPointControl oNewControl = new ConnectionPointControl();
                    oNewControl.Dock = DockStyle.Top;
                    oNewControl.BorderStyle = BorderStyle.FixedSingle;
                    oNewControl.SourcePoint = oSourcePoints[e.NewIndex];
                    oNewControl.SelectedStateChanged += new ConnectionPointControl.SelectedStateChangedHandler(oNewControl_SelectedStateChanged);
                    pnlControls.Controls.Add(oNewControl);
                    // Moving the new row to index 0 makes it dock last, below the existing rows.
                    // Rows therefore appear top to bottom in the order they were added.
                    pnlControls.Controls.SetChildIndex(pnlControls.Controls[pnlControls.Controls.Count - 1], 0);
                    break;
                case ListChangedType.Reset:
                    // If the list is reset, remove the existing controls
                    pnlControls.Controls.Clear();
                    break;
                default:
                    // We don't visually allow for removal of connection points because it's a destructive operation 
                    // that takes into consideration the binding of your model component aside from just the parameter sets.
                    break;
            }
        }

        private void oNewControl_SelectedStateChanged(object sender, EventArgs e)
        {
            // The flag makes the nested events raised by ClearSelection and by the reselect below
            // return at once. For example, with A selected, clicking B clears A and B, reselects
            // B, and reports a single change.
            if (SelectionChanging == false)
            {
                bSelectionChanging = true;
                // Make sure we only have 1 selected component if we're not currently multi select enabled
                if (AllowMultiSelect == false)
                {
                    // The sender's new state is read before ClearSelection, which also unselects
                    // it; only a row that was selected is selected again.
                    Boolean bNewState = ((ConnectionPointControl)sender).Selected;
                    ClearSelection();
                    if (bNewState == true)
                    {
                        ((ConnectionPointControl)sender).Selected = true;
                    }
                }
                // The flag is cleared before raising the event, so listeners that change the
                // selection get normal handling.
                bSelectionChanging = false;
                // Fire the event for our Tritary power
                OnSelectionChanged();
            }
        }

        /// <summary>
        /// Public property that indicates whether or not the selection is currently being updated.
        /// </summary>
        public Boolean SelectionChanging
        {
            get
            {
                return bSelectionChanging;
            }
        }
    }
}
