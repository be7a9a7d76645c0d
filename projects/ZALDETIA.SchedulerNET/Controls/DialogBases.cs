using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The frame of the scheduler's small dialogs: a body above an OK and a Cancel button; OK
    /// closes the dialog only when ValidateInput accepts what was entered.
    /// </summary>
    public class DialogBase : Form
    {
        protected readonly Panel Body = new Panel();
        protected readonly Button btnOK = new Button();
        protected readonly Button btnCancel = new Button();

        public DialogBase()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 140);
            Panel buttons = new Panel();
            buttons.Dock = DockStyle.Bottom;
            buttons.Height = 40;
            btnOK.Text = "OK";
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            btnOK.Anchor = btnCancel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnCancel.Location = new Point(buttons.Width - 90, 8);
            btnOK.Location = new Point(buttons.Width - 180, 8);
            buttons.Controls.Add(btnOK);
            buttons.Controls.Add(btnCancel);
            Body.Dock = DockStyle.Fill;
            Body.Padding = new Padding(8);
            Controls.Add(Body);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += delegate
            {
                if (ValidateInput())
                {
                    DialogResult = DialogResult.OK;
                    Close();
                }
            };
        }

        protected virtual bool ValidateInput()
        {
            return true;
        }

        /// <summary>Places a caption and a control on one row of the body.</summary>
        protected T AddRow<T>(string Caption, T Control, int Row) where T : Control
        {
            Label label = new Label();
            label.Text = Caption;
            label.AutoSize = true;
            label.Location = new Point(10, 14 + Row * 30);
            Control.Location = new Point(130, 10 + Row * 30);
            Control.Width = 200;
            Body.Controls.Add(label);
            Body.Controls.Add(Control);
            return Control;
        }
    }

    /// <summary>
    /// A dialog that lists rows (of a table, or objects) in a grid and hands back the row or rows
    /// chosen.
    /// </summary>
    public class ChooserDialog : DialogBase
    {
        protected readonly DataGridView Grid = new DataGridView();

        public ChooserDialog()
        {
            ClientSize = new Size(560, 360);
            FormBorderStyle = FormBorderStyle.Sizable;
            Grid.Dock = DockStyle.Fill;
            Grid.ReadOnly = true;
            Grid.AllowUserToAddRows = false;
            Grid.AllowUserToDeleteRows = false;
            Grid.RowHeadersVisible = false;
            Grid.MultiSelect = false;
            Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            Grid.CellDoubleClick += delegate(object sender, DataGridViewCellEventArgs e)
            {
                if (e.RowIndex >= 0)
                    btnOK.PerformClick();
            };
            Body.Controls.Add(Grid);
        }

        /// <summary>Shows the rows; the columns named are hidden.</summary>
        protected void Show(object Rows, params string[] HiddenColumns)
        {
            Grid.DataSource = Rows;
            foreach (string name in HiddenColumns)
            {
                if (Grid.Columns.Contains(name))
                    Grid.Columns[name].Visible = false;
            }
        }

        /// <summary>The data row (or object) of the chosen grid rows.</summary>
        protected List<object> ChosenItems
        {
            get
            {
                return Grid.SelectedRows.Cast<DataGridViewRow>().OrderBy(r => r.Index)
                    .Select(r => r.DataBoundItem is DataRowView ? ((DataRowView)r.DataBoundItem).Row : r.DataBoundItem).ToList();
            }
        }

        protected override bool ValidateInput()
        {
            if (Grid.SelectedRows.Count == 0)
            {
                MessageBox.Show(this, "Please choose a row.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            return true;
        }
    }
}
