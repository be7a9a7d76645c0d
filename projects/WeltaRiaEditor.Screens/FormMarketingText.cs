/*
 * Shows a tree-shaped grid of marketing text for brand, retail product category, series family,
 * product tree node and window set rows, and lets the user edit up to three text columns per row.
 * On load, a background worker fetches tree nodes, window sets, categories, series families and
 * stored texts; its completion handler then builds the columns, row patterns and rows on the UI
 * thread. Every typed edit, paste or delete records a DirtyCell (row and column index) in one
 * shared collection. Saving first checks those cells against the 255-character limit, then a
 * second worker writes the non-empty cells and deletes stored entries whose cell is now empty.
 * When saving starts from closing, the save worker's completion handler is swapped so the form
 * closes after a successful save.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Linq.Expressions;
using System.Text;
using System.Windows.Forms;
using TormeVex;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Lifecycle: the constructor wires both workers, Load starts the load worker, and save runs
	/// only from the Save button or from the close prompts.
	/// </summary>
	public class FormMarketingText : Form
	{
		#region Constants

		/// <summary>
		/// Cells are addressed by these column keys rather than by position; GetDisplayOrder maps
		/// the three marketing keys back to display orders 0, 1 and 2.
		/// </summary>
		private const string COL_KEY_TREENAME = "TreeNameColumn";
		private const string COL_KEY_RECORD_ID = "TreeNodeIdColumn";
		
		private const string COL_KEY_MARKETING_TEXT1 = "MarketingTextColumn1";
		private const string COL_KEY_MARKETING_TEXT2 = "MarketingTextColumn2";
		private const string COL_KEY_MARKETING_TEXT3 = "MarketingTextColumn3";

		/// <summary>
		/// Checked when saving and when re-highlighting an edited cell; longer text is still
		/// accepted into the cell but blocks the save until it is shortened.
		/// </summary>
		private const int MAX_LENGTH_OF_MARKETING_TEXT = 255;
		private const int DEFAULT_COLUMN_WIDTH = 250;
		/// <summary>
		/// Also caps the stored texts shown per row: GetMarktingTextToDisplayInGrid takes at most
		/// this many, and GetCellToAssignMarketingText drops display orders at or above it.
		/// </summary>
		private const int NUMBER_OF_MARKETING_COLUMNS_TO_DISPLAY = 3;
		/// <summary>
		/// The percentage is passed on every report, but ProgressChanged only reads the message in
		/// UserState, and the popup runs as a marquee.
		/// </summary>
		private const int PROGRESS_PERCENTAGE = 100;

		#endregion Constants

		#region Fields

		private readonly EditorAppObject m_oEditorAppObject;
		private readonly BackgroundWorker m_oLoadDataWorker = new BackgroundWorker();
		private readonly BackgroundWorker m_oSaveDataWorker = new BackgroundWorker();
		/// <summary>
		/// Holds grid row and column indices, so it stays valid only while rows keep their
		/// positions; here rows are only appended during load. It is cleared only after a
		/// successful save from the Save button.
		/// </summary>
		private readonly DirtyCellCollection m_oDirtyCellCollection = new DirtyCellCollection();
		/// <summary>
		/// All row patterns are cloned in SetupStylesInGrid, which runs only after loading
		/// completes, so they are null before then.
		/// </summary>
		private iGRowPattern m_oQCRowPattern;
		private iGRowPattern m_oTreeRowPattern;
		private iGRowPattern m_oWSRowPattern;
		private iGRowPattern m_oSeriesFamilyReadOnlyRowPattern;
		private iGRowPattern m_oSeriesFamilyEditableRowPattern;
		private iGRowPattern m_oBrandRowPattern;
		private iGRowPattern m_oRetailProductCategoryReadOnlyRowPattern;
		private iGRowPattern m_oRetailProductCategoryEditableRowPattern;
		/// <summary>
		/// Both hierarchies are set in LoadDataCompleted and read by GetNodeHierarchy to build the
		/// path shown for a row whose text is over the limit.
		/// </summary>
		private ProductTreeNodeList ProductTreeNodeHeirarchy;
		private InTreeList WindowsetHeirarchy;
		/// <summary>
		/// Indent levels baked into the patterns: brand row 0, read-only category header 1,
		/// category rows 2; series family header 0, family rows 1.
		/// </summary>
		private const int RETAIL_PRODUCT_CATEGORY_READONLY_ROW_LEVEL = 1;
		private const int BRAND_ROW_LEVEL = 0;
		private const int RETAIL_PRODUCT_CATEGORY_ROW_LEVEL = 2;
		private const int SERIES_FAMILY_READONLY_ROW_LEVEL = 0;
		private const int SERIES_FAMILY_ROW_LEVEL = 1;

		/// <summary>
		/// Columns and rows bolded by the last selection change, kept so the next change can
		/// restore the normal font on those no longer selected.
		/// </summary>
		private List<int> m_lPrevSelectedCols;
		private List<int> m_lPrevSelectedRows;
		/// <summary>
		/// Row whose next expand or collapse request is cancelled; -1 means none.
		/// </summary>
		private int m_iPreventNextRowExpand;
		/// <summary>
		/// Recreated before each save by ConfigureProgressBarPopup.
		/// </summary>
		private ZALDETIAThreadBox4 m_oProgressBarPopup;
		/// <summary>
		/// Created lazily on the first selection change and disposed in Dispose.
		/// </summary>
		private Font m_oBoldFont;

		private IContainer components;
		private Panel pnlBottom;
		private Button btnClose;
		private Panel pnlMain;
		private iGrid igMarketingText;
		private ToolStrip tlsControls;
		private ToolStripButton tsbExpandAll;
		private ToolStripButton tsbCollapseAll;
		private ToolStripSeparator toolStripSeparator1;
		private ToolTip toolTip;
		private Button btnSave;

		#endregion Fields

		#region Ctor

		/// <summary>
		/// InitializeComponent must run before Icon is set and before the workers are configured,
		/// because the controls and the Load handler come from it.
		/// </summary>
		public FormMarketingText(EditorAppObject editorAppObject)
		{
			PreConditionHelper.ArgumentIsNull(editorAppObject, "editorAppObject");

			m_oEditorAppObject = editorAppObject;

			InitializeComponent();
			Icon = m_oEditorAppObject.AppIcon;

			ConfigureLoadDataWorker();
			ConfigureSaveDataWorker();
			ConfigureProgressBarPopup();

			// for single click to expand nodes fix
			m_iPreventNextRowExpand = -1;

			// members to preserve selected columns
			m_lPrevSelectedCols = new List<int>();
			m_lPrevSelectedRows = new List<int>();
		}

		#endregion Ctor

		#region private

		/// <summary>
		/// Called once from the constructor and again before each save, so every run shows a new
		/// popup; the previous one is disposed first.
		/// </summary>
		private void ConfigureProgressBarPopup()
		{
			m_oProgressBarPopup?.Dispose();
			// No cancel button is offered because neither worker enables cancellation.
			m_oProgressBarPopup = new ZALDETIAThreadBox4(string.Empty, this.Text) { CancelButtonVisible = false };
			m_oProgressBarPopup.SetProgressBarStyleToMarquee();
		}

		/// <summary>
		/// Both workers share ProgressChanged. BackgroundWorker raises ProgressChanged and
		/// RunWorkerCompleted on the thread that called RunWorkerAsync, which here is the UI
		/// thread.
		/// </summary>
		private void ConfigureLoadDataWorker()
		{
			m_oLoadDataWorker.WorkerReportsProgress = true;
			m_oLoadDataWorker.DoWork += LoadData;
			m_oLoadDataWorker.ProgressChanged += ProgressChanged;
			m_oLoadDataWorker.RunWorkerCompleted += LoadDataCompleted;
		}

		private void ConfigureSaveDataWorker()
		{
			m_oSaveDataWorker.WorkerReportsProgress = true;
			m_oSaveDataWorker.DoWork += SaveData;
			m_oSaveDataWorker.ProgressChanged += ProgressChanged;
			m_oSaveDataWorker.RunWorkerCompleted += SaveDataWorkerCompleted;
		}

		/// <summary>
		/// Normal completion after a Save-button save. The popup is hidden first so the message box
		/// is not hidden behind it.
		/// </summary>
		private void SaveDataWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			ShowOrHideProgessBar(false);

			// A worker failure is rethrown on the UI thread with the original exception's text.
			// The dirty cells are kept and the Save button stays disabled.
			if(e.Error != null) { throw new Exception(e.Error.ToString()); }
			if(e.Cancelled)     { return; }

			// Clearing the collection means a later Save reports no changes and closing no longer
			// prompts.
			m_oDirtyCellCollection.Cells.Clear();
			EnableOrDisableSaveButton(enableSaveButton: true);

			MessageBox.Show(this, Strings.SuccessfullySaved, Text);
		}

		/// <summary>
		/// Used for saves started from closing. It removes itself and restores the normal handler
		/// before anything can throw, so the next save from the Save button gets the normal
		/// behaviour.
		/// </summary>
		private void SaveDataWorkerCompletedCustomizedForCloseButton(object sender, RunWorkerCompletedEventArgs e)
		{
			ShowOrHideProgessBar(false);
			m_oSaveDataWorker.RunWorkerCompleted -= SaveDataWorkerCompletedCustomizedForCloseButton;
			m_oSaveDataWorker.RunWorkerCompleted += SaveDataWorkerCompleted;

			if(e.Error != null) { throw new Exception(e.Error.ToString()); }
			if(e.Cancelled)     { return; }

			MessageBox.Show(this, Strings.SuccessfullySaved, Text);
			// CloseForm detaches Form_Close, so this close is not prompted again even though the
			// dirty cells were not cleared.
			CloseForm();
		}

		/// <summary>
		/// Runs on the worker thread. Non-empty dirty cells are saved first, then the change is
		/// recorded through ChangeControl, and only then are the emptied cells deleted.
		/// </summary>
		private void SaveData(object sender, DoWorkEventArgs e)
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				m_oSaveDataWorker.ReportProgress(PROGRESS_PERCENTAGE, Strings.SavingData);
				IEnumerable<ProductTreeMarketingText> addOrUpdateData = GetAddOrEditedDataToSave();
				m_oEditorAppObject.DataAccess.SaveMarketingText(addOrUpdateData);

				m_oSaveDataWorker.ReportProgress(PROGRESS_PERCENTAGE, Strings.SavingData);
				m_oEditorAppObject.ChangeControl.SaveMarketingTextChange();
				
				// Dirty cells that are now empty become delete records whose text is string.Empty.
				var deleteData = GetCleanedupData();
				m_oEditorAppObject.DataAccess.DeleteMarketingText(deleteData);
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		private IEnumerable<ProductTreeMarketingText> GetCleanedupData()
		{
			return GetData(true);
		}

		private IEnumerable<ProductTreeMarketingText> GetAddOrEditedDataToSave()
		{
			return GetData(false);
		}

		/// <summary>
		/// Reads the current grid text of every dirty cell. getEmptyCells picks which half of them
		/// is returned. Example: a row tagged {Id 42, ProductTreeNode} whose MarketingTextColumn2
		/// holds " Hello " gives (42, ProductTreeNode, 1, "Hello") when getEmptyCells is false, and
		/// nothing when it is true.
		/// </summary>
		private IEnumerable<ProductTreeMarketingText> GetData(bool getEmptyCells)
		{
			var cells = new List<ProductTreeMarketingText>();
			foreach(DirtyCell cell in m_oDirtyCellCollection.Cells)
			{
				var igCell = igMarketingText.Cells[cell.RowIndex, cell.ColIndex];
				var igRow = igMarketingText.Rows[cell.RowIndex];
				
				// The empty test uses Text, but the saved value is Value trimmed. A cell holding
				// only spaces therefore goes to the save list with an empty text rather than to
				// the delete list.
				var igCellText = igCell.Text;
				ProductTreeMarketingText marketingDataToUpdate;
				int displayOrder;
				if(getEmptyCells)
				{
					if(string.IsNullOrEmpty(igCellText))
					{
						// The display order comes from the column key, not the column index.
						displayOrder = GetDisplayOrder(igCell);
						marketingDataToUpdate = GetMarketingDataToUpdate(igRow, string.Empty, displayOrder);
						cells.Add(marketingDataToUpdate);
					}
				}
				else
				{
					if(!string.IsNullOrEmpty(igCellText))
					{
						displayOrder = GetDisplayOrder(igCell);
						marketingDataToUpdate = GetMarketingDataToUpdate(igRow, igCell.Value.ToString().Trim(), displayOrder);
						cells.Add(marketingDataToUpdate);
					}
				}
			}
			return cells;
		}

		/// <summary>
		/// SaveDataInBackground, CustomizeAndRunSaveWorkerForFormClose and Form_Load each call
		/// RunWorkerAsync before ShowDialog, so the worker is already running while the popup is
		/// open. The completed handlers hide it.
		/// </summary>
		private void ShowOrHideProgessBar(bool showProgressBar)
		{
			if(showProgressBar) { m_oProgressBarPopup.ShowDialog();}
			else                { m_oProgressBarPopup.Hide(); }
		}

		private void ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			// Every ReportProgress call here passes a string as the user state.
			m_oProgressBarPopup.SetLabelValue((string) e.UserState);
		}

		/// <summary>
		/// Order matters: the popup is hidden, a failure is propagated, and cancelled or empty
		/// results are ignored. If the form was disposed while loading, nothing is built; otherwise
		/// the hierarchies are stored, then the grid is built.
		/// </summary>
		private void LoadDataCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			ShowOrHideProgessBar(false);
			if (e.Error != null)
			{
				throw new Exception(e.Error.ToString());
			}
			if (e.Cancelled || e.Result == null)
			{
				return;
			}
			var result = e.Result as LoadDataResult;
			if(result == null) { return; }

			if (IsDisposed) { return; }

			ProductTreeNodeHeirarchy = result.TreeNodes;
			WindowsetHeirarchy = result.Windowsets;
			// Must run before LoadDataIntoGrid, because it creates the columns, keys and row
			// patterns the rows use.
			InitializeGrid(NUMBER_OF_MARKETING_COLUMNS_TO_DISPLAY);
			LoadDataIntoGrid(result);
			ResetControlsAfterDataIsLoaded();
		}

		private void ResetControlsAfterDataIsLoaded()
		{
			ShowOrHideProgessBar(false);
			// After the buttons are enabled, the whole grid is collapsed so only top-level rows
			// show at first.
			tsbCollapseAll.Enabled = tsbExpandAll.Enabled = true;
			CollapseGrid();
		}

		/// <summary>
		/// Rows are appended in this order: the brand block with its categories, the series family
		/// block, the product tree with its window sets, then an orphan block. Nothing is added
		/// when there are no tree nodes, even if categories exist.
		/// </summary>
		private void LoadDataIntoGrid(LoadDataResult result)
		{
			if (result.TreeNodes.Count > 0)
			{
				if (result.RetailProductCategories.Count > 0)
				{
					BuildProductCategoryRows(result);
				}
				if (result.SeriesFamilies.Count > 0)
				{
					BuildSeriesFamilyRows(result);
				}
				// Level 0 with no parent makes MergeProductTreeNodes also include the window sets
				// whose parent is 0.
				RecursivelyAddRows(result.TreeNodes, result.Windowsets, 0, null, result.MarketTexts);
				if (result.OrphanedNodes.Count != 0)
				{
					// The orphan header row has no Tag and all of its cells are read-only. The
					// orphans go under it at level 1, and with no parent node no window sets are
					// merged at that level.
					iGRow brandRow = igMarketingText.Rows.Add(m_oTreeRowPattern);
					brandRow.Level = 0;
					brandRow.Cells[COL_KEY_TREENAME].Value = Strings.MarketingTextOrphanNodeRowHeader;
					foreach (iGCell cell in brandRow.Cells)
					{
						cell.ReadOnly = iGBool.True;
					}
					RecursivelyAddRows(result.OrphanedNodes, result.Windowsets, 1, null, result.MarketTexts);
				}
			}
		}

		/// <summary>
		/// DoWork handler on the worker thread. The result reaches LoadDataCompleted through
		/// e.Result.
		/// </summary>
		private void LoadData(object sender, DoWorkEventArgs e)
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				LoadDataResult result = LoadData();
				if (result != null) { e.Result = result; }
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}	

		/// <summary>
		/// The window sets are copied into a generic InTreeList and sorted so they can be merged
		/// with tree nodes. The flat node list is built into a tree, and top-level entries whose
		/// ParentTreeID is not 0 are split off as orphans.
		/// </summary>
		private LoadDataResult LoadData()
		{
			m_oLoadDataWorker.ReportProgress(PROGRESS_PERCENTAGE, Strings.LoadingProductTreeNodes);
			ProductTreeNodeList lFlatTreeList = m_oEditorAppObject.DataAccess.GetAllTreeNodes();
			WindowSetInTreeList lWindowSetList = m_oEditorAppObject.DataAccess.GetWindowSetsForTree();
			InTreeList lGenericInTreeList = new InTreeList();
			lGenericInTreeList.AddRange(lWindowSetList);
			lGenericInTreeList.SortByTreeData();
			ProductTreeNodeList lTree = ProductTreeNodeList.BuildTreeFromFlatList(lFlatTreeList);
			ProductTreeNodeList lOrphaned = SplitOrphanedNodes(lTree);

			m_oLoadDataWorker.ReportProgress(PROGRESS_PERCENTAGE, Strings.LoadingMarketingData);
			List<ProductTreeMarketingText> marketingText = m_oEditorAppObject.DataAccess.GetMarketingText().ToList();
			List<RoomAnswer> retailProductCategories = LoadRetailProductCategoryData(lGenericInTreeList);
			TemplateList seriesFamilies = LoadSeriesFamilyData();

			return new LoadDataResult{Windowsets = lGenericInTreeList, OrphanedNodes = lOrphaned, TreeNodes = lTree, MarketTexts = marketingText, RetailProductCategories = retailProductCategories, SeriesFamilies = seriesFamilies};
		}
		

		private TemplateList LoadSeriesFamilyData()
		{
			return m_oEditorAppObject.DataAccess.GetTemplatesByType(TemplateTypes.SeriesFamilyAnswer);
		}

		/// <summary>
		/// Reads the "RetailProductCategory" setting. If the setting is empty (mapped to -1), every
		/// category assigned to at least one window set is kept, in the order first met, without
		/// duplicates. Otherwise only the category with that AnswerID is kept; for example "7"
		/// gives just AnswerID 7, or nothing if no category has it. A non-numeric setting makes
		/// Convert.ToInt32 throw, which fails the load.
		/// </summary>
		private List<RoomAnswer> LoadRetailProductCategoryData(InTreeList lGenericInTreeList)
		{
			int idMissing = -1;
			List<RoomAnswer> roomAnswerList = m_oEditorAppObject.DataAccess.GetAllCategories();

			List<RoomAnswer> categories = new List<RoomAnswer>();
			string retailProductCategory = m_oEditorAppObject.DataAccess.LoadConfiguratorSettingsValue("RetailProductCategory");
			Int32 retailProductCategoryAnswerID = string.IsNullOrEmpty(retailProductCategory) ? idMissing : Convert.ToInt32(retailProductCategory);
			if (retailProductCategoryAnswerID < 0)
			{
				// Build All
				foreach (WindowSetInTree windowSet in lGenericInTreeList)
				{
					// This inner loop has no braces, so its body is only the following if.
					foreach( RoomAnswer category in roomAnswerList )
					if (windowSet.CategoryAssigment.ContainsCategoryAnswer(category.AnswerID))
					{
						if (!categories.Contains(category))
						{
							categories.Add(category);
						}
					}
				}
			}
			else
			{
				// Build Specified one
				foreach (RoomAnswer category in roomAnswerList)
				{
					// Just add the requested one
					if (retailProductCategoryAnswerID == category.AnswerID)
					{
						if (!categories.Contains(category))
						{
							categories.Add(category);
							// Stops after the first match, so at most one category is returned in
							// this branch.
							break;
						}
					}
				}
			}
			return categories;
		}

		/// <summary>
		/// Walks backwards so that RemoveAt never shifts entries not yet visited, and inserts at
		/// index 0 to keep the original order. Example: [A(parent 0), B(5), C(0), D(9)] leaves [A,
		/// C] in the tree and returns [B, D].
		/// </summary>
		private ProductTreeNodeList SplitOrphanedNodes(ProductTreeNodeList lTree)
		{
			ProductTreeNodeList lOrphaned = new ProductTreeNodeList(lTree.Count);
			// going backwards through the array from the end.
			for (int index = lTree.Count - 1; index >= 0; index--)
			{
				if (lTree[index].ParentTreeID != 0)
				{
					lOrphaned.Insert(0, lTree[index]);
					lTree.RemoveAt(index);
				}
			}
			return lOrphaned;
		}

		/// <summary>
		/// Depth-first: each node's row is appended before its children's rows, so grid order
		/// follows the tree and Level gives the indent. Window set rows get no children.
		/// </summary>
		private void RecursivelyAddRows(ProductTreeNodeList tree, InTreeList genericInTreeList, int level, ProductTreeNode parentNode, IList<ProductTreeMarketingText> marketingData)
		{
			foreach (ITreeObject item in MergeProductTreeNodes(tree, genericInTreeList, level, parentNode))
			{
				switch (item.Type)
				{
					case InTreeTypes.WindowSetInTree:
				        if (item is WindowSetInTree oTempWindowset)
						{
							// The marketing rows are matched by both ID and NodeType, so a window
							// set and a tree node with the same ID do not share texts.
							CreateWindowSetRow(oTempWindowset, -1, level, marketingData.Where(data => data.TreeNodeID.Equals(oTempWindowset.ID) &&
							                                                                            data.NodeType.Equals(InTreeTypes.WindowSetInTree)));
						}
						break;
					case InTreeTypes.ProductTreeNode:
				        if (item is ProductTreeNode oProductTreeNode)
						{
							// adding node
							CreateTreeRow(oProductTreeNode, -1, level, marketingData.Where(data => data.TreeNodeID.Equals(oProductTreeNode.ID) &&
						                                                                           data.NodeType.Equals(InTreeTypes.ProductTreeNode))
						                                                         .ToList());    
							// adding children
							RecursivelyAddRows(oProductTreeNode.TreeChildren, genericInTreeList, level + 1, oProductTreeNode, marketingData);
						}
						break;
				}
			}
		}

		/// <summary>
		/// Builds one sibling list. At the root (level 0, no parent), it holds the nodes plus the
		/// window sets whose parent is 0, sorted. For orphans (level above 0, no parent), it holds
		/// the nodes only, unsorted. Under a parent node, it holds the children plus that node's
		/// window sets, sorted.
		/// </summary>
		private InTreeList MergeProductTreeNodes(ProductTreeNodeList tree, InTreeList genericInTreeList, int level, ProductTreeNode parentNode)
		{
			InTreeList tempTreeList = new InTreeList();
			if (parentNode == null)
			{
				if (level == 0)
				{
					tempTreeList.AddRange(tree);
					tempTreeList.AddRange(genericInTreeList.SubsetByParentTreeID(0));
					tempTreeList.SortByTreeData();
				}
				else
				{
					tempTreeList.AddRange(tree);
				}
			}
			else
			{
				tempTreeList.AddRange(tree);
				tempTreeList.AddRange(genericInTreeList.SubsetByParentTreeID(parentNode.ID));
				tempTreeList.SortByTreeData();
			}
			return tempTreeList;
		}

		private void CreateTreeRow(ProductTreeNode node, int insertAt, int level, IEnumerable<ProductTreeMarketingText> marketingData)
		{
			iGRow newRow;
			// Every call here passes -1, so rows are always appended.
			if (insertAt < 0 || insertAt >= igMarketingText.Rows.Count)
			{
				// Add to bottom of grid
				newRow = igMarketingText.Rows.Add(m_oTreeRowPattern);
			}
			else
			{
				// Insert at position
				newRow = igMarketingText.Rows.Insert(insertAt, m_oTreeRowPattern);
			}
			// The Tag's Id and Type are what saving and validation use to identify the row's
			// stored texts.
			newRow.Tag = new TagData {Id = node.ID, Type = InTreeTypes.ProductTreeNode};
			newRow.Level = level;
			CopyTreeNodeSetToRow(newRow, node, marketingData);
			SetColumnReadonlyAndEditProperty(newRow);
		}

		/// <summary>
		/// Locks only the name and ID cells, leaving the marketing columns editable unless the row
		/// pattern itself is read-only.
		/// </summary>
		private static void SetColumnReadonlyAndEditProperty(iGRow row)
		{
			var namesColumnAndIDColumn = from iGCell cell in row.Cells
			                             select new {cell, key = cell.ColKey};
			var cellsContainingNamesAndIDTBD = from cell in namesColumnAndIDColumn
			                                    where cell.key == COL_KEY_TREENAME || cell.key == COL_KEY_RECORD_ID
			                                    select cell.cell;

			foreach (var cellContainingMarketingText in cellsContainingNamesAndIDTBD)
			{
				cellContainingMarketingText.ReadOnly = iGBool.True;
			}
		}

		private void CopyTreeNodeSetToRow(iGRow rowToUpdate, ProductTreeNode node, IEnumerable<ProductTreeMarketingText> marketingData)
		{
			rowToUpdate.Cells[COL_KEY_TREENAME].Value = node.Name;
			// The ID cell is filled only when the record exists or the ID is positive; otherwise
			// it is left null.
			if (node.RecordExists || node.ID > 0)
			{
				rowToUpdate.Cells[COL_KEY_RECORD_ID].Value = node.ID;
			}
			else
			{
				rowToUpdate.Cells[COL_KEY_RECORD_ID].Value = null;
			}
			CopyMarketingTextToRow(rowToUpdate, marketingData);
		}

		/// <summary>
		/// Has headers for indices 0 to 4, but with three marketing columns only 0 to 2 are
		/// requested.
		/// </summary>
		private string GetColumnHeaderTextByIndex(int columnIndex)
		{
			if (columnIndex == 0)
				return Strings.MarketingTextColumnHeader1;
			if (columnIndex == 1)
				return Strings.MarketingTextColumnHeader2;
			if (columnIndex == 2)
				return Strings.MarketingTextColumnHeader3;
			if (columnIndex == 3)
				return Strings.MarketingTextColumnHeader4;
			if (columnIndex == 4)
				return Strings.MarketingTextColumnHeader5;
			return string.Empty;
		}

		

		/// <summary>
		/// Adds the brand row (level 0, Tag Id -1), a read-only category header (level 1, Id -1),
		/// then one editable row per category (level 2). Only the brand row and the category rows
		/// load stored texts, matched on RetailProductCategoryAnswer.
		/// </summary>
		private void BuildProductCategoryRows(LoadDataResult result)
		{
			BuildBrandRowAndLoadData(result);
			BuildReadOnlyRetailProductCategoryRow(result);

			for(int index =0 ; index < result.RetailProductCategories.Count ; index++)
			{
				AddRowsAndLoadData(result.RetailProductCategories[index].AnswerID, result.RetailProductCategories[index].DisplayName, result.MarketTexts, m_oRetailProductCategoryEditableRowPattern, InTreeTypes.RetailProductCategoryAnswer);
			}
		}

		/// <summary>
		/// Adds a read-only header (level 0, Tag Id -2), then one editable level-1 row per series
		/// family, keyed by the template ID.
		/// </summary>
		private void BuildSeriesFamilyRows(LoadDataResult result)
		{
			BuildReadOnlySeriesFamilyRow(result);

			for(int index=0 ; index < result.SeriesFamilies.Count ; index++)
			{
				AddRowsAndLoadData(result.SeriesFamilies[index].ID, result.SeriesFamilies[index].DisplayName, result.MarketTexts, m_oSeriesFamilyEditableRowPattern, InTreeTypes.SeriesFamilyAnswer);
			}
		}

		/// <summary>
		/// The same ID fills the ID cell and the Tag. It is also the TreeNodeID used to match
		/// stored texts of the given type.
		/// </summary>
		private void AddRowsAndLoadData(int answerID, String displayName, List<ProductTreeMarketingText> marketTexts, iGRowPattern rowPattern, InTreeTypes inTreeType)
		{
			var rowToAddData = igMarketingText.Rows.Add(rowPattern);
			rowToAddData.Cells[COL_KEY_RECORD_ID].Value = answerID;
			rowToAddData.Tag = new TagData { Id = answerID, Type = inTreeType };
			rowToAddData.Cells[COL_KEY_TREENAME].Value = displayName;
			int index = answerID;
			LoadDataIntoRow(marketTexts, index, rowToAddData, inTreeType);
		}

		private void BuildReadOnlyRetailProductCategoryRow(LoadDataResult loadDataResult)
		{
			BuildRootLevelRow(-1, m_oRetailProductCategoryReadOnlyRowPattern, InTreeTypes.RetailProductCategoryAnswer, Strings.RetailProductCategory);
		}

		private void BuildReadOnlySeriesFamilyRow(LoadDataResult loadDataResult)
		{
			BuildRootLevelRow(-2, m_oSeriesFamilyReadOnlyRowPattern, InTreeTypes.SeriesFamilyAnswer, Strings.SeriesFamilyText);
		}

		/// <summary>
		/// Header rows load no marketing text; their patterns make every cell read-only.
		/// </summary>
		private void BuildRootLevelRow(int rowID, iGRowPattern rowPattern, InTreeTypes inTreeType, string rowText)
		{
			iGRow brandRow = igMarketingText.Rows.Add(rowPattern);
			brandRow.Tag = new TagData { Id = rowID, Type = inTreeType};
			brandRow.Cells[COL_KEY_TREENAME].Value = rowText;
		}

		/// <summary>
		/// The brand row's texts are stored under TreeNodeID -1 with type
		/// RetailProductCategoryAnswer. This is only reached when categories exist, so its tree
		/// button is shown.
		/// </summary>
		private void BuildBrandRowAndLoadData(LoadDataResult loadDataResult)
		{
			var hasRetailProductProductCategoryNodes = loadDataResult.RetailProductCategories.Any();
			var brand = BuildAndAddBrandRowToGrid(hasRetailProductProductCategoryNodes, -1);
			if (brand == null) { return; }

			LoadDataIntoRow(loadDataResult.MarketTexts, -1, brand, InTreeTypes.RetailProductCategoryAnswer);
		}

		private iGRow BuildAndAddBrandRowToGrid(bool hasRetailProductProductCategoryNodes, int brandRowID)
		{
			iGRow brandRow = igMarketingText.Rows.Add(m_oBrandRowPattern);
			brandRow.TreeButton = hasRetailProductProductCategoryNodes ? iGTreeButtonState.Visible : iGTreeButtonState.Hidden;
			brandRow.Tag = new TagData { Id = brandRowID, Type = InTreeTypes.RetailProductCategoryAnswer };
			brandRow.Cells[COL_KEY_TREENAME].Value = Strings.BrandText;
			return brandRow;
		}

		private void LoadDataIntoRow(List<ProductTreeMarketingText> marketTexts, int index, iGRow rowToLoaddata, InTreeTypes inTreeType)
		{
			IEnumerable<ProductTreeMarketingText> dataToCopy = marketTexts.Where(data => data.TreeNodeID.Equals(index) &&
			                                                                       data.NodeType.Equals(inTreeType));
			CopyMarketingTextToRow(rowToLoaddata, dataToCopy);
			SetColumnReadonlyAndEditProperty(rowToLoaddata);
		}

		/// <summary>
		/// Always appended, because the only caller passes -1.
		/// </summary>
		private void CreateWindowSetRow(WindowSetInTree windowset, int insertAt, int level, IEnumerable<ProductTreeMarketingText> marketingData)
		{
			iGRow newRow;
			if (insertAt < 0 || insertAt >= igMarketingText.Rows.Count)
			{
				// Add to bottom of grid
				newRow = igMarketingText.Rows.Add(m_oWSRowPattern);
			}
			else
			{
				// Insert at position
				newRow = igMarketingText.Rows.Insert(insertAt, m_oWSRowPattern);
			}
			newRow.Tag = new TagData {Id = windowset.ID, Type = InTreeTypes.WindowSetInTree};
			newRow.Level = level;
			CopyWindowSetToRow(newRow, windowset, marketingData);
			// The name and id cells are locked for every windowset.
			SetColumnReadonlyAndEditProperty(newRow);
		}

		/// <summary>
		/// Copies the window set and its marketing text to the row.
		/// </summary>
		private void CopyWindowSetToRow(iGRow rowToUpdate, WindowSetInTree WSet, IEnumerable<ProductTreeMarketingText> marketingData)
		{
			rowToUpdate.Cells[COL_KEY_TREENAME].Value = WSet.TreeName;
			if (WSet.RecordExists || WSet.ID > 0)
			{
				rowToUpdate.Cells[COL_KEY_RECORD_ID].Value = WSet.ID;
			}
			else
			{
				rowToUpdate.Cells[COL_KEY_RECORD_ID].Value = null;
			}
			CopyMarketingTextToRow(rowToUpdate, marketingData);
		}

		/// <summary>
		/// Texts go into the column given by their DisplayOrder, not by their rank after sorting.
		/// Example: orders 1 and 3 fill MarketingTextColumn2, and order 3 is dropped because it has
		/// no column.
		/// </summary>
		private void CopyMarketingTextToRow(iGRow rowToUpdate, IEnumerable<ProductTreeMarketingText> marketingData)
		{
			var marketingTextToDisplayInGrid = GetMarktingTextToDisplayInGrid(marketingData);
			foreach (var data in marketingTextToDisplayInGrid)
			{
				var cellWhereTextIsToBeAssigned = GetCellToAssignMarketingText(rowToUpdate, data.DisplayOrder);
				if (cellWhereTextIsToBeAssigned != null)
				{
					cellWhereTextIsToBeAssigned.Value = data.Text;
				}
			}
		}

		/// <summary>
		/// Returns null for display orders of 3 or more, which CopyMarketingTextToRow skips.
		/// </summary>
		private iGCell GetCellToAssignMarketingText(iGRow row, int index)
		{
			if (index >= NUMBER_OF_MARKETING_COLUMNS_TO_DISPLAY) return null;
			var columnKey = GetMarketingTextRowKeyByIndex(index);
			return row.Cells[columnKey];
		}

		private string GetMarketingTextRowKeyByIndex(int columnIndex)
		{
			if(columnIndex == 0) return COL_KEY_MARKETING_TEXT1;
			if(columnIndex == 1) return COL_KEY_MARKETING_TEXT2;
			if(columnIndex == 2) return COL_KEY_MARKETING_TEXT3;
			return string.Empty;
		}

		/// <summary>
		/// Takes only the top 3 display order marketing text data that was saved.
		/// </summary>
		private IEnumerable<ProductTreeMarketingText> GetMarktingTextToDisplayInGrid(IEnumerable<ProductTreeMarketingText> marketingData)
		{
			// OrderBy keeps input order for ties. If two entries share a DisplayOrder, both are
			// taken, and the later one overwrites the earlier one in the same cell.
			return marketingData.OrderBy(obj => obj.DisplayOrder).Take(NUMBER_OF_MARKETING_COLUMNS_TO_DISPLAY);
		}

		/// <summary>
		/// This method is called to format the grid.
		/// </summary>
		private void InitializeGrid(int numberOfMarketingTextColumnsToDisplay)
		{
			SetupStylesInGrid();
			// With 3 marketing columns this adds 5 columns: name at 0, ID at 1, marketing texts at
			// 2 to 4.
			int numberOfColumns = numberOfMarketingTextColumnsToDisplay + 2;
			igMarketingText.Cols.AddRange(numberOfColumns);
			int unUsedColumnIndex = AddNodeIdAndTypeColumnsToGrid();
			AddMarketingTextColumnsToGrid(numberOfMarketingTextColumnsToDisplay, unUsedColumnIndex);
		}

		/// <summary>
		/// Runs before Cols.AddRange in InitializeGrid, so the DefaultCol settings below are
		/// already set when the columns are created.
		/// </summary>
		private void SetupStylesInGrid()
		{
			m_oTreeRowPattern = igMarketingText.DefaultRow.Clone();
			m_oTreeRowPattern.CellStyle = new iGCellStyle {BackColor = Color.Khaki};
			m_oTreeRowPattern.TreeButton = iGTreeButtonState.Visible;

			m_oWSRowPattern = igMarketingText.DefaultRow.Clone();
			m_oWSRowPattern.CellStyle = new iGCellStyle {BackColor = Color.White};

			m_oQCRowPattern = igMarketingText.DefaultRow.Clone();
			m_oQCRowPattern.CellStyle = new iGCellStyle { BackColor = Color.YellowGreen };

			m_oBrandRowPattern = igMarketingText.DefaultRow.Clone();
			m_oBrandRowPattern.CellStyle = new iGCellStyle {BackColor = Color.LightBlue};
			m_oBrandRowPattern.Level = BRAND_ROW_LEVEL;

			m_oRetailProductCategoryReadOnlyRowPattern = igMarketingText.DefaultRow.Clone();
			m_oRetailProductCategoryReadOnlyRowPattern.CellStyle = new iGCellStyle { BackColor = Color.White };
			m_oRetailProductCategoryReadOnlyRowPattern.Level = RETAIL_PRODUCT_CATEGORY_READONLY_ROW_LEVEL;
			m_oRetailProductCategoryReadOnlyRowPattern.TreeButton = iGTreeButtonState.Visible;
			// Read-only is set through the pattern's cell style, so every cell of a header row is
			// locked, not just the name and ID.
			m_oRetailProductCategoryReadOnlyRowPattern.CellStyle.ReadOnly = iGBool.True;

			m_oRetailProductCategoryEditableRowPattern = igMarketingText.DefaultRow.Clone();
			m_oRetailProductCategoryEditableRowPattern.CellStyle = new iGCellStyle { BackColor = Color.White };
			m_oRetailProductCategoryEditableRowPattern.Level = RETAIL_PRODUCT_CATEGORY_ROW_LEVEL;

			m_oSeriesFamilyReadOnlyRowPattern = igMarketingText.DefaultRow.Clone();
			m_oSeriesFamilyReadOnlyRowPattern.CellStyle = new iGCellStyle { BackColor = Color.LightBlue };
			m_oSeriesFamilyReadOnlyRowPattern.Level = SERIES_FAMILY_READONLY_ROW_LEVEL;
			m_oSeriesFamilyReadOnlyRowPattern.TreeButton = iGTreeButtonState.Visible;
			m_oSeriesFamilyReadOnlyRowPattern.CellStyle.ReadOnly = iGBool.True;

			m_oSeriesFamilyEditableRowPattern = igMarketingText.DefaultRow.Clone();
			m_oSeriesFamilyEditableRowPattern.CellStyle = new iGCellStyle { BackColor = Color.White };
			m_oSeriesFamilyEditableRowPattern.Level = SERIES_FAMILY_ROW_LEVEL;

			// Header
			igMarketingText.Header.VGridLinesStyle.Width = 1;
			igMarketingText.Header.HGridLinesStyle.Width = 1;
			igMarketingText.Header.DrawSystem = false;

			// Columns
			igMarketingText.DefaultCol.AllowGrouping = false;
			igMarketingText.DefaultCol.AllowMoving = true;
			igMarketingText.DefaultCol.AllowSizing = true;
			igMarketingText.DefaultCol.ColHdrStyle.TextAlign = iGContentAlignment.MiddleLeft;

			// Cells
			igMarketingText.DefaultCol.CellStyle.SingleClickEdit = iGBool.False;
			igMarketingText.DefaultCol.CellStyle.EmptyStringAs = iGEmptyStringAs.NullText;
		}

		/// <summary>
		/// Column 0 becomes the tree column holding names, and column 1 holds integer IDs. The
		/// returned 2 is the first marketing column.
		/// </summary>
		private int AddNodeIdAndTypeColumnsToGrid()
		{
			int columnIndex = 0;
			igMarketingText.TreeCol = igMarketingText.Cols[columnIndex];
			igMarketingText.Cols[columnIndex].Key = COL_KEY_TREENAME;
			igMarketingText.Header.Cells[0, columnIndex].Value = Strings.MarketingTextColumnName;
			igMarketingText.Cols[columnIndex].CellStyle.ValueType = typeof(string);
			igMarketingText.Cols[columnIndex].Width = DEFAULT_COLUMN_WIDTH;
			igMarketingText.Cols[columnIndex].AllowMoving = false;
			igMarketingText.Cols[columnIndex].SortType = iGSortType.None;

			columnIndex++;
			igMarketingText.Cols[columnIndex].Key = COL_KEY_RECORD_ID;
			igMarketingText.Header.Cells[0, columnIndex].Value = Strings.MarketingTextColumnId;
			igMarketingText.Cols[columnIndex].CellStyle.ValueType = typeof(int);
			igMarketingText.Cols[columnIndex].Width = 50;
			igMarketingText.Cols[columnIndex].AllowMoving = false;
			igMarketingText.Cols[columnIndex].SortType = iGSortType.None;

			return columnIndex + 1;
		}

		/// <summary>
		/// Example: index 0 goes to grid column 2 with key MarketingTextColumn1 and the first
		/// header string.
		/// </summary>
		private void AddMarketingTextColumnsToGrid(int numberOfMarketingColumnsToDisplay, int startingIndexOfMarketingColumns)
		{
			for (int index = 0; index < numberOfMarketingColumnsToDisplay; index++)
			{
				AddMarketingTextColumnToGrid(index + startingIndexOfMarketingColumns, GetColumnHeaderTextByIndex(index), GetMarketingTextRowKeyByIndex(index));
			}
		}

		private void AddMarketingTextColumnToGrid(int columnIndex, string columnHeaderText, string columnKey)
		{
			igMarketingText.Cols[columnIndex].Key = columnKey;
			igMarketingText.Header.Cells[0, columnIndex].Value = columnHeaderText;
			igMarketingText.Cols[columnIndex].CellStyle.ValueType = typeof(string);
			igMarketingText.Cols[columnIndex].Width = DEFAULT_COLUMN_WIDTH;
			igMarketingText.Cols[columnIndex].AllowMoving = false;
			igMarketingText.Cols[columnIndex].SortType = iGSortType.None;
		}

		#endregion private

		#region Form Events

		/// <summary>
		/// The IsBusy check keeps a second Load from starting another run while one is active.
		/// </summary>
		private void Form_Load(object sender, EventArgs e)
		{
			if(!m_oLoadDataWorker.IsBusy)
			{
				m_oLoadDataWorker.RunWorkerAsync();
				ShowOrHideProgessBar(showProgressBar: true);
			}
		}

		private void tsbExpandAll_Click(object sender, EventArgs e)
		{
			igMarketingText.Rows.ExpandAll();
		}

		private void tsbCollapseAll_Click(object sender, EventArgs e)
		{
			CollapseGrid();
		}

		private void CollapseGrid()
		{
			igMarketingText.Rows.CollapseAll();
		}

		/// <summary>
		/// Prompts only when there are dirty cells. No lets the close go ahead without saving.
		/// Cancel stops the close. Yes with an over-limit cell stops the close so the highlighted
		/// cells can be fixed. Yes with valid data starts the close-variant save and does not
		/// cancel this close.
		/// </summary>
		private void Form_Close(object sender, FormClosingEventArgs e)
		{
			if(!m_oDirtyCellCollection.Cells.Any()) { return; }

			var decisionToSaveChanges = MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, this.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
			if(decisionToSaveChanges.Equals(DialogResult.Yes))
			{
				// A true result means no dirty cell is over the limit.
				bool badDataFound = ValidateAndHighlightBadData();
				if(badDataFound)
				{
					CustomizeAndRunSaveWorkerForFormClose();
				}
				else
				{
					e.Cancel = true;
				}
			}
			else if(decisionToSaveChanges.Equals(DialogResult.Cancel))
			{
				e.Cancel = true;
			}
			else if(decisionToSaveChanges.Equals(DialogResult.No))
			{
				return;
			}
		}

		/// <summary>
		/// If a save is already running, nothing is swapped or started. Unlike
		/// SaveDataInBackground, this does not disable the Save button.
		/// </summary>
		private void CustomizeAndRunSaveWorkerForFormClose()
		{
			if(m_oSaveDataWorker.IsBusy)
			{
				return;
			}
			m_oSaveDataWorker.RunWorkerCompleted -= SaveDataWorkerCompleted;
			m_oSaveDataWorker.RunWorkerCompleted += SaveDataWorkerCompletedCustomizedForCloseButton;
			ConfigureProgressBarPopup();
			m_oSaveDataWorker.RunWorkerAsync();
			ShowOrHideProgessBar(showProgressBar: true);
		}

		/// <summary>
		/// An edit that cell.IsDirty does not report as a change is rejected, so it is never
		/// recorded. Only cells already highlighted have their highlight updated here; new
		/// over-limit text is flagged when saving. The text is committed either way.
		/// </summary>
		private void igMarketingText_BeforeComitEdit(object sender, iGBeforeCommitEditEventArgs e)
		{
			var cell = igMarketingText.Cells[e.RowIndex, e.ColIndex];
			var isDirty = cell.IsDirty(e.NewText);
			if(isDirty)
			{
				var badData = IsMaxCharacterLimitExceeded(e.NewText ?? string.Empty);
				if(cell.IsHighlighted())
				{
					cell.SetHighlight(badData, ((TagData) igMarketingText.Rows[e.RowIndex].Tag).Type);
				}
				m_oDirtyCellCollection.Add(new DirtyCell(e.RowIndex, e.ColIndex));
			}
			else
			{
				e.Result = iGEditResult.Reject;
			}
		}

		private void EnableOrDisableSaveButton(bool enableSaveButton)
		{
			// Goes through InvokeIfRequired so it can be called from any thread.
			btnSave.InvokeIfRequired(() => btnSave.Enabled = enableSaveButton);
		}

		/// <summary>
		/// The record's node ID and type come from the row Tag set when the row was built.
		/// </summary>
		private ProductTreeMarketingText GetMarketingDataToUpdate(iGRow row, string updatedText, int displayOrder)
		{
			var node = (TagData) row.Tag;
			return new ProductTreeMarketingText(node.Id, node.Type, displayOrder, updatedText);
		}

		private int GetDisplayOrder(iGCell cell)
		{
			
			var columnKey = igMarketingText.Cols[cell.ColIndex].Key;
			if(columnKey.Equals(COL_KEY_MARKETING_TEXT1)) {return 0;}
			if(columnKey.Equals(COL_KEY_MARKETING_TEXT2)) { return 1; }
			if(columnKey.Equals(COL_KEY_MARKETING_TEXT3)) { return 2; }
			// Returns -1 for the name and ID columns; these are read-only, so they are not
			// normally dirty.
			return -1;
		}

		private void btnSave_Click(object sender, EventArgs e)
		{
			if(!m_oDirtyCellCollection.Cells.Any())
			{
				MessageBox.Show(this, Strings.NoChangesMade, Text);
				return;
			}

			// Save starts only when every dirty cell is within the limit.
			bool badDataFound = ValidateAndHighlightBadData();
			if(badDataFound)
			{
				SaveDataInBackground();
			}
		}

		/// <summary>
		/// Visits the dirty cells by row, then column, so the popup lists problems from top to
		/// bottom and left to right. Every dirty cell's highlight is set on or off. Returns true
		/// only when no cell is over the limit.
		/// </summary>
		private bool ValidateAndHighlightBadData()
		{
			var badList = new List<string>();
			foreach(var dirtyCell in m_oDirtyCellCollection.Cells.OrderBy(x => x.RowIndex).ThenBy(x => x.ColIndex))
			{
				var cell = igMarketingText.Cells[dirtyCell.RowIndex, dirtyCell.ColIndex];
				var row = igMarketingText.Rows[dirtyCell.RowIndex];
				var tagData = (TagData) row.Tag;
				var badData = IsMaxCharacterLimitExceeded(cell.Text ?? string.Empty);
				var nodeName = row.Cells[COL_KEY_TREENAME].Value.ToString();
				if(badData)
				{
					string nodeHierarchy;
					// The path is chosen by row type: Brand-based for categories,
					// series-family-based for families, and the tree path otherwise.
					switch (tagData.Type)
					{
						case InTreeTypes.RetailProductCategoryAnswer:
							nodeHierarchy = GetRetailProductCategoryHierarchy(tagData.Id, nodeName);
							break;
						case InTreeTypes.SeriesFamilyAnswer:
							nodeHierarchy = GetSeriesFamilyHierarchy(nodeName);
							break;
						default:
							nodeHierarchy = GetNodeHierarchyDefaultsToNodeName(tagData.Id, nodeName, tagData.Type);
							break;
					}
					// Appends the column's header text in parentheses, so the user can tell which
					// of the three texts is too long.
					nodeHierarchy += string.Format(" ({0})", igMarketingText.Header.Cells[(0), dirtyCell.ColIndex].Value);
					badList.Add(nodeHierarchy);
				}
				cell.SetHighlight(badData, tagData.Type);
			}

			if(badList.Any())
			{
				DisplayExceededCharacterLimitPopup(badList);
			}
			return !badList.Any();
		}

		private bool IsMaxCharacterLimitExceeded(string cellText)
		{
			// Strictly greater: 255 characters pass and 256 are flagged.
			return cellText.Length > MAX_LENGTH_OF_MARKETING_TEXT;
		}

		private void DisplayExceededCharacterLimitPopup(IList<string> nodeHierarchyCollection)
		{
			using(var popup = new FormMarketingTextExceededCharacterLimit(nodeHierarchyCollection, MAX_LENGTH_OF_MARKETING_TEXT, Icon))
			{
				popup.ShowDialog();
			}
		}

		/// <summary>
		/// Gives the series family label followed by the row name.
		/// </summary>
		private string GetSeriesFamilyHierarchy(string nodeName)
		{
			return SerializeHierarchy(new List<string>{Strings.SeriesFamilyText, nodeName});
		}

		/// <summary>
		/// The brand row (ID -1) gives just the brand label. A category row (ID 0 or more) gives
		/// brand, category label and the row name.
		/// </summary>
		private string GetRetailProductCategoryHierarchy(int nodeID, string nodeName)
		{
			List<string> list = new List<string>();
			list.Add(Strings.BrandText);
			if (nodeID >= 0)
			{
				list.Add(Strings.RetailProductCategory);
				list.Add(nodeName);
			}
			return SerializeHierarchy(list);
		}

		/// <summary>
		/// Falls back to the bare node name when no tree path can be built.
		/// </summary>
		private string GetNodeHierarchyDefaultsToNodeName(object nodeId, string nodeName, InTreeTypes nodeType)
		{
			var hierarchy = GetNodeHierarchy(nodeId, nodeName, nodeType);
			if(!string.IsNullOrEmpty(hierarchy))
			{
				return hierarchy;
			}
			return nodeName;
		}

		/// <summary>
		/// Builds the path with a stack: the row name, then (for a window set) its parent node's
		/// name, then each ancestor. The stack enumerates the last pushed first, so the root comes
		/// first. Example: window set W under node 12 "Doors", whose parent 3 "Exterior" has
		/// ParentTreeID 0, gives Exterior, Doors, W.
		/// </summary>
		private string GetNodeHierarchy(object nodeId, string nodeName, InTreeTypes nodeType)
		{
			var parts = new Stack<string>();
			parts.Push(nodeName);
			if(ProductTreeNodeHeirarchy == null) { return string.Empty;}
			var parentID = -1;
			// For a window set, the lookup continues from its parent node. An empty result here
			// means the window set was not found.
			if(nodeType.Equals(InTreeTypes.WindowSetInTree) && !GetParentIdOfWindowset((int) nodeId, out parentID))
			{
				return string.Empty;
			}

			if(nodeType.Equals(InTreeTypes.WindowSetInTree))
			{
				nodeId = parentID;
			}

			ProductTreeNode node = ProductTreeNodeHeirarchy.FindByID((int) nodeId, true);
			if(node == null) { return string.Empty; }
			if(nodeType.Equals(InTreeTypes.WindowSetInTree)) { parts.Push(node.Name); }

			// Climbs until a node with ParentTreeID 0, or stops early if a parent cannot be found.
			while(node.ParentTreeID != 0)
			{
				node = ProductTreeNodeHeirarchy.FindByID(node.ParentTreeID, true);
				if(node == null) { break; }
				parts.Push(node.Name);
			}
			return SerializeHierarchy(parts);
		}

		private bool GetParentIdOfWindowset(int id, out int parentId)
		{
			parentId = -1;
			if(WindowsetHeirarchy == null) { return false; }

			// Returns the parent of the first window set with that ID.
			foreach (var windowSet in WindowsetHeirarchy.OfType<WindowSetInTree>().Where(windowSet => windowSet.ID == id))
			{
				parentId = windowSet.ParentTreeID;
				return true;
			}
			return false;
		}

		private static string SerializeHierarchy(IEnumerable<string> hierarchy)
		{
			// Folds from the left, so [a, b, c] becomes format(format(a, b), c). A single entry is
			// returned unchanged. Every caller here passes at least one entry, which Aggregate
			// requires.
			return hierarchy.Aggregate((s1, s2) => string.Format(Strings.MarketingTextExceededCharactersInfoFormat, s1, s2));
		}

		private void SaveDataInBackground()
		{
			if(!m_oSaveDataWorker.IsBusy)
			{
				// The button is re-enabled only by SaveDataWorkerCompleted after a successful
				// save.
				EnableOrDisableSaveButton(enableSaveButton: false);
				ConfigureProgressBarPopup();
				m_oSaveDataWorker.RunWorkerAsync();
				ShowOrHideProgessBar(showProgressBar: true);
			}
		}

		/// <summary>
		/// Yes with valid data swaps in the close handler, so the form closes only after the save
		/// succeeds. Yes with an over-limit cell or Cancel leaves the form open. No closes without
		/// saving.
		/// </summary>
		private void btnClose_Click(object sender, EventArgs e)
		{
			if(m_oDirtyCellCollection.Cells.Any())
			{
				var decisionToSaveChanges = MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, this.Text, MessageBoxButtons.YesNoCancel);
				if(decisionToSaveChanges.Equals(DialogResult.Yes))
				{
					bool badDataFound = ValidateAndHighlightBadData();
					if(badDataFound)
					{
						m_oSaveDataWorker.RunWorkerCompleted -= SaveDataWorkerCompleted;
						m_oSaveDataWorker.RunWorkerCompleted += SaveDataWorkerCompletedCustomizedForCloseButton;
						SaveDataInBackground();
					}
				}
				else if(decisionToSaveChanges.Equals(DialogResult.No))
				{
					CloseForm();
				}
			}
			else
			{
				CloseForm();
			}
		}

		private void CloseForm()
		{
			// Detaching Form_Close first keeps this close from prompting about unsaved changes
			// again.
			this.FormClosing -= Form_Close;
			Close();
		}

		private void igMarketingText_CurCellChanged(object sender, EventArgs e)
		{
			// Only runs the clear when a current cell exists. The row-header click below uses the
			// opposite flags.
			if(igMarketingText.CurCell != null)
			{
				iGridHelper.ClearGridSelections(igMarketingText, true, false);
			}
		}

		private void igMarketingText_RowHdrClick(object sender, iGRowHdrClickEventArgs e)
		{
			iGridHelper.ClearGridSelections(igMarketingText, false, true);
		}

		// NOTE: Used to highlight selected cells, row headers and column headers
		private void igMarketingText_SelectionChanged(object sender, EventArgs e)
		{
			// Collects the distinct columns and rows of the current selection.
			var lSelectedCols = new List<int>();
			var lSelectedRows = new List<int>();

			foreach (iGCell cell in igMarketingText.SelectedCells)
			{
				if (!lSelectedCols.Contains(cell.ColIndex))
				{
					lSelectedCols.Add(cell.ColIndex);
				}
				if (!lSelectedRows.Contains(cell.RowIndex))
				{
					lSelectedRows.Add(cell.RowIndex);
				}
			}

			Font normalFont = igMarketingText.Font;
			foreach (int igColIndex in m_lPrevSelectedCols)
			{
				if (!lSelectedCols.Contains(igColIndex))
				{
                    //We have to check this before setting the Font since the Columns/Rows may have been split out
                    if(igColIndex >= igMarketingText.Cols.Count)
                    {
                        continue;
                    }
					igMarketingText.Header.Cells[0, igColIndex].Font = normalFont;
				}
			}
			foreach (int igRowIndex in m_lPrevSelectedRows)
			{
				if (!lSelectedRows.Contains(igRowIndex))
				{
                    //We have to check this before setting the Font since the Columns/Rows may have been split out
                    if(igRowIndex >= igMarketingText.Rows.Count)
                    {
                        continue;
                    }
					igMarketingText.Cells[igRowIndex, COL_KEY_TREENAME].Font = normalFont;
				}
			}
			// The bold font is created once and reused on every selection change.
			if(m_oBoldFont == null) { m_oBoldFont = new Font(igMarketingText.Font, FontStyle.Bold); }
			Font boldFont = m_oBoldFont;
            
			// Example: selecting cells in rows 4 and 5 of column 3 bolds column 3's header and the
			// name cells of rows 4 and 5. On the next change, any of these no longer selected go
			// back to the normal font.
			foreach (int igColIndex in lSelectedCols)
			{
				igMarketingText.Header.Cells[0, igColIndex].Font = boldFont;
			}
			foreach (int igRowIndex in lSelectedRows)
			{
                igMarketingText.Cells[igRowIndex, COL_KEY_TREENAME].Font = boldFont;	
			}
			m_lPrevSelectedCols = lSelectedCols;
			m_lPrevSelectedRows = lSelectedRows;
		}

		// NOTE: This is for the single click to expand nodes fix
		private void igMarketingText_CellDoubleClick(object sender, iGCellDoubleClickEventArgs e)
		{
			m_iPreventNextRowExpand = -1;
			// A double-click outside the tree column on a row with a visible tree button marks
			// that row, so the expand or collapse the double-click would trigger is cancelled.
			if (e.ColIndex != igMarketingText.TreeCol.Index && igMarketingText.Rows[e.RowIndex].TreeButton == iGTreeButtonState.Visible) m_iPreventNextRowExpand = e.RowIndex;
		}

		// NOTE: This is for the single click to expand nodes fix
		private void igMarketingText_BeforeRowStateChanged(object sender, iGBeforeRowStateChangedEventArgs e)
		{
			// The mark is cleared after any state change, so it affects only the next one.
			if (e.RowIndex == m_iPreventNextRowExpand) e.DoDefault = false;
			m_iPreventNextRowExpand = -1;
		}

		// used to handle generic keydown interactions
		private void igMarketingText_KeyDown(object sender, KeyEventArgs e)
		{
			// Returns null for keys other than Ctrl+C, Ctrl+V and Delete. Dirty cells from paste
			// or delete are merged into the form's collection so they are saved like typed edits.
			IOperationResult operationResult = EditService.Instance.Action(e, igMarketingText);
			if(operationResult == null) { return; }
			var editOperationResult = operationResult as EditOperationResult;
			if(editOperationResult != null)
			{
				if(editOperationResult.Success && editOperationResult.DirtyCellCollection.Cells.Any())
				{
					editOperationResult.DirtyCellCollection.Cells.ForEach(data => m_oDirtyCellCollection.Add(data));
				}
			}
		}

		#endregion

		#region Designer

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
			// The cached bold font is not owned by components, so it is disposed separately.
			if (disposing && m_oBoldFont != null)
			{
				m_oBoldFont.Dispose();
			}
		}

		/// <summary>
		/// Sets up the layout from resources and wires every grid, button, toolbar, Load and
		/// FormClosing handler used above.
		/// </summary>
		private void InitializeComponent()
		{
			components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormMarketingText));
			pnlBottom = new Panel();
			btnSave = new Button();
			btnClose = new Button();
			pnlMain = new Panel();
			igMarketingText = new iGrid();
			tlsControls = new ToolStrip();
			tsbExpandAll = new ToolStripButton();
			tsbCollapseAll = new ToolStripButton();
			toolStripSeparator1 = new ToolStripSeparator();
			toolTip = new ToolTip(components);
			pnlBottom.SuspendLayout();
			pnlMain.SuspendLayout();
			((ISupportInitialize)igMarketingText).BeginInit();
			tlsControls.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlBottom
			// 
			pnlBottom.Controls.Add(btnSave);
			pnlBottom.Controls.Add(btnClose);
			resources.ApplyResources(pnlBottom, "pnlBottom");
			pnlBottom.Name = "pnlBottom";
			// 
			// btnSave
			// 
			resources.ApplyResources(btnSave, "btnSave");
			btnSave.Name = "btnSave";
			toolTip.SetToolTip(btnSave, resources.GetString("btnSave.ToolTip"));
			btnSave.UseVisualStyleBackColor = true;
			btnSave.Click += btnSave_Click;
			// 
			// btnClose
			// 
			resources.ApplyResources(btnClose, "btnClose");
			btnClose.Name = "btnClose";
			toolTip.SetToolTip(btnClose, resources.GetString("btnClose.ToolTip"));
			btnClose.UseVisualStyleBackColor = true;
			btnClose.Click += btnClose_Click;
			// 
			// pnlMain
			// 
			pnlMain.Controls.Add(igMarketingText);
			pnlMain.Controls.Add(tlsControls);
			resources.ApplyResources(pnlMain, "pnlMain");
			pnlMain.Name = "pnlMain";
			// 
			// igMarketingText
			// 
			resources.ApplyResources(igMarketingText, "igMarketingText");
			igMarketingText.Name = "igMarketingText";
			igMarketingText.RowHeader.Visible = true;
			igMarketingText.RowSelectionInCellMode = iGRowSelectionInCellModeTypes.MultipleRows;
			igMarketingText.SelectionMode = iGSelectionMode.MultiExtended;
			igMarketingText.BeforeCommitEdit += igMarketingText_BeforeComitEdit;
			igMarketingText.CellDoubleClick += igMarketingText_CellDoubleClick;
			igMarketingText.RowHdrClick += igMarketingText_RowHdrClick;
			igMarketingText.CurCellChanged += igMarketingText_CurCellChanged;
			igMarketingText.SelectionChanged += igMarketingText_SelectionChanged;
			igMarketingText.BeforeRowStateChanged += igMarketingText_BeforeRowStateChanged;
			igMarketingText.KeyDown += igMarketingText_KeyDown;
			// 
			// tlsControls
			// 
			tlsControls.Items.AddRange(new ToolStripItem[] { tsbExpandAll, tsbCollapseAll, toolStripSeparator1 });
			resources.ApplyResources(tlsControls, "tlsControls");
			tlsControls.Name = "tlsControls";
			// 
			// tsbExpandAll
			// 
			tsbExpandAll.DisplayStyle = ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(tsbExpandAll, "tsbExpandAll");
			tsbExpandAll.Name = "tsbExpandAll";
			tsbExpandAll.Click += tsbExpandAll_Click;
			// 
			// tsbCollapseAll
			// 
			tsbCollapseAll.DisplayStyle = ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(tsbCollapseAll, "tsbCollapseAll");
			tsbCollapseAll.Name = "tsbCollapseAll";
			tsbCollapseAll.Click += tsbCollapseAll_Click;
			// 
			// toolStripSeparator1
			// 
			toolStripSeparator1.Name = "toolStripSeparator1";
			resources.ApplyResources(toolStripSeparator1, "toolStripSeparator1");
			// 
			// FormMarketingText
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(pnlMain);
			this.Controls.Add(pnlBottom);
			this.Name = "FormMarketingText";
			this.ShowInTaskbar = false;
			this.FormClosing += Form_Close;
			this.Load += Form_Load;
			pnlBottom.ResumeLayout(false);
			pnlMain.ResumeLayout(false);
			pnlMain.PerformLayout();
			((ISupportInitialize)igMarketingText).EndInit();
			tlsControls.ResumeLayout(false);
			tlsControls.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion Designer

		#region Nested Classes

		/// <summary>
		/// Carries everything the load worker fetched to the UI thread through e.Result.
		/// </summary>
		private class LoadDataResult
		{
			public ProductTreeNodeList TreeNodes { get; set; }
			public ProductTreeNodeList OrphanedNodes { get; set; }
			public List<RoomAnswer> RetailProductCategories { get; set; }
			public InTreeList Windowsets { get; set; }
			public List<ProductTreeMarketingText> MarketTexts { get; set; }
			public TemplateList SeriesFamilies { get; set; }
		}

		/// <summary>
		/// Single shared instance, created on first use by the static constructor of Nested. Each
		/// handled keystroke gets a new copy, paste or delete service.
		/// </summary>
		private class EditService
		{
			/// <summary>
			/// Label passed with each copied row. Example: a level-2 window set row gives
			/// "Depth2:RowTypeWindowSetInTree".
			/// </summary>
			private const string DEPTH_ROWTYPE = "Depth{0}:RowType{1}";

			private EditService()
			{
			}

			public static EditService Instance
			{
				get { return Nested.instance; }
			}

			public IOperationResult Action(KeyEventArgs keyEventArgs, iGrid grid)
			{
				PreConditionHelper.ArgumentIsNull(keyEventArgs, "keyEventArgs");
				PreConditionHelper.ArgumentIsNull(grid, "grid");

				var service = GetService(keyEventArgs, grid);
				if(service == null) { return null; }
				return service.Action();
			}

			private static IService GetService(KeyEventArgs keyEventArgs, iGrid grid)
			{
				// Modifiers must equal Control exactly, so Ctrl+Shift+C does not match. Delete
				// matches with any modifiers.
				if(keyEventArgs.Modifiers == Keys.Control && keyEventArgs.KeyCode == Keys.C)
				{
					return new CopyService(grid);
				}
				if(keyEventArgs.Modifiers == Keys.Control && keyEventArgs.KeyCode == Keys.V)
				{
					return new PasteService(grid);
				}
				if(keyEventArgs.KeyCode == Keys.Delete)
				{
					return new DeleteService(grid);
				}
				return null;
			}

			private class Nested
			{
				internal static readonly EditService instance;

				static Nested()
				{
					instance = new EditService();
				}
			}

			private interface IService
			{
				IOperationResult Action();
			}

			private class CopyService : IService
			{
				private readonly iGrid m_oGrid;
				private readonly iGridCopyPasteManager m_oCopyPasteManager = new iGridCopyPasteManager();

				public CopyService(iGrid grid)
				{
					m_oGrid = grid;
				}

				/// <summary>
				/// Whole selected rows take precedence over single cells. Success is reported
				/// whether or not anything was copied.
				/// </summary>
				public IOperationResult Action()
				{
					if(m_oGrid.SelectedRows.Count > 0)
					{
						CopyRows();
					}
					else if(m_oGrid.SelectedCells.Count > 0)
					{
						CopyCells();
					}
					return new EditOperationResult{Message = string.Empty, Success = true};
				}

				private void CopyCells()
				{
					if(m_oCopyPasteManager.CanCopyCellsToClipboard(m_oGrid))
					{
						m_oCopyPasteManager.CopyCellsToClipboard(m_oGrid);
					}
				}

				private void CopyRows()
				{
					IEnumerable<iGRow> selectedRows = m_oGrid.SelectedRows.Cast<iGRow>();
					// Every copied row is expected to carry a TagData Tag.
					IEnumerable<string> selectedRowsIndentationAndRowType = selectedRows.Select(row => string.Format(DEPTH_ROWTYPE, row.Level, ((TagData) row.Tag).Type));
					m_oCopyPasteManager.CopyRowsToClipboard(selectedRows.ToList(), selectedRowsIndentationAndRowType.ToList());
				}
			}
			
			/// <summary>
			/// Each pasted cell passes through cpManager_BeforeCommitPaste, which records the
			/// changed cells. Action returns them so the form can merge them.
			/// </summary>
			private class PasteService : IService
			{
				private readonly iGrid m_oGrid;
				private readonly iGridCopyPasteManager m_oCopyPasteManager = new iGridCopyPasteManager();
				private readonly DirtyCellCollection m_oDirtyCells = new DirtyCellCollection();

				public PasteService(iGrid grid)
				{
					m_oGrid = grid;
					m_oCopyPasteManager.BeforeCommitPaste += cpManager_BeforeCommitPaste;
				}
				
				public IOperationResult Action()
				{
					// Row data on the clipboard is pasted as rows; otherwise cell data is pasted
					// as cells.
					if(m_oCopyPasteManager.CanPasteRowsFromClipboard(m_oGrid))
					{
						PasteRows();
					}
					else if(m_oCopyPasteManager.CanPasteCellsFromClipboard(m_oGrid))
					{
						PasteCells();
					}
					return new EditOperationResult{Success = true, Message = string.Empty, DirtyCellCollection = m_oDirtyCells};
				}

				private void PasteCells()
				{
					m_oCopyPasteManager.PasteCellsFromClipboard(m_oGrid);
				}

				private void PasteRows()
				{
					m_oCopyPasteManager.PasteRowsFromClipboard(m_oGrid, false);
				}

				/// <summary>
				/// Applies the same rules as a typed edit. Unchanged values are rejected,
				/// already-highlighted cells are re-checked against the limit, and changed cells
				/// are recorded.
				/// </summary>
				private void cpManager_BeforeCommitPaste(object sender, iGBeforeCommitEditEventArgs e)
				{
					var isDirty = m_oGrid.Cells[e.RowIndex, e.ColIndex].IsDirty(e.NewText);
					var cell = m_oGrid.Cells[e.RowIndex, e.ColIndex];
					if(isDirty)
					{
						if(cell.IsHighlighted())
						{
							var badData = (e.NewText ?? string.Empty).Length > MAX_LENGTH_OF_MARKETING_TEXT;
							cell.SetHighlight(badData, ((TagData)m_oGrid.Rows[e.RowIndex].Tag).Type);
						}
						m_oDirtyCells.Add(new DirtyCell(e.RowIndex, e.ColIndex));
					}
					else
					{
						e.Result = iGEditResult.Reject;
					}
				}
			}

			private class DeleteService : IService
			{
				private readonly iGrid m_oGrid;
				private readonly DirtyCellCollection m_oDirtyCells = new DirtyCellCollection();

				public DeleteService(iGrid grid)
				{
					m_oGrid = grid;
				}

				/// <summary>
				/// Clears every selected non-null cell that iGridHelper.IsCellUnlocked accepts.
				/// Cleared cells are recorded as dirty, and because their text is empty, saving
				/// turns them into deletes. Values are set directly, so no highlight is updated.
				/// </summary>
				public IOperationResult Action()
				{
					foreach(var cell in m_oGrid.SelectedCells.Cast<iGCell>().Where(cell => cell.Value != null).Where(iGridHelper.IsCellUnlocked))
					{
						cell.Value = string.Empty;
						m_oDirtyCells.Add(new DirtyCell(cell.RowIndex, cell.ColIndex));
					}
					return new EditOperationResult
					       {
						       DirtyCellCollection = m_oDirtyCells,
						       Message = string.Empty,
						       Success = true
					       };
				}
			}
		}
		#endregion

	}
}
