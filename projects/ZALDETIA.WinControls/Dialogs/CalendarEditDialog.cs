// Written for the work calendar's edit dialogs: a form built in code with one
// labelled row per field and OK/Cancel. OK closes the dialog only when Apply takes the values.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// Subclasses add their rows in the order the fields should appear, after this constructor has
	/// run, and override Apply to copy the values back; AutoSize lets the form grow to fit whatever
	/// rows were added.
	/// </summary>
	public class CalendarEditDialog : Form
	{
		private TableLayoutPanel fields = new TableLayoutPanel();
		protected FlowLayoutPanel buttons = new FlowLayoutPanel();
		protected Button btnOK = new Button();

		public CalendarEditDialog(string title)
		{
			Text = title;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
			AutoSize = true;
			AutoSizeMode = AutoSizeMode.GrowAndShrink;
			fields.Dock = DockStyle.Fill;
			fields.AutoSize = true;
			// With two columns, each AddField call puts its label in the first cell and its
			// control in the second, so every field takes one row.
			fields.ColumnCount = 2;
			fields.Padding = new Padding(8);
			buttons.Dock = DockStyle.Bottom;
			buttons.AutoSize = true;
			// RightToLeft puts the first added button at the right edge, so Cancel ends up to the
			// right of OK.
			buttons.FlowDirection = FlowDirection.RightToLeft;
			Button btnCancel = new Button();
			btnCancel.Text = "Cancel";
			// Cancel closes through its DialogResult alone, while OK has none, so accepting always
			// passes through btnOK_Click and Apply.
			btnCancel.DialogResult = DialogResult.Cancel;
			btnOK.Text = "OK";
			btnOK.Click += new EventHandler(btnOK_Click);
			buttons.Controls.Add(btnCancel);
			buttons.Controls.Add(btnOK);
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			// The Fill panel is added before the Bottom strip, so the buttons take their space at
			// the bottom first and the fields fill the rest.
			Controls.Add(fields);
			Controls.Add(buttons);
		}

		protected T AddField<T>(string label, T control) where T : Control
		{
			Label l = new Label();
			l.Text = label;
			l.AutoSize = true;
			l.Anchor = AnchorStyles.Left;
			// Controls narrower than 200 pixels are widened to 200, and wider ones keep their
			// width.
			control.Width = Math.Max(control.Width, 200);
			fields.Controls.Add(l);
			fields.Controls.Add(control);
			return control;
		}

		protected TextBox AddText(string label, string text)
		{
			TextBox box = AddField(label, new TextBox());
			box.Text = text;
			return box;
		}

		protected ComboBox AddChoice(string label, Array items, object selected)
		{
			ComboBox box = AddField(label, new ComboBox());
			box.DropDownStyle = ComboBoxStyle.DropDownList;
			foreach (object item in items)
				box.Items.Add(item);
			box.SelectedItem = selected;
			return box;
		}

		protected NumericUpDown AddNumber(string label, decimal min, decimal max, decimal value, int decimals)
		{
			NumericUpDown box = AddField(label, new NumericUpDown());
			box.Minimum = min;
			box.Maximum = max;
			box.DecimalPlaces = decimals;
			// The value is clamped because NumericUpDown rejects a Value outside Minimum and
			// Maximum; with 0 to 23, a start hour of 30 shows as 23.
			box.Value = Math.Min(max, Math.Max(min, value));
			return box;
		}

		/// <summary>Takes the values into the edited object; false keeps the dialog open.</summary>
		protected virtual bool Apply()
		{
			return true;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// When Apply returns false, neither DialogResult nor Close runs, and the entered
			// values stay in the form.
			if (Apply())
			{
				DialogResult = DialogResult.OK;
				Close();
			}
		}
	}
}
