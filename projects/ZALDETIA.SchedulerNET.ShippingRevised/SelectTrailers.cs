/*
 * Shows the trucks returned by GetAllTrucks in a single-select details list and lets the user pick
 * one. Each row keeps its Truck object in Tag. Initialize must run before the form is shown,
 * because the constructor only builds the empty columns and buttons. OK is enabled only while
 * exactly one row is selected, a double click closes with OK under the same condition, and
 * SelectedTruck reads the Truck back from the selected row's Tag.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The shipment trailer tab's trailer picker, written from its callers: the trailers of every branch, one a row;
    /// OK (or a double click) hands back the one picked as SelectedTruck.
    /// </summary>
    public class SelectTrailers : Form
    {
        /// <summary>
        /// HideSelection is off so the picked row stays highlighted when focus moves to the
        /// buttons.
        /// </summary>
        private readonly ListView lvTrailers = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false };
        /// <summary>
        /// Starts disabled so the dialog cannot close with OK before a row is picked.
        /// </summary>
        private readonly Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = false };
        private readonly Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        public SelectTrailers()
        {
            Text = "Select Trailer";
            Size = new Size(560, 360);
            StartPosition = FormStartPosition.CenterParent;
            foreach (string column in new[] { "Name", "Type", "Size", "Capacity", "Area Capacity", "Branch" })
                lvTrailers.Columns.Add(column, 85);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 35 };
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            Controls.Add(lvTrailers);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            lvTrailers.SelectedIndexChanged += (sender, e) => btnOK.Enabled = lvTrailers.SelectedItems.Count == 1;
            // Setting DialogResult closes the modal form, so a double click acts like OK only
            // while a single row is selected.
            lvTrailers.DoubleClick += (sender, e) => { if (btnOK.Enabled) DialogResult = DialogResult.OK; };
        }

        /// <summary>The trailer picked; null until one is.</summary>
        public Truck SelectedTruck
        {
            get { return lvTrailers.SelectedItems.Count == 1 ? (Truck)lvTrailers.SelectedItems[0].Tag : null; }
        }

        public void Initialize(BaseDataAccess DataAccess)
        {
            foreach (Truck truck in DataAccess.GetAllTrucks("0"))
                lvTrailers.Items.Add(new ListViewItem(new[] { truck.Name, truck.Type, truck.Size, truck.Capacity.ToString(), truck.AreaCapacity.ToString(), truck.BranchName }) { Tag = truck });
        }
    }
}
