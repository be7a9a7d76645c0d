/*
 * Supplies a DataGridView column whose cells hold DateTime values and are edited with a
 * DateTimePicker. The column carries the date range and the checkbox setting. Each time a cell
 * starts editing, CalendarCell copies these onto the grid's shared editing control and loads the
 * cell's value into it. The picker reports edits by marking the current cell dirty, and its
 * formatted value is the text the grid turns back into the cell's value, empty when a shown
 * checkbox is cleared.
 */
using System;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// A grid column of dates edited with a date picker: between MinDate and MaxDate, and, with
    /// ShowCheckbox, clearable (an unchecked picker stores no date).
    /// </summary>
    public class CalendarColumn : DataGridViewColumn
    {
        /// <summary>
        /// The CalendarCell passed here is the cell template, so cells of new rows are
        /// CalendarCells.
        /// </summary>
        public CalendarColumn() : base(new CalendarCell())
        {
        }

        public bool ShowCheckbox { get; set; }

        public DateTime MinDate { get; set; } = DateTimePicker.MinimumDateTime;

        public DateTime MaxDate { get; set; } = DateTimePicker.MaximumDateTime;

        /// <summary>
        /// base.Clone copies only what DataGridViewColumn itself knows, so the three added settings
        /// are copied here; without this a cloned column would fall back to the full picker range
        /// and no checkbox.
        /// </summary>
        public override object Clone()
        {
            CalendarColumn clone = (CalendarColumn)base.Clone();
            clone.ShowCheckbox = ShowCheckbox;
            clone.MinDate = MinDate;
            clone.MaxDate = MaxDate;
            return clone;
        }
    }

    /// <summary>A cell of a CalendarColumn: shows the date as a short date and edits it with a date picker.</summary>
    public class CalendarCell : DataGridViewTextBoxCell
    {
        public CalendarCell()
        {
            // "d" is the current culture's short date pattern, so the time part of a value is not
            // displayed.
            Style.Format = "d";
        }

        public override Type EditType
        {
            get { return typeof(CalendarEditingControl); }
        }

        public override Type ValueType
        {
            get { return typeof(DateTime); }
        }

        /// <summary>
        /// A new row starts as DBNull, which InitializeEditingControl treats as no date: the picker
        /// opens on today, unchecked.
        /// </summary>
        public override object DefaultNewRowValue
        {
            get { return DBNull.Value; }
        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Not the text box cell's own set-up: under Mono it puts its text box in the picker's place.
            CalendarEditingControl picker = (CalendarEditingControl)DataGridView.EditingControl;
            // Needed before any Value change below, since OnValueChanged reports to this grid.
            picker.EditingControlDataGridView = DataGridView;
            CalendarColumn column = OwningColumn as CalendarColumn;
            if (column != null)
            {
                // The picker throws when given a Value outside MinDate..MaxDate, so both the
                // cell's date and today (for an empty cell) must lie within the column's range.
                picker.MinDate = column.MinDate;
                picker.MaxDate = column.MaxDate;
                picker.ShowCheckBox = column.ShowCheckbox;
            }
            object value = Value;
            // DBNull, null or a value of any other type counts as no date.
            if (value is DateTime)
            {
                picker.Value = (DateTime)value;
                picker.Checked = true;
            }
            else
            {
                picker.Value = DateTime.Today;
                // With ShowCheckbox the unchecked picker's formatted value is empty, so committing
                // without a change stores no date; without ShowCheckbox Checked is not consulted
                // and today's date is returned.
                picker.Checked = false;
            }
        }
    }

    /// <summary>The date picker a CalendarCell is edited with.</summary>
    public class CalendarEditingControl : DateTimePicker, IDataGridViewEditingControl
    {
        public CalendarEditingControl()
        {
            // Short format matches the cell's "d" display; CalendarWithTimeCell switches it to
            // Custom.
            Format = DateTimePickerFormat.Short;
        }

        public DataGridView EditingControlDataGridView { get; set; }

        public object EditingControlFormattedValue
        {
            // Uses CustomFormat only when Format is Custom, so a picker set up by
            // CalendarWithTimeCell returns text that includes the time, while a plain one returns
            // the short date.
            get { return ShowCheckBox && !Checked ? string.Empty : Value.ToString(Format == DateTimePickerFormat.Custom ? CustomFormat : "d"); }
            set
            {
                DateTime date;
                // Anything other than parseable text in the current culture is ignored and Value
                // stays as it was; an empty string does not parse, so it never clears the
                // checkbox.
                if (value is string && DateTime.TryParse((string)value, out date))
                    Value = date;
            }
        }

        public int EditingControlRowIndex { get; set; }

        /// <summary>
        /// Set by OnValueChanged on each change of Value.
        /// </summary>
        public bool EditingControlValueChanged { get; set; }

        public Cursor EditingPanelCursor
        {
            get { return base.Cursor; }
        }

        public bool RepositionEditingControlOnValueChange
        {
            // False: the grid keeps the picker's size and position when its value changes.
            get { return false; }
        }

        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Only the font is taken from the cell style; colours and alignment are not applied.
            Font = dataGridViewCellStyle.Font;
        }

        public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
        {
            // Masking with Keys.KeyCode drops modifiers, so Shift+Left or Ctrl+Home are also kept
            // by the picker for moving between and changing date parts.
            switch (key & Keys.KeyCode)
            {
                case Keys.Left:
                case Keys.Up:
                case Keys.Down:
                case Keys.Right:
                case Keys.Home:
                case Keys.End:
                case Keys.PageDown:
                case Keys.PageUp:
                    return true;
                default:
                    // Any other key, such as Tab or Enter, goes to the grid whenever the grid
                    // wants it, so it can move or commit.
                    return !dataGridViewWantsInputKey;
            }
        }

        public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
        {
            return EditingControlFormattedValue;
        }

        /// <summary>
        /// Nothing to prepare; selectAll is ignored.
        /// </summary>
        public void PrepareEditingControlForEdit(bool selectAll)
        {
        }

        /// <summary>
        /// Runs on any change of Value, by the user or by code, and marks the grid's current cell
        /// dirty so the new value is committed when editing ends.
        /// </summary>
        protected override void OnValueChanged(EventArgs eventargs)
        {
            EditingControlValueChanged = true;
            if (EditingControlDataGridView != null)
                EditingControlDataGridView.NotifyCurrentCellDirty(true);
            base.OnValueChanged(eventargs);
        }
    }
}
