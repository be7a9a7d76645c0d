/*
 * Shows one child-model detail as a row: its child ID, its model's ID, a visibility check box and
 * a coloured strip that marks selection. Clicking the strip or any of the four labels toggles
 * Selected, which recolours the strip and raises SelectedStateChanged. The check box writes
 * Visible back to the detail and raises DetailVisibleStateChanged. The row keeps no selection
 * rules of its own; ComplexModelChildModelDetailItemListControl subscribes to both events to
 * coordinate its rows.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Model;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ComplexModelChildModelDetailItemControl : UserControl
    {
        public event EventHandler SourceModelDetailChanged;
        public event EventHandler SelectedStateChanged;
		public event EventHandler DetailVisibleStateChanged;

		/// <summary>
		/// Strip colours for the two states; the unselected one matches the strip's initial back
		/// colour.
		/// </summary>
		private Color oSelectedColor = Color.LightSalmon;
        private Color oUnselectedColor = Color.LightSteelBlue;

        private ComplexModelChildModelDetail oSourceModelDetail;
        private bool bSelected = false;
		private bool bShowVisibleOption = true;

		public ComplexModelChildModelDetailItemControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// No events of the detail are hooked, so the labels show the values read at assignment and
        /// change only when a different detail is assigned.
        /// </summary>
        public ComplexModelChildModelDetail SourceModelDetail
        {
            get { return this.oSourceModelDetail; }
            set
            {
                if (this.oSourceModelDetail != value)
                {
                    this.oSourceModelDetail = value;
                    this.OnSourceModelDetailChanged();
                }
            }
        }

        public bool Selected
        {
            get { return bSelected; }
            set
            {
                if (this.bSelected != value)
                {
                    this.bSelected = value;
                    this.OnSelectedStateChanged();
                }
            }
        }

		[DefaultValue(true)]
		public bool ShowVisibleOption
		{
			get { return this.bShowVisibleOption; }
			set
			{
				if (this.bShowVisibleOption != value)
				{
					this.bShowVisibleOption = value;
					this.OnShowVisibleOptionChanged();
				}
			}
		}

		/// <summary>
		/// If the detail has no model, lblModelID keeps the text it already had. Setting
		/// chkVisible.Checked to a different value fires its CheckedChanged handler, so loading a
		/// detail can write Visible back and raise DetailVisibleStateChanged.
		/// </summary>
		protected virtual void OnSourceModelDetailChanged()
        {
            if (this.SourceModelDetail != null)
            {
                this.lblChildID.Text = this.SourceModelDetail.ChildID;
                if (this.SourceModelDetail.Model != null)
                {
                    this.lblModelID.Text = this.SourceModelDetail.Model.ID;
                }
				
				this.chkVisible.Checked = this.SourceModelDetail.Visible;
			}
            if (this.SourceModelDetailChanged != null)
            {
                this.SourceModelDetailChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedStateChanged()
        {
            if (this.Selected == true)
            {
                this.pnlSelect.BackColor = this.oSelectedColor;
            }
            else
            {
                this.pnlSelect.BackColor = this.oUnselectedColor;
            }
            if (this.SelectedStateChanged != null) { this.SelectedStateChanged(this, new EventArgs()); }
        }

		/// <summary>
		/// Copies the check box state into the detail before raising the event, so listeners read
		/// the new Visible value.
		/// </summary>
		protected virtual void OnDetailVisibleStateChanged()
		{
			this.SourceModelDetail.Visible = this.chkVisible.Checked;

			if (this.DetailVisibleStateChanged != null) { this.DetailVisibleStateChanged(this, new EventArgs()); }
		}

		/// <summary>
		/// Only hides the check box; the detail's Visible value is kept and is still loaded into
		/// the box.
		/// </summary>
		protected virtual void OnShowVisibleOptionChanged()
		{
			this.chkVisible.Visible = this.ShowVisibleOption;
		}

		/// <summary>
		/// This handler and the four label handlers below toggle Selected the same way, through its
		/// setter, so the recolouring and the event follow every click.
		/// </summary>
		private void pnlSelect_Click(object sender, EventArgs e)
        {
            if (this.Selected == true)
            {
                this.Selected = false;
            }
            else
            {
                this.Selected = true;
            }
        }

		private void chkVisible_CheckedChanged(object sender, EventArgs e)
		{
			this.OnDetailVisibleStateChanged();
		}

		private void lblChildID_Click(object sender, EventArgs e)
        {
            if (this.Selected == true)
            {
                this.Selected = false;
            }
            else
            {
                this.Selected = true;
            }
        }

        private void lblModelID_Click(object sender, EventArgs e)
        {
            if (this.Selected == true)
            {
                this.Selected = false;
            }
            else
            {
                this.Selected = true;
            }
        }

        private void label1_Click(object sender, EventArgs e)
        {
            if (this.Selected == true)
            {
                this.Selected = false;
            }
            else
            {
                this.Selected = true;
            }
        }

        private void label3_Click(object sender, EventArgs e)
        {
            if (this.Selected == true)
            {
                this.Selected = false;
            }
            else
            {
                this.Selected = true;
            }
        }
    }
}
