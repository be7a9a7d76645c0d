// Written for the client form's dialogs (ClientDialogs/): their layout is built in
// code, a two-column table of labelled fields above a row of buttons.
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.AdministrativeUI
{
    internal static class DialogLayout
    {
        /// <summary>
        /// Sets the dialog's frame and returns the table (label, field) that fills it; the
        /// buttons given form the bottom row, the first OK and Cancel ones its accept and cancel
        /// buttons.
        /// </summary>
        internal static TableLayoutPanel Begin(Form form, string title, Icon icon, int width, int height, params Button[] buttons)
        {
            form.Text = title;
            if (icon != null)
            {
                form.Icon = icon;
            }
            form.StartPosition = FormStartPosition.CenterParent;
            form.ShowInTaskbar = false;
            form.MinimizeBox = false;
            form.MaximizeBox = false;
            form.ClientSize = new Size(width, height);

            TableLayoutPanel table = new TableLayoutPanel { Name = "tableFields", Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true, Padding = new Padding(6) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            form.Controls.Add(table);

            FlowLayoutPanel bottom = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36, Padding = new Padding(4) };
            for (int i = buttons.Length - 1; i >= 0; i--)
            {
                bottom.Controls.Add(buttons[i]);
                if (buttons[i].DialogResult == DialogResult.OK && form.AcceptButton == null)
                {
                    form.AcceptButton = buttons[i];
                }
                if (buttons[i].DialogResult == DialogResult.Cancel && form.CancelButton == null)
                {
                    form.CancelButton = buttons[i];
                }
            }
            form.Controls.Add(bottom);
            return table;
        }

        /// <summary>A button of that name and text that closes the dialog with the result (None: its Click decides).</summary>
        internal static Button Button(string name, string text, DialogResult result)
        {
            return new Button { Name = name, Text = text, DialogResult = result, AutoSize = true };
        }

        /// <summary>Adds a labelled row; a field that fills the row's height (a list, a grid) is docked to fill it.</summary>
        internal static T Row<T>(TableLayoutPanel table, string label, T field, bool fill = false) where T : Control
        {
            table.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left | AnchorStyles.Top, Padding = new Padding(0, 4, 0, 0) });
            table.RowStyles.Add(fill ? new RowStyle(SizeType.Percent, 100) : new RowStyle(SizeType.AutoSize));
            if (fill)
            {
                field.Dock = DockStyle.Fill;
            }
            else
            {
                field.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            }
            table.Controls.Add(field);
            return field;
        }

        internal static TextBox Text(TableLayoutPanel table, string name, string label, string value)
        {
            return Row(table, label, new TextBox { Name = name, Text = value ?? string.Empty });
        }
    }
}
