// Written from its caller, the schedules screen (its release to complete): the report of the parts below their
// reorder point that the release leaves in a text file, shown read only.
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormReportBelowReorderPoint : Form
    {
        private readonly TextBox txtReport = new TextBox { Name = "txtReport", Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false };

        public FormReportBelowReorderPoint()
        {
            Text = "Inventory Below Reorder Point";
            Size = new Size(640, 420);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(txtReport);
        }

        public void Initialize(string ReportFile, BaseDataAccess DataAccess)
        {
            txtReport.Text = File.ReadAllText(ReportFile);
        }
    }
}
