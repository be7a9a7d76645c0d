/*
 * Lists drawing offset groups in a two-column grid (name, ID) bound to DataContext, and edits the
 * selected group in the nested ctlDrawingOffsetGroup editor. Picking a row first runs
 * RunCurrentOffsetGroupChangedValidation, which may prompt to save pending edits. It then loads
 * the group through _dataAccess and hands it to the editor, after dropping cases whose lookups are
 * not in the available lists. Save, remove and reload are raised as events for the host to handle,
 * and each is followed by OnListReloadRequested, which re-sorts, reselects and refreshes the
 * current group. The flags m_bIgnoreListSelectionChange and m_bNeedCallSelectionChanged keep the
 * grid's SelectionChanged handler inert during programmatic selection and rebinding.
 */
namespace WeltaRiaEditor.DrawingDiscovery.UI
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Data;
	using System.Drawing;
	using System.Linq;
	using System.Windows.Forms;
	using ZALDETIA.BusinessLogic;
	using ZALDETIA.DataAccess;
	using WeltaRiaEditor.Data;
	using ZALDETIA.RuleBuilder;

	public class DrawingOffsetGroupListingControl : GC_DrawingOffsetGroupListingControl
	{
		/// <summary>
		/// AutoGenerateColumns is off so only the designer's two columns appear; DataPropertyName
		/// maps each group's Name and ID onto them, and the ID cell is what the selection code
		/// reads back.
		/// </summary>
		public DrawingOffsetGroupListingControl()
		{
			InitializeComponent();
			this.dgvDrawingOffsetGroups.AutoGenerateColumns = false;
			this.dgvDrawingOffsetGroups.Columns[m_sColumnNameGroupName].DataPropertyName = "Name";
			this.dgvDrawingOffsetGroups.Columns[m_sColumnNameGroupId].DataPropertyName = "ID";
		}


		/// <summary>
		/// Must run before any reload with a selected row, because OnListReloadRequested and
		/// SelectionChanged fetch groups through _dataAccess.
		/// </summary>
		public void Initialize(IEditorDataAccess dataAccess)
		{
			_dataAccess = dataAccess;
			ctlDrawingOffsetGroup.Initialize(_dataAccess);
		}


		/// <summary>
		/// A null DataContext leaves the grid bound to its previous source.
		/// </summary>
		protected override void OnDataContextChanged()
		{
			if (DataContext != null) {
				this.dgvDrawingOffsetGroups.DataSource = DataContext;
			}

			base.OnDataContextChanged();
		}


		#region Properties

		public BindingList<KeyValuePair<string, int>> AvailableSeries
		{
			get { return ctlDrawingOffsetGroup.AvailableSeries; }
		}


		public BindingList<KeyValuePair<string, ProductTypes>> AvailableProductTypes
		{
			get { return ctlDrawingOffsetGroup.AvailableProductTypes; }
		}


		public BindingList<KeyValuePair<string, WindowTypes>> AvailableShapes
		{
			get { return ctlDrawingOffsetGroup.AvailableShapes; }
		}


		public BindingList<KeyValuePair<string, ProductTypes>> AvailableBaseProductTypes
		{
			get { return ctlDrawingOffsetGroup.AvailableBaseProductTypes; }
		}


		public BindingList<KeyValuePair<string, ProductConfigurations>> AvailableProductConfigurations
		{
			get { return ctlDrawingOffsetGroup.AvailableProductConfigurations; }
		}


		/// <summary>
		/// Starts empty and is filled by the caller; its entries become the choices in the
		/// new-group type dialog.
		/// </summary>
		public BindingList<DrawingOffsetGroupType> AvailableDrawingOffsetGroupTypes
		{
			get { return this.oAvailableDrawingOffsetGroupTypes; }
		}


		/// <summary>
		/// OnAddingGroupChanged runs only on a real change; setting true starts the add or copy
		/// flow, which sets it back to false itself if the type dialog is cancelled.
		/// </summary>
		public bool AddingGroup
		{
			get { return this.bAddingGroup; }
			set
			{
				if (this.bAddingGroup != value) {
					this.bAddingGroup = value;
					this.OnAddingGroupChanged();
				}
			}
		}


		/// <summary>
		/// Compared by reference; each new value reruns lookup pruning in
		/// OnCurrentOffsetGroupChanged and rebinds the editor.
		/// </summary>
		public DrawingOffsetGroup CurrentOffsetGroup
		{
			get { return this.oCurrentOffsetGroup; }
			protected set
			{
				if (this.oCurrentOffsetGroup != value) {
					this.oCurrentOffsetGroup = value;
					this.OnCurrentOffsetGroupChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a read-only flag.
		/// </summary>
		[DefaultValue(false)]
		public bool ReadOnly
		{
			get { return this.bReadOnly; }
			set
			{
				if (this.bReadOnly != value) {
					this.bReadOnly = value;
					this.OnReadOnlyStateChanged();
				}
			}
		}
		#endregion Properties


		#region Public Methods

		/// <summary>
		/// Returns false only when the user agreed to save and OnSaveGroup refused, such as on a
		/// duplicate case; read-only mode returns true without prompting. Edits are committed first
		/// so IsDataContextChanged sees them, and answering No reloads the list, discarding the
		/// edits.
		/// </summary>
		public bool RunCurrentOffsetGroupChangedValidation()
		{
			if (!this.ReadOnly) {
				this.ctlDrawingOffsetGroup.CommitEdits();
				if (this.AddingGroup) {
					if (MessageBox.Show(ParentForm, Strings.OffsetGroupConfirmSaveNew, Strings.OffsetGroupSaveTitle, MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.Yes) {
						if (!this.OnSaveGroup()) {
							return false;
						}
					}
					else {
						OnListReloadRequested();
					}
					// Adding mode ends whether the new group was saved or discarded.
					this.AddingGroup = false;
				}
				else {
					// Check to see if there are any actual changes. 
					if (this.ctlDrawingOffsetGroup.IsDataContextChanged()) {
						if (MessageBox.Show(ParentForm, Strings.OffsetGroupConfirmSaveChange, Strings.OffsetGroupSaveTitle, MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.Yes) {
							if (!this.OnSaveGroup()) {
								return false;
							}
						}
						else {
							OnListReloadRequested();
						}
					}
				}
			}

			return true;
		}
		#endregion Public Methods


		#region Protected Methods

		/// <summary>
		/// A plain add, or a copy with nothing selected, asks for a group type and builds an empty
		/// group of it; a copy deep-clones the current group, clears its record IDs and renames it
		/// through the SetNameForCopyOffsetGroup format. Cancelling the dialog resets AddingGroup,
		/// which re-enters here but does nothing because the value is false.
		/// </summary>
		protected virtual void OnAddingGroupChanged()
		{
			if (this.AddingGroup) {
				if (!m_bAddIsCopy || CurrentOffsetGroup == null) {
					SelectDrawingGroupTypeForm frmSelectGroupType = new SelectDrawingGroupTypeForm();
					foreach (DrawingOffsetGroupType oGroupType in AvailableDrawingOffsetGroupTypes) {
						frmSelectGroupType.AvailableOffsetGroupTypes.Add(oGroupType);
					}
					frmSelectGroupType.Icon = this.ParentForm.Icon;
					if (frmSelectGroupType.ShowDialog(this) == DialogResult.OK) {

						this.CurrentOffsetGroup = DrawingOffsetGroup.GenerateNewOffsetGroup(frmSelectGroupType.SelectedOffsetGroupType);
						tsbSave.Enabled = true;
					}
					else {
						frmSelectGroupType.Dispose();
						this.AddingGroup = false;                        
						return;
					}
					frmSelectGroupType.Dispose();
				}
				else {
					ADrawingOffsetGroup newGroupCopy = this.CurrentOffsetGroup.DeepClone();
					newGroupCopy.ClearRecordIDs();
					newGroupCopy.Name = string.Format(Strings.SetNameForCopyOffsetGroup, newGroupCopy.Name);
					this.CurrentOffsetGroup = (DrawingOffsetGroup)newGroupCopy;
					tsbSave.Enabled = true;
				}

				// Adding to the bound list moves the grid selection, so the handler is muted to
				// keep the new row from being treated as a user pick; the old flag value is
				// restored rather than false so an outer suppression stays in force.
				bool bOldIgnoreListSelectionChange = m_bIgnoreListSelectionChange;
				m_bIgnoreListSelectionChange = true;
				this.DataContext.Add(this.CurrentOffsetGroup);
				SelectDataGridView(this.CurrentOffsetGroup.ID);
				m_bIgnoreListSelectionChange = bOldIgnoreListSelectionChange;
			}
		}


		/// <summary>
		/// Returns false without raising SaveGroupRequested when a duplicate case is found;
		/// otherwise raises it for the host to persist and reloads, returning true even with no
		/// subscriber.
		/// </summary>
		protected virtual bool OnSaveGroup()
		{
			if (CurrentHasDuplicateCase()) {
				return false;
			}			
			if (SaveGroupRequested != null) {
				SaveGroupRequested(this, new EventArgs());
			}

			OnListReloadRequested();
			return true;
		}

		#region 1191 - prevent duplicate assigned offset cases
		/// <summary>
		/// Two passes. Within the current group each pair is compared once: with 3 cases the pairs
		/// are (0,1), (0,2), (1,2). Then every other listed group's assigned cases are read from
		/// the database and compared with each current case, and the message names the 1-based case
		/// position and that group's name. The wait cursor is restored on every return, and a null
		/// group yields false.
		/// </summary>
		private bool CurrentHasDuplicateCase()
		{
			Cursor tmpCursor = this.Cursor;
			this.Cursor = Cursors.WaitCursor;
			if (CurrentOffsetGroup == null)
			{
				this.Cursor = tmpCursor;
				return false;
			}

			BindingList<DrawingOffsetCase> offsetCases = CurrentOffsetGroup.DrawingOffsetCases;

			for(int i = 0; (i + 1) < offsetCases.Count; ++i)
			{
				for(int j = (i + 1); j < offsetCases.Count; ++j)
				{
					if (offsetCases[i].IsDuplicateOf(offsetCases[j]))
					{
						MessageBox.Show(this, Strings.OffsetGroupCannotBeSavedAsDuplicateFound, Strings.OffsetGroupSaveTitle, MessageBoxButtons.OK);
						this.Cursor = tmpCursor;
						return true;
					}
				}
			}
			foreach(DrawingOffsetGroup dog in GetGroupListFromDataGridView())
			{
				// The current group is skipped by ID, so its in-memory cases are checked only
				// against the stored cases of other groups.
				if (dog.ID != CurrentOffsetGroup.ID)
				{
					var dbOffsetCases = _dataAccess.GetAssignedDrawingOffsetCases(dog.ID);
					foreach(DrawingOffsetCase doc in dbOffsetCases)
					{
						for(int i = 0; i < offsetCases.Count; ++i)
						{
							if (doc.IsDuplicateOf(offsetCases[i]))
							{
								MessageBox.Show(this
									,string.Format(Strings.OffsetGroupCannotBeSavedAsExistAlready
										, (i + 1).ToString()
										, dog.Name)					
									, Strings.OffsetGroupSaveTitle
									, MessageBoxButtons.OK);
								this.Cursor = tmpCursor;
								return true;
							}
						}
					}
				}
			}
			this.Cursor = tmpCursor;

			return false;
		}
		#endregion 1191 - prevent duplicate assigned offset cases
	
		
		/// <summary>
		/// Raises RemoveGroupRequested without asking for confirmation, then reloads so the list
		/// and selection reflect the host's change.
		/// </summary>
		protected virtual void OnRemoveGroup()
		{
			if (RemoveGroupRequested != null) {
				RemoveGroupRequested(this, new EventArgs());
			}
			OnListReloadRequested();
		}


		/// <summary>
		/// The reselection target is the row just clicked, when called from SelectionChanged, and
		/// otherwise the current group. Selection events are ignored while host handlers rebuild
		/// the list.
		/// </summary>
		protected virtual void OnListReloadRequested()
		{
			ADrawingOffsetGroup targetGroup = m_oSelectionTargetForReload;
			if (m_oSelectionTargetForReload == null) {
				targetGroup = this.CurrentOffsetGroup;
			}
			m_bIgnoreListSelectionChange = true;
			if (ListReloadRequested != null) {
				ListReloadRequested(this, new EventArgs());
			}

			if (targetGroup != null) {
				// An ID of -1 is matched by name, and any other ID is matched by ID.
				if (targetGroup.ID == -1) {
					foreach (ADrawingOffsetGroup group in GetGroupListFromDataGridView()) {
						if (group.Name.Equals(targetGroup.Name)) {
							SelectDataGridView(group.ID);
							break;
						}
					}
				}
				else {
					foreach (ADrawingOffsetGroup group in GetGroupListFromDataGridView()) {
						if (group.ID == targetGroup.ID) {
							SelectDataGridView(group.ID);
							break;
						}
					}
				}
			}

			// SortDataContext rebuilds the bound list, so the selection is reapplied using the ID
			// captured before sorting.
			if (CurrentOffsetGroup != null) {
				int CurrentId = this.CurrentOffsetGroup.ID;
				SortDataContext();
				SelectDataGridView(CurrentId);
			}
			else {
				SortDataContext();
			}

			m_bIgnoreListSelectionChange = false;

			// The current group is refetched from _dataAccess for the selected row, so the editor
			// shows stored data and unsaved edits are dropped; with no selection it becomes null
			// and Delete and Save are disabled.
			if (this.dgvDrawingOffsetGroups.SelectedCells.Count > 0) {
				CurrentOffsetGroup = _dataAccess.GetDrawingOffsetGroup((int)this.dgvDrawingOffsetGroups.Rows[
					this.dgvDrawingOffsetGroups.SelectedCells[0].RowIndex].Cells[m_sColumnNameGroupId].Value);
			}
			else {
				CurrentOffsetGroup = null;
			}			

			tsbDelete.Enabled = (CurrentOffsetGroup != null);
			tsbSave.Enabled = (CurrentOffsetGroup != null);	
		}


		/// <summary>
		/// If the editor holds a different group and this is not a copy, the editor first loads
		/// that group's available and assigned cases. Each case is then checked in stages: series,
		/// shape, product and base product type, then configuration. A stage runs only if the
		/// previous one passed. Failing cases are removed, and the editor is rebound even to null,
		/// which clears it.
		/// </summary>
		protected virtual void OnCurrentOffsetGroupChanged()
		{
			List<DrawingOffsetCase> itemsWithErrors = new List<DrawingOffsetCase>();

			//Check for lookups that might not be valid (e.g. config has changed in auxiliary file)
			bool IsValid = false;
			if (CurrentOffsetGroup != null) {
				if (this.ctlDrawingOffsetGroup.DataContext != null && ((ADrawingOffsetGroup)this.ctlDrawingOffsetGroup.DataContext).ID != this.CurrentOffsetGroup.ID) {
					if (!m_bAddIsCopy) {

						ctlDrawingOffsetGroup.GetGroupsAvailableAndAssignedOffSsetCases(CurrentOffsetGroup.ID);
					}
				}

				foreach (DrawingOffsetCase docItem in CurrentOffsetGroup.DrawingOffsetCases) {
					//Series
					bool bProductTypeIsValid = false;
					bool bBaseProductTypeIsValid = false;
					// Passes only if some series value equals SeriesID; with an empty series list
					// every case fails here.
					foreach (KeyValuePair<string, int> kvpSeries in AvailableSeries) {
						if (kvpSeries.Value == docItem.SeriesID) {
							IsValid = true;
							break;
						}
					}
					if (IsValid) {
						//Shape
						foreach (KeyValuePair<string, WindowTypes> kvpShape in AvailableShapes) {
							IsValid = false;

							if (kvpShape.Value.Equals(docItem.Shape)) {
								IsValid = true;
								break;
							}
						}
					}
					if (IsValid) {
						//ProductType & BaseProductType
						foreach (KeyValuePair<string, ProductTypes> kvpProductType in AvailableProductTypes) {
							IsValid = false;

							if (kvpProductType.Value.Equals(docItem.ProductType)) {
								bProductTypeIsValid = true;
							}
							if (kvpProductType.Value.Equals(docItem.BaseProductType)) {
								bBaseProductTypeIsValid = true;
							}

							if (bProductTypeIsValid & bBaseProductTypeIsValid) {
								IsValid = true;
								break;
							}
						}
					}
					if (IsValid) {
						//ProductConfig
						foreach (KeyValuePair<string, ProductConfigurations> kvpProductConfig in AvailableProductConfigurations) {
							IsValid = false;

							if (kvpProductConfig.Value.Equals(docItem.ProductConfiguration)) {
								IsValid = true;
								break;
							}
						}
					}

					if (!IsValid) {
						itemsWithErrors.Add(docItem);
					}

					// The series stage only ever sets true, so the flag is reset before the next
					// case.
					IsValid = false;
				}

				//Remove Any Items that don't have all valid lookups.
				foreach (DrawingOffsetCase docItem in itemsWithErrors) {
					CurrentOffsetGroup.DrawingOffsetCases.Remove(docItem);
				}
			}

			ctlDrawingOffsetGroup.DataContext = CurrentOffsetGroup;
		}


		/// <summary>
		/// Hides both toolbars; RunCurrentOffsetGroupChangedValidation also skips its save prompts
		/// while read-only.
		/// </summary>
		protected virtual void OnReadOnlyStateChanged()
		{
			this.toolStripDetails.Visible = !this.ReadOnly;
			this.toolStripList.Visible = !this.ReadOnly;

			if (ReadOnlyStateChanged != null) {
				ReadOnlyStateChanged(this, new EventArgs());
			}
		}
		#endregion Protected Methods


		#region Events

		/// <summary>
		/// m_bAddIsCopy is set before AddingGroup because OnAddingGroupChanged and
		/// OnCurrentOffsetGroupChanged read it during that assignment; it stays set until the next
		/// Add.
		/// </summary>
		private void tsbCopy_Click(object sender, EventArgs e)
		{
			if (RunCurrentOffsetGroupChangedValidation()) {
				m_bAddIsCopy = true;
				this.AddingGroup = true;
			}
		}


		private void tsbAdd_Click(object sender, EventArgs e)
		{
			if (RunCurrentOffsetGroupChangedValidation()) {
				m_bAddIsCopy = false;
				this.AddingGroup = true;
			}
		}


		/// <summary>
		/// While adding, the unsaved new group is discarded by a reload instead of raising
		/// RemoveGroupRequested.
		/// </summary>
		private void tsbDelete_Click(object sender, EventArgs e)
		{
			if (this.AddingGroup) {
				// In this case, we treat it as Cancel 
				this.tsbCancel_Click(sender, e);
				return;
			}

			OnRemoveGroup();
		}


		/// <summary>
		/// Adding mode ends only when the save went through, so a blocked duplicate keeps the new
		/// group open for correction.
		/// </summary>
		private void tsbSave_Click(object sender, EventArgs e)
		{
			ctlDrawingOffsetGroup.CommitEdits();
			if (OnSaveGroup()) {
				this.AddingGroup = false;
			}
		}


		/// <summary>
		/// Reloading drops the unsaved group or edits before adding mode is cleared.
		/// </summary>
		private void tsbCancel_Click(object sender, EventArgs e)
		{
			OnListReloadRequested();
			this.AddingGroup = false;
		}


		private void DrawingOffsetGroupListingControl_Load(object sender, EventArgs e)
		{
			OnListReloadRequested();
		}


		/// <summary>
		/// IDs are compared as strings. The name cell of the matching row is selected and all
		/// others deselected; with no match the first row is selected. Nothing happens while
		/// CurrentOffsetGroup is null.
		/// </summary>
		private void SelectDataGridView(int selectItemId)
		{
			if (this.CurrentOffsetGroup != null) {
				bool bDone = false;
				foreach (DataGridViewRow dgvRow in this.dgvDrawingOffsetGroups.Rows) {
					if (dgvRow.Cells[m_sColumnNameGroupId].Value.ToString() == selectItemId.ToString()) {
						dgvRow.Cells[m_sColumnNameGroupName].Selected = true;
						bDone = true;
					}
					else {
						dgvRow.Cells[m_sColumnNameGroupName].Selected = false;
					}
				}
				if (!bDone && this.dgvDrawingOffsetGroups.Rows.Count > 0) {
					this.dgvDrawingOffsetGroups.Rows[0].Cells[m_sColumnNameGroupName].Selected = true;
				}
			}
		}


		/// <summary>
		/// Maps grid rows, in display order, to DataContext objects by ID; an ID with no match adds
		/// null.
		/// </summary>
		private List<DrawingOffsetGroup> GetGroupListFromDataGridView()
		{
			List<DrawingOffsetGroup> orderedList = new List<DrawingOffsetGroup>();
			foreach (DataGridViewRow dgvRow in this.dgvDrawingOffsetGroups.Rows) {
				int id = (int)dgvRow.Cells[m_sColumnNameGroupId].Value;
				DrawingOffsetGroup group = this.DataContext.FirstOrDefault(obj => obj.ID == id);
				orderedList.Add(group);
			}
			return orderedList;
		}


		/// <summary>
		/// Orders by Name and refills a new BindingList as DataContext; m_bNeedCallSelectionChanged
		/// keeps SelectionChanged inert while rows are swapped. The header glyph appears only after
		/// the first header click.
		/// </summary>
		private void SortDataContext()
		{
			if (this.DataContext != null) {
				List<DrawingOffsetGroup> orderedList;
				if (m_sortOrderGroupName == SortOrder.Ascending) {
					orderedList = this.DataContext.OrderBy(obj => obj.Name).Cast<DrawingOffsetGroup>().ToList();
				}
				else {
					orderedList = this.DataContext.OrderByDescending(obj => obj.Name).Cast<DrawingOffsetGroup>().ToList();
				}

				m_bNeedCallSelectionChanged = false;
				this.DataContext = new BindingList<DrawingOffsetGroup>();
				foreach (DrawingOffsetGroup group in orderedList) {
					this.DataContext.Add(group);
				}
				m_bNeedCallSelectionChanged = true;
				if (m_bNeedShowSortGlyphDirection) {
					this.dgvDrawingOffsetGroups.Columns[m_sColumnNameGroupName].HeaderCell.SortGlyphDirection = m_sortOrderGroupName;
				}
			}
		}


		/// <summary>
		/// Acts only on user changes to a different group. The clicked group is stored so a reload
		/// inside validation reselects it; if validation fails, the old group's row is reselected
		/// with the handler muted, and the stored target is cleared either way.
		/// </summary>
		private void dgvDrawingOffsetGroups_SelectionChanged(object sender, EventArgs e)
		{
			if (m_bNeedCallSelectionChanged) {
				if ((this.dgvDrawingOffsetGroups.SelectedCells.Count != 0) && !m_bIgnoreListSelectionChange) {
					int selectItemId = (int)this.dgvDrawingOffsetGroups.Rows[this.dgvDrawingOffsetGroups.SelectedCells[0].RowIndex].Cells[m_sColumnNameGroupId].Value;
					if (this.CurrentOffsetGroup == null || selectItemId != this.CurrentOffsetGroup.ID) {
						m_oSelectionTargetForReload = this.DataContext.First(obj => obj.ID == selectItemId);
						if (RunCurrentOffsetGroupChangedValidation()) {
							this.CurrentOffsetGroup = this._dataAccess.GetDrawingOffsetGroup(selectItemId);
						}
						else if (this.CurrentOffsetGroup != null) {
							m_bIgnoreListSelectionChange = true;
							SelectDataGridView(this.CurrentOffsetGroup.ID);
							m_bIgnoreListSelectionChange = false;
						}
						m_oSelectionTargetForReload = null;
					}
				}
			}
		}


		/// <summary>
		/// Toggles the name sort, starting from ascending, so the first click sorts descending; the
		/// list is re-sorted only when a group is current.
		/// </summary>
		private void dgvDrawingOffsetGroups_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
		{
			m_bNeedShowSortGlyphDirection = true;
			if (m_sortOrderGroupName == SortOrder.Ascending) {
				m_sortOrderGroupName = SortOrder.Descending;
			}
			else {
				m_sortOrderGroupName = SortOrder.Ascending;
			}
			if (CurrentOffsetGroup != null) {
				int CurrentId = this.CurrentOffsetGroup.ID;
				SortDataContext();
				SelectDataGridView(CurrentId);
			}
		}
		#endregion Events


		#region Event Publishers

		/// <summary>
		/// Occurs when the user has requested that the current group should be saved to the database.
		/// </summary>
		public event EventHandler SaveGroupRequested;

		/// <summary>
		/// Occurs when the user has requested that the current group should be removed from the database.
		/// </summary>
		public event EventHandler RemoveGroupRequested;

		/// <summary>
		/// Occurs when the group listing is being reloaded in the control.
		/// </summary>
		public event EventHandler ListReloadRequested;

		/// <summary>
		/// Occurs when the <see cref="ReadOnly"/> property has changed.
		/// </summary>
		public event EventHandler ReadOnlyStateChanged;
		#endregion Event Publishers


		#region Fields

		BindingList<DrawingOffsetGroupType> oAvailableDrawingOffsetGroupTypes =
			 new BindingList<DrawingOffsetGroupType>();
		bool bAddingGroup;
		bool m_bAddIsCopy = false;

		/// <summary>
		/// Set while the grid selection is changed programmatically, so the change is not handled
		/// as a user pick.
		/// </summary>
		bool m_bIgnoreListSelectionChange = false;
		/// <summary>
		/// Non-null only while SelectionChanged is running validation; read by
		/// OnListReloadRequested.
		/// </summary>
		ADrawingOffsetGroup m_oSelectionTargetForReload = null;

		DrawingOffsetGroup oCurrentOffsetGroup;

		bool bReadOnly;

		/// <summary>
		/// These strings are both the designer column names and the keys used to look up cells, so
		/// they must match.
		/// </summary>
		const string m_sColumnNameGroupName = "colmGroupName";
		const string m_sColumnNameGroupId = "colmGroupId";
		SortOrder m_sortOrderGroupName = SortOrder.Ascending;
		public bool m_bNeedShowSortGlyphDirection;

		public bool m_bNeedCallSelectionChanged = true;

		private IEditorDataAccess _dataAccess;
		#endregion Fields


		#region Component Designer generated code

		private IContainer components = null;
		private SplitContainer splitContainer1;
		private DrawingOffsetGroupControl ctlDrawingOffsetGroup;
		private Panel pnlDrawingOffsetGroup;
		private ToolStrip toolStripList;
		private ToolStripButton tsbAdd;
		private ToolStripButton tsbDelete;
		private ToolStripButton tsbCopy;
		private ToolStrip toolStripDetails;
		private ToolStripButton tsbSave;
		private ToolStripButton tsbCancel;
		private ColumnHeader GroupNameHeader;
		private DataGridView dgvDrawingOffsetGroups;
		private DataGridViewTextBoxColumn colmGroupName;
		private DataGridViewTextBoxColumn colmGroupId;


		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}


		/// <summary>
		/// colmGroupName uses Programmatic sort mode, so header clicks do not sort the grid itself;
		/// sorting goes through dgvDrawingOffsetGroups_ColumnHeaderMouseClick and SortDataContext.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(DrawingOffsetGroupListingControl));
			this.splitContainer1 = new SplitContainer();
			this.dgvDrawingOffsetGroups = new DataGridView();
			this.colmGroupName = new DataGridViewTextBoxColumn();
			this.colmGroupId = new DataGridViewTextBoxColumn();
			this.toolStripList = new ToolStrip();
			this.tsbAdd = new ToolStripButton();
			this.tsbCopy = new ToolStripButton();
			this.tsbDelete = new ToolStripButton();
			this.pnlDrawingOffsetGroup = new Panel();
			this.ctlDrawingOffsetGroup = new DrawingOffsetGroupControl();
			this.toolStripDetails = new ToolStrip();
			this.tsbSave = new ToolStripButton();
			this.tsbCancel = new ToolStripButton();
			this.GroupNameHeader = new ColumnHeader();
			((ISupportInitialize)(this.splitContainer1)).BeginInit();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			((ISupportInitialize)(this.dgvDrawingOffsetGroups)).BeginInit();
			this.toolStripList.SuspendLayout();
			this.pnlDrawingOffsetGroup.SuspendLayout();
			this.toolStripDetails.SuspendLayout();
			this.SuspendLayout();
			// 
			// splitContainer1
			// 
			this.splitContainer1.BorderStyle = BorderStyle.Fixed3D;
			resources.ApplyResources(this.splitContainer1, "splitContainer1");
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.dgvDrawingOffsetGroups);
			this.splitContainer1.Panel1.Controls.Add(this.toolStripList);
			resources.ApplyResources(this.splitContainer1.Panel1, "splitContainer1.Panel1");
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.pnlDrawingOffsetGroup);
			resources.ApplyResources(this.splitContainer1.Panel2, "splitContainer1.Panel2");
			// 
			// dgvDrawingOffsetGroups
			// 
			this.dgvDrawingOffsetGroups.AllowUserToAddRows = false;
			this.dgvDrawingOffsetGroups.AllowUserToDeleteRows = false;
			this.dgvDrawingOffsetGroups.AllowUserToResizeRows = false;
			this.dgvDrawingOffsetGroups.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
			this.dgvDrawingOffsetGroups.BackgroundColor = Color.White;
			this.dgvDrawingOffsetGroups.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
			this.dgvDrawingOffsetGroups.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvDrawingOffsetGroups.Columns.AddRange(new DataGridViewColumn[] {
				this.colmGroupName,
				this.colmGroupId});
			resources.ApplyResources(this.dgvDrawingOffsetGroups, "dgvDrawingOffsetGroups");
			this.dgvDrawingOffsetGroups.MultiSelect = false;
			this.dgvDrawingOffsetGroups.Name = "dgvDrawingOffsetGroups";
			this.dgvDrawingOffsetGroups.RowHeadersVisible = false;
			this.dgvDrawingOffsetGroups.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(this.dgvDrawingOffsetGroups_ColumnHeaderMouseClick);
			this.dgvDrawingOffsetGroups.SelectionChanged += new EventHandler(this.dgvDrawingOffsetGroups_SelectionChanged);
			// 
			// colmGroupName
			// 
			resources.ApplyResources(this.colmGroupName, m_sColumnNameGroupName);
			this.colmGroupName.Name = m_sColumnNameGroupName;
			this.colmGroupName.ReadOnly = true;
			this.colmGroupName.SortMode = DataGridViewColumnSortMode.Programmatic;
			// 
			// colmGroupId
			// 
			resources.ApplyResources(this.colmGroupId, m_sColumnNameGroupId);
			this.colmGroupId.Name = m_sColumnNameGroupId;
			this.colmGroupId.ReadOnly = true;
			// 
			// toolStripList
			// 
			this.toolStripList.GripStyle = ToolStripGripStyle.Hidden;
			this.toolStripList.Items.AddRange(new ToolStripItem[] {
				this.tsbAdd,
				this.tsbCopy,
				this.tsbDelete});
			resources.ApplyResources(this.toolStripList, "toolStripList");
			this.toolStripList.Name = "toolStripList";
			// 
			// tsbAdd
			// 
			this.tsbAdd.Image = Properties.Resources.XPNew;
			resources.ApplyResources(this.tsbAdd, "tsbAdd");
			this.tsbAdd.Name = "tsbAdd";
			this.tsbAdd.Click += new EventHandler(this.tsbAdd_Click);
			// 
			// tsbCopy
			// 
			this.tsbCopy.Image = Properties.Resources.XPCopy;
			resources.ApplyResources(this.tsbCopy, "tsbCopy");
			this.tsbCopy.Name = "tsbCopy";
			this.tsbCopy.Click += new EventHandler(this.tsbCopy_Click);
			// 
			// tsbDelete
			// 
			this.tsbDelete.Image = Properties.Resources.XPDelete;
			resources.ApplyResources(this.tsbDelete, "tsbDelete");
			this.tsbDelete.Name = "tsbDelete";
			this.tsbDelete.Click += new EventHandler(this.tsbDelete_Click);
			// 
			// pnlDrawingOffsetGroup
			// 
			this.pnlDrawingOffsetGroup.Controls.Add(this.ctlDrawingOffsetGroup);
			this.pnlDrawingOffsetGroup.Controls.Add(this.toolStripDetails);
			resources.ApplyResources(this.pnlDrawingOffsetGroup, "pnlDrawingOffsetGroup");
			this.pnlDrawingOffsetGroup.Name = "pnlDrawingOffsetGroup";
			// 
			// ctlDrawingOffsetGroup
			// 
			this.ctlDrawingOffsetGroup.DataContext = null;
			resources.ApplyResources(this.ctlDrawingOffsetGroup, "ctlDrawingOffsetGroup");
			this.ctlDrawingOffsetGroup.Name = "ctlDrawingOffsetGroup";
			// 
			// toolStripDetails
			// 
			this.toolStripDetails.GripStyle = ToolStripGripStyle.Hidden;
			this.toolStripDetails.Items.AddRange(new ToolStripItem[] {
				this.tsbSave,
				this.tsbCancel});
			resources.ApplyResources(this.toolStripDetails, "toolStripDetails");
			this.toolStripDetails.Name = "toolStripDetails";
			// 
			// tsbSave
			// 
			this.tsbSave.Image = Properties.Resources.XPSave;
			resources.ApplyResources(this.tsbSave, "tsbSave");
			this.tsbSave.Name = "tsbSave";
			this.tsbSave.Click += new EventHandler(this.tsbSave_Click);
			// 
			// tsbCancel
			// 
			this.tsbCancel.Image = Properties.Resources.XPCancel;
			resources.ApplyResources(this.tsbCancel, "tsbCancel");
			this.tsbCancel.Name = "tsbCancel";
			this.tsbCancel.Click += new EventHandler(this.tsbCancel_Click);
			// 
			// GroupNameHeader
			// 
			resources.ApplyResources(this.GroupNameHeader, "GroupNameHeader");
			// 
			// DrawingOffsetGroupListingControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.splitContainer1);
			this.Name = "DrawingOffsetGroupListingControl";
			this.Load += new EventHandler(this.DrawingOffsetGroupListingControl_Load);
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel1.PerformLayout();
			this.splitContainer1.Panel2.ResumeLayout(false);
			((ISupportInitialize)(this.splitContainer1)).EndInit();
			this.splitContainer1.ResumeLayout(false);
			((ISupportInitialize)(this.dgvDrawingOffsetGroups)).EndInit();
			this.toolStripList.ResumeLayout(false);
			this.toolStripList.PerformLayout();
			this.pnlDrawingOffsetGroup.ResumeLayout(false);
			this.pnlDrawingOffsetGroup.PerformLayout();
			this.toolStripDetails.ResumeLayout(false);
			this.toolStripDetails.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion Component Designer generated code
	}

	/// <summary>
	/// Fixes the generic argument so the derived control's DataContext is a
	/// BindingList&lt;DrawingOffsetGroup&gt;.
	/// </summary>
	public class GC_DrawingOffsetGroupListingControl : ABindableControl<BindingList<DrawingOffsetGroup>>
	{
		public GC_DrawingOffsetGroupListingControl()
		{
		}
	}
}
