/*
 * Shows a master schedule's assembly sequences in a read-only grid, with a toolbar and context
 * menu for details, paperwork, rush, rework and a history view. Initialize must run before
 * DisplaySchedule, because filling the grid calls the data access object that Initialize stores.
 * DisplaySchedule fills one row per sequence and puts the AssemblySequenceSchedule in the row's
 * Tag. The handlers read the selected rows' tags and raise DrillDown,
 * MarkWorkOrderRushOrRemoveRush, ReworkAssm or PrintPaperworkForAssm for the parent to act on.
 * EnableAndDisableToolbarButtons recomputes button visibility and enabled state after each load,
 * selection change or history toggle.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace ZALDETIA.TrackingShared
{
	/// <summary>
	/// UserControl used to display the assemblies of a master schedule.
	/// </summary>
	public partial class ScheduleAssemblyControl : UserControl
	{

		// Events
		public event DrillUpDownEvent DrillDown;
		/// <summary>
		/// Raised with the selected row's work order ID and true to mark rush or false to remove
		/// it.
		/// </summary>
		public event MarkWorkOrderRushOrRemoveRush MarkWorkOrderRushOrRemoveRush;
		/// <summary>
		/// Raised with an empty string, the selected sequence number and 0.
		/// </summary>
		public event Rework ReworkAssm;
		/// <summary>
		/// Raised with the assembly sequence IDs of all selected rows and the current master
		/// schedule ID.
		/// </summary>
		public event PrintPaperworkForAssemblies PrintPaperworkForAssm;


		// Private fields
		private MasterSchedule m_oSchedule;
		/// <summary>
		/// A value of WorkOrder hides the details commands, and the value also picks which
		/// DrillDown refresh follows a rush or rework action.
		/// </summary>
		private DisplayOptions m_eCurrentDisplay;
		private bool m_bShowAssemblyDescription;
		/// <summary>
		/// Gates only the Enabled state of the rush and remove-rush items; their visibility depends
		/// on the selection.
		/// </summary>
		private bool m_AllowEditWorkOrder;
		/// <summary>
		/// Set by Initialize; DisplayAssemblySequences makes one history call per row with it, and
		/// LoadHistory uses it when no cached history exists.
		/// </summary>
		private TrackingDataAccess m_oTrackingDataAccess;


		/// <summary>
		/// CTOR
		/// </summary>
		public ScheduleAssemblyControl()
		{
			InitializeComponent();
			// The Tag tells DoMarkWorkOrderRushOrRemoveRush which action the shared click handler
			// performs: true marks rush, false removes it.
			btnRush.Tag = true;
			rushToolStripMenuItem.Tag = true;
			btnRemoveRush.Tag = false;
			removeRushToolStripMenuItem.Tag = false;

			using (var g = CreateGraphics())
			{
				// Scales the 23-pixel header height to the screen DPI, e.g. at 120 DPI 23 * 120 /
				// 96 = 28.75, which rounds to 29.
				dgvAssm.ColumnHeadersHeight = Convert.ToInt32((23f * g.DpiX / 96f));
			}
		}


		/// <summary>
		/// Initializes display options.
		/// </summary>
		/// <param name="eCurrentDisplay">The current display.</param>
		/// <param name="AlternateRowColor"></param>
		/// <param name="showAssemblyDescription"></param>
		/// <param name="AllowEditWorkOrder"></param>
		public void Initialize(bool FromMP, DisplayOptions eCurrentDisplay, Color AlternateRowColor, bool showAssemblyDescription, TrackingDataAccess dataAccess, bool AllowEditWorkOrder)
		{
			m_eCurrentDisplay = eCurrentDisplay;
			// Must be set before DisplaySchedule, which dereferences it for every row.
			m_oTrackingDataAccess = dataAccess;

			InitializeControls();
			historyListViewControl1.Initialize(AlternateRowColor);

			var eStyles = new DataGridViewCellStyle();
			eStyles.BackColor = AlternateRowColor;
			dgvAssm.AlternatingRowsDefaultCellStyle = eStyles;

			// When not FromMP, the toolbar and context menu are removed and double-click no longer
			// drills down, leaving a display-only grid that fills the group box.
			if (!FromMP)
			{
				this.toolStrip1.Visible = false;
				this.dgvAssm.Dock = DockStyle.Fill;
				this.dgvAssm.ContextMenuStrip = null;
				this.dgvAssm.CellDoubleClick -= dgvAssm_CellDoubleClick;
			}

			// Stored after the grid is cleared and read only when the next schedule is displayed,
			// so these settings take effect from the following DisplaySchedule call.
			m_bShowAssemblyDescription = showAssemblyDescription;
			m_AllowEditWorkOrder = AllowEditWorkOrder;
		}


		/// <summary>
		/// Initializes user interface controls to their initial states.
		/// </summary>
		private void InitializeControls()
		{
			gbxSchedule.Text = "";
			dgvAssm.Rows.Clear();
			// A null NullValue makes rows with no rush/rework flag show an empty cell instead of
			// the image column's default missing-image icon.
			chRushRework.DefaultCellStyle.NullValue = null;
		}


		/// <summary>
		/// Displays a schedule.
		/// </summary>
		/// <param name="schedule"></param>
		public void DisplaySchedule(MasterSchedule schedule)
		{
			// A null schedule is stored too; the grid is then left empty with a blank title.
			m_oSchedule = schedule;

			InitializeControls();

			if ((m_oSchedule != null))
			{
				gbxSchedule.Text = m_oSchedule.MasterScheduleName;
				DisplayAssemblySequences();
			}

			// Runs after the rows change so the buttons match the new selection.
			EnableAndDisableToolbarButtons();
		}


		/// <summary>
		/// Displays assembly sequences.
		/// </summary>
		private void DisplayAssemblySequences()
		{
			dgvAssm.Rows.Clear();
			if ((m_oSchedule != null) && (m_oSchedule.AssemblySequences != null))
			{
				// Need to determine if we should show the Rush\Rework column (depending on any asm rush\rework)
				bool bShowRushRework = false;
				// First pass: the rush/rework column is shown only if at least one sequence is
				// rush, rework or reject, and the loop stops at the first match.
				for (var x = 0; x < m_oSchedule.AssemblySequences.Count; x++)
				{
					var eAssemblySequenceSchedule = m_oSchedule.AssemblySequences[x];
					if (eAssemblySequenceSchedule.AssemblySequence.Rush ||
						eAssemblySequenceSchedule.AssemblySequence.Rework ||
						eAssemblySequenceSchedule.AssemblySequence.Reject)
					{
						bShowRushRework = true;
						break;
					}
				}

				chRushRework.Visible = bShowRushRework;

				// Controls whether to show Assm Desc column depending on user settings
				dgvAssm.Columns["chAssmDesc"].Visible = m_bShowAssemblyDescription;

				// Add rows to the grid view
				for (int xAssm = 0; xAssm < m_oSchedule.AssemblySequences.Count; xAssm++)
				{
					var eAssemblySequenceSchedule = m_oSchedule.AssemblySequences[xAssm];

					// Rows.Add appends, and the grid was cleared above and users can't add rows,
					// so the new row's index equals xAssm.
					dgvAssm.Rows.Add();
					
					// Rush with reject or with rework gets the combined icon, rush alone the rush
					// icon, reject or rework alone the rework icon; with none of the three the
					// cell stays null and shows nothing. Reject is tested before rework, so its
					// tooltip wins when both are set.
					if (eAssemblySequenceSchedule.AssemblySequence.Rush)
					{
						if (eAssemblySequenceSchedule.AssemblySequence.Reject)
						{
							dgvAssm.Rows[xAssm].Cells["chRushRework"].Value = new Bitmap(TrackingShared.Properties.Resources.XPRushRework, 16, 16);
							dgvAssm.Rows[xAssm].Cells["chRushRework"].ToolTipText = "This assembly is marked rush and was rejected";
						}
						else if (eAssemblySequenceSchedule.AssemblySequence.Rework)
						{
							dgvAssm.Rows[xAssm].Cells["chRushRework"].Value = new Bitmap(TrackingShared.Properties.Resources.XPRushRework, 16, 16);
							dgvAssm.Rows[xAssm].Cells["chRushRework"].ToolTipText = "This assembly is marked rush and has been reworked";
						}
						else
						{
							dgvAssm.Rows[xAssm].Cells["chRushRework"].Value = new Bitmap(TrackingShared.Properties.Resources.XPRush, 16, 16);
							dgvAssm.Rows[xAssm].Cells["chRushRework"].ToolTipText = "This assembly is marked rush";
						}
					}
					else if (eAssemblySequenceSchedule.AssemblySequence.Reject)
					{
						dgvAssm.Rows[xAssm].Cells["chRushRework"].Value = new Bitmap(TrackingShared.Properties.Resources.XPRework, 16, 16);
						dgvAssm.Rows[xAssm].Cells["chRushRework"].ToolTipText = "This assembly has been rejected";
					}
					else if (eAssemblySequenceSchedule.AssemblySequence.Rework)
					{
						dgvAssm.Rows[xAssm].Cells["chRushRework"].Value = new Bitmap(TrackingShared.Properties.Resources.XPRework, 16, 16);
						dgvAssm.Rows[xAssm].Cells["chRushRework"].ToolTipText = "This assembly has been reworked";
					}
					dgvAssm.Rows[xAssm].Cells["chAssmName"].Value = eAssemblySequenceSchedule.AssemblySequence.Assembly.AssemblyName;
					
					if (m_bShowAssemblyDescription)
					{
						dgvAssm.Rows[xAssm].Cells["chAssmDesc"].Value = eAssemblySequenceSchedule.AssemblySequence.Assembly.Description;
					}

					// DateTime.MinValue is treated as no start date and shown as "NOT FOUND".
					if (eAssemblySequenceSchedule.AssemblySequence.StartDate != DateTime.MinValue)
					{
						dgvAssm.Rows[xAssm].Cells["chStartDate"].Value = eAssemblySequenceSchedule.AssemblySequence.StartDate.ToShortDateString();
					}
					else
					{
						dgvAssm.Rows[xAssm].Cells["chStartDate"].Value = "NOT FOUND";
					}
					dgvAssm.Rows[xAssm].Cells["chSeqNum"].Value = eAssemblySequenceSchedule.AssemblySequence.SequenceNumber.ToString();
					dgvAssm.Rows[xAssm].Cells["chLocation"].Value = eAssemblySequenceSchedule.AssemblySequence.Location;
					dgvAssm.Rows[xAssm].Cells["chSubLocation"].Value = eAssemblySequenceSchedule.AssemblySequence.SubLocation;
					dgvAssm.Rows[xAssm].Cells["chStatus"].Value = eAssemblySequenceSchedule.Status.ToString();
					dgvAssm.Rows[xAssm].Cells["chUser"].Value = eAssemblySequenceSchedule.UserName;
					// A MinValue scan time means no scan and is shown blank.
					if (eAssemblySequenceSchedule.ScanTime != DateTime.MinValue)
					{
						dgvAssm.Rows[xAssm].Cells["chScanTime"].Value = eAssemblySequenceSchedule.ScanTime.ToString();
					}
					else
					{
						dgvAssm.Rows[xAssm].Cells["chScanTime"].Value = "";
					}
					// GetSelectedSchedule, Rework, Paperwork and EnableAndDisableToolbarButtons
					// all cast this Tag back to AssemblySequenceSchedule.
					dgvAssm.Rows[xAssm].Tag = eAssemblySequenceSchedule;
					dgvAssm.Refresh();
					// Set inside the loop, but the value is the same for every row since it
					// depends only on the display mode.
					var bShowDetails = DisplayDetails(m_eCurrentDisplay);
					this.toolStripButtonDetails.Visible = bShowDetails;
					this.detailsToolStripMenuItem.Visible = bShowDetails;
					// History is fetched per row while displaying and cached on the schedule
					// object, so LoadHistory reuses it when it is non-empty.
					eAssemblySequenceSchedule.History = m_oTrackingDataAccess.GetAssemblySequenceScheduleHistory(eAssemblySequenceSchedule.AssemblySequence.AssemblySequenceID, m_oSchedule.MasterScheduleID);
					historyListViewControl1.PopulateListView(eAssemblySequenceSchedule.History);
				}
			}
		}


		/// <summary>
		/// Returns TRUE if DisplayOption requires parent control to show details.
		/// </summary>
		/// <param name="DisplayOption"></param>
		/// <returns></returns>
		private static bool DisplayDetails(DisplayOptions DisplayOption)
		{
			// True for every display mode except WorkOrder.
			return DisplayOption != DisplayOptions.WorkOrder;
		}


		/// <summary>
		/// Raise DrillDown event to get details.
		/// </summary>
		private void GetDetails()
		{
			// With one row selected, drills down to the WorkOrder view keyed by the sequence's
			// assembly sequence ID as a string; with none, prompts the user to select an assembly.
			AssemblySequenceSchedule eAssemblySequenceSchedule = GetSelectedSchedule();
			if (eAssemblySequenceSchedule != null)
			{
				if (DrillDown != null)
				{
					DrillDown(DisplayOptions.WorkOrder, eAssemblySequenceSchedule.AssemblySequence.AssemblySequenceID.ToString());
				}
			}
			else
			{
				MessageBox.Show(TrackingSharedResources.Strings.SelectAnAssembly,TrackingSharedResources.Strings.OrderTrackingTitle);
			}
		}


		/// <summary>
		/// Loads the history of the selected assembly.
		/// </summary>
		private void LoadHistory()
		{
            // Needs a selected row whose sequence and Schedule are both set; otherwise the user is
            // prompted to select an assembly.
            AssemblySequenceSchedule eAssemblySequenceSchedule = GetSelectedSchedule();
			if ((eAssemblySequenceSchedule != null) &&
				(eAssemblySequenceSchedule.AssemblySequence != null) &&
				(eAssemblySequenceSchedule.Schedule != null))
			{
				// A missing or empty cache is refilled through GetAssemblyToMasterScheduleHistory,
				// a different call from the one used while displaying rows.
				if (eAssemblySequenceSchedule.History == null || eAssemblySequenceSchedule.History.Count == 0)
				{
					eAssemblySequenceSchedule.History = m_oTrackingDataAccess.GetAssemblyToMasterScheduleHistory(eAssemblySequenceSchedule.AssemblySequence.AssemblySequenceID, eAssemblySequenceSchedule.Schedule.MasterScheduleID);
					historyListViewControl1.PopulateListView(eAssemblySequenceSchedule.History);
				}
				else
				{
					historyListViewControl1.PopulateListView(eAssemblySequenceSchedule.History);
				}
			}
			else
			{
				MessageBox.Show(TrackingSharedResources.Strings.SelectAnAssembly, TrackingSharedResources.Strings.OrderTrackingTitle);
			}
		}


		/// <summary>
		/// Gets the schedule that the user selected
		/// </summary>
		/// <returns>AssemblySequenceSchedule</returns>
		private AssemblySequenceSchedule GetSelectedSchedule()
		{
			// If grid row selected, use work order associated with the row
			if ((dgvAssm.SelectedRows != null) && (dgvAssm.SelectedRows.Count > 0))
			{
				// Use the schedule set as the row tag
				return (AssemblySequenceSchedule)dgvAssm.SelectedRows[0].Tag;
			}
			else
			{
				// Force user to select a schedule
				return null;
			}
		}


		/// <summary>
		/// Raise MarkWorkOrderRushOrRemoveRush event so the parent form can handle it.
		/// </summary>
		/// <param name="SourceControl"></param>
		private void DoMarkWorkOrderRushOrRemoveRush(object SourceControl)
		{
			// Uses the first selected row only; with nothing selected the click does nothing.
			if (dgvAssm.SelectedRows.Count > 0)
			{
				// Reads the true/false Tag set in the constructor on the clicked button or menu
				// item.
				Boolean markAsRush = Convert.ToBoolean(((ToolStripItem)SourceControl).Tag);
				// If the user declines the confirmation prompt, nothing is raised.
				if (TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(markAsRush))
				{
					var eAssemblySequenceSchedule = (AssemblySequenceSchedule)dgvAssm.SelectedRows[0].Tag;
					MarkWorkOrderRushOrRemoveRush(eAssemblySequenceSchedule.AssemblySequence.WorkOrderID, markAsRush);

					// Refreshes through DrillDown: WorkOrder mode re-drills by assembly sequence
					// ID, AssemblySequence mode by work order ID, and other modes get no refresh.
					if (DrillDown != null)
					{
						// Refresh details (or go back up list if no details) - Use same drilldown to refresh
						if (m_eCurrentDisplay == DisplayOptions.WorkOrder)
						{
							DrillDown(DisplayOptions.WorkOrder, eAssemblySequenceSchedule.AssemblySequence.AssemblySequenceID.ToString());
						}
						else if (m_eCurrentDisplay == DisplayOptions.AssemblySequence)
						{
							DrillDown(DisplayOptions.AssemblySequence, eAssemblySequenceSchedule.AssemblySequence.WorkOrderID.ToString());
						}
					}
				}
			}
		}

		/// <summary>
		/// Raise ReworkAssm event so the parent form can handle it.
		/// </summary>

		private void Rework()
		{
			// Acts on the first selected row only; the refresh afterwards follows the same mode
			// rules as the rush action.
			if (dgvAssm.SelectedRows.Count > 0)
			{
				var eAssemblySequenceSchedule = (AssemblySequenceSchedule)dgvAssm.SelectedRows[0].Tag;

				if (eAssemblySequenceSchedule != null && eAssemblySequenceSchedule.AssemblySequence != null && ReworkAssm != null)
				{
					ReworkAssm("", eAssemblySequenceSchedule.AssemblySequence.SequenceNumber, 0);
				}

				if (DrillDown != null)
				{
					// Refresh details (or go back up list if no details) - Use same drilldown to refresh
					if (m_eCurrentDisplay == DisplayOptions.WorkOrder)
					{
						DrillDown(DisplayOptions.WorkOrder, eAssemblySequenceSchedule.AssemblySequence.AssemblySequenceID.ToString());
					}
					else if (m_eCurrentDisplay == DisplayOptions.AssemblySequence)
					{
						DrillDown(DisplayOptions.AssemblySequence, eAssemblySequenceSchedule.AssemblySequence.WorkOrderID.ToString());
					}
				}
				
			}
		}

		/// <summary>
		/// Raise pass through the selectred asm seq ID's to paperwork analysis
		/// </summary>
		private void Paperwork()
		{
			// Checks that the grid has rows, not that any are selected; with rows but no selection
			// nothing is raised and no message appears.
			if (dgvAssm.Rows.Count > 0)
			{
				if (PrintPaperworkForAssm != null)
				{
					List<int> asmSeqIDs = new List<int>();
					// Collects the IDs of every selected row, so paperwork is the one action here
					// that works on a multi-row selection.
					foreach (DataGridViewRow row in dgvAssm.SelectedRows)
					{
						if (row != null)
						{
							var asmSchedule = ((AssemblySequenceSchedule)row.Tag);
							asmSeqIDs.Add(asmSchedule.AssemblySequence.AssemblySequenceID);
						}
					}
					if (asmSeqIDs.Count > 0)
						PrintPaperworkForAssm(asmSeqIDs, m_oSchedule.MasterScheduleID);
				}
			}
			else
			{
				MessageBox.Show(TrackingSharedResources.Strings.ThereAreNoAssembliesForThisSchedule, TrackingSharedResources.Strings.TrackingPaperwork, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}
		#region Events


		private void toolStripButtonPaperwork_Click(object sender, EventArgs e)
		{
			Paperwork();

		}

		private void toolStripButtonHistory_Click(object sender, EventArgs e)
		{
			// History mode swaps the grid for the history list, so only one of the two is visible
			// at a time.
			toolStripButtonHistory.Checked = !toolStripButtonHistory.Checked;
			var bDisplayHistory = toolStripButtonHistory.Checked;
			dgvAssm.Visible = !bDisplayHistory;
			historyListViewControl1.Visible = bDisplayHistory;
            // Runs before LoadHistory so that selection-driven commands are hidden or disabled
            // while history shows.
            EnableAndDisableToolbarButtons();

			if (bDisplayHistory)
			{
				LoadHistory();
			}
		}

		private void toolStripButtonDetails_Click(object sender, EventArgs e)
		{
			GetDetails();
		}


		/// <summary>
		/// Event handler for MarkWorkOrderRushOrRemoveRush (works on ToolStripMenuItem and ToolStripButton)
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuMarkWorkOrderRushOrRemoveRush_Click(object sender, EventArgs e)
		{
			DoMarkWorkOrderRushOrRemoveRush(sender);
		}

		private void btnRework_Click(object sender, EventArgs e)
		{
			this.Rework();
		}


		private void dgvAssm_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			// RowIndex -1 is the column header, so double-clicking a header does not drill down.
			if (e.RowIndex > -1)
			{
				GetDetails();
			}
		}


		private void detailsToolStripMenuItem_Click(object sender, EventArgs e)
		{
			GetDetails();
		}


		private void paperworkToolStripMenuItem_Click(object sender, EventArgs e)
		{
			Paperwork();
		}




		private void reworkToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.Rework();
		}
		#endregion

		private void dgvAssm_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
		{
			// Right-clicking an unselected row makes it the only selection, so the context menu
			// acts on it; right-clicking an already selected row keeps a multi-row selection.
			if (e.RowIndex > -1 && e.Button == MouseButtons.Right && !dgvAssm.Rows[e.RowIndex].Selected)
			{
				dgvAssm.ClearSelection();
				dgvAssm.Rows[e.RowIndex].Selected = true;
			}
		}


		private void dgvAssm_SelectionChanged(object sender, EventArgs e)
		{
			EnableAndDisableToolbarButtons();
		}


		private void EnableAndDisableToolbarButtons()
		{
			var bDisplyHistory = this.toolStripButtonHistory.Checked;
			// In history mode no row counts as selected, so every selection-driven flag below
			// stays false.
			bool bRowSelected = !bDisplyHistory && dgvAssm.SelectedRows != null && dgvAssm.SelectedRows.Count > 0;
			bool bOnlyOneSelected = false;
			bool bOneSelectedIsRush = false;
			bool bOneSelectedIsNormal = false;


			if (bRowSelected)
			{
				bOnlyOneSelected = dgvAssm.SelectedRows.Count == 1;
				// Each selected row sets the rush or normal flag, so a mixed selection shows both
				// the rush and remove-rush commands.
				foreach (DataGridViewRow selectedRow in dgvAssm.SelectedRows)
				{
					var eAssemblySequenceSchedule = (AssemblySequenceSchedule)selectedRow.Tag;

					if (eAssemblySequenceSchedule != null)
					{
						if (eAssemblySequenceSchedule.AssemblySequence.Rush)
						{
							bOneSelectedIsRush = true;
						}
						else
						{
							bOneSelectedIsNormal = true;
						}
					}
				}
			}


			// ToolStrip buttons
			this.btnRush.Visible = bOneSelectedIsNormal;
			this.rushToolStripMenuItem.Visible = bOneSelectedIsNormal;
			this.btnRemoveRush.Visible = bOneSelectedIsRush;
			this.removeRushToolStripMenuItem.Visible = bOneSelectedIsRush;
			this.btnRework.Enabled = bOnlyOneSelected;
			// History can be toggled with no selection or exactly one row selected, but not with
			// several.
			this.toolStripButtonHistory.Enabled = !bRowSelected | bOnlyOneSelected;

			// Context Menu items
			this.reworkToolStripMenuItem.Enabled = bOnlyOneSelected;
			this.toolStripButtonDetails.Enabled = bOnlyOneSelected;
			this.detailsToolStripMenuItem.Enabled = bOnlyOneSelected;

			this.btnRework.Visible = !bDisplyHistory;
			this.reworkToolStripMenuItem.Visible = !bDisplyHistory;

			// Details stay hidden in history mode and in WorkOrder display mode.
			var bShowDetails = !bDisplyHistory && DisplayDetails(m_eCurrentDisplay);
			this.toolStripButtonDetails.Visible = bShowDetails;
			this.detailsToolStripMenuItem.Visible = bShowDetails;
			this.toolStripButtonPaperwork.Visible = !bDisplyHistory;
			this.paperworkToolStripMenuItem.Visible = !bDisplyHistory;
			// Edit permission sets only the Enabled state of the rush commands, so they can be
			// visible yet disabled.
			this.btnRush.Enabled = m_AllowEditWorkOrder;
			this.rushToolStripMenuItem.Enabled = m_AllowEditWorkOrder;
			this.btnRemoveRush.Enabled = m_AllowEditWorkOrder;
			this.removeRushToolStripMenuItem.Enabled = m_AllowEditWorkOrder;
		}
	}

}
