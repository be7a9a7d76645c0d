// The dialog that lets the user pick which style groups a chart file save or load takes.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Valdezo.Glib.Design.Configuration
{
	public class StyleSelectionlDialog : Form
	{
		private CheckedListBox items = new CheckedListBox();
		private CheckBox nextTime = new CheckBox();

		public StyleSelectionlDialog()
		{
			Text = "Select Chart Styles";
			ClientSize = new Size(300, 320);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			items.CheckOnClick = true;
			items.SetBounds(10, 10, 280, 230);
			nextTime.Text = "Show this dialog next time";
			nextTime.SetBounds(10, 248, 280, 24);
			Button ok = new Button(), cancel = new Button();
			ok.Text = "OK";
			ok.DialogResult = DialogResult.OK;
			ok.SetBounds(130, 282, 75, 26);
			cancel.Text = "Cancel";
			cancel.DialogResult = DialogResult.Cancel;
			cancel.SetBounds(215, 282, 75, 26);
			AcceptButton = ok;
			CancelButton = cancel;
			Controls.AddRange(new Control[] { items, nextTime, ok, cancel });
		}

		/// <summary>Whether the dialog is shown on the next save or load.</summary>
		public bool NextTimeShow
		{
			get { return nextTime.Checked; }
			set { nextTime.Checked = value; }
		}

		/// <summary>Lists the style groups, all selected.</summary>
		public void SetSelectableItem(object[] styles)
		{
			items.Items.Clear();
			foreach (object style in styles)
				items.Items.Add(style, true);
		}

		/// <summary>The style groups the user left unchecked.</summary>
		public object[] UnSelectedItem
		{
			get
			{
				ArrayList list = new ArrayList();
				for (int i = 0; i < items.Items.Count; i++)
					if (!items.GetItemChecked(i))
						list.Add(items.Items[i]);
				return list.ToArray();
			}
		}
	}
}
