using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The rework code and back-order reason dialogs (no given file holds them) around ZALDETIA.SchedulerNET's
    /// select-edit controls: opened by the rework scan and the back-order reason control to pick
    /// one (Select, OK with one chosen), and from the scheduler's Setup menu to edit the codes or
    /// reasons and their groups (Edit, OK saves them through the control's CommitChanges).
    /// </summary>
    public abstract class FormSelectEditDialog : Form
    {
        private readonly Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
        private bool m_bEdit;

        protected void Host(Control Editor, string Title, bool Edit)
        {
            m_bEdit = Edit;
            Text = Title;
            Size = new System.Drawing.Size(700, 500);
            StartPosition = FormStartPosition.CenterParent;
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            buttons.Controls.AddRange(new Control[] { cancel, btnOK });
            Editor.Dock = DockStyle.Fill;
            Controls.Add(Editor);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = cancel;
            btnOK.Click += (sender, e) => { if (m_bEdit) { EndCurrentEdits(Editor); Commit(); } };
        }

        /// <summary>Runs the editor's Initialize. Mono's DataGridView sizes a bound grid's columns to
        /// all cells while it binds, over the new-row placeholder that has none yet, and fails; the
        /// grids' sizing is set back once they are bound.</summary>
        protected static void Bind(Control Editor, System.Action Initialize)
        {
            var grids = new System.Collections.Generic.Dictionary<DataGridView, DataGridViewAutoSizeColumnsMode>();
            Walk(Editor, grids);
            foreach (DataGridView grid in grids.Keys)
                grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
            Initialize();
            foreach (var grid in grids)
                grid.Key.AutoSizeColumnsMode = grid.Value;
        }

        private static void Walk(Control Parent, System.Collections.Generic.Dictionary<DataGridView, DataGridViewAutoSizeColumnsMode> Grids)
        {
            foreach (Control child in Parent.Controls)
            {
                if (child is DataGridView)
                    Grids[(DataGridView)child] = ((DataGridView)child).AutoSizeColumnsMode;
                Walk(child, Grids);
            }
        }

        /// <summary>Ends the edit of each grid's current row, as TrackPointMaintenance's tabs do before their save: a cell
        /// typed last reaches its row view when OK takes the focus, but the row stays in edit and the save skipped it.
        /// A new row is left as the grid keeps it (ending it would add the grid's empty new row).</summary>
        private static void EndCurrentEdits(Control Editor)
        {
            var grids = new System.Collections.Generic.Dictionary<DataGridView, DataGridViewAutoSizeColumnsMode>();
            Walk(Editor, grids);
            foreach (DataGridView grid in grids.Keys)
                if (grid.CurrentRow != null && grid.CurrentRow.DataBoundItem is System.Data.DataRowView view && view.IsEdit && !view.IsNew)
                    view.EndEdit();
        }

        protected abstract void Commit();

        protected abstract bool HasSelection { get; }

        /// <summary>Shows the dialog; OK only with an entry chosen.</summary>
        public DialogResult ShowSelectDialog()
        {
            return ShowDialog() == DialogResult.OK && HasSelection ? DialogResult.OK : DialogResult.Cancel;
        }
    }

    public class FormAddEditReworkCodes : FormSelectEditDialog
    {
        private readonly ReworkCodeSelectEditControl ctlCodes = new ReworkCodeSelectEditControl();

        public void Initialize(BaseDataAccess DataAccess)
        {
            Initialize(DataAccess, ReworkCodeSelectEditControl.ReworkCodeEditMode.Select);
        }

        public void Initialize(BaseDataAccess DataAccess, ReworkCodeSelectEditControl.ReworkCodeEditMode Mode)
        {
            Host(ctlCodes, "Rework codes", Mode == ReworkCodeSelectEditControl.ReworkCodeEditMode.Edit);
            Bind(ctlCodes, () => ctlCodes.Initialize(DataAccess, Mode));
        }

        public ReworkCode SelectedReworkCode { get { return ctlCodes.SelectedCode; } }

        protected override bool HasSelection { get { return SelectedReworkCode != null; } }

        protected override void Commit() { ctlCodes.CommitChanges(); }
    }

    public class FormAddEditBackOrderReasons : FormSelectEditDialog
    {
        private readonly BackOrderReasonSelectEditControl ctlReasons = new BackOrderReasonSelectEditControl();

        public void Initialize(BaseDataAccess DataAccess)
        {
            Initialize(DataAccess, BackOrderReasonSelectEditControl.BackOrderReasonEditMode.Select);
        }

        public void Initialize(BaseDataAccess DataAccess, BackOrderReasonSelectEditControl.BackOrderReasonEditMode Mode)
        {
            Host(ctlReasons, "Back order reasons", Mode == BackOrderReasonSelectEditControl.BackOrderReasonEditMode.Edit);
            Bind(ctlReasons, () => ctlReasons.Initialize(DataAccess, Mode));
        }

        public BackOrderReason SelectedBackOrderReason { get { return ctlReasons.SelectedReason; } }

        protected override bool HasSelection { get { return SelectedBackOrderReason != null; } }

        protected override void Commit() { ctlReasons.CommitChanges(); }
    }
}
