/*
 * This control is not a native control to C#. A special cell must be used in addition to the column
 * so that proper handling can occur.
 */

using System;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using System.Reflection;
using ZALDETIA.Controls;


namespace TrackPointMaintenance
{
    /// <summary>
    /// Column whose cells are edited through the auto-complete combo box defined below; each cell
    /// reads the column's MaxInputLength and DataSource every time it enters edit mode.
    /// </summary>
    public class DataGridViewAutoCompleteDropDownColumn : DataGridViewColumn
    {
        /// <summary>
        /// Table whose first column supplies the drop-down items; it is set only through the
        /// DataSource setter.
        /// </summary>
        private DataTable m_oDataSource;
     
        public DataGridViewAutoCompleteDropDownColumn()
            : base(new AutoCompleteDropDownCell())
        {

        }
        public int MaxInputLength { get; set; }

        public object DataSource
        {
            get { return m_oDataSource; }
            // Only a BindingSource whose DataSource is a DataView is accepted, and that view's
            // underlying table is stored. Any other value, including null, leaves the stored table
            // unchanged, so the property cannot be cleared this way.
            set
            {
                if (value != null && value != DBNull.Value && value is BindingSource)
                {
                    BindingSource _BindingSource = value as BindingSource;
                    if (_BindingSource.DataSource is DataView)
                    {
                        DataView dv = _BindingSource.DataSource as DataView;
                        if (dv != null)
                            m_oDataSource = dv.Table;
                    }
                }
            }
        }

        public override DataGridViewCell CellTemplate
        {
            get
            {
                return base.CellTemplate;
            }
            set
            {
                // A null template passes this check; any other value has its type tested against
                // AutoCompleteDropDownCell before it is stored.
                if (value != null && !value.GetType().IsAssignableFrom
                    (typeof(AutoCompleteDropDownCell)))
                    throw new InvalidCastException
                        ("Must be a AutoCompleteDropDownCell");
                base.CellTemplate = value;
            }
        }
       
    }

    /// <summary>
    /// Text cell holding a string value whose editing is done by
    /// AutoCompleteDropDownEditingControl, the type it reports through EditType.
    /// </summary>
    class AutoCompleteDropDownCell : DataGridViewTextBoxCell
    {
        private AutoCompleteDropDownEditingControl EditingDropDown { get; set; }

        public override void InitializeEditingControl
            (int rowIndex, object initialFormattedValue, DataGridViewCellStyle
            dataGridViewCellStyle)
        {
            base.InitializeEditingControl (rowIndex, initialFormattedValue,
            dataGridViewCellStyle);
            // After the base setup, the grid's current editing control is cast to the combo box
            // type so this cell can load its text, length limit and items.
            EditingDropDown = this.DataGridView.EditingControl as
            AutoCompleteDropDownEditingControl;

            // Null and DBNull show as empty text; any other value is cast straight to string, in
            // line with ValueType.
            if (this.Value != null && this.Value != DBNull.Value)
                EditingDropDown.Text = (string)this.Value;
            else
                EditingDropDown.Text = string.Empty;
                    // The settings are read again on every edit start, so changes to
                    // MaxInputLength or DataSource apply the next time a cell enters edit mode.
                    DataGridViewAutoCompleteDropDownColumn Column = this.OwningColumn as
                    DataGridViewAutoCompleteDropDownColumn;
                    EditingDropDown.MaxLength = Column.MaxInputLength;

            // Reinflate the drop down list values based on what has been set  
            // in the cell template.
            if (Column.DataSource != null)
            {
                // Clear list before filling it
                EditingDropDown.Items.Clear();

                // Get table to pull data source from
                DataTable dt = Column.DataSource as DataTable;

                // Only the first column of each row is used, and null or DBNull entries are
                // skipped. For example, rows "A", DBNull, "B" give the items "", "A", "B" once the
                // blank is inserted below.
                foreach (DataRow row in dt.Rows)
                {
                    if (row[0] != null && row[0] != DBNull.Value)
                        EditingDropDown.Items.Add(row[0]);
                }

                // The blank is inserted after the list is filled, so it always sits at index 0.
                EditingDropDown.Items.Insert(0, ""); // add an empty item at top of list so user can clear the value
            }
        }

        public override Type EditType
        {
            get
            {
                return typeof(AutoCompleteDropDownEditingControl);
            }
        }

        public override Type ValueType
        {
            get
            {
                return typeof(string);
            }
        }

        /// <summary>
        /// New rows start with an empty string rather than null.
        /// </summary>
        public override object DefaultNewRowValue
        {
            get
            {
                return string.Empty;
            }
        }
    }

    /// <summary>
    /// Combo box that serves as the grid's editing control. It reports its Text as the formatted
    /// value and marks the current cell dirty whenever the text or the selection changes.
    /// </summary>
    class AutoCompleteDropDownEditingControl : AutoCompleteComboBox, IDataGridViewEditingControl
    {
        private DataGridView m_oDataGridView;
        private bool m_bValueChanged;
        private int m_iRowIndex;

        /// <summary>
        /// Left empty, so the grid's cell style is not applied to this control.
        /// </summary>
        public void ApplyCellStyleToEditingControl(DataGridViewCellStyle 
            dataGridViewCellStyle)
        {
        }

        public DataGridView EditingControlDataGridView
        {
            get { return m_oDataGridView; }
            set { m_oDataGridView = value; }
        }

        public object EditingControlFormattedValue
        {
            get { return Text; }
            set { Text = (string)value; }
        }

        public int EditingControlRowIndex
        {
            get { return m_iRowIndex; }
            set { m_iRowIndex = value; }
        }

        public bool EditingControlValueChanged
        {
            get { return m_bValueChanged; }
            set { m_bValueChanged = value; }
        }

        public bool EditingControlWantsInputKey(Keys keyData,
            bool dataGridViewWantsInputKey)
        {
            // The mask drops modifier keys, so Shift+Down still counts as Down.
            Keys key = (keyData & Keys.KeyCode);
            // Up and Down are kept by the control for moving through its list; every other key
            // returns false and is left to the grid.
            if (key == Keys.Up || key == Keys.Down)
                return true;
            return false;
        }

        public Cursor EditingPanelCursor
        {
            get { return Cursor; }
        }

        public object GetEditingControlFormattedValue
            (DataGridViewDataErrorContexts context)
        {
            return Text;
        }

        /// <summary>
        /// Nothing is selected or reset here; InitializeEditingControl has already set the text.
        /// </summary>
        public void PrepareEditingControlForEdit(bool selectAll)
        {
        }

        public bool RepositionEditingControlOnValueChange
        {
            get { return false; }
        }


        /// <summary>
        /// This handler and OnTextChanged both set the changed flag and notify the grid, so typing
        /// and picking from the list are committed the same way.
        /// </summary>
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            m_bValueChanged = true;
            EditingControlDataGridView.NotifyCurrentCellDirty(true);
            base.OnSelectedIndexChanged(e);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            m_bValueChanged = true;
            EditingControlDataGridView.NotifyCurrentCellDirty(true);
            base.OnTextChanged(e);
        }
    }

    


}
