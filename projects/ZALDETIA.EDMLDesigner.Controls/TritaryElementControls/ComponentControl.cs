/*
 * Shows one component as a tile: a colored strip whose color reflects a selected flag, beside a
 * label with the component's ID. Assigning SourceComponent or Selected updates the tile and then
 * raises the matching event, so an owner such as a list can react. Clicking the strip flips
 * Selected. Moving over the strip with the left button held starts a move drag that carries this
 * tile itself as the data.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Component;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ComponentControl : UserControl
    {
        public delegate void SourceComponentChangedHandler(object sender, EventArgs e);
        public delegate void SelectedStateChangedHandler(object sender, EventArgs e);

        public event SourceComponentChangedHandler SourceComponentChanged;
        public event SelectedStateChangedHandler SelectedStateChanged;

        #region Constructors

        public ComponentControl()
        {
            //This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }
        #endregion

        #region Public Properties
        private AComponent oSourceComponent;
        public AComponent SourceComponent
        {
            get
            {
                return oSourceComponent;
            }
            set
            {
                // There is no equality check, so assigning the same component again still
                // refreshes the label and raises SourceComponentChanged.
                oSourceComponent = value;
                OnSourceComponentChanged();
            }
        }

        private Color oSelectedColor = Color.LightSalmon;
        /// <summary>
        /// A new SelectedColor or UnselectedColor is not painted until Selected is next assigned,
        /// because only OnSelectedStateChanged writes the strip color.
        /// </summary>
        public Color SelectedColor
        {
            get
            {
                return oSelectedColor;
            }
            set
            {
                oSelectedColor = value;
            }
        }

        private Color oUnselectedColor = Color.LightSteelBlue;
        public Color UnselectedColor
        {
            get
            {
                return oUnselectedColor;
            }
            set
            {
                oUnselectedColor = value;
            }
        }

        private bool bSelected = false;
        public bool Selected
        {
            get
            {
                return bSelected;
            }
            set
            {
                // Every assignment raises SelectedStateChanged, even when the value is unchanged.
                // The list control's handler also receives the events caused by its own
                // ClearSelection.
                bSelected = value;
                OnSelectedStateChanged();
            }
        }

        #endregion

        #region Protected Methods
        protected virtual void OnSourceComponentChanged()
        {
            // A null component leaves the label showing the previous ID, but the event is still
            // raised.
            if (SourceComponent != null)
            {
                lblID.Text = SourceComponent.ID;
            }

            if (SourceComponentChanged != null)
            {
                SourceComponentChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedStateChanged()
        {
            if (Selected)
            {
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

        #region Private Methods
        /// <summary>
        /// A click toggles the state, and the owning list may then clear the other tiles.
        /// </summary>
        private void pnlSelect_Click(object sender, EventArgs e)
        {
            if (Selected)
            {
                Selected = false;
            }
            else
            {
                Selected = true;
            }
        }

        private void pnlSelect_MouseDown(object sender, MouseEventArgs e)
        {
        }

        private void pnlSelect_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                // The tile itself is the drag data, and the list's DragEnter checks for data of
                // that type.
                DoDragDrop(this, DragDropEffects.Move);
            }
        }
        #endregion
    }
}
