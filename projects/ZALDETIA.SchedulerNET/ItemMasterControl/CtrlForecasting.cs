/*
 * Shows an inventory forecast for a list of items: one tab per item holding a part info control,
 * and a chart below it that plots the running projected quantity from today to the To date against
 * the item's reorder point. Initialize must be called after construction. Tabs load their data
 * only when shown and cache it in each TabPage.Tag. Changing the From date refetches the current
 * tab's data, while changing the To date only changes the displayed range. Changes from a date
 * picker are held back until its calendar closes. The chart type, the 3D flag and the splitter
 * position round-trip through the preference list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;

using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;
using ZALDETIA.Errorhandler;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Inventory Forecasting control
    /// </summary>
    public partial class CtrlForecasting : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Taken from the data access object in Initialize and handed to every part info control
        /// built here.
        /// </summary>
        private SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// True while Initialize runs. The date, chart-type and option handlers check it, so
        /// setting the pickers, the combo box and the loaded preferences does not redraw the chart
        /// before the data is in place. tcMain_SelectedIndexChanged does not check it.
        /// </summary>
        private bool m_Loading;
        /// <summary>
        /// Index of the shown tab. InitializeTabData adds one tab per item in list order, so this
        /// value also indexes _itemsToDisplay. A value of -1 means no tab is selected.
        /// </summary>
        private int m_iCurrentTab;
        /// <summary>
        /// Palette for the usage series, picked by the tab index modulo the palette size.
        /// </summary>
        private System.Collections.Generic.List<Color> m_lstTabColors;

        private List<InventoryItem> _itemsToDisplay = null;
        private BaseDataAccess _dataAccess = null;
        private List<int> _branchIDs = null;

        /// <summary>
        /// Set while this picker's calendar is dropped down. Its ValueChanged handler returns early
        /// while the flag is set, and CloseUp clears the flag and runs the handler once.
        /// </summary>
        private bool m_bFromCalendarIsOpen = false;
        private bool m_bToCalendarIsOpen = false;

        /// <summary>
        /// LoadPreferences matches saved entries on these names and GetCurrentPreferences writes
        /// them, so renaming one leaves entries saved under the old name unmatched.
        /// </summary>
        private const string PREF_SPLITTER = "SplitterPosition";
        private const string PREF_TO_DATE = "ToDateRange";
        private const string PREF_CHART_TYPE = "ChartTypeIndex";
        private const string PREF_CHART_3D = "Chart3d";

        #region Constructors

        public CtrlForecasting()
        {
            InitializeComponent();
            // Removes the designer's placeholder tab, so tabs exist only for items added by
            // InitializeTabData.
            this.tcMain.TabPages.Clear();
            this.m_lstTabColors = new System.Collections.Generic.List<Color>();
            this.m_lstTabColors.Add(Color.Blue);
            this.m_lstTabColors.Add(Color.DimGray);
            this.m_lstTabColors.Add(Color.Green);
            this.m_lstTabColors.Add(Color.Violet);
            this.m_lstTabColors.Add(Color.Orange);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Initialize the forecasting control
        /// </summary>
        public void Initialize(List<ZALDETIA.InventoryManager.InventoryItem> itemsToDisplay, BaseDataAccess dataAccess, List<int> branchIDs, ScanPreferencesList preferences, DateTime toDate)
        {
            // Set first so that the ValueChanged and SelectedIndexChanged events raised by the
            // assignments below are ignored by the guarded handlers.
            this.m_Loading = true;

            //sets default chart type so combobox is not empty
            this.comboBoxChartType.SelectedIndex = 0;

            _itemsToDisplay = itemsToDisplay;
            _dataAccess = dataAccess;
            _branchIDs = branchIDs;
            m_oSchedulerConfig = dataAccess.SchedulerConfiguration;
            this.dtFrom.Value = System.DateTime.Today;
            this.dtFrom.MaxDate = System.DateTime.Today;
            // A toDate in the past is replaced by today plus 60 days. For example, with toDate a
            // week ago, the range becomes today through today plus 60 days.
            dtTo.Value = toDate >= System.DateTime.Today ? toDate : dtFrom.Value.AddDays(60);
            dtTo.MinDate = System.DateTime.Today;

            // Runs while m_Loading is still true, so a restored chart type or 3D flag only takes
            // effect in the DisplayChartData call at the end.
            LoadPreferences(preferences);

            // On a first call with no items there are no tabs and SelectedIndex stays -1, so
            // DisplayChartData returns at once.
            if (_itemsToDisplay != null && _itemsToDisplay.Count > 0)
            {
                this.m_iCurrentTab = 0;
                // m_iCurrentTab is set to 0 beforehand because InitializeTabData restores whatever
                // value it holds as the selected tab.
                InitializeTabData();
                DisplayTabDataForCurrentTab();
            }
            this.m_Loading = false;
            // Drawn after m_Loading is cleared, so the chart reflects the restored chart type and
            // 3D option.
            DisplayChartData();
        }

        private void LoadPreferences(ScanPreferencesList preferences)
        {
            // Entries are applied only when the list is tagged for forecasting, and names other
            // than the three handled below are skipped. A value that Convert cannot parse throws
            // out to the caller of Initialize.
            if (preferences != null && preferences.Count > 0 && preferences.ScanPreferencesEnum == ScanPreferencesEnum.Forecasting)
            {
                foreach (ScanPreferences sp in preferences)
                {
                    switch (sp.Name)
                    {
                        case PREF_SPLITTER:
                            splitContainerMain.SplitterDistance = Convert.ToInt32(sp.Value);
                            break;
                        case PREF_CHART_TYPE:
                            comboBoxChartType.SelectedIndex = Convert.ToInt32(sp.Value);
                            break;
                        case PREF_CHART_3D:
                            chk3D.Checked = Convert.ToBoolean(sp.Value);
                            break;
                    }
                }
            }
        }

        public ScanPreferencesList GetCurrentPreferences()
        {
            // Writes the same three names that LoadPreferences reads, as strings that Convert
            // reads back, for example "291", "1" and "True".
            ScanPreferencesList list = new ScanPreferencesList() {ScanPreferencesEnum = ScanPreferencesEnum.Forecasting};

            //splitter
            ScanPreferences pref = new ScanPreferences();
            pref.Name = PREF_SPLITTER;
            pref.Value = splitContainerMain.SplitterDistance.ToString();
            list.Add(pref);

            //chart type
            pref = new ScanPreferences();
            pref.Name = PREF_CHART_TYPE;
            pref.Value = comboBoxChartType.SelectedIndex.ToString();
            list.Add(pref);

            //chart 3d
            pref = new ScanPreferences();
            pref.Name = PREF_CHART_3D;
            pref.Value = chk3D.Checked.ToString();
            list.Add(pref);


            return list;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The data-access call fills the current quantity and the production and purchase-order
        /// past-due totals through ref parameters, and returns row data in its first table. The
        /// result is null when no data set or no table comes back.
        /// </summary>
        private ForecastChartingData GetForecastDataForInventoryItem(InventoryItem item)
        {
            ForecastChartingData forecastData = null;
            try
            {
                double dblQty = 0;
                double dblQtyPOPastDue = 0;
                double dblQtyModulePastDue = 0;
                DateTime dtNextPODate = DateTime.MinValue;
                DateTime dtNextUsageDate = DateTime.MinValue;

                System.Data.DataSet dsForecast = null;

                #region Get data

                // dtFrom.Value is passed to the query, which is why dtFrom_ValueChanged refetches
                // data while a change to dtTo only affects the display.
                dsForecast = _dataAccess.GetInventoryForecastDetails(item.Code, false, dtFrom.Value, ref dtNextPODate,
                     ref dblQty, ref dblQtyModulePastDue, ref dblQtyPOPastDue, _branchIDs, ref dtNextUsageDate, false );

                #endregion

                if (dsForecast != null && dsForecast.Tables.Count > 0)
                {
                    forecastData = new ForecastChartingData();
                    foreach (DataRow row in dsForecast.Tables[0].Rows)
                    {
                        // Each row supplies a quantity, a date, a quantity type, a past-due flag
                        // and an optional document number.
                        double dblUsageQty = Convert.ToDouble(row["Qty"]);
                        DateTime dtUsageDate = Convert.ToDateTime(row["Date"]);
                        PartForecastData pfd = new PartForecastData();
                        pfd.QuantityType = (PartForecastDataType) row["QtyType"];
                        pfd.Quantity = dblUsageQty;
                        pfd.PastDue = Convert.ToBoolean(row["PastDue"]);
                        if (row["DocumentNumber"] != System.DBNull.Value)
                        {
                            pfd.DocumentNumber = row["DocumentNumber"].ToString();
                        }

                        // Rows with the same Date are grouped in one list under that exact
                        // DateTime key. DisplayChartData looks keys up by midnight dates, so a row
                        // whose Date carries a time of day is never charted.
                        if (forecastData.ForecastDateInfo.ContainsKey(dtUsageDate))
                        {
                            forecastData.ForecastDateInfo[dtUsageDate].Add(pfd);
                        }
                        else
                        {
                            List<PartForecastData> data = new List<PartForecastData>();
                            data.Add(pfd);
                            forecastData.ForecastDateInfo.Add(dtUsageDate, data);
                        }
                    }
                    forecastData.CurrentQty = dblQty;
                    forecastData.ProdPastDue = dblQtyModulePastDue;
                    forecastData.POPastDue = dblQtyPOPastDue;
                    forecastData.PartCode = item.Code;
                    forecastData.Item = item;
                }
            }
            catch (Exception err)
            {
                // Exceptions are shown in an error dialog instead of propagating, so callers must
                // allow for a null result.
                using (ErrorHandler errorHandler = new ErrorHandler(err))
                {
                    errorHandler.ShowDialog();
                }
            }
            return forecastData;
        }

        private void InitializeTabData()
        {
            // Clearing or adding tabs can fire tcMain_SelectedIndexChanged, which overwrites
            // m_iCurrentTab, so the saved value is put back afterwards.
            int iOldCurrent = m_iCurrentTab;
            // Clearing also drops every cached Tag, so each tab refetches its data when it is next
            // shown.
            this.tcMain.TabPages.Clear();
            int iIndex = 0;
            foreach (InventoryItem item in _itemsToDisplay)
            {
                // Each tab's key and text are the item code, and tabs are added in list order, so
                // tab i shows _itemsToDisplay[i]. With a duplicate code, IndexOfKey finds the
                // earlier tab, and the later tab gets no tooltip.
                this.tcMain.TabPages.Add(item.Code, item.Code);
                int iWhichTab = this.tcMain.TabPages.IndexOfKey(item.Code);
                TabPage myTabPage = tcMain.TabPages[iWhichTab];
                myTabPage.ToolTipText = item.Code;
                myTabPage.Text = item.Code;
                iIndex++;
            }

            this.m_iCurrentTab = iOldCurrent;
            // When this changes the selection, tcMain_SelectedIndexChanged loads and charts that
            // tab.
            this.tcMain.SelectedIndex = iOldCurrent;
        }

        private CtrlForecastingPartInfo GetForecastControlForData(ForecastChartingData data)
        {
            CtrlForecastingPartInfo ctrl = new CtrlForecastingPartInfo();
            // The control receives the data and configuration first, then MaxDate is set from the
            // To picker.
            ctrl.Initialize(data,this.m_oSchedulerConfig );
            ctrl.MaxDate = dtTo.Value;
            return ctrl;
        }
        private void DisplayTabDataForCurrentTab()
        {
            // Mono raises SelectedIndexChanged, with no tab selected, as the constructor clears the tabs.
            if (m_iCurrentTab < 0)
            {
                return;
            }
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

            //display the current tabs demand/maintenance details
            TabPage oTabPage = this.tcMain.TabPages[m_iCurrentTab];

            // Tag caches the loaded data, so a tab is fetched only once until the From date
            // changes or the tabs are rebuilt. A failed load leaves Tag null and the page empty,
            // so the fetch is retried on the next visit.
            ForecastChartingData data = (ForecastChartingData)oTabPage.Tag;
            if (data == null)
            {
                data = GetForecastDataForInventoryItem(_itemsToDisplay[m_iCurrentTab]);
                oTabPage.Tag = data;
                oTabPage.Controls.Clear();
                if (data != null)
                {
                    CtrlForecastingPartInfo ctrl = GetForecastControlForData(data);
                    // The part info control is made the page's only child, which
                    // RefreshCurrentTabData relies on.
                    ctrl.Parent = oTabPage;
                    ctrl.Dock = DockStyle.Fill;
                }
            }
            this.Cursor = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Displays the chart data for the current selected tab
        /// </summary>
        private void DisplayChartData()
        {
            // Reads the selection directly instead of trusting m_iCurrentTab, because this method
            // is also called from Initialize and from the option handlers.
            m_iCurrentTab = this.tcMain.SelectedIndex;
            if (m_iCurrentTab < 0)
            {
                return;
            }
            System.TimeSpan timeSpan = new System.TimeSpan(this.dtTo.Value.Ticks - this.dtFrom.Value.Ticks);
            ForecastChartingData data = (ForecastChartingData)this.tcMain.TabPages[m_iCurrentTab].Tag;
            // A tab with no loaded data gets an empty chart instead of keeping the previous tab's
            // series.
            if (data == null)
            {
                this.chartNew.Series.Clear();
                return;
            }

            string sUOM = "";
            if (!String.IsNullOrEmpty(data.Item.UnitOfStock))
            {
                sUOM = " (" + data.Item.UnitOfStock + ")";
            }

            // The starting balance adds the on-hand quantity to the production and purchase-order
            // past-due quantities, for example 100 + 20 + 30 = 150.
            double dblQty = data.CurrentQty + data.ProdPastDue + data.POPastDue;

            // A new chart area is built on every call, so the 3D settings start off and are only
            // turned on below when the box is checked. This is how unchecking the box takes
            // effect.
            System.Windows.Forms.DataVisualization.Charting.ChartArea oChartArea = new System.Windows.Forms.DataVisualization.Charting.ChartArea("Default");
            oChartArea.AxisX = new System.Windows.Forms.DataVisualization.Charting.Axis();
            oChartArea.AxisX.Title = "Usage Data";
            oChartArea.AxisY = new System.Windows.Forms.DataVisualization.Charting.Axis();
            oChartArea.AxisY.Title = "Forecasted quantity " + sUOM;

            if (this.chartNew.ChartAreas != null)
            {
                this.chartNew.ChartAreas.Clear();
            }
            this.chartNew.ChartAreas.Add(oChartArea);

            if (this.chartNew.Series != null)
            {
                this.chartNew.Series.Clear();
            }

            //reorder series for line for reorder point will be the same for all dates
            System.Windows.Forms.DataVisualization.Charting.Series oUsageSeriesReorder = new System.Windows.Forms.DataVisualization.Charting.Series("Reorder point");
            // Receives one point per day at the item's ReorderPoint, which draws a flat red line.
            oUsageSeriesReorder.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
            oUsageSeriesReorder.XValueType = System.Windows.Forms.DataVisualization.Charting.ChartValueType.DateTime;
            oUsageSeriesReorder.Color = Color.Red;


            System.Windows.Forms.DataVisualization.Charting.Series oUsageSeries = new System.Windows.Forms.DataVisualization.Charting.Series("Usage data");
            // The cases follow the combo box item order Area, Line, Spline, SplineArea. Any other
            // index keeps the series' default chart type.
            switch (comboBoxChartType.SelectedIndex)
            {
                case 0:
                    oUsageSeries.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area;
                    break;
                case 1:
                    oUsageSeries.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
                    break;
                case 2:
                    oUsageSeries.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Spline;
                    break;
                case 3:
                    oUsageSeries.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.SplineArea;
                    break;
            }
            oUsageSeries.XValueType = System.Windows.Forms.DataVisualization.Charting.ChartValueType.DateTime;
            // For example, the seventh tab (index 6) uses 6 % 5 = 1, which is DimGray.
            oUsageSeries.Color = this.m_lstTabColors[GetColorIndexForTabIndex(m_iCurrentTab)];

            if (chk3D.Checked)
            {
                chartNew.ChartAreas["Default"].Area3DStyle.Enable3D = true;
                chartNew.ChartAreas["Default"].Area3DStyle.PointDepth = 200;
                chartNew.ChartAreas["Default"].Area3DStyle.Rotation = 40;
            }

            // Steps a day at a time from today, not from dtFrom, up to and including the To date.
            // dblQty carries forward, so each point is a running balance: starting at 150, a day
            // with quantities -40 and +10 plots 120, and a day with no entries repeats the
            // previous value. Quantities are added as stored, so their sign decides whether the
            // line rises or falls.
            for (DateTime date = System.DateTime.Today; date <= this.dtTo.Value; date = date.AddDays(1))
            {
                if (data.ForecastDateInfo.ContainsKey(date))
                {
                    foreach (PartForecastData dateData in data.ForecastDateInfo[date])
                    {
                        dblQty += dateData.Quantity;
                    }
                }
                oUsageSeriesReorder.Points.AddXY(date, data.Item.ReorderPoint);
                oUsageSeries.Points.AddXY(date, dblQty);
            }


            // Clear the previous data
            this.chartNew.Series.Clear();
            // The usage series is added before the reorder line.
            this.chartNew.Series.Add(oUsageSeries);
            this.chartNew.Series.Add(oUsageSeriesReorder);


        }

        private void RefreshCurrentTabData()
        {
            // This relies on the part info control being the only child of the tab page, as both
            // loaders leave it; a tab whose data failed to load has no child.
            if (m_iCurrentTab < 0 || m_iCurrentTab >= this.tcMain.TabPages.Count
                || this.tcMain.TabPages[m_iCurrentTab].Controls.Count == 0)
            {
                return;
            }
            // Pushes the picker range to the part info control without refetching any data.
            CtrlForecastingPartInfo ctrl = ((CtrlForecastingPartInfo)this.tcMain.TabPages[m_iCurrentTab].Controls[0]);
            ctrl.MaxDate = this.dtTo.Value;
            ctrl.StartDate = this.dtFrom.Value;
        }
        #endregion

        #region Private Events
        private void dtTo_ValueChanged(object sender, EventArgs e)
        {
            // While the calendar is open, the change waits for dtTo_CloseUp, which calls back into
            // this handler once.
            if (m_bToCalendarIsOpen)
            {
                return;
            }
            
            if (!this.m_Loading)
            {
                // The To date only bounds the display, so the cached data is kept and only the
                // part info control and the chart are updated.
                RefreshCurrentTabData();
                DisplayChartData();
            }
        }

        private void dtFrom_ValueChanged(object sender, EventArgs e)
        {
            
            if (m_bFromCalendarIsOpen)
            {
                return;
            }
            
            // The bounds check skips the reload when no tab is selected or the index lies past the
            // current tab list.
            if (!this.m_Loading && m_iCurrentTab >= 0 && m_iCurrentTab < this.tcMain.TabPages.Count)
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                TabPage oTabPage = this.tcMain.TabPages[m_iCurrentTab];

                ForecastChartingData data = (ForecastChartingData)oTabPage.Tag;

                // Always refetches and ignores the cached Tag, because the query depends on the
                // From date. The new result replaces the page's control.
                data = GetForecastDataForInventoryItem(_itemsToDisplay[m_iCurrentTab]);
                oTabPage.Tag = data;
                oTabPage.Controls.Clear();
                if (data != null)
                {
                    CtrlForecastingPartInfo ctrl = GetForecastControlForData(data);
                    ctrl.Parent = oTabPage;
                    ctrl.Dock = DockStyle.Fill;
                }
                this.Cursor = System.Windows.Forms.Cursors.Default;
                RefreshCurrentTabData();
                DisplayChartData();
            }
        }

        private int GetColorIndexForTabIndex(int tabIndex)
        {
            return (tabIndex % this.m_lstTabColors.Count);
        }

        private void graphOptions_Changed(object sender, EventArgs e)
        {
            // Wired to the 3D check box.
            if (!this.m_Loading)
            {
                DisplayChartData();
            }
        }

        private void tcMain_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Not gated by m_Loading, so selection changes made during Initialize also load and
            // chart the newly selected tab.
            m_iCurrentTab = this.tcMain.SelectedIndex;
            DisplayTabDataForCurrentTab();
            DisplayChartData();
        }

        private void comboBoxChartType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!this.m_Loading)
            {
                DisplayChartData();
            }
        }

        private void dtFrom_DropDown(object sender, EventArgs e)
        {
            m_bFromCalendarIsOpen = true;
        }

        private void dtFrom_CloseUp(object sender, EventArgs e)
        {
            m_bFromCalendarIsOpen = false;
            // Runs the ValueChanged logic once with the final value, even when the date did not
            // change.
            dtFrom_ValueChanged(null, null);
        }

        private void dtTo_DropDown(object sender, EventArgs e)
        {
            m_bToCalendarIsOpen = true;
        }

        private void dtTo_CloseUp(object sender, EventArgs e)
        {
            m_bToCalendarIsOpen = false;
            // Applies the final To date once, after the calendar closes.
            dtTo_ValueChanged(null, null);
        }
        #endregion
    }

}
