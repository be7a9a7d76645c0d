using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    /// <summary>Asks the mass maintenance to add item locations for the branches chosen.</summary>
    public delegate void AddItemLocationsHandler(object sender, AddItemLocationsEventArgs e);

    /// <summary>Builds the tree of a part's sub-parts from the parts database.</summary>
    public class PartTreeBuilder
    {
    }
}

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>Raised when an assembly sequence is picked.</summary>
    public delegate void AssemblySequenceClickedEventHandler(object sender, System.EventArgs e);

    /// <summary>Picks, adds and edits rework codes.</summary>
    public class FormAddEditReworkCodes : Form
    {
    }

    /// <summary>Asks whether to mark the loaded shipment as shipped.</summary>
    public class FormConfirmationMarkShipment : Form
    {
    }

    /// <summary>Edits a purchased part being received.</summary>
    public class FormEditPurchasedPart : Form
    {
    }

    /// <summary>A part sequence of an assembly that rework can reuse.</summary>
    public class ReworkAssemblyParts
    {
    }

    /// <summary>A rework code: why an order is reworked.</summary>
    public class ReworkCode
    {
    }

    /// <summary>A part of the assembly being reworked, as its grid row holds it.</summary>
    public class ReworkPartInfo
    {
    }

    /// <summary>The scan status panel, as the bar coding forms name it.</summary>
    public class ScanStatusControl : ZALDETIA.SchedulerNET.ScanStatusControl
    {
    }
}

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Raised when the tracking search is cleared.</summary>
    public delegate void ClearClick();

    /// <summary>Raised with what the tracking search looks for.</summary>
    public delegate void SearchClick(int searchOption, string searchString);

}

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>Shows and edits the setup charges of an invoice.</summary>
    public class FormSetupCharges : Form
    {
    }

    /// <summary>Shows and edits the insurance charges of an invoice.</summary>
    public class ViewInsuranceCharges : Form
    {
    }

    /// <summary>A packaging an invoice's shipment can be packed in, as the packaging list shows it.</summary>
    public class PackagingForInvoicing
    {
    }

    /// <summary>An entry of a search's choice list: its text and the statuses it stands for.</summary>
    public class StatusSearch
    {
    }
}

namespace ZALDETIA.InventoryManager
{

}

namespace ZALDETIA.ItemMasterControl
{

    /// <summary>Searches the parts database for a part.</summary>
    public class PartSearchForm : Form
    {
    }

    /// <summary>What the multilevel bill of materials viewer shows.</summary>
    public class MultiLevelBomViewerParameters
    {
    }

    /// <summary>One line of a multilevel bill of materials read from its XML.</summary>
    public class MultilevelBomWrapper
    {
    }
}

