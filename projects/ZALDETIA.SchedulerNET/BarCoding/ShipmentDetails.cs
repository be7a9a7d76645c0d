using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The lower half of the load-to-shipment scan, written from its callers: the grid of the shipment's
    /// work orders (the rows the form hands in, filtered as it sets), the chosen work order's details
    /// with its picture, and the details of a scanned assembly sequence, shown when the form scans
    /// assemblies.
    /// </summary>
    public class ShipmentDetails : UserControl
    {
        private readonly DataGridView dgvWorkOrders = new DataGridView { Name = "dgvWorkOrders", Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false,
            AllowUserToDeleteRows = false, RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells };
        private readonly Panel panelDetails = new Panel { Dock = DockStyle.Bottom, Height = 110 };
        private readonly PictureBox pictureWorkOrder = new PictureBox { Name = "pictureWorkOrder", Dock = DockStyle.Left, Width = 100, SizeMode = PictureBoxSizeMode.Zoom };
        private readonly Label lblWorkOrderDetails = new Label { Name = "lblWorkOrderDetails", Dock = DockStyle.Fill };
        private readonly Label lblAssemblyDetails = new Label { Name = "lblAssemblyDetails", Dock = DockStyle.Right, Width = 300, Visible = false };

        public ShipmentDetails()
        {
            panelDetails.Controls.Add(lblWorkOrderDetails);
            panelDetails.Controls.Add(lblAssemblyDetails);
            panelDetails.Controls.Add(pictureWorkOrder);
            Controls.Add(dgvWorkOrders);
            Controls.Add(panelDetails);
            dgvWorkOrders.SelectionChanged += (sender, e) => ShowWorkOrderDetails();
        }

        public void Initialize(clsApplicationObject AppObject, BaseDataAccess DataAccess, SchedulerConfiguration Config)
        {
            ClearWODetails();
            ClearAssemblyDetails();
        }

        /// <summary>Shows the picture (the form's error image) beside the work order details.</summary>
        public void SetWOImage(Image Image)
        {
            pictureWorkOrder.Image = Image;
        }

        public void ClearWODetails()
        {
            lblWorkOrderDetails.Text = string.Empty;
            pictureWorkOrder.Image = null;
        }

        public void ClearAssemblyDetails()
        {
            lblAssemblyDetails.Text = string.Empty;
        }

        public void ShowAssemblyDetails(bool Show)
        {
            lblAssemblyDetails.Visible = Show;
        }

        public void SetAssemblyDetails(AssemblySequence Assembly)
        {
            lblAssemblyDetails.Text = "Assembly Sequence #" + Assembly.SequenceNumber + "\r\n" + Assembly.AssemblyName + " " + Assembly.AssemblyDescription
                + "\r\nWork Order #" + Assembly.WorkOrderNumber + (Assembly.IsLoaded ? "\r\nLoaded" : string.Empty);
        }

        /// <summary>Shows the shipment's work orders that the binding source lets through.</summary>
        public void PopulateWorkOrderGrid(BindingSource WorkOrders)
        {
            dgvWorkOrders.DataSource = WorkOrders;
        }

        public void ClearSelectedCells()
        {
            dgvWorkOrders.ClearSelection();
        }

        /// <summary>Selects the rows of the work order (adding to the selection) and shows its details.</summary>
        public void SelectWorkOrder(string WONumber, SqlConnection Connection)
        {
            foreach (DataGridViewRow row in dgvWorkOrders.Rows)
                if (WONumber == (row.DataBoundItem as DataRowView)?["WONumber"].ToString())
                    row.Selected = true;
        }

        /// <summary>Scrolls the grid to the first row of the work order.</summary>
        public void ScrollToRow(string WONumber)
        {
            foreach (DataGridViewRow row in dgvWorkOrders.Rows)
                if (WONumber == (row.DataBoundItem as DataRowView)?["WONumber"].ToString())
                {
                    if (row.Visible && dgvWorkOrders.DisplayedRowCount(false) > 0)
                        dgvWorkOrders.FirstDisplayedScrollingRowIndex = row.Index;
                    return;
                }
        }

        /// <summary>The details of the selected work order: each column of its row.</summary>
        private void ShowWorkOrderDetails()
        {
            if (dgvWorkOrders.SelectedRows.Count == 0 || !(dgvWorkOrders.SelectedRows[0].DataBoundItem is DataRowView row))
                return;
            string details = string.Empty;
            foreach (DataColumn column in row.Row.Table.Columns)
                details += column.ColumnName + ": " + row[column.ColumnName] + "\r\n";
            lblWorkOrderDetails.Text = details;
        }
    }
}
