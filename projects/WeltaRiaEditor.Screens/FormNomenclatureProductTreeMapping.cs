/*
 * Shows a grid that maps the nodes of one nomenclature version's product tree, as rows, to that
 * version's question answers, as check-box columns, and saves the checked pairs. The constructor
 * builds the two fixed columns, then LoadData adds one column per answer, adds tree rows depth
 * first from the version's root node, and checks the stored mappings. Checking a cell greys out
 * and locks the same column in every row below it, and only unlocked checked cells are saved.
 * Saving runs on a BackgroundWorker behind a progress popup, and a dirty flag set by cell edits
 * drives the save prompt on close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	public partial class FormNomenclatureProductTreeMapping : Form
	{
		private EditorAppObject m_oAppObject;
		private NomenclatureVersion m_oNomenclatureVersion;
		private readonly BackgroundWorker m_oSaveDataWorker = new BackgroundWorker();
		/// <summary>
		/// Cell that was current before the latest CurCellChanged, kept so an answer cell left
		/// without a value can lose its check box when the user moves away.
		/// </summary>
		private TenTec.Windows.iGridLib.iGCell m_oPrevCurCell;
		/// <summary>
		/// Set after any committed cell edit and cleared only when a save completes without error;
		/// closing with it set asks the user to save.
		/// </summary>
		private bool m_bIsDirty;
		/// <summary>
		/// Index of a row whose next expand or collapse should be cancelled, or -1 for none; set by
		/// a double-click and cleared by the next row state change.
		/// </summary>
		private int m_iPreventNextRowExpand;
		/// <summary>
		/// Row template for tree rows, with its tree button visible, so every row can expand or
		/// collapse its children.
		/// </summary>
		private TenTec.Windows.iGridLib.iGRowPattern m_oTreeRowPattern;
		private TormeVex.ZALDETIAThreadBox4 m_oProgressBarPopup;

		private const string COLKEY_TREENAME			= "tn";
		private const string COLKEY_RECORDID			= "ri";
		private const string COLKEY_ANSWER_PREFIX		= "an";

		/// <summary>
		/// Column and row indexes bolded by the last SelectionChanged, so the next call can put
		/// back the default font on those that are no longer selected.
		/// </summary>
		private List<int> m_lPrevSelectedCols;
		private List<int> m_lPrevSelectedRows;
		private Font m_oDefaultFont;
		private Font m_oBoldFont;

		#region Constructor

		public FormNomenclatureProductTreeMapping(EditorAppObject appObject, NomenclatureVersion version)
		{
			InitializeComponent();

			m_lPrevSelectedCols = new List<int>();
			m_lPrevSelectedRows = new List<int>();

			m_oDefaultFont = iGridMain.Font;
			m_oBoldFont = new Font(m_oDefaultFont, FontStyle.Bold);

			this.Text += " - " + version.DisplayName;
			m_oNomenclatureVersion = version;
			m_oAppObject = appObject;

			if (m_oAppObject != null && m_oAppObject.AppIcon != null)
				this.Icon = m_oAppObject.AppIcon;

			// -1 matches no row index, so no row expand is blocked until a double-click sets it.
			m_iPreventNextRowExpand = -1;

			iGridMain.Header.VGridLinesStyle.Width = 1;
			iGridMain.Header.HGridLinesStyle.Width = 1;
			iGridMain.Header.DrawSystem = false;
			// A second header row: row 1 holds the group titles ("Tree Hierarchy" and each
			// question name) spanning their columns, and row 0 holds the per-column titles.
			iGridMain.Header.Rows.Add();

			// Own cell style, so tree rows take none of the grid's default row cell style.
			m_oTreeRowPattern = iGridMain.DefaultRow.Clone();
			m_oTreeRowPattern.CellStyle = new TenTec.Windows.iGridLib.iGCellStyle();
			m_oTreeRowPattern.TreeButton = TenTec.Windows.iGridLib.iGTreeButtonState.Visible;

			// Add core, mandatory columns
			iGridMain.Cols.AddRange(2);
			int iCol = 0;

			iGridMain.TreeCol = iGridMain.Cols[iCol];
			iGridMain.Cols[iCol].Key = COLKEY_TREENAME;
			iGridMain.Header.Cells[1, iCol].Value = "Tree Hierarchy";
			iGridMain.Header.Cells[0, iCol].Value = "Tree Name";
			iGridMain.Cols[iCol].CellStyle.ValueType = typeof(string);
			iGridMain.Cols[iCol].Width = 250;
			iGridMain.Cols[iCol].AllowMoving = false;
			++iCol;

			iGridMain.Cols[iCol].Key = COLKEY_RECORDID;
			iGridMain.Header.Cells[0, iCol].Value = "ID";
			iGridMain.Cols[iCol].CellStyle.ValueType = typeof(int);
			iGridMain.Cols[iCol].Width = 50;
			iGridMain.Cols[iCol].AllowMoving = false;
			++iCol;

			// Spans the "Tree Hierarchy" title across both fixed columns; iCol is 2 at this point.
			iGridMain.Header.Cells[1, 0].SpanCols = iCol;

			// Keeps the tree name and ID columns in view while the answer columns scroll sideways.
			iGridMain.FrozenArea.ColCount = iCol;
			iGridMain.FrozenArea.ColsEdge.Width = 2;

			ConfigureSaveDataWorker();
			ConfigureProgressBarPopup();
			LoadData();

			// Event handlers that can show this form as dirty MUST be added
			// only AFTER the LoadData call above.
			this.iGridMain.CurCellChanged += this.iGridMain_CurCellChanged;
			this.iGridMain.AfterCommitEdit += iGridMain_AfterCommitEdit;
			this.iGridMain.SelectionChanged += iGridMain_SelectionChanged;
		}
		#endregion Constructor

		#region Load data

		/// <summary>
		/// Rebuilds the grid: answer columns are removed back to front so the indexes still to be
		/// visited stay valid, then columns must exist before rows are added (new rows take a cell
		/// for each column) and rows must exist before mappings can check their cells.
		/// </summary>
		private void LoadData()
		{
			Cursor originalCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				// Clear any dynamic columns
				for (int i = iGridMain.Cols.Count - 1; i >= 0; i--)
				{
					if (IsAnswerColumn(iGridMain.Cols[i]))
						iGridMain.Cols.RemoveAt(i);
				}

				// Populate the rows
				LoadQuestionAndAnswerColumns();
				LoadTreeRows();
				LoadMappings();
			}
			finally
			{
				Cursor.Current = originalCursor;
			}
		}

		/// <summary>
		/// Checks each stored (node, answer) pair. Rows are matched by the node ID in row.Tag and
		/// columns by the answer Guid in col.Tag; each checked cell then locks the cells below it
		/// through SetInheritedValuesForCell. Rows with no stored mappings are left unchanged.
		/// </summary>
		private void LoadMappings()
		{
			var mappings = m_oAppObject.DataAccess.GetNomenclatureTreeNodesToAnswers(m_oNomenclatureVersion.ID);
			foreach (TenTec.Windows.iGridLib.iGRow row in iGridMain.Rows)
			{
				int iTreeNodeId = (int)row.Tag;
				HashSet<Guid> answerIds;
				if (mappings.TryGetValue(iTreeNodeId, out answerIds))
				{
					// set values in this row
					foreach (TenTec.Windows.iGridLib.iGCell cell in row.Cells)
					{
						if (IsAnswerColumn(cell.Col))
						{
							var answerId = (Guid)cell.Col.Tag;
							if (answerIds.Contains(answerId))
							{
								cell.Type = TenTec.Windows.iGridLib.iGCellType.Check;
								cell.Value = true;
								SetInheritedValuesForCell(cell);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds one column per answer, grouped under its question. Questions with no answers add no
		/// columns, so no empty group header is made.
		/// </summary>
		private void LoadQuestionAndAnswerColumns()
		{
			FullQuestionList fullQs = m_oAppObject.DataAccess.LoadAllNomenclatureQuestions(m_oNomenclatureVersion.ID);

			// Check style with bool values; the column pattern clones it but shows cells as Text,
			// so answer cells hold bools and only turn into check boxes when made current or
			// loaded as checked.
			TenTec.Windows.iGridLib.iGCellStyle csQuestion = iGridMain.DefaultCol.CellStyle.Clone();
			csQuestion.Type = TenTec.Windows.iGridLib.iGCellType.Check;
			csQuestion.SingleClickEdit = TenTec.Windows.iGridLib.iGBool.False;
			csQuestion.ValueType = typeof(bool);

			TenTec.Windows.iGridLib.iGColPattern pattern = iGridMain.DefaultCol.Clone();
			pattern.CellStyle = csQuestion.Clone();
			pattern.CellStyle.Type = TenTec.Windows.iGridLib.iGCellType.Text;
			pattern.CellStyle.ImageAlign = TenTec.Windows.iGridLib.iGContentAlignment.MiddleCenter;
			pattern.CellStyle.TextAlign = TenTec.Windows.iGridLib.iGContentAlignment.MiddleCenter;

			pattern.Width = 130;

			foreach (FullQuestion fullQ in fullQs)
			{
				if (fullQ.Answers.Count > 0)
				{
					// Index of the question's first answer column, where the question title starts
					// its span.
					int iQvCol = iGridMain.Cols.Count;

					int ii = 0;
					foreach (FullAnswer fullA in fullQ.Answers)
					{
						TenTec.Windows.iGridLib.iGCol col = iGridMain.Cols.Add(pattern);
						iGridMain.Header.Cells[0, col.Index].Value = fullA.DisplayName;
						iGridMain.Header.Cells[0, col.Index].TextFormatFlags |= TenTec.Windows.iGridLib.iGStringFormatFlags.WordWrap;
						iGridMain.Header.Cells[0, col.Index].TextAlign = TenTec.Windows.iGridLib.iGContentAlignment.BottomCenter;
						// The key starts with COLKEY_ANSWER_PREFIX, which is how IsAnswerColumn
						// tells these apart from the fixed "tn" and "ri" columns.
						col.Key = COLKEY_ANSWER_PREFIX + "_" + fullQ.BackendName + "_" + fullA.BackendName;
						col.Tag = fullA.AnswerID;

						++ii;
						col.AutoWidth();
						// Adds 10% to the fitted width; a fitted width of 80 becomes 88.
						col.Width = (int)(col.Width * 1.1);
					}

					// ii is now the answer count, so a question with three answers spans three
					// header columns.
					iGridMain.Header.Cells[1, iQvCol].SpanCols = ii;
					iGridMain.Header.Cells[1, iQvCol].Value = fullQ.DisplayName;
				}
			}
		}

		/// <summary>
		/// Builds the tree from the flat node list and shows only the branch under this version's
		/// root node. If that root is not found, a message is shown, the form is closed and no rows
		/// are added.
		/// </summary>
		private void LoadTreeRows()
		{
			iGridMain.Rows.Clear();
			var flatTreeNodeList = m_oAppObject.DataAccess.GetAllTreeNodes();
			var productTreeNodeList = ProductTreeNodeList.BuildTreeFromFlatList(flatTreeNodeList);
			var rootNode = productTreeNodeList.FirstOrDefault(x => x.ID == m_oNomenclatureVersion.NomenclatureDetails.RootNodeID);
			if (rootNode == null)
			{
				// this version's root node somehow does not exist in the tree?
				System.Windows.Forms.MessageBox.Show(string.Format("The root node for this nomenclature (ID {0}) is not a valid root node in the product tree. This nomenclature version is not valid.", m_oNomenclatureVersion.NomenclatureDetails.RootNodeID));
				this.Close();
				return;
			}
			var rootNodeCollection = new ProductTreeNodeList();
			rootNodeCollection.Add(rootNode);
			RecursivelyAddRows(rootNodeCollection, 0);
		}

		/// <summary>
		/// Adds rows depth first, so each node's row is followed straight away by all of its
		/// descendants, with Level equal to its depth below the root (root is 0).
		/// SetInheritedValuesForCell relies on this order to find a node's descendants.
		/// </summary>
		private void RecursivelyAddRows(ProductTreeNodeList tree, int level)
		{
			foreach (var child in tree)
			{
				var row = iGridMain.Rows.Add(m_oTreeRowPattern);
				row.Tag = child.ID;
				row.Level = level;
				foreach (TenTec.Windows.iGridLib.iGCell cell in row.Cells)
				{
					if (cell.ColKey == COLKEY_TREENAME)
					{
						cell.Value = child.Name;
						cell.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
					}
					else if (cell.ColKey == COLKEY_RECORDID)
					{
						cell.Value = child.ID;
						cell.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
					}
				}
				if (child.TreeChildren != null && child.TreeChildren.Count > 0)
				{
					RecursivelyAddRows(child.TreeChildren, level + 1);
				}
			}
		}

		private static bool IsAnswerColumn(TenTec.Windows.iGridLib.iGCol column)
		{
			return column.Key != null && column.Key.StartsWith(COLKEY_ANSWER_PREFIX);
		}

		#endregion Load data

		#region Grid events

		// We need to know the prev cell because we don't want to show the check box if it's in readonly mode
		private void iGridMain_CurCellChanged(object sender, EventArgs e)
		{
			if (m_oPrevCurCell != null)
			{
				try
				{
					if (m_oPrevCurCell.Value == null
						&& m_oPrevCurCell.Type == TenTec.Windows.iGridLib.iGCellType.Check
						&& IsAnswerColumn(m_oPrevCurCell.Col))
					{
						m_oPrevCurCell.Type = TenTec.Windows.iGridLib.iGCellType.NotSet;
					}
				}
				catch
				{
					// pass. just nicety.
				}
			}

			m_oPrevCurCell = iGridMain.CurCell;
			if (iGridMain.CurCell != null)
			{
				// Current answer cells get a check box unless they are locked by a checked
				// ancestor.
				iGridHelper.ClearGridSelections(iGridMain, true, false);

				// Show the check box
				if (iGridMain.CurCell.Type != TenTec.Windows.iGridLib.iGCellType.Check
					&& IsAnswerColumn(iGridMain.CurCell.Col)
					&& iGridMain.CurCell.ReadOnly != TenTec.Windows.iGridLib.iGBool.True)
				{
					iGridMain.CurCell.Type = TenTec.Windows.iGridLib.iGCellType.Check;
				}
			}
		}

		/// <summary>
		/// Any committed edit marks the form dirty; answer-column edits also relock or unlock the
		/// cells below.
		/// </summary>
		private void iGridMain_AfterCommitEdit(object sender, TenTec.Windows.iGridLib.iGAfterCommitEditEventArgs e)
		{
			var gCell = iGridMain.Cells[e.RowIndex, e.ColIndex];
			if (IsAnswerColumn(gCell.Col))
			{
				SetInheritedValuesForCell(gCell);
			}
			m_bIsDirty = true;
		}

		/// <summary>
		/// Walks the rows after the given cell while their Level is deeper than its own, which by
		/// the depth-first row order are exactly its descendants. Example: a level 1 row at index 3
		/// followed by level 2 rows at 4 and 5 and a level 1 row at 6 changes rows 4 and 5 only.
		/// Each descendant cell in the column is cleared and shown as Text; if the parent is
		/// checked it becomes read-only and grey, otherwise editable and white.
		/// </summary>
		private void SetInheritedValuesForCell(TenTec.Windows.iGridLib.iGCell oParentCell)
		{
			var bVal = Convert.ToBoolean(oParentCell.Value);
			int level = oParentCell.Row.Level;

			for (int iSubRow = oParentCell.RowIndex + 1;
				iSubRow < iGridMain.Rows.Count
				&& iGridMain.Rows[iSubRow].Level > level;
				iSubRow++)
			{
				iGridMain.Cells[iSubRow, oParentCell.ColIndex].Value = null;
				iGridMain.Cells[iSubRow, oParentCell.ColIndex].Type = TenTec.Windows.iGridLib.iGCellType.Text;
				iGridMain.Cells[iSubRow, oParentCell.ColIndex].ReadOnly = bVal ? TenTec.Windows.iGridLib.iGBool.True : TenTec.Windows.iGridLib.iGBool.False;
				iGridMain.Cells[iSubRow, oParentCell.ColIndex].BackColor = bVal ? Color.LightGray : Color.White;
			}
		}

		/// <summary>
		/// Bolds the header title of every column and the tree name of every row that holds a
		/// selected cell, and unbolds those bolded last time that are no longer selected. Example:
		/// moving from cell (2,5) to (3,5) unbolds row 2, keeps column 5 bold and bolds row 3. The
		/// count checks skip stored indexes that no longer exist in the grid.
		/// </summary>
		private void iGridMain_SelectionChanged(object sender, EventArgs e)
		{
			var iSelectedCols = new List<int>(iGridMain.SelectedCells.Count);
			var iSelectedRows = new List<int>(iGridMain.SelectedCells.Count);
			foreach (TenTec.Windows.iGridLib.iGCell gCell in iGridMain.SelectedCells)
			{
				if (!iSelectedCols.Contains(gCell.ColIndex))
					iSelectedCols.Add(gCell.ColIndex);
				if (!iSelectedRows.Contains(gCell.RowIndex))
					iSelectedRows.Add(gCell.RowIndex);
			}

			// unbold the cols that are not selected anymore
			foreach (var iPrevSelectedCol in m_lPrevSelectedCols)
			{
				if (!iSelectedCols.Contains(iPrevSelectedCol) && iPrevSelectedCol < iGridMain.Cols.Count)
					iGridMain.Header.Cells[0, iPrevSelectedCol].Font = m_oDefaultFont;
			}

			// unbold the rows that are not selected anymore
			foreach (var iPrevSelectedRow in m_lPrevSelectedRows)
			{
				if (!iSelectedRows.Contains(iPrevSelectedRow) && iPrevSelectedRow < iGridMain.Rows.Count)
					iGridMain.Cells[iPrevSelectedRow, 0].Font = m_oDefaultFont;
			}

			// bold the selected cols
			foreach (var iSelectedCol in iSelectedCols)
			{
				iGridMain.Header.Cells[0, iSelectedCol].Font = m_oBoldFont;
			}

			// bold the selected rows
			foreach (var iSelectedRow in iSelectedRows)
			{
				iGridMain.Cells[iSelectedRow, 0].Font = m_oBoldFont;
			}

			m_lPrevSelectedCols = iSelectedCols;
			m_lPrevSelectedRows = iSelectedRows;
		}

		#region Misc

		#region Toolbar events

		private void tsbExpand_Click(object sender, EventArgs e)
		{
			if (iGridMain.Rows != null && iGridMain.Rows.Count > 0)
				iGridMain.Rows.ExpandAll();
		}

		private void tsbCollapse_Click(object sender, EventArgs e)
		{
			if (iGridMain.Rows != null && iGridMain.Rows.Count > 0)
				iGridMain.Rows.CollapseAll();
		}

		#endregion Toolbar events

		/// <summary>
		/// User must confirm closing this panel.
		/// If there are unsaved changes, throw a dialog
		/// asking whether the user would like to...
		/// save.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FormNomenclatureProductTreeMapping_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// Only user or unspecified closes prompt; other close reasons close without asking.
			if (e.CloseReason == CloseReason.UserClosing || e.CloseReason == CloseReason.None)
			{
				// Commits an open edit first, so its AfterCommitEdit can set the dirty flag before
				// it is checked.
				iGridMain.CommitEditCurCell();

				// Ask user to save
				if (m_bIsDirty)
				{
					if (this.PromptToSave() == System.Windows.Forms.DialogResult.Cancel)
					{
						e.Cancel = true;
					}
				}
			}
		}

		/// <returns>Canceled or Yes/No have been picked and successfully completed</returns>
		private System.Windows.Forms.DialogResult PromptToSave()
		{
			DialogResult dialogResult = System.Windows.Forms.MessageBox.Show(this, "Do you want to save?", this.Text, System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Question);
			if (dialogResult == System.Windows.Forms.DialogResult.Yes)
			{
				if (TrySave())
				{
					dialogResult = System.Windows.Forms.DialogResult.Yes;
				}
				else
				{
					dialogResult = System.Windows.Forms.DialogResult.Cancel;
				}
			}

			return dialogResult;
		}

		/// <summary>
		/// Returns true once the background save is started, not when it ends, and false if a save
		/// is already running.
		/// </summary>
		private bool TrySave()
		{
			// Make sure we aren't already saving
			if (!m_oSaveDataWorker.IsBusy)
			{
				iGridMain.CommitEditCurCell();

				// Save
				m_oSaveDataWorker.RunWorkerAsync();

				// A new popup is made for each save, since the last one was hidden when its save
				// completed.
				ConfigureProgressBarPopup();
				ShowOrHideProgessBar(true);

				return true;
			}

			return false;
		}

		#endregion Misc

		#endregion Grid events

		#region Worker

		/// <summary>
		/// Collects a (node ID, answer ID) pair for each checked answer cell that is not read-only,
		/// so descendants locked under a checked ancestor are not saved in their own right.
		/// </summary>
		private void SaveData(object sender, DoWorkEventArgs args)
		{
			// save
			// List of (node id, answer id)
			List<Tuple<int, Guid>> saveValues = new List<Tuple<int, Guid>>();
			foreach (TenTec.Windows.iGridLib.iGCol gCol in iGridMain.Cols)
			{
				if (IsAnswerColumn(gCol))
				{
					Guid answerId = (Guid)gCol.Tag;
					foreach (TenTec.Windows.iGridLib.iGCell gCell in gCol.Cells)
					{
						if (gCell.ReadOnly != TenTec.Windows.iGridLib.iGBool.True
							&& Convert.ToBoolean(gCell.Value))
						{
							var nodeId = (int)gCell.Row.Tag;
							saveValues.Add(new Tuple<int, Guid>(nodeId, answerId));
						}
					}
					m_oAppObject.DataAccess.SaveNewNomenclatureTreeNodeMappings(saveValues, m_oNomenclatureVersion.ID);
				}
			}

			// SaveDataCompleted shows the success message only for a true result.
			args.Result = true;
		}
		#endregion Worker

		#region Actions

		private void btnSave_Click(object sender, EventArgs e)
		{
			// With nothing changed, only a message is shown and no save is started.
			if (!m_bIsDirty)
			{
				MessageBox.Show(this, "There are no changes to save.", "Nomenclature Product Tree Mapping");
			}
			else
			{
				TrySave();
			}
		}
		#endregion Actions

		#region Misc

		#region Progress Bar

		private void ShowOrHideProgessBar(bool showProgressBar)
		{
			if (showProgressBar)
			{
				m_oProgressBarPopup.ShowDialog();
			}
			else
			{
				m_oProgressBarPopup.Hide();
			}
		}

		private void ConfigureProgressBarPopup()
		{
			m_oProgressBarPopup = new TormeVex.ZALDETIAThreadBox4("Saving...", "Saving Data");
			m_oProgressBarPopup.CancelButtonVisible = false;
			m_oProgressBarPopup.SetProgressBarStyleToMarquee();
		}
		#endregion Progress Bar

		#region Worker

		private void ConfigureSaveDataWorker()
		{
			m_oSaveDataWorker.WorkerReportsProgress = true;
			m_oSaveDataWorker.DoWork += SaveData;
			m_oSaveDataWorker.RunWorkerCompleted += SaveDataCompleted;
		}

		/// <summary>
		/// Hides the popup before the disposed check, so it is closed even when the form is gone.
		/// On error the error form is shown and the dirty flag stays set; on success the flag is
		/// cleared.
		/// </summary>
		private void SaveDataCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			ShowOrHideProgessBar(false);

			if (this.IsDisposed)
				return;	// sometimes the form is disposed before this gets called, depending on what's clicked.

			if (e.Error != null)
			{
				// Show error
				var oErrorHandlerForm = new ZALDETIA.Errorhandler.ErrorHandler(e.Error);
				oErrorHandlerForm.ShowDialog(this);
			}
			else
			{
				if (e.Result != null)
				{
					bool bResult = false;
					if (bool.TryParse(e.Result.ToString(), out bResult) && bResult)
					{
						MessageBox.Show(this, "Successfully saved.", "Nomenclature Product Tree Mapping");
					}
				}

				m_bIsDirty = false;
			}
		}
		#endregion Worker		
		#endregion Misc
		
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// A double-click outside the tree column on a row that has a tree button records that row,
		/// so the row state change that follows the double-click is cancelled.
		/// </summary>
		private void iGridMain_CellDoubleClick(object sender, TenTec.Windows.iGridLib.iGCellDoubleClickEventArgs e)
		{
			m_iPreventNextRowExpand = -1;
			if (e.ColIndex != iGridMain.TreeCol.Index
				&& iGridMain.Rows[e.RowIndex].TreeButton == TenTec.Windows.iGridLib.iGTreeButtonState.Visible)
			{
				m_iPreventNextRowExpand = e.RowIndex;
			}
		}

		private void iGridMain_BeforeRowStateChanged(object sender, TenTec.Windows.iGridLib.iGBeforeRowStateChangedEventArgs e)
		{
			// Cancels the change only for the recorded row, and any row state change clears the
			// record, so at most one change is blocked per double-click.
			if (e.RowIndex == m_iPreventNextRowExpand)
				e.DoDefault = false;
			m_iPreventNextRowExpand = -1;
		}

	}
}
