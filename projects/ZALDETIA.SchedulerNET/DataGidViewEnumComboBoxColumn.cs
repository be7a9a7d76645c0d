using System;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A grid combo box column offering the values of the enum T (ZALDETIA.SchedulerNET's view setup's summary type column).</summary>
    public class DataGidViewEnumComboBoxColumn<T> : DataGridViewComboBoxColumn where T : struct
    {
        public DataGidViewEnumComboBoxColumn(string DataPropertyName, string HeaderText)
        {
            this.DataPropertyName = DataPropertyName;
            this.HeaderText = HeaderText;
            ValueType = typeof(T);
            foreach (T value in Enum.GetValues(typeof(T)))
                Items.Add(value);
        }
    }
}
