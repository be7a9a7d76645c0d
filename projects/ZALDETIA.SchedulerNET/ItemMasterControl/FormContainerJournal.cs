using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>A container's journal: each recorded move or quantity change, its date, title, message and the quantity before and after.</summary>
    public class FormContainerJournal : Form
    {
        private readonly ListView lvJournal = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, FullRowSelect = true };

        public FormContainerJournal(int ContainerID, BaseDataAccess DataAccess)
        {
            Text = "Container Journal";
            ClientSize = new Size(640, 320);
            foreach (string column in new[] { "Date", "Title", "Message", "Previous On Hand", "On Hand" })
                lvJournal.Columns.Add(column, 120);
            foreach (ContainerTransaction transaction in DataAccess.GetContainerTransaction(ContainerID))
                lvJournal.Items.Add(new ListViewItem(new[] { transaction.DateCreated.ToString(), transaction.Title, transaction.Message,
                    transaction.PrevOnHandQuantity.ToString(), transaction.OnHandQuantity.ToString() }));
            Controls.Add(lvJournal);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }
}
