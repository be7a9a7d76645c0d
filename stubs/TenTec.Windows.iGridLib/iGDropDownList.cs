// Stand-in for 10Tec iGrid's drop-down list (see iGrid.cs): the items a cell's value is chosen
// from; an item is found by its value, or by its text ignoring case.
using System;
using System.Collections.Generic;

namespace TenTec.Windows.iGridLib
{
    public partial class iGDropDownList : IiGDropDownControl
    {
        public iGDropDownList()
        {
            Items = new iGDropDownListItemCollection();
        }

        public iGDropDownListItemCollection Items { get; private set; }

        /// <summary>When true, a typed text takes the item of that text (GetItemByText).</summary>
        public bool AutoSubstitution { get; set; }

        public iGSearchAsTypeSettings SearchAsType { get; } = new iGSearchAsTypeSettings();

        public object SelectedItem { get; set; }

        public object GetItemByValue(object value, bool firstByOrder)
        {
            return Items.Find(item => Equals(item.Value, value));
        }

        public object GetItemByText(string text)
        {
            return Items.Find(item => string.Equals(item.Text, text, StringComparison.CurrentCultureIgnoreCase));
        }

        public object GetItemValue(object item)
        {
            iGDropDownListItem listItem = item as iGDropDownListItem;
            return listItem == null ? null : listItem.Value;
        }

        public int GetItemImageIndex(object item)
        {
            iGDropDownListItem listItem = item as iGDropDownListItem;
            return listItem == null ? -1 : listItem.ImageIndex;
        }
    }
}
