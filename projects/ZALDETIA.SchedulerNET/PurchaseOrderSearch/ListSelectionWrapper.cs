using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>
    /// Written from its callers (FormPurchaseOrderSearch). A list a CheckBoxComboBox binds to:
    /// each source item wrapped with its name, its value (as text) and whether it is checked ("Selected", the
    /// combo's ValueMember). SelectedValues are the checked items' values, separated by commas.
    /// </summary>
    public class ListSelectionWrapper<T> : List<ObjectSelectionWrapper<T>>
    {
        public ListSelectionWrapper(IEnumerable Source, string DisplayNameProperty, string ValueProperty)
        {
            foreach (T item in Source)
                Add(new ObjectSelectionWrapper<T>(item, this, Read(item, DisplayNameProperty), Read(item, ValueProperty)));
        }

        /// <summary>A column of a row, or a property of any other item, as text.</summary>
        private static string Read(T Item, string Name)
        {
            DataRow row = Item as DataRow;
            object value = row != null ? row[Name] : TypeDescriptor.GetProperties(Item)[Name].GetValue(Item);
            return value == null ? string.Empty : value.ToString();
        }

        public string SelectedNames
        {
            get { return string.Join(", ", this.Where(i => i.Selected).Select(i => i.Name)); }
        }

        public string SelectedValues
        {
            get { return string.Join(",", this.Where(i => i.Selected).Select(i => i.Value)); }
        }
    }

    /// <summary>Written from its callers. One item of a ListSelectionWrapper.</summary>
    public class ObjectSelectionWrapper<T>
    {
        private readonly ListSelectionWrapper<T> m_oList;

        public ObjectSelectionWrapper(T Item, ListSelectionWrapper<T> List, string Name, string Value)
        {
            this.Item = Item;
            m_oList = List;
            this.Name = Name;
            this.Value = Value;
        }

        public T Item { get; }
        public string Name { get; }
        public string Value { get; }
        public bool Selected { get; set; }

        /// <summary>The names of every checked item of the list, as the combo box shows them.</summary>
        public string NameConcatenated
        {
            get { return m_oList.SelectedNames; }
        }
    }
}
