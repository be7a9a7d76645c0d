/*
 * Mirrors a bindable list of components as a column of ComponentControl tiles and coordinates
 * their selection and drag reordering. Adding to SourceComponents creates a tile through the
 * ListChanged handler, and a Reset disposes them all. Every tile's SelectedStateChanged returns to
 * one handler, which enforces single selection when required and raises SelectionChanged. A drop
 * raises ItemMoved with list indices but does not reorder the list itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Component;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ComponentListControl : UserControl
    {
        public delegate void AllowMultiSelectChangedHandler(object sender, EventArgs e);

        public event AllowMultiSelectChangedHandler AllowMultiSelectChanged;
        public event EventHandler SelectionChanged;
        public event EventHandler<ItemMovedEventArgs> ItemMoved;
        
        #region Constructors

        public ComponentListControl()
        {
            //This call is required by the Windows.Forms Designer.
            InitializeComponent();

            //Register Event Handlers
            oSourceComponents.ListChanged += new ListChangedEventHandler(oSourceComponents_ListChanged);
        }
        #endregion

        #region Public Properties
        private BindingList<AComponent> oSourceComponents = new BindingList<AComponent>();
        public BindingList<AComponent> SourceComponents
        {
            get
            {
                return oSourceComponents;
            }
        }

        private bool bAllowMultiSelect = false;
        public bool AllowMultiSelect
        {
            get
            {
                return bAllowMultiSelect;
            }
            set
            {
                if (bAllowMultiSelect != value)
                {
                    bAllowMultiSelect = value;
                    // Turning multi-select off does not trim an existing multi-tile selection; the
                    // next tile change reduces it to at most one.
                    OnAllowMultiSelectChanged();
                }
            }
        }

        private bool bSelectionChanging = false;
        public bool SelectionChanging
        {
            get
            {
                return bSelectionChanging;
            }
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// Tiles are read in panel order, which is the reverse of insertion: after adding A, B and
        /// C the panel holds C, B, A, so with B and C selected this returns [C, B]. A child that is
        /// not a ComponentControl makes the foreach cast throw.
        /// </summary>
        public AComponent[] GetSelectedComponents()
        {
            List<AComponent> selected = new List<AComponent>();
            foreach (ComponentControl oCurrControl in pnlComponentControls.Controls)
            {
                if (oCurrControl.Selected)
                {
                    selected.Add(oCurrControl.SourceComponent);
                }
            }
            return selected.ToArray();
        }

        /// <summary>
        /// When called from outside the selection handler, every tile raises SelectedStateChanged,
        /// so subscribers get one SelectionChanged per tile.
        /// </summary>
        public void ClearSelection()
        {
            foreach (object oCurrControl in pnlComponentControls.Controls)
            {
                ((ComponentControl)oCurrControl).Selected = false;
            }
        }

        /// <summary>
        /// All tiles whose component matches are set, so a component listed twice changes both. In
        /// single-select mode, selecting one clears the rest.
        /// </summary>
        public void SetComponentSelection(AComponent SourceComponent, bool Selected)
        {
            foreach (ComponentControl oCurrControl in pnlComponentControls.Controls)
            {
                if (oCurrControl.SourceComponent == SourceComponent)
                {
                    oCurrControl.Selected = Selected;
                }
            }
        }

        public void AddItems(AComponent[] SourceItems)
        {
            // Each Add builds its tile at once via ListChanged; suspending layout makes the
            // docking run once at ResumeLayout.
            pnlComponentControls.SuspendLayout();

            foreach (AComponent oCurr in SourceItems)
            {
                SourceComponents.Add(oCurr);
            }

            pnlComponentControls.ResumeLayout(true);
        }
        #endregion

        #region Protected Methods
        protected virtual void OnAllowMultiSelectChanged()
        {
            if (AllowMultiSelectChanged != null)
            {
                AllowMultiSelectChanged(this, new EventArgs());
            }
        }

        protected virtual void OnItemMoved(AComponent MovedItem, int OldIndex, int NewIndex)
        {
            if (ItemMoved != null)
            {
                ItemMoved(this, new ItemMovedEventArgs(MovedItem, OldIndex, NewIndex));
            }
        }

        protected virtual void OnSelectionChanged()
        {
            if (SelectionChanged != null)
            {
                SelectionChanged(this, new EventArgs());
            }
        }
        #endregion

        #region Private Methods
        void oSourceComponents_ListChanged(object sender, ListChangedEventArgs e)
        {
            ComponentControl oNewControl;

            switch (e.ListChangedType)
            {
                case ListChangedType.Reset:
                    // The tiles are copied first because the panel is emptied before the old tiles
                    // are unsubscribed and disposed.
                    ComponentControl[] oOldControls = new ComponentControl[pnlComponentControls.Controls.Count];
                    pnlComponentControls.Controls.CopyTo(oOldControls, 0);
                    pnlComponentControls.Controls.Clear();
                    foreach (ComponentControl oOldControl in oOldControls)
                    {
                        oOldControl.SelectedStateChanged -= new ComponentControl.SelectedStateChangedHandler(oNewControl_SelectedStateChanged);
                        oOldControl.Dispose();
                    }
                    break;
                case ListChangedType.ItemAdded:
                    oNewControl = new ComponentControl();
                    oNewControl.Dock = DockStyle.Top;
                    oNewControl.BorderStyle = BorderStyle.FixedSingle;
                    oNewControl.SourceComponent = oSourceComponents[e.NewIndex];
                    oNewControl.SelectedStateChanged += new ComponentControl.SelectedStateChangedHandler(oNewControl_SelectedStateChanged);
                    pnlComponentControls.Controls.Add(oNewControl);
                    // The new tile is last in the panel. Moving it to index 0 makes it dock last,
                    // beneath the others, so appended items read top to bottom in list order. A
                    // mid-list insert still gets its tile at the bottom.
                    pnlComponentControls.Controls.SetChildIndex(pnlComponentControls.Controls[pnlComponentControls.Controls.Count - 1], 0);
                    break;
            }
        }

        /// <summary>
        /// Example in single-select mode with A selected and B clicked: B turns true and the guard
        /// is set. ClearSelection turns A and B false, and B is set true again. Those nested events
        /// meet the guard, and SelectionChanged fires once.
        /// </summary>
        void oNewControl_SelectedStateChanged(object sender, EventArgs e)
        {
            if (!SelectionChanging)
            {
                bSelectionChanging = true;
                if (!AllowMultiSelect)
                {
                    // The sender's new state is read before ClearSelection, which also unselects
                    // it; only a tile that was selected is selected again.
                    bool bNewState = ((ComponentControl)sender).Selected;
                    ClearSelection();
                    if (bNewState)
                    {
                        ((ComponentControl)sender).Selected = true;
                    }
                }
                bSelectionChanging = false;
                OnSelectionChanged();
            }
        }

        private void pnlComponentControls_DragDrop(object sender, DragEventArgs e)
        {
            ComponentControl SourceToken = (ComponentControl)e.Data.GetData(typeof(ComponentControl));
            // The drag data is the tile itself. e.X and e.Y are screen coordinates, so they are
            // converted before finding the tile under the drop point.
            Point DropPoint = pnlComponentControls.PointToClient(new Point(e.X, e.Y));
            ComponentControl oTargetToken = (ComponentControl)pnlComponentControls.GetChildAtPoint(DropPoint);
            if (oTargetToken != null)
            {
                int iTargetOrderingIdx = SourceComponents.IndexOf(oTargetToken.SourceComponent);
                if (iTargetOrderingIdx >= 0)
                {
                    // Example: with the list [A, B, C], dropping C's tile on A's raises
                    // ItemMoved(C, 2, 0). IndexOf gives the first match, and a tile from another
                    // list whose component is absent here gives -1 as the old index.
                    OnItemMoved(SourceToken.SourceComponent, SourceComponents.IndexOf(SourceToken.SourceComponent), iTargetOrderingIdx);
                }
            }
        }

        private void pnlComponentControls_DragEnter(object sender, DragEventArgs e)
        {
            // Only a dragged ComponentControl gets the Move effect; with None the drop is refused
            // and DragDrop does not fire.
            if (e.Data.GetDataPresent(typeof(ComponentControl)))
            {
                e.Effect = DragDropEffects.Move;
            }
            else
            {
                e.Effect = DragDropEffects.None;
            }
        }
        #endregion
    }

    #region Event Classes
    public class ItemMovedEventArgs : EventArgs
    {
        private AComponent oMovedItem;
        private int iOldIndex = -1;
        private int iNewIndex = -1;

        public ItemMovedEventArgs(AComponent NewMovedItem, int NewOldIndex, int NewNewIndex)
        {
            oMovedItem = NewMovedItem;
            iOldIndex = NewOldIndex;
            iNewIndex = NewNewIndex;
        }

        public AComponent MovedItem
        {
            get
            {
                return oMovedItem;
            }
        }

        public int OldIndex
        {
            get
            {
                return iOldIndex;
            }
        }

        public int NewIndex
        {
            get
            {
                return iNewIndex;
            }
        }
    }
    #endregion
}
