/*
 * Shows a rule collection as a tree of rows with grid columns, and turns mouse, keyboard and
 * context-menu actions into calls on that collection and on the host's delegates. Setting
 * RuleCollectionSource builds the columns from the collection's names and sizes, binds ItemsSource
 * to its grouped rules and points the private move, menu-check and group delegates at the
 * collection's own methods. Before changing data, each action checks that the affected nodes are
 * up to date, takes order locks on the affected groups and then detail locks on the rules, and
 * releases them afterwards. Initialize must be called with the app object before any action
 * reaches DataAccess, LockHelper or ChangeControl. Drag state is kept in private attached
 * properties between mouse-down, mouse-move, drop and mouse-up.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Markup;
using System.Windows.Documents;
using System.Windows.Input;
using System.IO;
using System.Xml;
using System.Windows.Threading;

namespace WeltaRiaEditor.RuleBuilder.UI {
	public class RuleView : TreeView {
		/// <summary>
		/// Handlers write this value into the ID of the args they receive to report that no rule
		/// was created; the copy and insert paths skip their follow-up steps when they see it.
		/// </summary>
		public const int NONVALID_ID = -2;
		/// <summary>
		/// Holds the GridViewColumnCollection built in OnRuleCollectionSourceChanged;
		/// RuleView_SizeChanged resizes its columns and GetColumnCollection reads it.
		/// </summary>
		public static DependencyProperty GVRPProperty = DependencyProperty.RegisterAttached(
			"GVRP", typeof(GridViewColumnCollection), typeof(RuleView));
		/// <summary>
		/// The node that was under the pointer at left-button down. Drop only acts while it is set,
		/// and mouse-up clears it.
		/// </summary>
		private static DependencyProperty DraggingElementProperty = DependencyProperty.RegisterAttached(
			"DraggingElement", typeof(ARuleNode), typeof(RuleView),
			new FrameworkPropertyMetadata(null));
		/// <summary>
		/// True from a press on a node until a drag starts; PreviewMouseMove starts a drag only
		/// while it is true, and DragStarted clears it so one press starts at most one drag.
		/// </summary>
		private static DependencyProperty IsDownProperty = DependencyProperty.RegisterAttached(
			"IsDown", typeof(bool), typeof(RuleView), new FrameworkPropertyMetadata(false));
		/// <summary>
		/// Press position, compared with the current position against the system minimum drag
		/// distances.
		/// </summary>
		private static DependencyProperty StartPointProperty = DependencyProperty.RegisterAttached(
			"StartPoint", typeof(Point), typeof(RuleView), new FrameworkPropertyMetadata(new Point()));
		/// <summary>
		/// Set on each context menu item so its click handler gets the ContextMenuCheckArgs that
		/// was built when the menu opened.
		/// </summary>
		public static DependencyProperty ConetextMenuArgsProperty = DependencyProperty.RegisterAttached(
			"ConetextMenuArgs", typeof(ContextMenuCheckArgs), typeof(MenuItem), new FrameworkPropertyMetadata(null));
		/// <summary>
		/// When true, Delete and Backspace do nothing, mouse-down records no drag, most editing
		/// menu items are disabled, and EditRuleArgs carries the flag to the editor.
		/// </summary>
		public static DependencyProperty ReadOnlyProperty = DependencyProperty.RegisterAttached(
			"ReadOnly", typeof(bool), typeof(RuleView));
		/// <summary>
		/// Changing this value runs OnRuleCollectionSourceChanged, which rebuilds the columns and
		/// rewires the collection's handlers.
		/// </summary>
		public static readonly DependencyProperty RuleCollectionSourceProperty = DependencyProperty.RegisterAttached(
			"RuleCollectionSource", typeof(ARuleCollection), typeof(RuleView),
			new FrameworkPropertyMetadata(null, OnRuleCollectionSourceChanged));

		/// <summary>
		/// Once true, RuleView_SizeChanged stops applying computed widths. It becomes true when any
		/// column's actual width no longer matches the width computed for the previous size, and
		/// nothing in this class sets it back to false after the constructor.
		/// </summary>
		private bool m_bColumnWidthsSet;
		/// <summary>
		/// These four are assigned to the collection's methods when the source is set and cleared
		/// when it is replaced; they are invoked with Invoke, so a source must be set before a
		/// move, copy, delete or menu action.
		/// </summary>
		private ItemsMovedHandler ItemsMoved;
		private ContextMenuCheckHandler ContextMenuCheck;
		private NewGroupHandler NewGroup;
		private DeleteGroupHandler DeleteGroup;
		/// <summary>
		/// Host-supplied handlers. They are invoked without a null check, so the host must assign
		/// each one before the action that uses it.
		/// </summary>
		public EditRuleHandler EditRule;
		public DeleteRuleHandler DeleteRule;
		public DeleteRuleHandler AfterDeleteRule;
		public NewRuleHandler NewRule;
		public CopyRuleHandler CopyRule;

		/// <summary>
		/// AfterCopyRule and EditNewGroup are called without null checks; GetSecondaryTargetInfo
		/// and AfterImportRules are checked first, and the History menu entry is only offered when
		/// ViewHistory is set.
		/// </summary>
		public Action<AfterCopyArgs> AfterCopyRule;
		public Func<NewGroupArgs, bool> EditNewGroup;
		public Func<KeyValuePair<int, string>> GetSecondaryTargetInfo;
		public Action AfterImportRules;
		public Action<int> ViewHistory;

		/// <summary>
		/// The drop-position marker; at most one is attached at a time, because
		/// RuleView_PreviewDragOver detaches the old one before creating another.
		/// </summary>
		private InsertionAdorner insertionAdorner;
		/// <summary>
		/// RVI and IsInTop remember the item and half last used for the marker, so the adorner is
		/// rebuilt only when either changes.
		/// </summary>
		private RuleViewItem m_oRVI;
		private bool m_bIsInTop;
		/// <summary>
		/// Anchor for Shift range selection; Ctrl clicks move it, Shift clicks leave it in place.
		/// </summary>
		private ARuleNode m_oLastSelectedRule;
		/// <summary>
		/// Set by a plain click selection; on mouse-up without a drop it makes the selection
		/// collapse to the pressed node.
		/// </summary>
		private bool m_bValidateDragSelection;
		/// <summary>
		/// Set by Drop so that the mouse-up that ends the drag does not reset the selection the
		/// move just used.
		/// </summary>
		private bool m_bRulesMoved;
		private GridViewRowPresenter oGVRP = new GridViewRowPresenter();

		private delegate void ContextMenuCheckHandler(object sender, ContextMenuCheckArgs e);
		public delegate void CopyRuleHandler(object sender, CopyRuleArgs e);
		private delegate void DeleteGroupHandler(object sender, DeleteGroupArgs e);
		public delegate void DeleteRuleHandler(object sender, DeleteRuleArgs e);
		public delegate void EditRuleHandler(object sender, EditRuleArgs e);
		private delegate void ItemsMovedHandler(object sender, ItemsMovedArgs e);
		private delegate void NewGroupHandler(object sender, NewGroupArgs e);
		public delegate void NewRuleHandler(object sender, NewRuleArgs e);

		private RuleViewItem RVI {
			get { return m_oRVI; }
			set { m_oRVI = value; }
		}

		private bool IsInTop {
			get { return m_bIsInTop; }
			set { m_bIsInTop = value; }
		}

		private ARuleNode LastSelectedRule {
			get { return m_oLastSelectedRule; }
			set { m_oLastSelectedRule = value; }
		}

		public bool ValidateDragSelection {
			get { return m_bValidateDragSelection; }
			set { m_bValidateDragSelection = value; }
		}

		private bool RulesMoved {
			get { return m_bRulesMoved; }
			set { m_bRulesMoved = value; }
		}

		public bool ReadOnly {
			get { return (bool)GetValue(RuleView.ReadOnlyProperty); }
			set { SetValue(RuleView.ReadOnlyProperty, value); }
		}

		/// <summary>
		/// Adds the Import and Export submenus to the context menus.
		/// </summary>
		public bool AllowImportExport { get; set; }

		/// <summary>
		/// Passed to every lock and to every next-order query, so it must match the list the
		/// collection shows.
		/// </summary>
		public int RuleListID { get; set; }

		private EditorAppObject _appObject;

		private bool m_bDisableDragAndDrop;
		/// <summary>
		/// Also sets AllowDrop to the opposite value. When true, dragging a pressed node shows the
		/// No cursor and PopUpToolTip instead of starting a drag.
		/// </summary>
		public bool DisableDragAndDrop {
			get { return m_bDisableDragAndDrop; }
			set {
				m_bDisableDragAndDrop = value;
				AllowDrop = !m_bDisableDragAndDrop;
			}
		}

		/// <summary>
		/// Shown next to the pointer while the user drags with drag and drop disabled.
		/// </summary>
		public static readonly DependencyProperty PopUpToolTipProperty = DependencyProperty.Register("PopUpToolTip", typeof(Popup), typeof(RuleView), null);
		public Popup PopUpToolTip {
			get { return GetValue(PopUpToolTipProperty) as Popup; }
			set { SetValue(PopUpToolTipProperty, value); }
		}

		/// <summary>
		/// Points the default style keys of RuleView and GridViewColumn at their own types, so the
		/// theme styles for these types are the ones applied.
		/// </summary>
		static RuleView() {
			DefaultStyleKeyProperty.OverrideMetadata(typeof(RuleView),
				new FrameworkPropertyMetadata(typeof(RuleView)));
			DefaultStyleKeyProperty.OverrideMetadata(typeof(GridViewColumn),
				new FrameworkPropertyMetadata(typeof(GridViewColumn)));
		}

		/// <summary>
		/// Hooks every mouse, drag, key and selection handler once per instance; the empty
		/// ContextMenu is replaced by RuleView_ContextMenuOpening each time a menu opens.
		/// </summary>
		public RuleView() {
			this.SizeChanged += new System.Windows.SizeChangedEventHandler(RuleView_SizeChanged);
			
			this.PreviewMouseLeftButtonDown += new MouseButtonEventHandler(RuleView_PreviewMouseLeftButtonDown);
			this.PreviewMouseMove += new MouseEventHandler(RuleView_PreviewMouseMove);
			this.PreviewMouseLeftButtonUp += new MouseButtonEventHandler(RuleView_PreviewMouseLeftButtonUp);
			this.PreviewDragEnter += new DragEventHandler(RuleView_PreviewDragEnter);
			this.PreviewDragLeave += new DragEventHandler(RuleView_PreviewDragLeave);
			this.MouseLeave += new MouseEventHandler(RuleView_MouseLeave);
			this.Drop += new DragEventHandler(RuleView_Drop);
			this.MouseMove += new MouseEventHandler(RuleView_MouseMove);
			this.PreviewDragOver += new DragEventHandler(RuleView_PreviewDragOver);
			this.ContextMenuOpening += new ContextMenuEventHandler(RuleView_ContextMenuOpening);
			this.KeyDown += new KeyEventHandler(RuleView_KeyDown);
			this.MouseDoubleClick +=new MouseButtonEventHandler(RuleView_MouseDoubleClick);

			this.ContextMenu = new ContextMenu();
            SelectedItemChanged += new RoutedPropertyChangedEventHandler<Object>(RuleView_SelectedItemChanged);
			m_bColumnWidthsSet = false;
		}

		/// <summary>
		/// Only clears the press state when drag and drop is disabled; with it enabled the state is
		/// kept so a press that leaves the view can still end normally at mouse-up.
		/// </summary>
		private void RuleView_MouseLeave(object sender, MouseEventArgs e) {
			if (DisableDragAndDrop) {
				RuleView box = (RuleView)sender;
				box.ClearValue(IsDownProperty);
				box.ClearValue(DraggingElementProperty);
				box.ClearValue(StartPointProperty);
			}
			
		}

		public void Initialize(EditorAppObject appObject) {
			_appObject = appObject;
		}

		/// <summary>
		/// Maintains multi-selection on top of the TreeView's single selection. Ctrl adds
		/// individually, Shift selects a range between the anchor and the clicked node, and a plain
		/// click makes the clicked node the single selection.
		/// </summary>
		private void RuleView_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e) {
			ARuleNode clickedRule = this.SelectedItem as ARuleNode;

			if (clickedRule != null) {
				if (Keyboard.IsKeyDown(Key.LeftCtrl) ||
					Keyboard.IsKeyDown(Key.RightCtrl)) {
					// The previous anchor is passed through the same call when it is not yet
					// multi-selected, so it joins the individual selection too; the method returns
					// early and leaves ValidateDragSelection unchanged.
					clickedRule.MultiSelect(SelectionTypes.MultiIndividual, false);

					if (this.LastSelectedRule != null && !this.LastSelectedRule.MultiSelected)
						this.LastSelectedRule.MultiSelect(SelectionTypes.MultiIndividual, false);

					this.LastSelectedRule = clickedRule;
					return;
				}

				//deal with mulitple selection
				else if (Keyboard.IsKeyDown(Key.LeftShift) ||
						 Keyboard.IsKeyDown(Key.RightShift)) {
					// Range selection by position in the flat list. Whichever of the anchor and
					// clicked node appears first becomes start, the other end. Example: anchor at
					// index 2, click at index 5, so nodes 2 to 5 get MultiRange and every other
					// node is cleared. If only one of them is found, the range is that one node.
					List<ARuleNode> buildList = GetRuleCollection(this).GetFlatList();
					int start = -1;
					int end = -1;

					int count = 0;
					foreach (ARuleNode ruleNode in buildList) {
						//clickedRule.ID refers to the entity ID, and entity IDs can be duplicated between rules and groups.
						if (ruleNode == clickedRule || ruleNode == LastSelectedRule) {
							if (start >= 0)
								end = count;
							else {
								start = count;
								end = count;
							}
						}

						count++;
					}


					if (start >= 0 && end >= 0) {
						int iterate = 0;
						foreach (ARuleNode node in buildList) {
							if (iterate >= start && iterate <= end)
								node.MultiSelect(SelectionTypes.MultiRange, true);
							else
								node.ClearMultiSelection();

							iterate++;
						}
					}
				}
				else {
					// If the clicked node is already multi-selected, the other selections are
					// kept, so pressing on one member of a group of selected nodes and dragging
					// moves the whole group; mouse-up collapses the selection later if no drag
					// happened.
					if (!clickedRule.MultiSelected) {
						//clear selection first
						List<ARuleNode> MAIN = new List<ARuleNode>(GetRuleCollection(this).GetRawGroupedRules());

						if (MAIN != null) {
							foreach (ARuleNode node in MAIN) {
								node.ClearMultiSelection();
							}
						}
					}

					clickedRule.MultiSelect(SelectionTypes.Single, true);
					LastSelectedRule = clickedRule;
					ValidateDragSelection = true; //This will be true only for Regualr rule/group selection by mouse click
				}
			}

		}

		/// <summary>
		/// Depth-first, pre-order search of the visual tree for the first GridViewRowPresenter that
		/// has exactly two columns; returns null when none is found.
		/// </summary>
		private GridViewRowPresenter FindGroupColumnRowPresenter(DependencyObject reference) {
			if (reference == null)
				return null;

			GridViewRowPresenter presenter = reference as GridViewRowPresenter;
			if (presenter != null && presenter.Columns != null && presenter.Columns.Count == 2)
				return presenter;


			int childCount = VisualTreeHelper.GetChildrenCount(reference);
			for (int i = 0; i < childCount; i++) {
				DependencyObject child = VisualTreeHelper.GetChild(reference, i);

				GridViewRowPresenter found = FindGroupColumnRowPresenter(child);
				if (found != null)
					return found;


			}

			return null;
		}

		/// <summary>
		/// Only reacts to width changes, and only until m_bColumnWidthsSet is true and while both
		/// the column collection and the rule collection are present.
		/// </summary>
		private void RuleView_SizeChanged(object sender, SizeChangedEventArgs e) {
			if (!e.WidthChanged)
				return;
			GridViewColumnCollection gvconCol = this.GetValue(GVRPProperty) as GridViewColumnCollection;
			ARuleCollection odAuditColl = GetRuleCollection(this);
			GridViewRowPresenter parentRowPresenter = FindGroupColumnRowPresenter(sender as DependencyObject);

			if (!m_bColumnWidthsSet && gvconCol != null && odAuditColl != null) {
				List<int> recommendedWidths = odAuditColl.ColumnSizes;

				//This should uncheck m_bColumnWidthsSet if there is any column has width other than recommended. 
				//This handles the case where the user has reordered columns
				if (!double.IsNaN(e.PreviousSize.Width)) {
					// Widths computed for the previous size are compared with each column's
					// rounded ActualWidth; a single mismatch means the columns were changed by
					// hand, and from then on the view leaves them alone.
					if (e.PreviousSize.Width != 0) {
						int[] colWidths = CalculateColumnWidths(e.PreviousSize.Width, recommendedWidths);

						for (int colIndx = 0; colIndx < gvconCol.Count; colIndx++)
						{
							if (!double.IsNaN(gvconCol[colIndx].ActualWidth)) {
								int colWidth = Convert.ToInt32(gvconCol[colIndx].ActualWidth);
								if (colWidths[colIndx] != colWidth) {
									m_bColumnWidthsSet = true;
									break;
								}
							}
						}
					}
				}
				if (!m_bColumnWidthsSet) {
					// Writes the widths for the new size. The two-column presenter's second column
					// gets the fourth computed width, so this path expects at least four
					// recommended widths whenever that presenter exists.
					int[] colWidths = CalculateColumnWidths(e.NewSize.Width, recommendedWidths);
					for (int colIndx = 0; colIndx < colWidths.Length; colIndx++)
						gvconCol[colIndx].Width = colWidths[colIndx];

					if (parentRowPresenter != null) {

						if (colWidths == null)
							colWidths = CalculateColumnWidths(e.NewSize.Width, recommendedWidths);

						parentRowPresenter.Columns[1].Width = colWidths[3];
					}
				}
			}
		}

		/// <summary>
		/// Fixed widths are kept, and the space left after subtracting 140 and all fixed widths
		/// from the view width is split evenly among the -1 entries; a NaN width uses 340 as the
		/// space. Example: width 800 and recommended [100, -1, 60, -1] give 660 - 160 = 500, so the
		/// result is [100, 250, 60, 250]. When nothing is left, each -1 column gets 50.
		/// </summary>
		private int[] CalculateColumnWidths(double ruleViewWidth, List<int> recommendedWidths) {
			int TempWidth = 0;
			if (double.IsNaN(ruleViewWidth))
				TempWidth = 340;
			else
				TempWidth = ((int)ruleViewWidth - 140);

			int dynamicWidthCount = 0;

			foreach (int colWidth in recommendedWidths) {
				if (colWidth == -1)
					dynamicWidthCount++;
				else
					TempWidth -= colWidth;
			}

			if (dynamicWidthCount > 0 && TempWidth <= 0)
				TempWidth = 50 * dynamicWidthCount;

			int[] colWidths = new int[recommendedWidths.Count];
			for (int count = 0; count < recommendedWidths.Count; count++) {
				if (recommendedWidths[count] >= 0)
					colWidths[count] = recommendedWidths[count];
				else
					colWidths[count] = TempWidth / dynamicWidthCount;
			}

			return colWidths;
		}

		/// <summary>
		/// Delete and Backspace delete the selection unless ReadOnly. Return opens the TreeView's
		/// selected node in the editor and then scrolls the first selected node back into view.
		/// </summary>
		private void RuleView_KeyDown(object sender, KeyEventArgs e) {
			if (e.Key == Key.Delete || e.Key == Key.Back) {
				if (!ReadOnly)
					DeleteSelectedRules();
				return;
			}

			if (e.Key == Key.Return) {
				ARuleNode selectedRule = this.SelectedItem as ARuleNode;
				if (selectedRule != null) {
					EditRuleArgs editArgs = new EditRuleArgs();
					editArgs.RuleID = selectedRule.ID;
					editArgs.ReadOnly = ReadOnly;
					EditRule.Invoke(this, editArgs);
				}

				ScrollFirstSelectedItemIntoView();
			}
		}

		/// <summary>
		/// Deletes every selected node, including nodes inside selected groups, after a stale
		/// check, a confirmation, an order lock on the affected groups and a detail lock on all
		/// selected IDs. If the detail lock fails, the order lock is released before returning.
		/// </summary>
		private void DeleteSelectedRules() {
			List<ARuleNode> selectedRules = GetSelectedRules(true);
			if (selectedRules.Count == 0)
				return;

			ARuleNode firstRule = selectedRules[0];
			Stack<ARuleNode> groupsToDelete = new Stack<ARuleNode>();
			DeleteRuleArgs deleteArgs = new DeleteRuleArgs();
			List<int> ruleIDs = new List<int>();
			List<int> affectedGroupIDs = new List<int>();
			bool upToDate = true;

			foreach (ARuleNode node in selectedRules) {
				int parentID;
				// A selected group's own ID goes into the order lock because its children move up
				// when it is deleted; its parent group is added only when the group is the only
				// node selected. A ParentGroupID of -1 is locked as group 0.
				if (node.IsGroup) {
					groupsToDelete.Push(node);
					deleteArgs.DeletedGroupIDs.Add(node.ID);
					parentID = node.ID;
					if (selectedRules.Count == 1)
						affectedGroupIDs.Add(node.ParentGroupID == -1 ? 0 : node.ParentGroupID);
				} else {
					deleteArgs.RuleIDs.Add(node.ID);
					parentID = node.ParentGroupID == -1 ? 0 : node.ParentGroupID;
				}

				if (!affectedGroupIDs.Contains(parentID))
					affectedGroupIDs.Add(parentID);
				ruleIDs.Add(node.ID);

				// Stops at the first node that no longer matches the database, and the whole
				// deletion is abandoned with a message.
				upToDate &= this._appObject.DataAccess.CheckRuleUpToDate(node.ID, node.Order, node.ParentGroupID);
				if (!upToDate) break;
			}

			if (!upToDate) {
				MessageBox.Show(Strings.RuleOutOfDateMsg, Strings.RuleBuilderTitle);
				return;
			}

			// The prompt depends on the mix: groups only, rules only, or both.
			string confirmText;
			if (deleteArgs.RuleIDs.Count == 0)
				confirmText = Strings.DeleteGroupAndMoveChildrenUp;
			else if (groupsToDelete.Count == 0)
				confirmText = Strings.DeleteSelectedRules;
			else
				confirmText = Strings.DeleteSelectedRulesAndGroups;

			if (System.Windows.Forms.MessageBox.Show(confirmText, Strings.DeleteConfirmation,
				System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes) {
				Lock detailsLock = LockHelper.CreateDetailLockForRules(_appObject.UserID, _appObject.UserName, RuleListID, ruleIDs);
				Lock ordLock = LockHelper.CreateOrderLockForGroups(_appObject.UserID, _appObject.UserName, RuleListID, affectedGroupIDs);
				if (!ordLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetOrderLocksForParentGroups))
					return;
				if (!detailsLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetDetailsLocksForRules)) {
					ordLock.ProcessUnLock(_appObject.DataAccess);
					return;
				}

				// One DeleteRule call carries all rule IDs and group IDs. Group deletions follow,
				// popped in the reverse of their order in the selection list, and each except the
				// last sets SkipReload so only the final call reloads.
				deleteArgs.SkipReload = groupsToDelete.Count != 0;
				DeleteRule.Invoke(this, deleteArgs);

				while (groupsToDelete.Count != 0) {
					ARuleNode group = groupsToDelete.Pop();
					DeleteGroupArgs deleteGroupArgs = new DeleteGroupArgs();
					deleteGroupArgs.GroupID = group.ID;
					deleteGroupArgs.ParentGroupID = group.ParentGroupID;
					deleteGroupArgs.SkipReload = groupsToDelete.Count != 0;
					DeleteGroup.Invoke(this, deleteGroupArgs);
				}

				AfterDeleteRule.Invoke(this, deleteArgs);

				// After deleting, the view scrolls to the node after the first deleted node's
				// order, or the one before it when there is no next node.
				if (firstRule != null) {
					ARuleCollection ruleCollection = GetRuleCollection(this);
					ARuleNode nextRule = ruleCollection.GetNextRuleByOrder(firstRule.Order);
					if (nextRule == null)
						nextRule = ruleCollection.GetPreviousRuleByOrder(firstRule.Order);
					if (nextRule != null)
						ScrollIntoView(nextRule.ID, false);
				}

				if (ordLock != null)
					ordLock.ProcessUnLock(_appObject.DataAccess);
				if (detailsLock != null)
					detailsLock.ProcessUnLock(_appObject.DataAccess);
			}
		}

		/// <summary>
		/// Opens the editor only when the double-click landed inside an item panel, not on empty
		/// scroll space, and only for a node without children, so double-clicking a group is left
		/// to the TreeView.
		/// </summary>
		private void RuleView_MouseDoubleClick(object sender, MouseButtonEventArgs e) {
			bool clickedOnItem = false;
			for (DependencyObject reference = e.OriginalSource as DependencyObject; reference != null; reference = VisualTreeHelper.GetParent(reference)) {
				if (reference is MyVirtualizingStackPanel) {
					clickedOnItem = true;
					break;
				}
			}

			ARuleNode selectedRule = this.SelectedItem as ARuleNode;
			if (clickedOnItem && selectedRule != null && selectedRule.ChildRules.Count == 0) {
				// Clearing IsDown keeps the second press of the double-click from starting a drag.
				this.SetValue(IsDownProperty, false);
				EditRuleArgs editArgs = new EditRuleArgs();
				editArgs.RuleID = selectedRule.ID;
				editArgs.ReadOnly = ReadOnly;
				EditRule.Invoke(this, editArgs);
				e.Handled = true;

				ScrollFirstSelectedItemIntoView();
			}
		}
	
		/// <summary>
		/// While a drag continues, entering the top or bottom 40 pixels starts a timer that scrolls
		/// the view. An existing timer is not restarted, so speed keeps building while the pointer
		/// stays near an edge. A cancel or drop stops it.
		/// </summary>
		protected override void OnPreviewQueryContinueDrag(QueryContinueDragEventArgs args) {
			base.OnPreviewQueryContinueDrag(args);

			if (args.Action == DragAction.Cancel || args.Action == DragAction.Drop)
				CancelDrag();
			else if (args.Action == DragAction.Continue) {
				Point p = MouseUtilities.GetMousePosition(this);
				if (p.Y < RuleView.s_dragMargin || p.Y > this.RenderSize.Height - RuleView.s_dragMargin) {
					if (this._dragScrollTimer == null) {
						this._dragVelocity = RuleView.s_dragInitialVelocity;
						this._dragScrollTimer = new DispatcherTimer();
						this._dragScrollTimer.Tick += new EventHandler(TickDragScroll);
						this._dragScrollTimer.Interval = new TimeSpan(0, 0, 0, 0, (int)RuleView.s_dragInterval);
						this._dragScrollTimer.Start();
					}
				}
			}
		}

		/// <summary>
		/// Runs each tick. It scrolls while the pointer is still inside the view and within the
		/// margin of an edge, and otherwise stops the timer, so scrolling ends when the pointer
		/// leaves the margin or the view unloads.
		/// </summary>
		private void TickDragScroll(object sender, System.EventArgs e) {
			bool continueDrag = true;
			if (this.IsLoaded) {
				Rect bounds = new Rect(this.RenderSize);
				Point mousePosition = MouseUtilities.GetMousePosition(this);
				if (bounds.Contains(mousePosition)) {
					if (mousePosition.Y < RuleView.s_dragMargin) {
						this.DragScroll(DragDirection.Up);
						continueDrag = false;
					} else if (mousePosition.Y > this.RenderSize.Height - RuleView.s_dragMargin) {
						this.DragScroll(DragDirection.Down);
						continueDrag = false;
					}
				}
			}
			if (continueDrag)
				this.CancelDrag();
		}

		/// <summary>
		/// Unhooks and discards the timer; the next time the pointer enters an edge margin, a new
		/// timer starts from the initial velocity.
		/// </summary>
		private void CancelDrag() {
			if (this._dragScrollTimer != null) {
				this._dragScrollTimer.Tick -= new EventHandler(TickDragScroll);
				this._dragScrollTimer.Stop();
				this._dragScrollTimer = null;
			}
		}

		#region Drag Scrolling

		private enum DragDirection {
			Down,
			Up
		}

		/// <summary>
		/// Per tick the offset moves by velocity times interval, and velocity grows by acceleration
		/// times interval up to the maximum. Example: the first tick moves 0.05 × 10 = 0.5 pixels,
		/// each tick adds 0.005, and after 390 ticks the speed is capped at 20 pixels per tick.
		/// </summary>
		private static readonly double s_dragInterval = 10; // millis
		private static readonly double s_dragAcceleration = 0.0005;
		private static readonly double s_dragMaxVelocity = 2;
		private static readonly double s_dragInitialVelocity = 0.05;
		private static double s_dragMargin = 40;

		private DispatcherTimer _dragScrollTimer;
		private double _dragVelocity;

		/// <summary>
		/// Needs a template part named svMainView; if the template has none, nothing scrolls.
		/// Scrolling up is clamped at offset 0.
		/// </summary>
		private void DragScroll(DragDirection direction) {
			object o = this.Template.FindName("svMainView", this);
			if (o != null) {
				ScrollViewer scrollViewer = o as ScrollViewer;
				bool isUpDirection = direction == DragDirection.Up;
				double newOffset = Math.Max(0, scrollViewer.VerticalOffset + (isUpDirection ? -(this._dragVelocity * s_dragInterval) : this._dragVelocity * s_dragInterval));
				scrollViewer.ScrollToVerticalOffset(newOffset);
				this._dragVelocity = Math.Min(s_dragMaxVelocity, this._dragVelocity + (s_dragAcceleration * s_dragInterval));
			}
		}

		#endregion

		/// <summary>
		/// Picks the innermost RuleViewItem under the pointer and whether the pointer is in its
		/// upper half. Example: item top at 100, height 30, pointer at 118, so 18 × 2 = 36 &gt; 30
		/// and the marker goes below the item. Over no item, the previous marker and IsInTop stay
		/// in place, and Drop still uses that IsInTop.
		/// </summary>
		private void RuleView_PreviewDragOver(object sender, DragEventArgs e) {
			if (DisableDragAndDrop)
				return;

			e.Effects = DragDropEffects.Move;
			RuleView box = (RuleView)sender;


			RuleViewItem item = GetLowestRuleViewItemFromPoint(box, e.GetPosition(box));

			if (item != null) {
				Point point = item.TransformToAncestor(box).Transform(new Point(0, 0));
				bool isInTop = true;
				isInTop = true;
				if ((e.GetPosition(box).Y - point.Y) * 2 > item.ActualHeight)
					isInTop = false;

				if (RVI != item || IsInTop != isInTop) {
					if (insertionAdorner != null) {
						insertionAdorner.Detach();
						insertionAdorner = null;
					}

					AdornerLayer adornerLayer = AdornerLayer.GetAdornerLayer(item);
					insertionAdorner = new InsertionAdorner(isInTop, item, adornerLayer);

					RVI = item;
					IsInTop = isInTop;
				}
			}

			e.Handled = true;
		}

		/// <summary>
		/// Drag-leave also fires when the pointer moves between child elements, so the marker is
		/// removed only when the pointer is really outside the view's bounds.
		/// </summary>
		private void RuleView_PreviewDragLeave(object sender, DragEventArgs e) {
			if (!new Rect(RenderSize).Contains(e.GetPosition(this)))
				RemoveInsertionAdorner();
		}

		/// <summary>
		/// Clearing RVI makes the next drag-over rebuild the marker even over the same item;
		/// IsInTop is left as it was.
		/// </summary>
		private void RemoveInsertionAdorner() {
			if (insertionAdorner != null) {
				insertionAdorner.Detach();
				insertionAdorner = null;
			}
			RVI = null;
		}

		private void RuleView_PreviewDragEnter(object sender, DragEventArgs e) {
		}

		#region Dependency Property Stuff
		/// <summary>
		/// Unhooks the previous source's handlers and builds the columns and handlers for the new
		/// ARuleCollection. The unhook block runs on the view itself whenever an old source was
		/// set.
		/// </summary>
		private static void OnRuleCollectionSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			RuleView ruleCollection = (e.OldValue != null ? d as RuleView : null);
			if (ruleCollection != null) {
				ruleCollection.ClearValue(GVRPProperty);
				ruleCollection.ItemsSource = null;
				ruleCollection.ItemsMoved = null;
				ruleCollection.ContextMenuCheck = null;
				ruleCollection.NewGroup = null;
				ruleCollection.DeleteGroup = null;
			}

			RuleView listBox = d as RuleView;
			if (e.NewValue != null) {
				ARuleCollection odAuditColl = e.NewValue as ARuleCollection;

				GridViewColumnCollection gvcol = new GridViewColumnCollection();

				// Leftover space comes from the Width property, not the rendered width, so an
				// unset width uses 340; 140 and every non -1 size are subtracted, and when the
				// result is negative each dynamic column gets 10.
				int dynamicWidthCount = 0;
				int TempWidth = 0;
				if (listBox.Width.Equals(Double.NaN))
					TempWidth = 340;
				else
					TempWidth = ((int)listBox.Width - 140);

				foreach (int colWidth in odAuditColl.ColumnSizes) {
					if (colWidth == -1)
						dynamicWidthCount++;
					else
						TempWidth -= colWidth;
				}

				if (TempWidth < 0)
					TempWidth = 10 * dynamicWidthCount;

				for (int i = 0; i < odAuditColl.Columns.Count; i++) {
					string name = odAuditColl.Columns[i];
					GridViewColumn gvc = new GridViewColumn();
					var p = gvc.GetValue(GridViewColumn.CellTemplateProperty);
					gvc.Header = name;
					// Sizes above zero are used as given; any other column gets an even share of
					// the leftover space.
					if (odAuditColl.ColumnSizes[i] > 0)
						gvc.Width = odAuditColl.ColumnSizes[i];
					else
						gvc.Width = (TempWidth / dynamicWidthCount);
					// Each column's cell template is parsed from XAML text that binds a wrapping
					// TextBlock to Values[i] of the row's item, so column i shows element i of
					// each node's Values.
					gvc.CellTemplate = (DataTemplate)XamlReader.Load(new XmlTextReader(new StringReader(
																	"<DataTemplate xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\">" +
																	"<TextBlock TextWrapping=\"Wrap\" Text=\"{Binding Values[" + i.ToString() + "]}\"/>" +
															"</DataTemplate>")));

					gvcol.Add(gvc);
				}
				
				listBox.SetValue(GVRPProperty, gvcol);
				// From here on, moves, menu permission checks and group creation and deletion are
				// carried out by the collection's methods that these delegates point to.
				listBox.ItemsSource = odAuditColl.GroupedRules;
				listBox.ItemsMoved = new RuleView.ItemsMovedHandler(odAuditColl.RuleView_ItemsMoved);
				listBox.ContextMenuCheck = new RuleView.ContextMenuCheckHandler(odAuditColl.RuleView_ContextMenuCheck);
				listBox.NewGroup = new RuleView.NewGroupHandler(odAuditColl.Ruleview_NewGroup);
				listBox.DeleteGroup = new RuleView.DeleteGroupHandler(odAuditColl.Ruleview_DeleteGroup);
			}
		}

		public static GridViewColumnCollection GetColumnCollection(DependencyObject d) {
			return (GridViewColumnCollection)d.GetValue(GVRPProperty);
		}

		/// <summary>
		/// Returns null when no source is set; apart from RuleView_SizeChanged, callers in this
		/// class use the result without checking, so they expect a collection to be set.
		/// </summary>
		public static ARuleCollection GetRuleCollection(DependencyObject d) {
			return (ARuleCollection)d.GetValue(RuleCollectionSourceProperty);
		}

		public static void SetRuleCollection(DependencyObject d, ARuleCollection value) {
			d.SetValue(RuleCollectionSourceProperty, value);
		}

		public static void ClearRuleCollection(DependencyObject d) {
			d.ClearValue(RuleCollectionSourceProperty);
		}
		#endregion

		#region Context Menu

		/// <summary>
		/// Builds a new menu on every opening. On the main scroll viewer it offers Add New Rule
		/// and, optionally, Import. On a row it selects the row if needed, asks the collection
		/// which choices apply, and narrows them by the selection. Anywhere else it marks the event
		/// handled, so no menu opens.
		/// </summary>
		private void RuleView_ContextMenuOpening(object sender, ContextMenuEventArgs e) {
			DependencyObject reference = (DependencyObject)e.OriginalSource;

			//this event may be called in three places - the rule view scrollviewer,
			//the grid view row presenter, and the textblock in the main ruleview in the xaml.
			if (reference.Equals(Template.FindName("svMainView", this))) {
				ContextMenu cm = new ContextMenu();
				cm.StaysOpen = true;
				MenuItem mi = new MenuItem();
				mi.Header = Strings.AddNewRule;
				mi.Click += new RoutedEventHandler(oMI_AddNewRule_Click);
				mi.IsEnabled = !ReadOnly;
				cm.Items.Add(mi);

				if (AllowImportExport)
					cm.Items.Add(CreateImportMenu(false, false, false, null));

				((FrameworkElement)e.Source).ContextMenu = cm;
				return;
			}

			while (!(reference is GridViewRowPresenter) && reference != null)
				reference = VisualTreeHelper.GetParent(reference);

			if (reference == null) {
				e.Handled = true;
				return;
			}

			object source = ((GridViewRowPresenter)reference).Content;
			bool shouldShow = false;

			if (source is ARuleNode) {
				// A right-click on an unselected row selects it first, so the menu acts on the
				// clicked row rather than on an earlier selection.
				if (!((ARuleNode)source).IsSelected &
					!((ARuleNode)source).MultiSelected)
					GetRuleCollection(this).SelectItem(((ARuleNode)source).ID, ((ARuleNode)source).IsGroup);

				// The args hold only the clicked node, while several handlers read the full
				// selection through GetSelectedRules; Edit, Insert, View and History act on the
				// clicked node alone.
				ContextMenuCheckArgs cmca = new ContextMenuCheckArgs();
				cmca.SelectedRules.Add(source as ARuleNode);

				if (ContextMenuCheck != null) {
					ContextMenuCheck.Invoke(this, cmca);

					ContextMenu cm = new ContextMenu();
					cm.StaysOpen = true;

					List<ARuleNode> selected = GetSelectedRules(false);
					bool groupSelected = false;
					foreach (ARuleNode curRule in selected) {
						if (curRule.IsGroup) {
							groupSelected = true;
							break;
						}
					}

					// A single selected group keeps only Delete, Edit and Copy; several selected
					// nodes keep only Delete, Copy and Move Into New Group. In both cases Insert
					// and View are dropped.
					if (selected.Count > 1 | groupSelected) {
						//can only copy/delete rules if multiple selected, can't edit
						if (groupSelected && selected.Count == 1) {
							ContextMenuChoices allowedChoices = ContextMenuChoices.None;

							if ((cmca.AllowedChoices & ContextMenuChoices.Delete) == ContextMenuChoices.Delete)
								allowedChoices |= ContextMenuChoices.Delete;
							if ((cmca.AllowedChoices & ContextMenuChoices.Edit) == ContextMenuChoices.Edit)
								allowedChoices |= ContextMenuChoices.Edit;
							if ((cmca.AllowedChoices & ContextMenuChoices.Copy) == ContextMenuChoices.Copy)
								allowedChoices |= ContextMenuChoices.Copy;

							cmca.AllowedChoices = allowedChoices;
						}
						else {
							ContextMenuChoices allowedChoices = ContextMenuChoices.None;
							if ((cmca.AllowedChoices & ContextMenuChoices.Delete) == ContextMenuChoices.Delete)
								allowedChoices |= ContextMenuChoices.Delete;
							if ((cmca.AllowedChoices & ContextMenuChoices.Copy) == ContextMenuChoices.Copy)
								allowedChoices |= ContextMenuChoices.Copy;
							if ((cmca.AllowedChoices & ContextMenuChoices.MoveIntoNewGroup) == ContextMenuChoices.MoveIntoNewGroup)
								allowedChoices |= ContextMenuChoices.MoveIntoNewGroup;
							cmca.AllowedChoices = allowedChoices;
						}
					}

					if (selected.Count > 0)
						cmca.AllowedChoices |= ContextMenuChoices.CopyDescriptionToClipboard;

					// History is offered only for a single selection when ViewHistory is set and
					// the user's ValidateSecurity check for the named key returns false.
					if (selected.Count == 1 && ViewHistory != null && !_appObject.User.ValidateSecurity("HideUntranslatedFormsInParadigmEditor"))
						cmca.AllowedChoices |= ContextMenuChoices.History;

					if ((cmca.AllowedChoices & ContextMenuChoices.Copy) == ContextMenuChoices.Copy) {
						MenuItem copyItem = new MenuItem();
						copyItem.Header = Strings.Copy;
						copyItem.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						copyItem.Click += new RoutedEventHandler(oMI_Copy_Click);
						copyItem.IsEnabled = !ReadOnly;
						cm.Items.Add(copyItem);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.Delete) == ContextMenuChoices.Delete) {
						MenuItem deleteItem = new MenuItem();
						deleteItem.Header = Strings.Delete;
						deleteItem.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						deleteItem.Click += new RoutedEventHandler(oMI_Delete_Click);
						deleteItem.IsEnabled = !ReadOnly;
						cm.Items.Add(deleteItem);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.Edit) == ContextMenuChoices.Edit) {
						MenuItem editItem = new MenuItem();
						editItem.Header = Strings.Edit;
						editItem.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						editItem.Click += new RoutedEventHandler(oMI_Edit_Click);
						editItem.IsEnabled = !ReadOnly;
						cm.Items.Add(editItem);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.Insert) == ContextMenuChoices.Insert) {
						MenuItem insertItem = new MenuItem();
						insertItem.Header = Strings.Insert;
						insertItem.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						insertItem.Click += new RoutedEventHandler(oMI_Insert_Click);
						insertItem.IsEnabled = !ReadOnly;
						cm.Items.Add(insertItem);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.MoveIntoNewGroup) == ContextMenuChoices.MoveIntoNewGroup) {
						MenuItem moveItem = new MenuItem();
						moveItem.Header = Strings.MoveIntoNewGroup;
						moveItem.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						moveItem.Click += new RoutedEventHandler(oMI_MoveIntoNewGroup_Click);
						moveItem.IsEnabled = !ReadOnly;
						cm.Items.Add(moveItem);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.OpenReadOnly) == ContextMenuChoices.OpenReadOnly) {
						MenuItem item = new MenuItem();
						item.Header = Strings.View;
						item.ToolTip = Strings.OpensInReadOnlyMode;
						item.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						item.Click += new RoutedEventHandler(oMI_ViewRule_Click);
						cm.Items.Add(item);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.CopyDescriptionToClipboard) == ContextMenuChoices.CopyDescriptionToClipboard) {
						MenuItem mi = new MenuItem();
						mi.Header = Strings.CopyDescriptionToClipboard;
						mi.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						mi.Click += new RoutedEventHandler(oMI_CopyDescriptionToClipboard_Click);
						cm.Items.Add(mi);
					}

					if ((cmca.AllowedChoices & ContextMenuChoices.History) == ContextMenuChoices.History) {
						MenuItem mi = new MenuItem();
						mi.Header = Strings.ViewHistoryMenuItem;
						mi.SetValue(RuleView.ConetextMenuArgsProperty, cmca);
						mi.Click += new RoutedEventHandler(oMI_ViewHistory_Click);
						cm.Items.Add(mi);
					}

					// Import and Export are offered only when Copy is allowed. Export has
					// clipboard and file entries that both export the current selection.
					if (AllowImportExport && (cmca.AllowedChoices & ContextMenuChoices.Copy) == ContextMenuChoices.Copy) {
						cm.Items.Add(CreateImportMenu(true, selected.Count == 1, groupSelected, cmca));

						MenuItem export = new MenuItem();
						export.Header = Strings.Export;
						cm.Items.Add(export);

						MenuItem miSubExp = export;

						export = new MenuItem();
						export.Header = Strings.ToClipboard;
						export.SetValue(ConetextMenuArgsProperty, cmca);
						export.Click += new RoutedEventHandler(oMI_ExportToClipboard_Click);
						miSubExp.Items.Add(export);

						export = new MenuItem();
						export.Header = Strings.ToFile;
						export.SetValue(ConetextMenuArgsProperty, cmca);
						export.Click += new RoutedEventHandler(oMI_ExportToFile_Click);
						miSubExp.Items.Add(export);
					}

					((FrameworkElement)e.Source).ContextMenu = cm;
					shouldShow = true;
				}

			}

			// Marking the event handled when no menu was built, including when ContextMenuCheck is
			// unset, keeps the placeholder menu from opening.
			if (!shouldShow)
				e.Handled = true;
		}

		/// <summary>
		/// Builds the Import root with two submenus, each holding a clipboard and a file entry.
		/// With a selection they are Insert New, enabled for a single selection, and Replace
		/// Selected, enabled for a single non-group selection. Without one they are Add New and
		/// Replace Multiple By ID, and cmca is null.
		/// </summary>
		private MenuItem CreateImportMenu(bool anySelection, bool singleSelection, bool groupSelected, ContextMenuCheckArgs cmca) {
			MenuItem import = new MenuItem();
			import.Header = Strings.Import;
			import.IsEnabled = !ReadOnly;

			MenuItem miSubImp = import;

			if (anySelection) {
				import = new MenuItem();
				import.Header = Strings.InsertNewRulesGroups;
				import.IsEnabled = !ReadOnly && singleSelection;
				miSubImp.Items.Add(import);

				MenuItem miSubImp2 = import;

				import = new MenuItem();
				import.Header = Strings.FromClipboard;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ImportNewFromClipboard_Click);
				miSubImp2.Items.Add(import);

				import = new MenuItem();
				import.Header = Strings.FromFile;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ImportNewFromFile_Click);
				miSubImp2.Items.Add(import);
			}

			if (!anySelection) {
				import = new MenuItem();
				import.Header = Strings.AddNewRulesGroups;
				import.IsEnabled = !ReadOnly;
				miSubImp.Items.Add(import);

				MenuItem miSubImp2 = import;

				import = new MenuItem();
				import.Header = Strings.FromClipboard;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ImportNewFromClipboard_Click);
				miSubImp2.Items.Add(import);

				import = new MenuItem();
				import.Header = Strings.FromFile;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ImportNewFromFile_Click);
				miSubImp2.Items.Add(import);
			}

			if (anySelection) {
				import = new MenuItem();
				import.Header = Strings.ReplaceSelectedRule;
				import.IsEnabled = !ReadOnly && singleSelection && !groupSelected;
				miSubImp.Items.Add(import);

				MenuItem miSubImp2 = import;

				import = new MenuItem();
				import.Header = Strings.FromClipboard;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ReplaceSingleFromClipboard_Click);
				miSubImp2.Items.Add(import);

				import = new MenuItem();
				import.Header = Strings.FromFile;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ReplaceSingleFromFile_Click);
				miSubImp2.Items.Add(import);
			}

			if (!anySelection) {
				import = new MenuItem();
				import.Header = Strings.ReplaceMultipleRulesById;
				import.IsEnabled = !ReadOnly;
				miSubImp.Items.Add(import);

				MenuItem miSubImp2 = import;

				import = new MenuItem();
				import.Header = Strings.FromClipboard;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ReplaceMultiFromClipboard_Click);
				import.IsEnabled = !ReadOnly;
				miSubImp2.Items.Add(import);

				import = new MenuItem();
				import.Header = Strings.FromFile;
				import.SetValue(ConetextMenuArgsProperty, cmca);
				import.Click += new RoutedEventHandler(oMI_ReplaceMultiFromFile_Click);
				import.IsEnabled = !ReadOnly;
				miSubImp2.Items.Add(import);
			}

			return miSubImp;
		}

		/// <summary>
		/// Copies the selection, with nested members of selected groups left out, into the clicked
		/// node's parent group, then places the copies right after the clicked node.
		/// </summary>
		private void oMI_Copy_Click(object sender, RoutedEventArgs e) {
			object o = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty);
			if (o is ContextMenuCheckArgs) {
				ContextMenuCheckArgs cmca = o as ContextMenuCheckArgs;
				ARuleCollection odAuditColl = GetRuleCollection(this);

				List<ARuleNode> selectedRules = GetSelectedRules(false);
				selectedRules.Reverse(); //to preserve order of selected rules and groups when the user performs Ctrl-C => Ctrl-V on the selection.
				List<int> ruleIDs = new List<int>();

				bool upToDate = true;
				foreach (ARuleNode node in selectedRules) {
					ruleIDs.Add(node.ID);
					upToDate &= this._appObject.DataAccess.CheckRuleUpToDate(node.ID, node.Order, node.ParentGroupID);
					if (!upToDate) break;
				}

				if (!upToDate) {
					MessageBox.Show(Strings.RuleOutOfDateMsg, Strings.RuleBuilderTitle);
					return;
				}

				// The lock maps a ParentGroupID of -1 to group 0, while the order query and the
				// copy args keep the raw ID.
				int newGroupParent = cmca.SelectedRules[0].ParentGroupID == -1 ? 0 : cmca.SelectedRules[0].ParentGroupID;
				Lock detailsLock = LockHelper.CreateDetailLockForRules(_appObject.UserID, _appObject.UserName, RuleListID, ruleIDs);
				Lock parentOrdLock = LockHelper.CreateOrderLockForSingleGroup(_appObject.UserID, _appObject.UserName, RuleListID, newGroupParent);
				if (!parentOrdLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetOrderLocksForDestinationGroup))
					return;
				if (!detailsLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetDetailsLocksForRules)) {
					parentOrdLock.ProcessUnLock(_appObject.DataAccess);
					return;
				}

				try {
					// Copies take consecutive orders starting at the group's next free order, one
					// per source. BypassEditing is set when more than one node is copied.
					int insertOrder = _appObject.DataAccess.GetNextAvailableRuleOrderForGroup(cmca.SelectedRules[0].ParentGroupID, RuleListID);

					ItemsMovedArgs imArgs = new ItemsMovedArgs();
					imArgs.DestinationGroupID = cmca.SelectedRules[0].ParentGroupID;
					imArgs.DestinationRule = new RVPKRule {
						ID = -1,
						RuleType = cmca.SelectedRules[0].RuleType,
						Order = cmca.SelectedRules[0].Order + 1
					};

					AfterCopyArgs copyArgs = new AfterCopyArgs();

					foreach (ARuleNode node in selectedRules) {
						CopyRuleArgs cra = new CopyRuleArgs();
						cra.DesiredOrder = insertOrder++;
						cra.SourceRuleID = node.ID;
						cra.BypassEditing = selectedRules.Count > 1;
						cra.DestinationGroup = cmca.SelectedRules[0].ParentGroupID;
						CopyRule.Invoke(this, cra);

						// Only copies that were created are moved, selected and recorded as source
						// ID to new ID. If a handler reports RuleListChange, the move target's
						// order becomes that copy's desired order instead of the clicked node's
						// order plus one.
						if (cra.ID != NONVALID_ID) {
							RVPKRule newRule = new RVPKRule { ID = cra.ID, RuleType = node.RuleType };
							if (cra.RuleListChange)
								imArgs.DestinationRule.Order = cra.DesiredOrder;

							if (cra.CreatedRule != null)
								newRule.RuleListID = cra.CreatedRule.RuleListID;

							imArgs.RulesMoving.Add(newRule);

							odAuditColl.SelectItem(cra.ID, false);

							copyArgs.SourceRulesToCopy.Add(cra.SourceRuleID, cra.ID);
						}
					}

					if (imArgs.RulesMoving.Count > 0)
						ItemsMoved.Invoke(this, imArgs);

					AfterCopyRule.Invoke(copyArgs);

					ScrollFirstSelectedItemIntoView();
				} finally {
					parentOrdLock.ProcessUnLock(_appObject.DataAccess);
					detailsLock.ProcessUnLock(_appObject.DataAccess);
				}
			}
		}

		/// <summary>
		/// Creates a rule in the clicked node's parent group under that group's order lock, then
		/// moves it to just after the clicked node and selects it. A top-level node locks group 0
		/// but asks for orders in group -1.
		/// </summary>
		private void oMI_Insert_Click(object sender, RoutedEventArgs e) {
			object o = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty);
			if (o is ContextMenuCheckArgs) {
				ContextMenuCheckArgs cmca = o as ContextMenuCheckArgs;
				NewRuleArgs newRuleArgs = new NewRuleArgs();

				ARuleNode parent = cmca.SelectedRules[0].NodeParent;
				int parentID = parent == null ? 0 : parent.ID;
				Lock parentOrdLock = LockHelper.CreateOrderLockForSingleGroup(_appObject.UserID, _appObject.UserName, RuleListID, parentID);

				try {
					if (!this._appObject.DataAccess.CheckRuleUpToDate(cmca.SelectedRules[0].ID, 
						cmca.SelectedRules[0].Order, cmca.SelectedRules[0].ParentGroupID)) {
						MessageBox.Show(Strings.RuleOutOfDateMsg, Strings.RuleBuilderTitle);
					}
					else if (parentOrdLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetOrderLockForParentGroup)) {

						int parentRuleID = parent == null ? -1 : parent.ID;
						ARuleCollection odAuditColl = GetRuleCollection(this);

						newRuleArgs.DesiredOrder = _appObject.DataAccess.GetNextAvailableRuleOrderForGroup(parentRuleID, RuleListID);
	
						newRuleArgs.ParentGroupID = parentRuleID;
						// The lock goes to the NewRule handler along with the args; this method
						// still releases it in the finally block.
						newRuleArgs.ParentOrderLock = parentOrdLock;
						NewRule.Invoke(this, newRuleArgs);

						if (newRuleArgs.ID != NONVALID_ID) {
							ItemsMovedArgs imArgs = new ItemsMovedArgs();
							imArgs.DestinationGroupID = cmca.SelectedRules[0].ParentGroupID;
							imArgs.RulesMoving.Add(new RVPKRule { ID = newRuleArgs.ID, RuleType = cmca.SelectedRules[0].RuleType });

							imArgs.DestinationRule = new RVPKRule {
								ID = -1,
								RuleType = cmca.SelectedRules[0].RuleType,
								Order = cmca.SelectedRules[0].Order + 1
							};

							ItemsMoved.Invoke(this, imArgs);
							odAuditColl.SelectItem(newRuleArgs.ID, false);
						}
						ScrollFirstSelectedItemIntoView();
					}
				} finally {
					parentOrdLock.ProcessUnLock(_appObject.DataAccess);
				}
			}
		}

		private void oMI_Delete_Click(object sender, RoutedEventArgs e) {
			DeleteSelectedRules();
		}

		/// <summary>
		/// Edits the clicked node only, even when several nodes are selected.
		/// </summary>
		private void oMI_Edit_Click(object sender, RoutedEventArgs e) {
			object o = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty);
			if (o is ContextMenuCheckArgs) {
				ContextMenuCheckArgs cmca = o as ContextMenuCheckArgs;
				EditRuleArgs editArgs = new EditRuleArgs();
				editArgs.RuleID = cmca.SelectedRules[0].ID;
				editArgs.ReadOnly = ReadOnly;
				EditRule.Invoke(this, editArgs);

				ScrollFirstSelectedItemIntoView();
			}
		}

		/// <summary>
		/// Creates a group at the clicked node's order in its parent, lets EditNewGroup confirm it,
		/// then moves the selection into the group at order 1. If EditNewGroup declines or the
		/// second lock fails, the new group is deleted instead.
		/// </summary>
		private void oMI_MoveIntoNewGroup_Click(object sender, RoutedEventArgs e) {
			object o = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty);
			if (o is ContextMenuCheckArgs) {
				ContextMenuCheckArgs cmca = o as ContextMenuCheckArgs;

				int parentGroup = cmca.SelectedRules[0].ParentGroupID;

				NewGroupArgs newGroupArgs = new NewGroupArgs();
				newGroupArgs.ParentGroupID = parentGroup;
				newGroupArgs.NewRuleOrder = cmca.SelectedRules[0].Order;

				if (!this._appObject.DataAccess.CheckRuleUpToDate(cmca.SelectedRules[0].ID, cmca.SelectedRules[0].Order,
					cmca.SelectedRules[0].ParentGroupID)) {
					MessageBox.Show(Strings.RuleOutOfDateMsg, Strings.RuleBuilderTitle);
					return;
				}

				int newGroupParentIDForOrderLock = cmca.SelectedRules[0].ParentGroupID == -1 ? 0 : cmca.SelectedRules[0].ParentGroupID;
				Lock parentOrdLock = LockHelper.CreateOrderLockForSingleGroup(_appObject.UserID, _appObject.UserName, RuleListID, newGroupParentIDForOrderLock);

				if (!parentOrdLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetOrderLockForParentGroup)) {
					return;
				}

				NewGroup.Invoke(this, newGroupArgs);

				int newGroupID = newGroupArgs.ID;

				// The order lock is dropped after creating the group and taken again before
				// EditNewGroup runs; if taking it again fails, continueMove stays false.
				parentOrdLock.ProcessUnLock(_appObject.DataAccess);

				bool continueMove = false;
				try {
					if (parentOrdLock.ProcessLock(_appObject.DataAccess, null, Strings.NewGroupCreatedAndProblemGettingLockForParentGroup)) {
						continueMove = EditNewGroup(newGroupArgs);
					}

					if (continueMove) {
						// The destination is a stub whose parent holds only the new group's ID and name.
						// MoveSelectedRules reads this name when it records the change.
						ARuleNode destination = new RVPKRule { ID = -1, RuleType = cmca.SelectedRules[0].RuleType, Order = 1,
							NodeParent = new RVPKRule { ID = newGroupID, Name = newGroupArgs.NewGroupName } };

						// moveAboveDestination and resetRuleOrder are both true, so
						// MoveSelectedRules sets the destination order to 1 and keeps nested
						// members with their selected parent groups.
						MoveSelectedRules(destination, newGroupID, true, true);
					} else {
						DeleteGroupArgs deleteArgs = new DeleteGroupArgs();
						deleteArgs.GroupID = newGroupArgs.ID;
						deleteArgs.ParentGroupID = newGroupArgs.ParentGroupID;
						deleteArgs.SkipReload = true;
						DeleteGroup.Invoke(this, deleteArgs);
					}
				} finally {
					parentOrdLock.ProcessUnLock(_appObject.DataAccess);
				}

				if (continueMove)
					ScrollIntoView(newGroupID, true);

				GetRuleCollection(this).SelectItem(newGroupArgs.ID, true);
			}
		}

		#region New Rule Click Handlers
		/// <summary>
		/// Adds a rule at the next free order of the top level (group -1) and asks the handler to
		/// refresh the rules, then selects and scrolls to whatever ID the handler wrote back.
		/// </summary>
		private void oMI_AddNewRule_Click(object sender, RoutedEventArgs e) {
			NewRuleArgs newRuleArgs = new NewRuleArgs();
			ARuleCollection odAuditColl = GetRuleCollection(this);
			newRuleArgs.DesiredOrder = _appObject.DataAccess.GetNextAvailableRuleOrderForGroup(-1, RuleListID);
			newRuleArgs.RefreshRulesAfterCreation = true;
			NewRule.Invoke(this, newRuleArgs);

			odAuditColl.SelectItem(newRuleArgs.ID, false);
			ScrollIntoView(newRuleArgs.ID, false);
		}
		#endregion

		/// <summary>
		/// Writes one line per node, either the name and description separated by a tab or
		/// whichever of the two is present. Nodes come in pre-order: each selected top-level node,
		/// then all of its children whether selected or not. Example: group G with no description
		/// and child R with description d gives "G", newline, "R", tab, "d".
		/// </summary>
		private void oMI_CopyDescriptionToClipboard_Click(object sender, RoutedEventArgs e) {
			Mouse.OverrideCursor = Cursors.Wait;
			List<ARuleNode> list = GetSelectedRules(false);

			if (list.Count != 0) {
				System.Text.StringBuilder sb = new System.Text.StringBuilder();
				string lineEnd = Environment.NewLine;
				string groupEnd = "\t";

				// Pushing in reverse makes the stack pop nodes in list order; children are pushed
				// the same way for the same reason.
				System.Collections.Generic.Stack<ARuleNode> traverse = new Stack<ARuleNode>();
				for (int i = list.Count - 1; i >= 0; i--)
					traverse.Push(list[i]);

				while (traverse.Count != 0) {
					ARuleNode currentRule = traverse.Pop();

					if (!string.IsNullOrEmpty(currentRule.Name)) {
						sb.Append(currentRule.Name);
						if (!string.IsNullOrEmpty(currentRule.Description))
							sb.Append(groupEnd);
					}

					sb.Append(currentRule.Description);
					sb.Append(lineEnd);

					for (int curChildRule = currentRule.ChildRules.Count - 1; curChildRule >= 0; curChildRule--)
						traverse.Push(currentRule.ChildRules[curChildRule]);
				}

				// Removes the line end added after the last node; the list is non-empty here, so
				// at least one line end exists.
				sb.Remove(sb.Length - lineEnd.Length, lineEnd.Length); //get rid of trailing line end

				try {
					Clipboard.SetText(sb.ToString());
				}
				catch (System.Runtime.InteropServices.ExternalException) {
					//Just catch and ignore. It is an unknown problem that appears to have something to do with 
					//the security settings of IE.
				}
			}

			Mouse.OverrideCursor = null;
		}

		void oMI_ViewHistory_Click(object sender, RoutedEventArgs e) {
			object o = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty);
			if (o is ContextMenuCheckArgs) {
				ContextMenuCheckArgs cmca = o as ContextMenuCheckArgs;

				ViewHistory(cmca.SelectedRules[0].ID);
			}
		}

		/// <summary>
		/// A null path tells the manager to export to the clipboard.
		/// </summary>
		private void oMI_ExportToClipboard_Click(object sender, RoutedEventArgs e) {
			List<ARuleNode> rules = GetSelectedRules(false);

			if (rules.Count != 0)
				ExportRules(rules, null);
		}

		private void oMI_ExportToFile_Click(object sender, RoutedEventArgs e) {
			List<ARuleNode> rules = GetSelectedRules(false);
			if (rules.Count != 0) {
				Microsoft.Win32.SaveFileDialog sfd = new Microsoft.Win32.SaveFileDialog();
				sfd.FileName = RuleImportExportManager.GetDefaultExportFileName(rules);
				sfd.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
				if (sfd.ShowDialog() == true)
					ExportRules(rules, sfd.FileName);
			}
		}

		/// <summary>
		/// The insertion point is the clicked node, or null when the menu came from empty space.
		/// </summary>
		private void oMI_ImportNewFromClipboard_Click(object sender, RoutedEventArgs e) {
			ARuleNode importLocation = null;

			ContextMenuCheckArgs cmca = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty) as ContextMenuCheckArgs;
			if (cmca != null && cmca.SelectedRules.Count != 0)
				importLocation = cmca.SelectedRules[0];

			ImportNewRules(null, importLocation);
		}

		private void oMI_ImportNewFromFile_Click(object sender, RoutedEventArgs e) {
			Microsoft.Win32.OpenFileDialog ofd = new Microsoft.Win32.OpenFileDialog();
			ofd.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
			ofd.Multiselect = true;
			if (ofd.ShowDialog() == true) {
				ARuleNode importLocation = null;

				ContextMenuCheckArgs cmca = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty) as ContextMenuCheckArgs;
				if (cmca != null && cmca.SelectedRules.Count != 0)
					importLocation = cmca.SelectedRules[0];

				ImportNewRules(ofd.FileNames, importLocation);
			}
		}

		private void oMI_ReplaceSingleFromClipboard_Click(object sender, RoutedEventArgs e) {
			ContextMenuCheckArgs cmca = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty) as ContextMenuCheckArgs;
			if (cmca != null && cmca.SelectedRules.Count != 0)
				ImportReplaceRule(null, cmca.SelectedRules[0]);
		}

		private void oMI_ReplaceSingleFromFile_Click(object sender, RoutedEventArgs e) {
			ContextMenuCheckArgs cmca = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty) as ContextMenuCheckArgs;
			if (cmca != null && cmca.SelectedRules.Count != 0) {
				Microsoft.Win32.OpenFileDialog ofd = new Microsoft.Win32.OpenFileDialog();
				ofd.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
				ofd.Multiselect = false;
				if (ofd.ShowDialog() == true)
					ImportReplaceRule(ofd.FileName, cmca.SelectedRules[0]);
			}
		}

		private void oMI_ReplaceMultiFromClipboard_Click(object sender, RoutedEventArgs e) {
			ImportReplaceRulesByID(null);
		}

		private void oMI_ReplaceMultiFromFile_Click(object sender, RoutedEventArgs e) {
			Microsoft.Win32.OpenFileDialog ofd = new Microsoft.Win32.OpenFileDialog();
			ofd.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
			ofd.Multiselect = true;
			if (ofd.ShowDialog() == true)
				ImportReplaceRulesByID(ofd.FileNames);
		}

		/// <summary>
		/// The export runs inside DoImportExport's worker; the manager gets the worker so it can
		/// report progress, and its string result is treated as an error message.
		/// </summary>
		private void ExportRules(List<ARuleNode> rules, string filePath) {
			RuleImportExportManager oMgr = CreateImportExportManager();
			DoImportExport(true, delegate(object sender, System.ComponentModel.DoWorkEventArgs e) {
				oMgr.SetWorker((System.ComponentModel.BackgroundWorker)sender);
				e.Result = oMgr.ExportRules(rules, filePath);
			});
		}

		/// <summary>
		/// Runs the handler in a modal progress dialog. A non-null string result is shown as an
		/// error; a null result after an import scrolls to the first selected node. An unhandled
		/// worker error is shown with its message. AfterImportRules runs after every import,
		/// whatever the outcome.
		/// </summary>
		private void DoImportExport(bool export, System.ComponentModel.DoWorkEventHandler handler) {
			string startText = export ? Strings.StartingExport : Strings.StartingImport;
			string dialogTitle = export ? Strings.ExportRules : Strings.ImportRules;
			ProgressDialog pd = new ProgressDialog();
			pd.ShowProgressBar = true;
			pd.ShowCancelButton = true;
			pd.DialogText = startText;
			pd.RunInDialogMode = true;
			pd.DialogModeWorkHandler = handler;
			pd.Owner = System.Windows.Window.GetWindow(this);
			pd.WindowStartupLocation = pd.Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
			if (pd.ShowDialog() == true) {
				string result = (string)pd.Result;
				if (result != null) {
					using (CommonLibrary.ZALDETIAMessageBox asimb = new CommonLibrary.ZALDETIAMessageBox(result, dialogTitle,
						System.Windows.Forms.MessageBoxButtons.OK, System.Drawing.SystemIcons.Error, true))
						asimb.ShowDialog();
				} else  if (!export)
					ScrollFirstSelectedItemIntoView();
			} else if (pd.Error != null) {
				using (CommonLibrary.ZALDETIAMessageBox asimb = new CommonLibrary.ZALDETIAMessageBox(Strings.UnhandledExceptionOnImportExport
					+ Environment.NewLine + Environment.NewLine + pd.Error.Message, dialogTitle,
					System.Windows.Forms.MessageBoxButtons.OK, System.Drawing.SystemIcons.Error, true))
					asimb.ShowDialog();
			}

			if (!export && AfterImportRules != null)
				AfterImportRules();
		}

		/// <summary>
		/// A null path array means the rules are read from the clipboard, as the clipboard menu
		/// handlers pass.
		/// </summary>
		public void ImportReplaceRulesByID(string[] filePaths) {
			RuleImportExportManager oMgr = CreateImportExportManager();
			DoImportExport(false, delegate(object sender, System.ComponentModel.DoWorkEventArgs e) {
				oMgr.SetWorker((System.ComponentModel.BackgroundWorker)sender);
				e.Result = oMgr.ImportReplaceRulesByID(filePaths);
			});
		}

		public void ImportReplaceRule(string filePath, ARuleNode ruleToReplace) {
			RuleImportExportManager oMgr = CreateImportExportManager();
			DoImportExport(false, delegate(object sender, System.ComponentModel.DoWorkEventArgs e) {
				oMgr.SetWorker((System.ComponentModel.BackgroundWorker)sender);
				e.Result = oMgr.ImportReplaceRule(filePath, ruleToReplace);
			});
		}

		public void ImportNewRules(string[] filePaths, ARuleNode insertionPoint) {
			RuleImportExportManager oMgr = CreateImportExportManager();
			DoImportExport(false, delegate(object sender, System.ComponentModel.DoWorkEventArgs e) {
				oMgr.SetWorker((System.ComponentModel.BackgroundWorker)sender);
				e.Result = oMgr.ImportNewRules(filePaths, insertionPoint);
			});
		}

		/// <summary>
		/// A fresh manager is built for every import or export, from the current collection, list
		/// ID, change control, user, data access and this view's dispatcher.
		/// </summary>
		private RuleImportExportManager CreateImportExportManager() {
			return new RuleImportExportManager(GetRuleCollection(this), RuleListID, _appObject.ChangeControl, _appObject.UserID, _appObject.UserName, _appObject.DataAccess, this.Dispatcher);
		}

		/// <summary>
		/// Always opens the clicked node read-only, even when the view itself is editable.
		/// </summary>
		void oMI_ViewRule_Click(object sender, RoutedEventArgs e) {
			object o = ((MenuItem)sender).GetValue(RuleView.ConetextMenuArgsProperty);
			if (o is ContextMenuCheckArgs) {
				ContextMenuCheckArgs cmca = o as ContextMenuCheckArgs;

				EditRuleArgs editArgs = new EditRuleArgs();
				editArgs.RuleID = cmca.SelectedRules[0].ID;
				editArgs.ReadOnly = true;
				EditRule.Invoke(this, editArgs);
			}
		}

		/// <summary>
		/// Moves the selection next to the node under the pointer, or after the last top-level node
		/// when the drop lands on empty space. It only acts when the drag started in this view,
		/// since DraggingElementProperty must be set and the data must hold UnicodeText.
		/// </summary>
		private void RuleView_Drop(object sender, DragEventArgs e) {
			if (DisableDragAndDrop) {
				UpdateCursorAndPopup(false);
				return;
			}
			RuleView box = (RuleView)sender;

			ARuleNode target = GetBoundItemFromPoint(box, e.GetPosition(box));
			if (target == null) {
				// When the drop lands on empty space, the last top-level node becomes the target.
				// If the collection is empty, there is no target.
				List<ARuleNode> MAIN = new List<ARuleNode>(GetRuleCollection(this).GetRawGroupedRules());

				if (MAIN != null && MAIN.Count > 0)
					target = MAIN[MAIN.Count - 1];
			}

			if (target != null && box.GetValue(DraggingElementProperty) != null && e.Data.GetDataPresent(DataFormats.UnicodeText, true)) {
				if (target != null) {
					e.Data.GetData(DataFormats.UnicodeText, true);

					e.Effects = ((e.KeyStates & DragDropKeyStates.ControlKey) != 0) ? DragDropEffects.Copy : DragDropEffects.Move;
					e.Handled = true;

					// The selection is moved into the target's parent group, above or below the
					// target according to IsInTop from the last drag-over.
					bool successMovingRules = MoveSelectedRules(target, target.ParentGroupID, IsInTop, false);

					// Set even when the move was refused, so mouse-up does not collapse the
					// selection.
					RulesMoved = true;
					
					RemoveInsertionAdorner();
					if (successMovingRules)
						ScrollFirstSelectedItemIntoView();
				}
			}

			e.Handled = true;
		}

		/// <summary>
		/// Checks that the move is legal and up to date, locks the affected groups and rules,
		/// passes the move to ItemsMoved and logs it through ChangeControl. It returns true only
		/// when the move was carried out; validation, stale data and lock failures all return false
		/// after releasing any locks taken.
		/// </summary>
		private bool MoveSelectedRules(ARuleNode destinationRule, int destinationParentGroupID, bool moveAboveDestination, bool resetRuleOrder) {
			ItemsMovedArgs args = new ItemsMovedArgs();
			args.DestinationRule = destinationRule;
			args.DestinationGroupID = destinationParentGroupID;

			List<ARuleNode> selectedRules = GetSelectedRules(false);

			//When select rules are moved, the order of moved rules should be preserved (two or more rules movd to the bottom should be in the same relationship)
			selectedRules.Reverse();

			List<int> ruleIDs = new List<int>();
			List<int> affectedGroupIDs = new List<int>();
			Dictionary<int, int> oldOrders = new Dictionary<int, int>();
			Dictionary<int, int> oldGroupIDs = new Dictionary<int, int>();

			Dictionary<int, string> parentGroupNames = new Dictionary<int, string>();
			HashSet<int> ruleIDsChanged = new HashSet<int>();

			// The same flag first means the move is legal, then that there is something to move,
			// then that both locks were obtained.
			bool spawnedChangeWindow = true;
			//check to ensure this new destination isn't the same as a moving rule
			foreach (ARuleNode curRule in selectedRules) {
				if (curRule.IsGroup) {
					if (destinationParentGroupID == curRule.ID) { //"You cannot move a group into itself."
						spawnedChangeWindow = false;
						break;
					} else {
						// Walks every descendant of a selected group with a stack of child
						// collections; finding the destination among them refuses the move. The
						// inner break ends one collection, and the flag in the while condition
						// stops the walk.
						Stack<ObservableCollection<ARuleNode>> uncheckedRules = new Stack<ObservableCollection<ARuleNode>>();
						uncheckedRules.Push(curRule.ChildRules);

						while ((uncheckedRules.Count != 0) & spawnedChangeWindow) {
							ObservableCollection<ARuleNode> rules = uncheckedRules.Pop();

							foreach (ARuleNode rule in rules) {
								if (rule.SameRecord(destinationRule)) {//"You cannot move a group into one of its subgroups."
									spawnedChangeWindow = false;
									break;
								} else if (rule.IsGroup)
									uncheckedRules.Push(rule.ChildRules);
							}
						}
					}
				}
			}

			if (spawnedChangeWindow) {

				List<int> selectedGroupIDs = new List<int>();
				foreach (ARuleNode localSelGroup in selectedRules) {
					if (localSelGroup.IsGroup)
						selectedGroupIDs.Add(localSelGroup.ID);
				}


				// A single node dropped on itself without resetRuleOrder is not added to
				// RulesMoving; unless it also changes group, nothing is left to move and the
				// method returns false without locking.
				bool accessDbToGetOrderFlag = !resetRuleOrder && (selectedRules.Count == 1 && selectedRules[0].SameRecord(destinationRule));
				{
					bool upToDate = true;

					int parentID = destinationParentGroupID == -1 ? 0 : destinationParentGroupID; //taken care of after add, too
					affectedGroupIDs.Add(parentID);

					foreach (ARuleNode node in selectedRules) {
						//When the selected rule/group parent is a selected group: First, this ensures that parent group's order isn't changed
						//Second, it removes the need to find parent order locks and DO the reorder in the database
						//Third, it avoids the overhead of the case where the new destinationParentGroupID is the same as the old, and the rules must
						//still be reordered in the database
						if (resetRuleOrder || !selectedGroupIDs.Contains(node.ParentGroupID)) {
							if (!accessDbToGetOrderFlag)
								args.RulesMoving.Add(node);
							if (node.ParentGroupID != destinationParentGroupID) {
								args.RulesChangingGroups.Add(node);
								ruleIDsChanged.Add(node.ID);
							}

							//a rule will either move within the group or to a new group
							if (!oldOrders.ContainsKey(node.ID))
								oldOrders.Add(node.ID, node.Order);
							if (!oldGroupIDs.ContainsKey(node.ID))
								oldGroupIDs.Add(node.ID, node.ParentGroupID);
						}

						// A group's own ID is locked and named because its children's orders are
						// affected; for a rule its parent group is locked, with -1 mapped to 0.
						// Parent names are collected for the change log.
						if (node.IsGroup) {
							parentID = node.ID;
							if (!parentGroupNames.ContainsKey(node.ID))
								parentGroupNames.Add(node.ID, node.Name);
						} else
							parentID = node.ParentGroupID == -1 ? 0 : node.ParentGroupID;

						if (!parentGroupNames.ContainsKey(node.ParentGroupID)) {
							string parentName = node.NodeParent == null ? string.Empty : node.NodeParent.Name;
							parentGroupNames.Add(node.ParentGroupID, parentName);
						}

						//All old affected rules
						if (!affectedGroupIDs.Contains(parentID))
							affectedGroupIDs.Add(parentID);
						ruleIDs.Add(node.ID);

						// Stops at the first stale node; the move is then refused with a message.
						upToDate &= this._appObject.DataAccess.CheckRuleUpToDate(node.ID, node.Order, node.ParentGroupID);
						if (!upToDate) break;
					}

					spawnedChangeWindow = (args.RulesChangingGroups.Count != 0 || args.RulesMoving.Count != 0);

					if (!upToDate) {
						MessageBox.Show(Strings.RuleOutOfDateMsg, Strings.RuleBuilderTitle);
						spawnedChangeWindow = false;
					}
				}
			}

			Lock ordLock = null;
			Lock detLock = null;
			// The order lock on all affected groups comes first; the detail lock on the moving IDs
			// is tried only if it succeeds.
			if (spawnedChangeWindow) {
				ordLock = LockHelper.CreateOrderLockForGroups(_appObject.UserID, _appObject.UserName, RuleListID, affectedGroupIDs);
				spawnedChangeWindow = ordLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetOrderLocksForParentGroups);
			}
			if (spawnedChangeWindow) {
				detLock = LockHelper.CreateDetailLockForRules(_appObject.UserID, _appObject.UserName, RuleListID, ruleIDs);
				spawnedChangeWindow = detLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetDetailsLocksForRules);
			}

			if (spawnedChangeWindow) {
				//if they didn't drop the rule directly on another rule
				if (!moveAboveDestination)
					args.DestinationRule.Order = args.DestinationRule.Order + 1;

				if (resetRuleOrder)
					args.DestinationRule.Order = 1;

				ItemsMoved.Invoke(this, args);
				//write to logger
				string translation = string.Empty;
				int parentFormID = 0;
				// The secondary target's ID and text are logged only when the callback returns a
				// positive key.
				if (GetSecondaryTargetInfo != null) {
					KeyValuePair<int, string> parentFormInfo = GetSecondaryTargetInfo();
					if (parentFormInfo.Key > 0) {
						parentFormID = parentFormInfo.Key;
						translation = parentFormInfo.Value;
					}
				}


				//Calculate new group name here.
				string newGroupName = string.Empty;
				// The new group's name is the destination's parent's name; for a top-level
				// destination it is empty and the destination group gets an empty entry in the
				// name map.
				if (destinationRule.NodeParent != null) {
					newGroupName = destinationRule.NodeParent.Name;
					if (!parentGroupNames.ContainsKey(destinationRule.NodeParent.ID))
						parentGroupNames.Add(destinationRule.NodeParent.ID, newGroupName);
				} else if (!parentGroupNames.ContainsKey(destinationParentGroupID))
					parentGroupNames.Add(destinationParentGroupID, string.Empty);

				_appObject.ChangeControl.SaveRuleOrderChange(oldOrders, parentGroupNames, oldGroupIDs, 
					ruleIDsChanged, destinationParentGroupID, newGroupName, parentFormID, translation, 
					destinationRule.RuleType);
			}

			if (ordLock != null)
				ordLock.ProcessUnLock(_appObject.DataAccess);
			if (detLock != null)
				detLock.ProcessUnLock(_appObject.DataAccess);

			return spawnedChangeWindow;
		}

		/// <summary>
		/// A plain click that ended without a drop clears multi-selection on the top-level nodes
		/// and selects the pressed node, so clicking one member of a multi-selection leaves just
		/// that member. The press state and flags are always reset.
		/// </summary>
		private void RuleView_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e) {
			RuleView box = (RuleView)sender;
			if (ValidateDragSelection && !RulesMoved) {
				ARuleNode DraggingRule = (ARuleNode)box.GetValue(DraggingElementProperty);

				if (DraggingRule != null) {
					List<ARuleNode> MAIN = new List<ARuleNode>(GetRuleCollection(this).GetRawGroupedRules());

					if (MAIN != null) {
						foreach (ARuleNode node in MAIN) {
							node.ClearMultiSelection();
						}
					}

					if (!DraggingRule.IsSelected) {

						GetRuleCollection(this).SelectItem(DraggingRule.ID, DraggingRule.IsGroup);
					}
				}
			}

			box.ClearValue(IsDownProperty);
			box.ClearValue(DraggingElementProperty);
			box.ClearValue(StartPointProperty);

			RulesMoved = false;
			ValidateDragSelection = false;
			UpdateCursorAndPopup(false);
		}

		/// <summary>
		/// Shows the No cursor and the popup for a refused drag, or restores the arrow cursor and
		/// hides the popup.
		/// </summary>
		private void UpdateCursorAndPopup(bool isShow) {
			if (isShow)
				this.Cursor = Cursors.No;
			else
				this.Cursor = Cursors.Arrow;

			if (PopUpToolTip != null)
				PopUpToolTip.IsOpen = isShow;
		}

		/// <summary>
		/// Acts only while a press is tracked. A released button hides the feedback; with drag
		/// disabled, the popup follows the pointer, so PopUpToolTip must be set in that mode.
		/// </summary>
		private void RuleView_MouseMove(object sender, MouseEventArgs e) {
			if ((ARuleNode)(((RuleView)sender).GetValue(DraggingElementProperty)) != null) {

				if (e.LeftButton != MouseButtonState.Pressed) {
					UpdateCursorAndPopup(false);
					return;
				}

				if (DisableDragAndDrop) {

					if (!PopUpToolTip.IsOpen)
						PopUpToolTip.IsOpen = true;
					this.Cursor = Cursors.No;



					Size offset = new Size(PopUpToolTip.ActualWidth, PopUpToolTip.ActualHeight);
					PopUpToolTip.PlacementRectangle = new Rect(e.GetPosition(this), offset);
				}
			}
		}

		/// <summary>
		/// A drag starts once the pointer moves beyond the system minimum drag distance on either
		/// axis from the press point.
		/// </summary>
		private void RuleView_PreviewMouseMove(object sender, MouseEventArgs e) {
			if (DisableDragAndDrop)
				return;

			RuleView box = (RuleView)sender;

			if (!(bool)(box.GetValue(IsDownProperty)))
				return;

			Point point = (Point)box.GetValue(StartPointProperty);
			if (Math.Abs(e.GetPosition(box).X - point.X) >
				SystemParameters.MinimumHorizontalDragDistance ||
				Math.Abs(e.GetPosition(box).Y - point.Y) >
				SystemParameters.MinimumVerticalDragDistance) {
				if ((ARuleNode)(box.GetValue(DraggingElementProperty)) != null)
					DragStarted(box);
			}
		}

		/// <summary>
		/// IsDown is cleared before the blocking DoDragDrop so moves during the drag cannot start a
		/// second one. The data object carries the pressed node under UnicodeText, the format Drop
		/// checks. The returned effect is not used, and the marker is removed when the drag ends.
		/// </summary>
		private void DragStarted(RuleView listbox) {
			listbox.ClearValue(IsDownProperty);

			ARuleNode Element = (ARuleNode)(listbox.GetValue(DraggingElementProperty));
			DataObject data = new DataObject(DataFormats.UnicodeText, Element);
			if (((int)DragDrop.DoDragDrop(listbox, data,
				DragDropEffects.Move)
				& (int)DragDropEffects.Move) != 0) {
			}
			RemoveInsertionAdorner();
		}

		/// <summary>
		/// In read-only mode no press is recorded, so no drag can start and mouse-up finds no node
		/// to select.
		/// </summary>
		private void RuleView_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			if (ReadOnly)
				return;

			RuleView box = (RuleView)sender;
			ARuleNode draggingElement = GetBoundItemFromPoint(box, e.GetPosition(box));
			if (draggingElement != null) {
				box.SetValue(IsDownProperty, true);
				box.SetValue(DraggingElementProperty, draggingElement);
				box.SetValue(StartPointProperty, e.GetPosition(box));
			}
		}

		/// <summary>
		/// Walks up from the hit element and returns the content of the first row presenter, or of
		/// a presenter directly inside a Border's Grid, which covers hits on a row's border.
		/// Reaching the view itself returns null.
		/// </summary>
		private ARuleNode GetBoundItemFromPoint(RuleView box, Point point) {
			UIElement relative = box.InputHitTest(point) as UIElement;
			while (relative != null) {
				if (relative == box)
					return null;
				if (relative is GridViewRowPresenter && ((GridViewRowPresenter)relative).Content is ARuleNode)
					return ((GridViewRowPresenter)relative).Content as ARuleNode;
				if (relative is Border && ((Border)relative).Child is Grid) {
					foreach (UIElement child in (((Border)relative).Child as Grid).Children)
						if (child is GridViewRowPresenter && ((GridViewRowPresenter)child).Content is ARuleNode)
							return ((GridViewRowPresenter)child).Content as ARuleNode;
				}
				relative = VisualTreeHelper.GetParent(relative) as UIElement;
			}
			return null;
		}

		/// <summary>
		/// Returns the innermost container under the point, so a nested item is found before the
		/// group item that holds it.
		/// </summary>
		private RuleViewItem GetLowestRuleViewItemFromPoint(RuleView box, Point point) {
			UIElement relative = box.InputHitTest(point) as UIElement;
			while (relative != null) {
				if (relative == box)
					return null;
				if (relative is RuleViewItem)
					return relative as RuleViewItem;
				relative = VisualTreeHelper.GetParent(relative) as UIElement;
			}
			return null;
		}

		protected override DependencyObject GetContainerForItemOverride() {
			return new RuleViewItem();
		}

		protected override bool IsItemItsOwnContainerOverride(object item) {
			return item is RuleViewItem;
		}

		/// <summary>
		/// Depth-first search: each child is tested and then searched before its next sibling, and
		/// the first match is returned.
		/// </summary>
		public static T FindVisualChild<T>(Visual visual) where T : Visual {
			for (int i = 0; i < VisualTreeHelper.GetChildrenCount(visual); i++) {
				Visual child = (Visual)VisualTreeHelper.GetChild(visual, i);

				if (child != null) {
					T correctlyTyped = child as T;
					if (correctlyTyped != null)
						return correctlyTyped;

					T descendent = FindVisualChild<T>(child);
					if (descendent != null)
						return descendent;
				}
			}
			return null; //No child of type T found.
		}

		/// <summary>
		/// Expands and selects the node, then scrolls with one retry. It returns true whenever the
		/// node exists, even if both scroll attempts failed.
		/// </summary>
		public bool SelectAndGoToRule(int itemID, bool itemIsGroup) {
			ARuleCollection ruleSource = GetRuleCollection(this);
			ARuleNode item = ruleSource.GetItem(itemID, itemIsGroup);

			if (item != null) {
				item.IsExpanded = true;

				if (!item.IsSelected)
					ruleSource.SelectItem(item.ID, item.IsGroup);

				if (!ScrollIntoView(item))  //Keeps trying to load items to the GUI until that happens
					ScrollIntoView(item);

				return true;
			}

			return false;
		}

		/// <summary>
		/// Each ScrollIntoView overload here makes a second attempt when the first returns false.
		/// </summary>
		public bool ScrollFirstSelectedItemIntoView() {
			ARuleNode node = GetRuleCollection(this).GetFirstSelectedItem();
			if (node != null) {
				if (ScrollIntoView(node))
					return true;
				else
					return ScrollIntoView(node);
			}
			return false;
		}

		public bool ScrollIntoView(int ruleNodeID, bool isGroup) {
			ARuleCollection odAuditColl = GetRuleCollection(this);
			ARuleNode odAudit = isGroup ? odAuditColl.GetGroup(ruleNodeID) : odAuditColl.GetRule(ruleNodeID);
			if (odAudit != null) {
				if (ScrollIntoView(odAudit))
					return true;
				else
					return ScrollIntoView(odAudit);
			}
			return false;
		}

		/// <summary>
		/// Builds the path of child indexes from the top level down, walks the virtualizing panels
		/// level by level to make the container exist, then roughly centers it. Example: a node
		/// that is child 2 of the group at top index 5 gives the path [5, 2]. Any exception returns
		/// false, and the wait cursor is always cleared.
		/// </summary>
		public bool ScrollIntoView(ARuleNode RuleNode) {
			try {
				Mouse.OverrideCursor = Cursors.Wait;
				bool wasSelected = RuleNode.IsSelected;
				ObservableCollection<ARuleNode> odAudits = this.ItemsSource as ObservableCollection<ARuleNode>;
				List<int> indexParts = new List<int>();
				ARuleNode localRuleNode = RuleNode;
				while (localRuleNode.NodeParent != null) {
					indexParts.Add(localRuleNode.NodeParent.ChildRules.IndexOf(localRuleNode));
					localRuleNode = localRuleNode.NodeParent;
				}
				indexParts.Add(odAudits.IndexOf(localRuleNode));
				indexParts.Reverse();

				RuleViewItem ruleViewItem = null;
				MyVirtualizingStackPanel items = FindVisualChild<MyVirtualizingStackPanel>(this);

				foreach (int indexPart in indexParts) {
					if (items.Children.Count == 0)
						items.UpdateLayout();

					int tries = 0;
					MyVirtualizingStackPanel childstackpanel = null;
					// Each attempt brings the index into view, forces layout and asks for the
					// container; it stops early only when both the container and a panel inside it
					// exist, and otherwise gives up after 10000 attempts.
					do {
						items.BringIntoView(indexPart);
						items.UpdateLayout();
						ruleViewItem = (RuleViewItem)((ItemContainerGenerator)items.ItemContainerGenerator).ContainerFromIndex(indexPart);
						if (ruleViewItem != null)
							childstackpanel = FindVisualChild<MyVirtualizingStackPanel>(ruleViewItem);
						if (ruleViewItem != null && childstackpanel != null) break;
					} while (++tries < 10000);
					items = childstackpanel;
				}

				// Container generation can lose the TreeView selection, so a node that was
				// selected is selected again.
				if (wasSelected && !ruleViewItem.IsSelected)
					ruleViewItem.IsSelected = true;

				ScrollViewer scrollViewer = this.Template.FindName("svMainView", this) as ScrollViewer;
				double viewportHeight = scrollViewer.ViewportHeight;
				//only scroll if rule is partially visible
				if (viewportHeight - ruleViewItem.ActualHeight > 60) {
					
					Point offset = new Point(0, ruleViewItem.ActualHeight / 2);
					Point p = ruleViewItem.TransformToAncestor(scrollViewer).Transform(offset);
					// Example: viewport 400 with the item's middle at 350 gives a difference of
					// -150, so the offset grows by 150, unless that would pass the end of the
					// extent, in which case it stops at the last full page.
					double difference = viewportHeight / 2 - p.Y;
					double newOffset = scrollViewer.VerticalOffset - difference;

					if (newOffset + viewportHeight > scrollViewer.ExtentHeight)
						//scrolling beyond max offset. go as far as we can
						newOffset = scrollViewer.ExtentHeight - viewportHeight;

					int attempts = 0; //somtimes scrollViewer.UpdateLayout() doesn't really set everything as we wish
					// Repeats up to 99 times, while the item's middle is more than 60 pixels from
					// the viewport's middle and the target offset lies within the extent.
					while (Math.Abs(difference) > 60 && (newOffset >= 0 && newOffset + viewportHeight <= scrollViewer.ExtentHeight)
						&& ++attempts < 100) {
						scrollViewer.ScrollToVerticalOffset(newOffset);
						scrollViewer.UpdateLayout();
						p = ruleViewItem.TransformToAncestor(scrollViewer).Transform(offset);
						difference = viewportHeight / 2 - p.Y;
						newOffset = scrollViewer.VerticalOffset - difference;
					}
				}

				return true;
			}
			catch {
				//possible= the list and the stack panel aren's wired up yet
			}
			finally {
				Mouse.OverrideCursor = null;
			}
			return false;
		}

		/// <summary>
		/// Walks the flat list, taking nodes that are selected or multi-selected. With
		/// IncludeChildRules false, a node is left out when its parent group was met earlier as
		/// selected. Left-out groups still enter that set, so their descendants are left out as
		/// well. Example: selected group 7 holding selected rule 12 gives only group 7.
		/// </summary>
		public List<ARuleNode> GetSelectedRules(bool IncludeChildRules) {
			List<int> selectedGroupIDs = new List<int>();
			List<ARuleNode> selectedRules = new List<ARuleNode>();

			foreach (ARuleNode rule in GetRuleCollection(this).GetFlatList()) {
				if (rule.IsSelected || rule.MultiSelected) {
					if (IncludeChildRules)
						selectedRules.Add(rule);
					else {
						if (rule.IsGroup) {
							selectedGroupIDs.Add(rule.ID);
							if (!selectedGroupIDs.Contains(rule.ParentGroupID)) 
								selectedRules.Add(rule);
						} else if (!selectedGroupIDs.Contains(rule.ParentGroupID))
							selectedRules.Add(rule);
					}
				}
			}

			return selectedRules;
		}

		/// <summary>
		/// Reads only IsSelected, so nodes chosen through multi-selection alone are not returned.
		/// </summary>
		public List<ARuleNode> GetSelectedRulesOnly() {
			List<ARuleNode> selectedRules = new List<ARuleNode>();

			foreach (ARuleNode rule in GetRuleCollection(this).GetFlatList()) {
				if (rule.IsSelected) 
					selectedRules.Add(rule);
			}

			return selectedRules;
		}
	#endregion
	}
}
