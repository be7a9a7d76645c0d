using System;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>What a search hands on: the option (0 sales order, 1 work order or line item, 2 assembly sequence, 3
    /// shipment) and the text.</summary>
    public delegate void SearchClick(int searchOption, string searchString);

    public delegate void ClearClick();

    /// <summary>Written from its callers (BaseTrackingControl and CompleteTrackingForm): the tracking
    /// window's search pane, a choice of what to search by (each shown with the user's right to it), the text, Search
    /// and Clear.</summary>
    public class TrackingSearchControl : UserControl
    {
        private static readonly string[] Options = { "Sales Order #", "Work Order / Line Item #", "Sequence #", "Shipment #" };
        private readonly RadioButton[] rbOptions = new RadioButton[Options.Length];
        private readonly TextBox txtSearch;

        public event SearchClick Search;
        public event ClearClick ClearClick;

        public TrackingSearchControl()
        {
            FlowLayoutPanel panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, WrapContents = false };
            panel.Controls.Add(new Label { Text = "Search by", AutoSize = true });
            for (int i = 0; i < Options.Length; i++)
                panel.Controls.Add(rbOptions[i] = new RadioButton { Text = Options[i], AutoSize = true, Name = "rbOption" + i });
            panel.Controls.Add(txtSearch = new TextBox { Width = 150, Name = "txtSearch" });
            Button btnSearch = new Button { Text = "Search", Name = "btnSearch" };
            btnSearch.Click += (s, e) => DoSearch();
            Button btnClear = new Button { Text = "Clear", Name = "btnClear" };
            btnClear.Click += (s, e) => { txtSearch.Text = string.Empty; ClearClick?.Invoke(); };
            panel.Controls.Add(btnSearch);
            panel.Controls.Add(btnClear);
            Controls.Add(panel);
        }

        /// <summary>Shows only the searches the user may make, the first of them chosen.</summary>
        public void Initialize(bool SalesOrderAllowed, bool WorkOrderAllowed, bool SequenceNumberAllowed, bool ShipmentAllowed)
        {
            bool[] allowed = { SalesOrderAllowed, WorkOrderAllowed, SequenceNumberAllowed, ShipmentAllowed };
            for (int i = 0; i < rbOptions.Length; i++)
                rbOptions[i].Visible = rbOptions[i].Enabled = allowed[i];
            rbOptions[Math.Max(0, Array.IndexOf(allowed, true))].Checked = true;
        }

        /// <summary>Chooses the option, shows the text and searches.</summary>
        public void SelectTrackingDisplay(int intSearchOption, string sSearchString)
        {
            rbOptions[intSearchOption].Checked = true;
            txtSearch.Text = sSearchString;
            DoSearch();
        }

        public void SetInitialFocus()
        {
            txtSearch.Focus();
        }

        /// <summary>Searches by the chosen option for the text, when there is any.</summary>
        public void DoSearch()
        {
            int option = Array.FindIndex(rbOptions, rb => rb.Checked);
            if (option >= 0 && txtSearch.Text.Trim().Length > 0)
                Search?.Invoke(option, txtSearch.Text.Trim());
        }
    }
}
