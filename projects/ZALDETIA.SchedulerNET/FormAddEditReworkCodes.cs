using System.Collections;
using System.Data;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The rework code and back-order reason dialogs the rework scan opens to pick one (no part
    /// holds them): the list the data access holds, OK with one chosen. Editing the codes and
    /// reasons (082's select-edit controls, left out) waits.
    /// </summary>
    public class FormSelectListEntry : Form
    {
        protected readonly ListBox lstEntries = new ListBox { Dock = DockStyle.Fill };
        private readonly Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };

        public FormSelectListEntry()
        {
            Controls.Add(lstEntries);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
            StartPosition = FormStartPosition.CenterParent;
            lstEntries.DoubleClick += (sender, e) => { if (lstEntries.SelectedItem != null) DialogResult = DialogResult.OK; };
        }

        protected void Fill(IEnumerable Entries)
        {
            lstEntries.Items.Clear();
            foreach (object entry in Entries)
                lstEntries.Items.Add(entry);
        }

        /// <summary>Shows the list; OK only with an entry chosen.</summary>
        public DialogResult ShowSelectDialog()
        {
            return ShowDialog() == DialogResult.OK && lstEntries.SelectedItem != null ? DialogResult.OK : DialogResult.Cancel;
        }
    }

    public class FormAddEditReworkCodes : FormSelectListEntry
    {
        public void Initialize(BaseDataAccess DataAccess)
        {
            Text = "Rework codes";
            Fill(DataAccess.GetAllReworkCodes());
        }

        public ReworkCode SelectedReworkCode { get { return lstEntries.SelectedItem as ReworkCode; } }
    }

    public class FormAddEditBackOrderReasons : FormSelectListEntry
    {
        public void Initialize(BaseDataAccess DataAccess)
        {
            Text = "Back order reasons";
            ArrayList reasons = new ArrayList();
            DataTable table = DataAccess.LoadAllBackOrderReasons().Tables["BackOrderReasons"];
            if (table != null)
                foreach (DataRow row in table.Rows)
                    reasons.Add(new BackOrderReason { BackOrderReasonID = System.Convert.ToInt32(row["BackOrderReasonID"]), Reason = System.Convert.ToString(row["Reason"]) });
            Fill(reasons);
        }

        public BackOrderReason SelectedBackOrderReason { get { return lstEntries.SelectedItem as BackOrderReason; } }
    }
}
