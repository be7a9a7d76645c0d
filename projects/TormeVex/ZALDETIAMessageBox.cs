using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
	/// <summary>
	/// The suite's message box as a dialog its callers make and show themselves: the text is
	/// word-wrapped to the box, one button per choice of the buttons given, and ShowDialog returns
	/// the choice pressed.
	/// </summary>
	public partial class ZALDETIAMessageBox : Form
	{
		public ZALDETIAMessageBox(string Text, string Caption, MessageBoxButtons Buttons)
		{
			this.Text = Caption;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MinimizeBox = MaximizeBox = ShowInTaskbar = false;
			ClientSize = new Size(360, 140);
			FlowLayoutPanel panelButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
			Controls.Add(new Label { Name = "lblMessage", Text = Text, Dock = DockStyle.Fill, Padding = new Padding(10) });
			Controls.Add(panelButtons);
			DialogResult[] results;
			switch (Buttons)
			{
				case MessageBoxButtons.OKCancel: results = new[] { DialogResult.OK, DialogResult.Cancel }; break;
				case MessageBoxButtons.YesNo: results = new[] { DialogResult.Yes, DialogResult.No }; break;
				case MessageBoxButtons.YesNoCancel: results = new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel }; break;
				case MessageBoxButtons.RetryCancel: results = new[] { DialogResult.Retry, DialogResult.Cancel }; break;
				case MessageBoxButtons.AbortRetryIgnore: results = new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore }; break;
				default: results = new[] { DialogResult.OK }; break;
			}
			for (int i = results.Length - 1; i >= 0; i--)
				panelButtons.Controls.Add(new Button { Name = "btn" + results[i], Text = results[i].ToString(), DialogResult = results[i] });
			AcceptButton = (IButtonControl)panelButtons.Controls[panelButtons.Controls.Count - 1];
			CancelButton = (IButtonControl)panelButtons.Controls[0];
		}
	}
}
