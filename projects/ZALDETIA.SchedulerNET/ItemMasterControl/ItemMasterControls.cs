using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.Controls
{
    /// <summary>A combo box that completes what is typed from its items.</summary>
    public class AutoCompleteComboBox : ComboBox
    {
    }

    /// <summary>A read-only text panel.</summary>
    public class TextControl : UserControl
    {
    }
}

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>A combo box whose items are checked in its drop-down list.</summary>
    public class CheckBoxComboBox : ComboBox
    {
    }
}

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>An item master's location (bins, reorder levels) in one branch.</summary>
    public class ItemLocationControl : UserControl
    {
    }

    /// <summary>The item masters to reorder, by branch.</summary>
    public class ItemMasterReorderSummary : UserControl
    {
    }
}

namespace ZALDETIA.TransactionControl
{
    /// <summary>Which journal entries the transaction screen shows.</summary>
    public class JournalPreferences
    {
    }
}

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Why a work order goes on back order.</summary>
    public class BackOrderReason
    {
    }

    /// <summary>A binding list that sorts by the column its grid asks for.</summary>
    public class SortableBindingList<T> : BindingList<T>
    {
    }

    /// <summary>A grid column choosing a value of the enum.</summary>
    public class DataGidViewEnumComboBoxColumn<T> : DataGridViewComboBoxColumn
    {
    }
}
