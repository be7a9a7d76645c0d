/*
 * Lets the user include or exclude dates from the work calendar for all or chosen master
 * schedules, paints those exclusions on a two-month calendar, and shows a change history on a
 * second tab. Initialize must run after construction, because it stores the data access object
 * that every other method uses and does the first loads. LoadExclusionDates fetches the month of
 * mfMonth.Date, fills m_dtExcludedDates and rebuilds the day styles; it runs again after each Add
 * and whenever the visible month changes. The schedule list keeps an "All" entry with ID -1 at
 * index 0 in step with the real schedules, and GetScheduleIDs turns it into an empty list for the
 * data layer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormWorkCalendar : Form
    {
        private HelpProvider hpHelpProvider;

        private const string HELP_FILE_NAME =
            "CalnoVio.chm";
        private const string HELP_FILE_TOPIC =
            "CalnoVio/The_Setup_Menu/Work_Calendar.htm";

        /// <summary>
        /// Set only by Initialize; until then every handler that touches it would fail.
        /// </summary>
        private BaseDataAccess m_oDataAccess;

		/// <summary>
		/// True while checkedListBoxSchedules_ItemCheck is itself changing check states, so the
		/// ItemCheck events raised by SetItemChecked return at once.
		/// </summary>
		private bool m_bChangingCheckState;
		/// <summary>
		/// Excluded dates of the loaded month mapped to the schedule IDs they apply to; an empty
		/// list marks a global exclusion. It is read by the tooltip handler.
		/// </summary>
		private Dictionary<DateTime, List<int>> m_dtExcludedDates;
		/// <summary>
		/// Schedule ID to name, rebuilt by LoadSchedules; the "All" entry is not in it.
		/// </summary>
		private Dictionary<int, String> m_dtMasterScheduleNames;
		/// <summary>
		/// Keeps the history column widths from being reset after the first load.
		/// </summary>
		private bool m_bSetHistoryColumnSizes;

		/// <summary>
		/// Wires F1 and the title bar help button to the work calendar topic in the help file.
		/// </summary>
		public FormWorkCalendar()
		{
			this.InitializeComponent();
			this.hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace =
				HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this,
				HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this,
				HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);
		}

        /// <summary>
        /// The order matters: the data access object is stored first, and mfMonth.Date is set to
        /// today before LoadExclusionDates reads it, so the current month loads first. Setting
        /// SelectedIndex last raises cboDateType_SelectedIndexChanged, which hides the range
        /// controls.
        /// </summary>
        public void Initialize(BaseDataAccess oDA)
        {
            m_oDataAccess = oDA;

            mfMonth.BeginInit();
            mfMonth.Date = DateTime.Today;
            mfMonth.Selection.Set(DateTime.Today);
            mfMonth.ApplyTheme(new ResourceSchedulingThemes.BlueTheme());
            mfMonth.EndInit();
            mfMonth.Invalidate();

			dgvHistory.AlternatingRowsDefaultCellStyle.BackColor =
				m_oDataAccess.SchedulerConfiguration.AlternateRowColor;

			LoadExclusionDates();
            LoadSchedules();

            cboDateType.SelectedIndex = 0;
        }

        private void LoadSchedules()
        {
            checkedListBoxSchedules.BeginUpdate();
            checkedListBoxSchedules.Items.Clear();

			// A new dictionary on each load; a ScheduleID returned twice by GetMasterSchedules
			// would make Add throw.
			m_dtMasterScheduleNames = new Dictionary<int, String>();

			// Add an "All" option
			MasterSchedule msAll = new MasterSchedule();
			// ID -1 at index 0 is what ItemCheck and GetScheduleIDs test for.
			msAll.Name = "All";
			msAll.ScheduleID = -1;
			checkedListBoxSchedules.Items.Add(msAll);

			// Now add the actual master schedules
			List<MasterSchedule> lsSchedules = m_oDataAccess.GetMasterSchedules();
			foreach (MasterSchedule s in lsSchedules)
			{
				checkedListBoxSchedules.Items.Add(s);

				m_dtMasterScheduleNames.Add(s.ScheduleID, s.Name);
			}

			checkedListBoxSchedules.EndUpdate();
        }

		private void LoadExclusionDates()
		{
			DateTime dtStart = DateTime.MinValue;
            DateTime dtEnd = DateTime.MinValue;

			// The range covers only the month of mfMonth.Date, e.g. a date in April 2008 gives 1
			// April to 30 April.
			dtStart = mfMonth.Date;
			dtStart = new DateTime(dtStart.Year, dtStart.Month, 1);
			dtEnd = new DateTime(dtStart.Year, dtStart.Month,
				DateTime.DaysInMonth(dtStart.Year, dtStart.Month));

			m_dtExcludedDates = m_oDataAccess.GetExclusionDatesForMasterSchedules(dtStart, dtEnd);

			mfMonth.BeginInit();
            // Cleared so that styles from a month loaded earlier do not stay painted.
            mfMonth.DayStyles.Clear();

			// Records whether some exclusion style already bolded today, so the fallback below
			// adds no second style for it.
			bool bIsTodaySpecialDate = false;
			foreach (KeyValuePair<DateTime, List<int>> dt in m_dtExcludedDates)
			{
                MindFusion.Scheduling.WinForms.DateStyle ds = 
                    new MindFusion.Scheduling.WinForms.DateStyle();
                ds.From = dt.Key;
                ds.To = dt.Key;

                // CompareTo returns 0 only on an exact match, time part included.
                if (ds.From.CompareTo(DateTime.Today) == 0)
				{
					ds.Style.HeaderFont = new System.Drawing.Font(
						mfMonth.ItemSettings.Style.HeaderFont,
						System.Drawing.FontStyle.Bold);
					bIsTodaySpecialDate = true;
				}
				//Global Blackout - entire org is blacked out
				if (dt.Value.Count == 0)
				{
					ds.Style.Brush = (MindFusion.Drawing.Brush)MindFusion.Drawing.GraphicObject.Deserialize("l:270;#FFF08080;#FFFFFFFF;0;0;0;0;");
				}
				else //MasterSchedule specific blackout
				{
					ds.Style.Brush = (MindFusion.Drawing.Brush)MindFusion.Drawing.GraphicObject.Deserialize("l:170;#FFF08000;#FFFFFFFF;0;0;0;0;");
				}
                mfMonth.DayStyles.Add(ds);
			}

			// A second query whose dates all get the brush used for global exclusions; these dates
			// are not added to m_dtExcludedDates, so they get no tooltip.
			List<DateTime> dtBlackouts = m_oDataAccess.GetExclusionDates(dtStart, dtEnd);
			foreach (DateTime dt in dtBlackouts)
			{
                MindFusion.Scheduling.WinForms.DateStyle ds =
                    new MindFusion.Scheduling.WinForms.DateStyle();
                ds.Style.Brush = (MindFusion.Drawing.Brush)MindFusion.Drawing.GraphicObject.Deserialize("l:270;#FFF08080;#FFFFFFFF;0;0;0;0;");
                ds.From = dt;
                ds.To = dt;

                if (ds.From.CompareTo(DateTime.Today) == 0)
				{
					ds.Style.HeaderFont = new System.Drawing.Font(
						mfMonth.ItemSettings.Style.HeaderFont,
						System.Drawing.FontStyle.Bold);
					bIsTodaySpecialDate = true;
				}
                mfMonth.DayStyles.Add(ds);
			}

			// Today is bolded even when no exclusion falls on it.
			if (!bIsTodaySpecialDate)
			{
                MindFusion.Scheduling.WinForms.DateStyle ds =
                    new MindFusion.Scheduling.WinForms.DateStyle();
                ds.From = DateTime.Today;
                ds.To = DateTime.Today;
				ds.Style.HeaderFont = new System.Drawing.Font(
					mfMonth.ItemSettings.Style.HeaderFont,
					System.Drawing.FontStyle.Bold);
				mfMonth.DayStyles.Add(ds);
			}

			mfMonth.EndInit();
		}

		private void RefreshHistory()
		{
			// Rebinding on each call picks up entries added since the last load.
			dgvHistory.DataSource = m_oDataAccess.GetExclusionDateHistory();

			if (!m_bSetHistoryColumnSizes)
			{
				// Assumes the returned data has columns named Date, Entry and UserName.
				dgvHistory.Columns["Date"].Width = 90;
				dgvHistory.Columns["Entry"].Width = 200;
				dgvHistory.Columns["UserName"].Width = 120;

				m_bSetHistoryColumnSizes = true;
			}
		}

        private void btnAdd_Click(object sender, EventArgs e)
        {
			// Nothing is saved when no schedule is checked.
			if (checkedListBoxSchedules.CheckedItems.Count == 0)
			{
				MessageBox.Show(this, "One or more schedules must be selected; To select all schedules, use" +
					" the 'All' checkbox.", this.Text);
				return;
			}

            // Values the chosen mode does not use stay at MinValue: a single date leaves the range
            // at MinValue and sDays empty, a range leaves dtDate at MinValue.
            DateTime dtDate = DateTime.MinValue;
            DateTime dtDatesStart = DateTime.MinValue;
            DateTime dtDatesEnd = DateTime.MinValue;
            String sDays = "";
            bool bDateExcluded = false;

			Cursor = Cursors.WaitCursor;

            if (cboDateType.SelectedIndex == 0) //single date
            {
                dtDate = dtpFrom.Value.Date;
            }
            else //date range
            {
                dtDatesStart = dtpFrom.Value.Date;
                dtDatesEnd = dtpTo.Value.Date;
                // Days are coded 1 for Sunday through 7 for Saturday, comma separated in that
                // order; Monday and Friday checked give "2,6".
                if (chkSunday.Checked)
                {
                    sDays = "1";
                    bDateExcluded = true;
                }
                if (chkMonday.Checked)
                {
                    if (sDays.Length > 0)
                    {
                        sDays += ",";
                    }
                    sDays += "2";
                    bDateExcluded = true;
                }
                if (chkTuesday.Checked)
                {
                    if (sDays.Length > 0)
                    {
                        sDays += ",";
                    }
                    sDays += "3";
                    bDateExcluded = true;
                }
                if (chkWednesday.Checked)
                {
                    if (sDays.Length > 0)
                    {
                        sDays += ",";
                    }
                    sDays += "4";
                    bDateExcluded = true;
                }
                if (chkThursday.Checked)
                {
                    if (sDays.Length > 0)
                    {
                        sDays += ",";
                    }
                    sDays += "5";
                    bDateExcluded = true;
                }
                if (chkFriday.Checked)
                {
                    if (sDays.Length > 0)
                    {
                        sDays += ",";
                    }
                    sDays += "6";
                    bDateExcluded = true;
                }
                if (chkSaturday.Checked)
                {
                    if (sDays.Length > 0)
                    {
                        sDays += ",";
                    }
                    sDays += "7";
                    bDateExcluded = true;
                }
                // A range with no day checked applies to every day of the week.
                if (!bDateExcluded)
                {
                    sDays = "1,2,3,4,5,6,7";
                }
            }

			// optInclude.Checked chooses between including (true) and excluding (false) the dates.
			m_oDataAccess.UpdateExclusionDates(optInclude.Checked, dtDate, dtDatesStart,
				dtDatesEnd, sDays, m_oDataAccess.User.UserID, GetScheduleIDs());

			// Reloads so the calendar shows the change at once.
			LoadExclusionDates();

			Cursor = Cursors.Default;
        }

		/// <summary>
		/// Returns the checked schedule IDs, or an empty list meaning all schedules once "All" is
		/// met. CheckedItems come in index order, so with "All" and one schedule checked, "All" at
		/// index 0 is met first and the list is empty.
		/// </summary>
		private List<int> GetScheduleIDs()
		{
			List<int> lsResult = new List<int>(); 

			foreach (MasterSchedule ms in checkedListBoxSchedules.CheckedItems)
			{
				if (ms.ScheduleID == -1) //all was selected, return an empty list
				{
					return new List<int>();
				}

				lsResult.Add(ms.ScheduleID);
			}

			return lsResult;
		}

        /// <summary>
        /// Each change of visible month reloads exclusions for the new mfMonth.Date.
        /// </summary>
        private void mfMonth_VisibleDateChanged(object sender,
            MindFusion.Scheduling.WinForms.DateChangedEventArgs e)
        {
			LoadExclusionDates();
        }

        private void cboDateType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 0 hides the range controls; the From picker then serves as the single date.
            if (cboDateType.SelectedIndex == 0) //single date
            {
                grpDays.Visible = false;
                lblTo.Visible = false;
                dtpTo.Visible = false;

                lblFrom.Text = "Date:";
            }
            else if (cboDateType.SelectedIndex == 1) //dates
            {
                grpDays.Visible = true;
                lblTo.Visible = true;
                dtpTo.Visible = true;

                lblFrom.Text = "From:";
                // Starts a new range as one day, from the From date to itself.
                dtpTo.Value = dtpFrom.Value;
            }
        }

        private void tabWorkCalendar_SelectedIndexChanged(object sender, EventArgs e)
        {
			// History loads only when its tab is shown.
			if (tabWorkCalendar.SelectedTab != null && tabWorkCalendar.SelectedTab == tpHistory)
			{
				RefreshHistory();
			}
        }

        private void tsbtnHistoryRefresh_Click(object sender, EventArgs e)
        {
			RefreshHistory();
        }

        private void mfMonth_DateClick(object sender, MindFusion.Scheduling.WinForms.ResourceDateEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                // A click on a day of the other displayed month makes that date mfMonth.Date, the
                // month LoadExclusionDates reads.
                if (mfMonth.Date.Month != e.Date.Month)
                {
                    mfMonth.Date = e.Date;
                }
            }
        }

		/// <summary>
		/// ItemCheck fires before the state changes: e.NewValue is the pending state while
		/// GetItemChecked(e.Index) still returns the old one.
		/// </summary>
		private void checkedListBoxSchedules_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			// Prevent reentrancy while changing check states below
			if (m_bChangingCheckState == true)
			{
				return;
			}
			m_bChangingCheckState = true;

			MasterSchedule ms = (MasterSchedule)checkedListBoxSchedules.Items[e.Index];

			//If the "All" option is checked, set all other options to checked
			if (ms.ScheduleID == -1 && e.NewValue == CheckState.Checked)
			{
				// Starts at 1 to skip "All" itself.
				for (int i = 1; i < checkedListBoxSchedules.Items.Count; i++)
				{
					checkedListBoxSchedules.SetItemChecked(i, true);
				}
			}
			else if (ms.ScheduleID == -1 && e.NewValue == CheckState.Unchecked)
			{
				//If checkbox for "All" is unchecked, set all others to unchecked
				for (int i = 1; i < checkedListBoxSchedules.Items.Count; i++)
				{
					checkedListBoxSchedules.SetItemChecked(i, false);
				}
			}
			else if (e.NewValue == CheckState.Unchecked)
			{
				//If a schedule is unchecked, set "All" checkbox to unchecked (if checked)
				if (checkedListBoxSchedules.GetItemChecked(0) == true)
				{
					checkedListBoxSchedules.SetItemChecked(0, false);
				}
			}
			else if (e.NewValue == CheckState.Checked)
			{
				//If a schedule is checked, check to see if (All) is the only unchecked option.
				bool bCheckAll = true;
				// The clicked item is skipped because its new state is not yet stored. With three
				// schedules, two already checked and the third being checked, the loop finds none
				// unchecked and "All" is checked.
				for (int i = 1; i < checkedListBoxSchedules.Items.Count; i++)
				{
					if (i != e.Index && !checkedListBoxSchedules.GetItemChecked(i))
					{
						bCheckAll = false;
						break;
					}
				}

				//Since all schedules are checked; set the (All) option.
				if (bCheckAll && !checkedListBoxSchedules.GetItemChecked(0))
				{
					checkedListBoxSchedules.SetItemChecked(0, true);
				}
			}

			m_bChangingCheckState = false;
		}

		private void mfMonth_TooltipDisplaying(object sender, MindFusion.Scheduling.WinForms.TooltipEventArgs e)
		{
			// Only dates in m_dtExcludedDates change the tooltip. A global exclusion has no IDs,
			// so its tooltip becomes an empty string; IDs without a known name are left out, and
			// the rest are sorted and shown one per line.
			if (m_dtExcludedDates.ContainsKey(e.Time))
			{
				List<string> schedNameList = new List<string>();
				foreach (int iSchedID in m_dtExcludedDates[e.Time])
				{
					if (m_dtMasterScheduleNames.ContainsKey(iSchedID))
					{
						schedNameList.Add(m_dtMasterScheduleNames[iSchedID]);
					}
				}

				schedNameList.Sort();
				e.Tooltip = string.Join(System.Environment.NewLine, schedNameList);
			}
		}
	}
}
