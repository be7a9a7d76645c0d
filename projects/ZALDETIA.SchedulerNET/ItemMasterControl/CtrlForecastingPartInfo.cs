/*
 * Shows one item's inventory forecast. Initialize stores the forecast data and scheduler settings,
 * then DisplayData fills the summary labels and rebuilds the grid with one row per forecast entry
 * up to MaxDate, plus a single row for today. The running total starts at the on-hand quantity.
 * Past-dated entries do not change it, past-due production and purchase quantities are added once
 * at today's row, and each later entry adds its own quantity. AddCurrentDataRow then back-fills
 * the totals of past rows from today's figure. Initialize must run before DisplayData or the
 * MaxDate setter, since both read m_fcd.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    public partial class CtrlForecastingPartInfo : UserControl
    {
        private SchedulerConfiguration m_oSchedulerConfig = null;
        private InventoryManager.ForecastChartingData m_fcd = null;
        /// <summary>
        /// DateTime.MaxValue means no cutoff, so the break in DisplayData does not trigger until a
        /// smaller date is set.
        /// </summary>
        private DateTime m_dtMaxDate = DateTime.MaxValue;
        private DateTime m_dtStartDate = DateTime.Today;
        
        public CtrlForecastingPartInfo()
        {
            InitializeComponent();
        }
        
        public void Initialize(InventoryManager.ForecastChartingData fcd, SchedulerConfiguration config)
        {
            m_oSchedulerConfig = config;
            m_fcd = fcd;

            if (m_oSchedulerConfig != null)
            {
                lblProdPastDue.BackColor = m_oSchedulerConfig.AlternateRowColor;
                lblTotalCurrent.BackColor = m_oSchedulerConfig.AlternateRowColor;
            }

            DisplayData();
        }

        public void DisplayData()
        {
            // A null unit becomes empty, so the labels show bare numbers; otherwise a unit such as
            // "ea" becomes the suffix " (ea)".
            string stockUOM = m_fcd.Item.UnitOfStock ?? "";
            if (!String.IsNullOrEmpty(stockUOM))
                stockUOM = " (" + stockUOM + ")";

            textBoxDescription.Text = m_fcd.Item.Description;
            // The format "0.####" prints up to four decimals without trailing zeros, so 2.50 shows
            // as "2.5".
            lblCurrentOnHandQty.Text = m_fcd.CurrentQty.ToString("0.####") + stockUOM;
            lblProdPastDue.Text = m_fcd.ProdPastDue.ToString("0.####") + stockUOM;
            lblPurchasePastDue.Text = m_fcd.POPastDue.ToString("0.####") + stockUOM;
            // The total is on-hand plus both past-due amounts, for example 50 + 10 + 5 = 65; the
            // same sum becomes the running total on today's grid row.
            lblTotalCurrent.Text = (m_fcd.CurrentQty + m_fcd.ProdPastDue + m_fcd.POPastDue).ToString("0.####") + stockUOM;
            lblReorderPoint.Text = m_fcd.Item.ReorderPoint.ToString("0.####") + stockUOM;

            Double totalQty = m_fcd.CurrentQty;
            // The grid is cleared first because each MaxDate change runs this method again.
            dgvUsage.Rows.Clear();
            bool addTodayRow = false;

            if (m_fcd.ForecastDateInfo != null)
            {
                var keys = m_fcd.ForecastDateInfo.Keys;

                foreach (DateTime key in keys)
                {
                    // This uses break rather than continue, so it relies on the keys coming in
                    // ascending date order.
                    if (key > m_dtMaxDate)
                        break;

                    // The first key on or after today inserts today's row before that key's
                    // entries and adds the past-due quantities to the running total exactly once.
                    if (key >= DateTime.Today && !addTodayRow)
                    {
                        totalQty = totalQty + m_fcd.POPastDue + m_fcd.ProdPastDue;
                        AddCurrentDataRow(stockUOM, totalQty);
                        addTodayRow = true;
                    }

                    foreach (InventoryManager.PartForecastData pfd in m_fcd.ForecastDateInfo[key])
                    {
                        int row = dgvUsage.Rows.Add();
                        dgvUsage.Rows[row].Cells[colDate.Index].Value = key.ToShortDateString();

                        // Past-dated entries leave totalQty unchanged; their quantity is kept in
                        // Tag so AddCurrentDataRow can back-fill their running totals.
                        if (key < DateTime.Today)
                        {
                            if (pfd.PastDue)
                            {
                                dgvUsage.Rows[row].DefaultCellStyle.BackColor =
                                    Color.FromArgb(225, 225, 128);
                            }
                            else
                            {
                                dgvUsage.Rows[row].DefaultCellStyle.BackColor =
                                    Color.LightGray;
                            }

                            dgvUsage.Rows[row].Tag = pfd.Quantity;
                        }
                        else
                        {
                            // Sales order quantities are stored negative, which is why they are
                            // shown negated as demand, so they lower the total; PO and work order
                            // quantities raise it.
                            totalQty = totalQty + pfd.Quantity;

                            if (totalQty <= m_fcd.Item.ReorderPoint)
                                dgvUsage.Rows[row].DefaultCellStyle.BackColor = Color.OrangeRed;
                        }

                        if (pfd.QuantityType == InventoryManager.PartForecastDataType.SalesOrder)
                        {
                            // Negating shows a stored quantity of -5 as a demand of 5.
                            dgvUsage.Rows[row].Cells[colConsumedQty.Index].Value = (pfd.Quantity * -1).ToString("0.####") + stockUOM;
                            dgvUsage.Rows[row].Cells[colPurchasedQty.Index].Value = "";

                            if (!String.IsNullOrWhiteSpace(pfd.DocumentNumber))
                                dgvUsage.Rows[row].Cells[colDocument.Index].Value = "SO#" + pfd.DocumentNumber;
                        }
                        else //PO or Work Order
                        {
                            dgvUsage.Rows[row].Cells[colConsumedQty.Index].Value = "";
                            dgvUsage.Rows[row].Cells[colPurchasedQty.Index].Value = pfd.Quantity.ToString("0.####") + stockUOM;

                            if (!String.IsNullOrWhiteSpace(pfd.DocumentNumber))
                            {
                                string docNum = pfd.DocumentNumber;
                                if (pfd.QuantityType == InventoryManager.PartForecastDataType.PO)
                                    docNum = "PO#" + docNum;
                                dgvUsage.Rows[row].Cells[colDocument.Index].Value = docNum;
                            }
                        }

                        // For past-dated rows this value is provisional; AddCurrentDataRow
                        // overwrites it once today's total is known.
                        dgvUsage.Rows[row].Cells[colRunningTotal.Index].Value = totalQty.ToString("0.####") + stockUOM;
                    }
                }
            }

            //Add today's line if it hasn't been already
            if (!addTodayRow)
            {
                // This runs when there are no entries or every shown entry is past-dated, so
                // today's row is placed last.
                totalQty = totalQty + m_fcd.POPastDue + m_fcd.ProdPastDue;
                AddCurrentDataRow(stockUOM, totalQty);
                addTodayRow = true;
            }
        }

        private void AddCurrentDataRow(string stockUOM, Double runningTotal)
        {
            //Update past due rows

            Double prevRunTot = runningTotal;
            // The loop walks upward from the newest row and subtracts each tagged quantity. With
            // today's total at 65 and past tags of 10 and then -4, the later row shows 69 and the
            // earlier row shows 59. Untagged rows, meaning today and future rows, are skipped.
            for (int i = dgvUsage.Rows.Count - 1; i >= 0; i--)
            {
                if(dgvUsage.Rows[i].Tag != null)
                {
                   prevRunTot = prevRunTot - Convert.ToDouble(dgvUsage.Rows[i].Tag);
                    dgvUsage.Rows[i].Cells[colRunningTotal.Index].Value = prevRunTot.ToString("0.####") + stockUOM;
                }
            }

            int row = dgvUsage.Rows.Add();
            dgvUsage.Rows[row].Cells[colDate.Index].Value = DateTime.Today.ToShortDateString();
            dgvUsage.Rows[row].Cells[colDocument.Index].Value = "";
            dgvUsage.Rows[row].Cells[colConsumedQty.Index].Value = "";
            dgvUsage.Rows[row].Cells[colPurchasedQty.Index].Value = "";
            dgvUsage.Rows[row].Cells[colRunningTotal.Index].Value = runningTotal.ToString("0.####") + stockUOM;

            // Only the date cell turns red here, unlike future rows, which get an OrangeRed
            // background on the whole row.
            if (runningTotal <= m_fcd.Item.ReorderPoint)
                dgvUsage.Rows[row].Cells[colDate.Index].Style.BackColor = Color.Red;
        }

        public DateTime MaxDate
        {
            get
            {
                return m_dtMaxDate;
            }
            set
            {
                m_dtMaxDate = value;
                // Changing the cutoff rebuilds the grid immediately.
                DisplayData();
            }
        }

        public DateTime StartDate
        {
            get
            {
                return m_dtStartDate;
            }
            set
            {
                m_dtStartDate = value;
                DisplayData();
            }
        }
    }
}
