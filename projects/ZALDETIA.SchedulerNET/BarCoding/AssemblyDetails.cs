/*
 * Shows an assembly sequence as text beside its picture; SetDetails and SetImage share no state,
 * so a caller sets each on its own and neither clears the other.
 */
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>The scanned assembly sequence's details and its line item's picture on the work order status and label scans, written from its callers.</summary>
    public class AssemblyDetails : UserControl
    {
        private readonly PictureBox pictureAssembly = new PictureBox { Name = "pictureAssembly", Dock = DockStyle.Left, Width = 160, SizeMode = PictureBoxSizeMode.Zoom };
        private readonly Label lblAssemblyDetails = new Label { Name = "lblAssemblyDetails", Dock = DockStyle.Fill };

        public AssemblyDetails()
        {
            Controls.Add(lblAssemblyDetails);
            // Added after the label, the picture sits further back in the z-order and docks left
            // first; the Fill label then takes only the remaining width.
            Controls.Add(pictureAssembly);
        }

        public void SetDetails(AssemblySequence Assembly)
        {
            // Values are concatenated as they are, so sequence 3 starts with "Assembly Sequence
            // #3".
            lblAssemblyDetails.Text = "Assembly Sequence #" + Assembly.SequenceNumber + "\r\n" + Assembly.AssemblyName + " " + Assembly.AssemblyDescription
                + "\r\nWork Order #" + Assembly.WorkOrderNumber + "\r\nSales Order #" + Assembly.SalesOrderNumber + "  " + Assembly.ClientName;
        }

        public void SetImage(Image Image)
        {
            pictureAssembly.Image = Image;
        }
    }
}
