// Written for EditShiftForm and EditShiftInstanceForm: a list of shifts (description,
// start, hours) with Add, Edit and Delete through AddShiftDialog; each change is stored at once
// through the subclass, and the list is read again from the data access.
using System;
using System.Windows.Forms;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// The constructor leaves the list empty; a subclass must set m_oDataAccess and then call
	/// LoadShifts before anything is shown.
	/// </summary>
	public abstract class ShiftListForm : Form
	{
		protected ICalendarDataAccess m_oDataAccess;
		protected ListView lvShifts = new ListView();

		protected ShiftListForm(string title)
		{
			Text = title;
			StartPosition = FormStartPosition.CenterParent;
			Size = new System.Drawing.Size(420, 300);
			lvShifts.Dock = DockStyle.Fill;
			lvShifts.View = System.Windows.Forms.View.Details;
			lvShifts.FullRowSelect = true;
			lvShifts.MultiSelect = false;
			lvShifts.Columns.Add("Description", 180);
			lvShifts.Columns.Add("Start", 80);
			lvShifts.Columns.Add("Hours", 80);
			// A double-click uses the same handler as Edit, so it opens the selected row and does
			// nothing when no row is selected.
			lvShifts.DoubleClick += new EventHandler(btnEdit_Click);
			FlowLayoutPanel buttons = new FlowLayoutPanel();
			buttons.Dock = DockStyle.Bottom;
			buttons.AutoSize = true;
			buttons.FlowDirection = FlowDirection.RightToLeft;
			// Close has no click handler; its DialogResult closes the form. It is added first, so
			// RightToLeft places it at the far right and Add at the far left.
			AddButton(buttons, "Close", null).DialogResult = DialogResult.OK;
			AddButton(buttons, "Delete", new EventHandler(btnDelete_Click));
			AddButton(buttons, "Edit", new EventHandler(btnEdit_Click));
			AddButton(buttons, "Add", new EventHandler(btnAdd_Click));
			Controls.Add(lvShifts);
			Controls.Add(buttons);
		}

		private static Button AddButton(Control parent, string text, EventHandler click)
		{
			Button button = new Button();
			button.Text = text;
			if (click != null)
				button.Click += click;
			parent.Controls.Add(button);
			return button;
		}

		protected abstract ShiftCollection GetShifts();
		/// <summary>A new shift of the list's owner.</summary>
		protected abstract Shift NewShift();
		protected abstract void SaveShift(Shift shift);
		protected abstract void DeleteShift(Shift shift);

		protected void LoadShifts()
		{
			lvShifts.Items.Clear();
			foreach (Shift shift in GetShifts())
			{
				// Minutes are padded to two digits, so StartHour 8 with StartMinute 5 shows
				// "8:05"; hours use the default number format, so 7.5 shows "7.5".
				ListViewItem item = new ListViewItem(new string[] { shift.Description,
					string.Format("{0}:{1:00}", shift.StartHour, shift.StartMinute), shift.Duration.ToString() });
				// The Shift object in Tag is what Edit, Delete and ListedShifts read back.
				item.Tag = shift;
				lvShifts.Items.Add(item);
			}
		}

		private ShiftCollection ListedShifts()
		{
			// The edited shift is in this collection too; AddShiftDialog skips it by reference
			// when checking for overlaps.
			ShiftCollection shifts = new ShiftCollection();
			foreach (ListViewItem item in lvShifts.Items)
				shifts.Add((Shift)item.Tag);
			return shifts;
		}

		private void EditShift(Shift shift)
		{
			AddShiftDialog dlg = new AddShiftDialog();
			// The shift passed here is never null, so the dialog does not create a new one, and
			// dlg.Shift is this same object.
			dlg.Initialize(m_oDataAccess, shift, shift.ShiftOwnerID, shift.ShiftOwnerType, ListedShifts());
			if (dlg.ShowDialog(this) == DialogResult.OK)
			{
				// Only on OK has Apply written into the shift; it is then stored, and the list is
				// read again so the row shows the stored values.
				SaveShift(dlg.Shift);
				LoadShifts();
			}
		}

		private void btnAdd_Click(object sender, EventArgs e)
		{
			EditShift(NewShift());
		}

		private void btnEdit_Click(object sender, EventArgs e)
		{
			if (lvShifts.SelectedItems.Count > 0)
				EditShift((Shift)lvShifts.SelectedItems[0].Tag);
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			if (lvShifts.SelectedItems.Count > 0)
			{
				// The list is read again afterwards, so the row disappears only when the data
				// access has removed the shift.
				DeleteShift((Shift)lvShifts.SelectedItems[0].Tag);
				LoadShifts();
			}
		}
	}
}
