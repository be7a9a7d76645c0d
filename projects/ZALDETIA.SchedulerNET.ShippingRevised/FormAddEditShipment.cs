using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The add/edit shipment window, written from its callers: the shipment editor (AddEditShipmentControl, which acts fully only on a form
    /// named "AddEditShipment") with Save, which takes the editor's input (SaveInputs) and saves the shipment with its work order
    /// groups through the data access, and Close. The editor's Exception Report opens the shipment's report selection.
    /// </summary>
    public class FormAddEditShipment : Form
    {
        private readonly BaseDataAccess m_oDataAccess;
        private readonly AddEditShipmentControl addEditShipmentControl1 = new AddEditShipmentControl { Name = "addEditShipmentControl1", Dock = DockStyle.Fill };
        private readonly Button btnSave = new Button { Name = "btnSave", Text = "Save" };
        private readonly Button btnClose = new Button { Name = "btnClose", Text = "Close", DialogResult = DialogResult.Cancel };

        public FormAddEditShipment(clsApplicationObject AppObject, BaseDataAccess DataAccess, SchedulerConfiguration Config, Shipment Shipment, bool IsEdit)
        {
            m_oDataAccess = DataAccess;
            Name = "AddEditShipment";
            Text = IsEdit ? "Edit Shipment " + Shipment.ShipmentNumber : "Add Shipment";
            Size = new Size(1000, 760);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 35 };
            buttons.Controls.Add(btnClose);
            buttons.Controls.Add(btnSave);
            Controls.Add(addEditShipmentControl1);
            Controls.Add(buttons);
            CancelButton = btnClose;
            btnSave.Click += btnSave_Click;
            addEditShipmentControl1.PrintExceptionReport += shipment => PrintExceptionReport(shipment, AppObject);
            addEditShipmentControl1.Initialize(AppObject, DataAccess, Config, Shipment, IsEdit, false);
        }

        /// <summary>The summary's Exception Report: the shipment's report selection, which offers its exception reports when a group is loaded short.</summary>
        private void PrintExceptionReport(Shipment Shipment, clsApplicationObject AppObject)
        {
            using (ShippingReportSelection selection = new ShippingReportSelection())
            {
                selection.Initialize(new ShipmentList { Shipment }, m_oDataAccess, AppObject.User);
                selection.ShowDialog(this);
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            if (!addEditShipmentControl1.SaveInputs())
                return;
            m_oDataAccess.AddSmartShipment(addEditShipmentControl1.ShipmentObj, null);
            Text = "Edit Shipment " + addEditShipmentControl1.ShipmentObj.ShipmentNumber;
        }
    }
}
