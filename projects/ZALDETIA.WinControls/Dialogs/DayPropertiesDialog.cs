// Written from its caller, MonthCalendarControl: a calendar day's type, description
// and the colours its type is shown in. On OK they are set on the cell (Cell), which the caller
// saves and whose colours it gives the day type.
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class DayPropertiesDialog : CalendarEditDialog
	{
		private ComboBox cboType;
		private TextBox txtDescription;
		private Button btnBackColor, btnForeColor;
		public Cell Cell;

		public DayPropertiesDialog() : base("Day Properties") { }

		public DialogResult ShowDateProperties(Cell cell)
		{
			Cell = cell;
			AddField("Date", new Label()).Text = cell.CellDate.ToLongDateString();
			cboType = AddChoice("Type", Enum.GetValues(typeof(CalendarDayType)), cell.CellType);
			txtDescription = AddText("Description", cell.CalendarDayObject.Description);
			btnBackColor = AddColor("Back color", cell.BackColor);
			btnForeColor = AddColor("Fore color", cell.ForeColor);
			return ShowDialog();
		}

		private Button AddColor(string label, Color color)
		{
			Button button = AddField(label, new Button());
			button.BackColor = color;
			button.Click += new EventHandler(btnColor_Click);
			return button;
		}

		private void btnColor_Click(object sender, EventArgs e)
		{
			Button button = (Button)sender;
			using (ColorDialog dlg = new ColorDialog())
			{
				dlg.Color = button.BackColor;
				if (dlg.ShowDialog(this) == DialogResult.OK)
					button.BackColor = dlg.Color;
			}
		}

		protected override bool Apply()
		{
			Cell.CellType = (CalendarDayType)cboType.SelectedItem;
			Cell.CalendarDayObject.Type = Cell.CellType;
			Cell.CalendarDayObject.Description = txtDescription.Text;
			Cell.Text = txtDescription.Text;
			Cell.BackColor = btnBackColor.BackColor;
			Cell.ForeColor = btnForeColor.BackColor;
			return true;
		}
	}
}