namespace TormeVex
{
    /// <summary>Shows and edits a multilevel bill of materials.</summary>
    public class MultilevelBomViewer : Form
    {
    }
}

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>An item of a check box combo box: its check state and the list item it stands for.</summary>
    public class CheckBoxComboBoxItem
    {
        public CheckBoxComboBoxItem(object Item)
        {
            ComboBoxItem = Item;
        }

        public object ComboBoxItem { get; private set; }

        /// <summary>Checking an item selects the list item it wraps, where that can be selected.</summary>
        public bool Checked
        {
            get
            {
                ISelectableItem item = ComboBoxItem as ISelectableItem;
                return item != null && item.Selected;
            }
            set
            {
                ISelectableItem item = ComboBoxItem as ISelectableItem;
                if (item != null)
                    item.Selected = value;
            }
        }
    }

    public interface ISelectableItem
    {
        bool Selected { get; set; }
    }

    /// <summary>
    /// The items of a check box combo box: each of a list's items (data rows, or objects) with the
    /// column or property shown for it and the one that is its value.
    /// </summary>
    public class ListSelectionWrapper<T> : List<ObjectSelectionWrapper<T>>
    {
        public ListSelectionWrapper(System.Collections.IEnumerable Items, string DisplayName, string ValueName)
        {
            foreach (T item in Items)
                Add(new ObjectSelectionWrapper<T>(item, this, DisplayName, ValueName));
        }

        /// <summary>The values of the checked items, separated by commas; empty when none is checked.</summary>
        public string SelectedValues
        {
            get { return string.Join(",", this.Where(i => i.Selected).Select(i => i.Value)); }
        }

        /// <summary>The names of the checked items, separated by commas.</summary>
        public string SelectedNames
        {
            get { return string.Join(", ", this.Where(i => i.Selected).Select(i => i.Name)); }
        }
    }

    /// <summary>A list item of a check box combo box with its name, value and check state.</summary>
    public class ObjectSelectionWrapper<T> : ISelectableItem
    {
        private readonly ListSelectionWrapper<T> m_Owner;
        private readonly string m_DisplayName;
        private readonly string m_ValueName;

        public ObjectSelectionWrapper(T Item, ListSelectionWrapper<T> Owner, string DisplayName, string ValueName)
        {
            this.Item = Item;
            m_Owner = Owner;
            m_DisplayName = DisplayName;
            m_ValueName = ValueName;
        }

        public T Item { get; private set; }
        public bool Selected { get; set; }

        public string Name
        {
            get { return Read(m_DisplayName); }
        }

        public string Value
        {
            get { return Read(m_ValueName); }
        }

        /// <summary>What the closed combo box shows: the names of all checked items.</summary>
        public string NameConcatenated
        {
            get { return m_Owner.SelectedNames; }
        }

        private string Read(string Member)
        {
            System.Data.DataRow row = Item as System.Data.DataRow;
            if (row != null)
                return System.Convert.ToString(row[Member]);
            System.Reflection.PropertyInfo property = Item == null ? null : Item.GetType().GetProperty(Member);
            return property == null ? System.Convert.ToString(Item) : System.Convert.ToString(property.GetValue(Item, null));
        }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>How a check box combo box draws its check boxes.</summary>
    public class CheckBoxProperties
    {
        public System.Drawing.Color ForeColor { get; set; } = System.Drawing.SystemColors.ControlText;
    }
}

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A client's address.</summary>
    public class ClientAddress
    {
    }

    /// <summary>Writes the status report's data file.</summary>
    public class CreateStatusReportXML
    {
    }

    /// <summary>Adds and edits the back order reasons.</summary>
    public class FormAddEditBackOrderReasons : Form
    {
    }

    /// <summary>Edits the fax cover of a document being faxed (an invoice, a purchase order).</summary>
    public class FormEditFax : Form
    {
    }

    /// <summary>Picks a new ship date.</summary>
    public class FormChangeShipDate : Form
    {
    }

    /// <summary>Picks a new shipping method.</summary>
    public class FormChangeShipMethod : Form
    {
    }

    /// <summary>Picks a new status.</summary>
    public class FormChangeStatus : Form
    {
    }

    /// <summary>Picks a view.</summary>
    public class FormChangeView : Form
    {
    }

    /// <summary>Shows the purchased parts that failed validation.</summary>
    public class FormDisplayPurchasedPartValidationMessages : Form
    {
    }

    /// <summary>Edits the variances of a purchase order's parts.</summary>
    public class FormEditVariance : Form
    {
    }

    /// <summary>Gives items (views, reports) to users.</summary>
    public class FormItemsToUser : Form
    {
    }

    /// <summary>Manages the views.</summary>
    public class FormManageViews : Form
    {
    }

    /// <summary>Edits a report's settings.</summary>
    public class FormReportSettingsNotView : Form
    {
    }

    /// <summary>Edits a view's search filter and sort.</summary>
    public class FormSetupViewFilter : Form
    {
    }

    /// <summary>Splits a work order.</summary>
    public class FormSplitWorkOrders : Form
    {
    }

    /// <summary>Picks reports to print, fax or view.</summary>
    public class ReportChooser : Form
    {
    }

    /// <summary>Shows a report's pages.</summary>
    public class ReportViewer : Form
    {
    }

    /// <summary>A message box.</summary>
    public class ZALDETIAMessageBox : Form
    {
    }

    /// <summary>Hands out the next number of a kind (purchase order numbers...).</summary>
    public class KeyManager
    {
    }

    /// <summary>Sorts a list view by a column.</summary>
    public class ListViewItemComparer
    {
    }

    /// <summary>The purchase lots of a purchase order.</summary>
    public class PurchaseLotCollection
    {
    }

    /// <summary>A field of the purchased parts view.</summary>
    public class PurchasedPartViewField
    {
    }

    /// <summary>A descending sort by a view column.</summary>
    public class SortByViewColumnDesc
    {
    }

    /// <summary>A view field read from XML data.</summary>
    public class XmlViewField
    {
    }

    /// <summary>A name with its integer ID (a shift, a branch).</summary>
    public class NameInt : TormeVex.NameValue.NameID
    {
    }

    public class NameIntList : System.Collections.Generic.List<NameInt>
    {
    }
}

namespace ZALDETIA.View
{
    /// <summary>A sort by a schedule view field.</summary>
    public class SortByScheduleViewField
    {
    }
}

namespace ZALDETIA.TransactionControl
{

}
