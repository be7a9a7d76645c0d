/*
 * Keeps a BindingList of child-model details and mirrors it as a stack of row controls in a panel.
 * Rows are created, removed or disposed as the list reports additions, deletions and resets.
 * Selection lives in the rows: each row's SelectedStateChanged comes back here, and in
 * single-select mode the other rows are cleared before SelectionChanged is raised once. Row
 * visibility changes are forwarded as DetailVisibleStateChanged. Selection queries walk the
 * panel's rows, while GetHiddenModelDetails walks the list itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Model;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ComplexModelChildModelDetailItemListControl : UserControl
    {
        public event EventHandler AllowMultiSelectChanged;
        public event EventHandler SelectionChanged;
		public event EventHandler DetailVisibleStateChanged;
		
		/// <summary>
		/// The panel holds one item control per entry. Only Reset, ItemAdded and ItemDeleted change the panel.
		/// </summary>
		private BindingList<ComplexModelChildModelDetail> oSourceItems = new BindingList<ComplexModelChildModelDetail>();
        private bool bAllowMultiSelect = false;
        private bool bSelectionChanging = false;
		private bool bShowVisibleOption = true;

		public ComplexModelChildModelDetailItemListControl()
        {
            InitializeComponent();
            // Subscribed once here; the list field has no setter, so this one list is the only
            // source the panel follows.
            this.oSourceItems.ListChanged += new ListChangedEventHandler(oSourcePoints_ListChanged);
        }

        public BindingList<ComplexModelChildModelDetail> SourceItems
        {
            get { return this.oSourceItems; }
        }

        /// <summary>
        /// Turning multi-select off leaves any rows already selected as they are; the single-select
        /// rule applies only from the next row change.
        /// </summary>
        public bool AllowMultiSelect
        {
            get { return bAllowMultiSelect; }
            set
            {
                if (this.bAllowMultiSelect != value)
                {
                    this.bAllowMultiSelect = value;
                    this.OnAllowMultiSelectChanged();
                }
            }
        }

        /// <summary>
        /// Read-only to callers. It is true only while a row change is being coordinated and is set
        /// back to false before SelectionChanged is raised.
        /// </summary>
        public bool SelectionChanging
        {
            get { return this.bSelectionChanging; }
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
		/// Results come in panel order, which is the reverse of list order when entries were
		/// appended.
		/// </summary>
		public ComplexModelChildModelDetail[] GetSelectedItems()
        {
            List<ComplexModelChildModelDetail> oSelectedItems = new List<ComplexModelChildModelDetail>();

            foreach (ComplexModelChildModelDetailItemControl oItemControl in this.pnlControls.Controls)
            {
                if (oItemControl.Selected)
                {
                    oSelectedItems.Add(oItemControl.SourceModelDetail);
                }
            }

            return oSelectedItems.ToArray();
        }

        public void ClearSelection()
        {
            foreach (ComplexModelChildModelDetailItemControl oItemControl in this.pnlControls.Controls)
            {
                oItemControl.Selected = false;

            }
        }

        /// <summary>
        /// Rows are matched by ChildID, not by reference, so every row whose detail has that
        /// ChildID is set. Selecting a row in single-select mode goes through the row handler
        /// below, which clears the other rows.
        /// </summary>
        public void SetSelection(ComplexModelChildModelDetail SourceDetail, bool Selected)
        {
            foreach (ComplexModelChildModelDetailItemControl oItemControl in this.pnlControls.Controls)
            {
                if (oItemControl.SourceModelDetail.ChildID == SourceDetail.ChildID)
                {
                    oItemControl.Selected = Selected;
                }

            }
        }

        public void SetEnabledAll(bool Enabled)
        {
            foreach (ComplexModelChildModelDetailItemControl oItemControl in this.pnlControls.Controls)
            {
                oItemControl.Enabled = Enabled;
            }
        }

        public void SetEnabled(ComplexModelChildModelDetail SourceDetail, bool Enabled)
        {
            foreach (ComplexModelChildModelDetailItemControl oItemControl in this.pnlControls.Controls)
            {
                if (oItemControl.SourceModelDetail.ChildID == SourceDetail.ChildID)
                {
                    oItemControl.Enabled = Enabled;
                }
            }
        }

		/// <summary>
		/// Reads the list rather than the rows, so the result is in list order and does not depend
		/// on ShowVisibleOption.
		/// </summary>
		public ComplexModelChildModelDetail[] GetHiddenModelDetails()
		{
			List<ComplexModelChildModelDetail> oModelDetails = new List<ComplexModelChildModelDetail>();

			foreach (ComplexModelChildModelDetail oModelDetail in this.SourceItems)
			{
				if (oModelDetail.Visible == false)
				{ oModelDetails.Add(oModelDetail); }
			}

			return oModelDetails.ToArray();

		}


		protected virtual void OnAllowMultiSelectChanged()
        {
            if (this.AllowMultiSelectChanged != null) { this.AllowMultiSelectChanged(this, new EventArgs()); }
        }

        protected virtual void OnSelectionChanged()
        {
            if (this.SelectionChanged != null) { this.SelectionChanged(this, new EventArgs()); }
        }

		protected virtual void OnDetailVisibleStateChanged()
		{
			if (this.DetailVisibleStateChanged != null) { this.DetailVisibleStateChanged(this, new EventArgs()); }
		}

		protected virtual void OnShowVisibleOptionChanged()
		{
			foreach(ComplexModelChildModelDetailItemControl c in this.pnlControls.Controls)
			{ c.ShowVisibleOption = this.ShowVisibleOption; }
		}

		/// <summary>
		/// Pair with ResumePanelLayout around a batch of list changes, so the panel lays out its
		/// rows once, when layout resumes.
		/// </summary>
		public void SuspendPanelLayout()
        {
            this.pnlControls.SuspendLayout();
        }

        public void ResumePanelLayout()
        {
            this.pnlControls.ResumeLayout();
        }

        private void oSourcePoints_ListChanged(object sender, ListChangedEventArgs e)
        {
            ComplexModelChildModelDetailItemControl oNewControl;
            switch (e.ListChangedType)
            {
                case ListChangedType.Reset:
                    // Reset only empties the panel and disposes its controls. Controls are not
                    // re-created for entries still in the list.
                    for (int i = this.pnlControls.Controls.Count - 1; i >= 0; i--)
                    {
                        this.pnlControls.Controls[i].Dispose();
                    }
                    this.pnlControls.Controls.Clear();
                    break;
                // Example: with entries A, B and C appended, the panel holds C, B, A. Removing B
                // gives NewIndex 1 with a panel count of 3, so index 3 - 1 - 1 = 1 picks B's row.
                case ListChangedType.ItemDeleted:
                    // Panel order is the reverse of SourceItems; the panel still holds the removed
                    // entry's control, so its count is one more than SourceItems.
                    ComplexModelChildModelDetailItemControl oOldControl = (ComplexModelChildModelDetailItemControl)this.pnlControls.Controls[this.pnlControls.Controls.Count - 1 - e.NewIndex];
                    oOldControl.SelectedStateChanged -= new EventHandler(oNewControl_SelectedStateChanged);
                    oOldControl.DetailVisibleStateChanged -= new EventHandler(oNewControl_DetailVisibleStateChanged);
                    this.pnlControls.Controls.Remove(oOldControl);
                    oOldControl.Dispose();
                    break;
                case ListChangedType.ItemAdded:
                    oNewControl = new ComplexModelChildModelDetailItemControl();
                    oNewControl.Dock = DockStyle.Top;
                    oNewControl.BorderStyle = BorderStyle.FixedSingle;
                    // The detail is assigned before the handlers are attached, so an event raised
                    // while the row loads it does not reach this control.
                    oNewControl.SourceModelDetail = this.oSourceItems[e.NewIndex];
					oNewControl.ShowVisibleOption = this.ShowVisibleOption;
					oNewControl.SelectedStateChanged += new EventHandler(oNewControl_SelectedStateChanged);
					oNewControl.DetailVisibleStateChanged += new EventHandler(oNewControl_DetailVisibleStateChanged);
					this.pnlControls.Controls.Add(oNewControl);
                    // Docking places higher-index controls first, so moving the new row to index 0
                    // puts it below the existing rows, and appended entries read from top to
                    // bottom in list order.
                    this.pnlControls.Controls.SetChildIndex(this.pnlControls.Controls[this.pnlControls.Controls.Count - 1], 0);
                    break;
            }
        }

		private void oNewControl_DetailVisibleStateChanged(object sender, EventArgs e)
		{
			this.OnDetailVisibleStateChanged();
		}

		/// <summary>
		/// Nested calls do nothing: ClearSelection changes other rows, each raising this handler
		/// again, and the flag makes those calls no-ops. Example: A is selected and B is clicked.
		/// B's new state, true, is saved, all rows are cleared, B is selected again, and
		/// SelectionChanged is raised once. Clicking a row that is already selected saves false and
		/// leaves nothing selected. Calling ClearSelection from outside raises SelectionChanged
		/// once for each row it changes.
		/// </summary>
		private void oNewControl_SelectedStateChanged(object sender, EventArgs e)
        {
            if (!this.SelectionChanging)
            {
                this.bSelectionChanging = true;

                if (!this.AllowMultiSelect)
                {
                    bool bNewState = ((ComplexModelChildModelDetailItemControl)sender).Selected;
                    this.ClearSelection();
                    if (bNewState == true)
                    {
                        ((ComplexModelChildModelDetailItemControl)sender).Selected = true;
                    }
                }

                this.bSelectionChanging = false;
                this.OnSelectionChanged();
            }
        }
    }
}
