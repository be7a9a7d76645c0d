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
    /// <summary>Shows an item's usage chart.</summary>
    public class ChartForm : Form
    {
    }

    /// <summary>Picks an inventory report to print.</summary>
    public class ChooseReport : Form
    {
    }

    /// <summary>Asks to confirm an inventory change.</summary>
    public class FormConfirmationDialog : Form
    {
    }

    /// <summary>Edits the container types.</summary>
    public class FormContainerType : Form
    {
    }

    /// <summary>Edits an item's quantity in a container.</summary>
    public class FormEditItemContainer : Form
    {
    }

    /// <summary>Picks a container.</summary>
    public class FormSelectContainer : Form
    {
    }

    /// <summary>Unloads an item from a container to a branch.</summary>
    public class FormUnloadItemContainer : Form
    {
    }

    /// <summary>Shows the containers an item is in.</summary>
    public class FormViewContainer : Form
    {
    }

    /// <summary>Finds journal entries.</summary>
    public class FormFindJournal : Form
    {
    }

    /// <summary>The inventory transactions screen.</summary>
    public class TransactionMasterControl : UserControl
    {
    }
}

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>An item's usage by week.</summary>
    public class CtrlWeeklyUsage : UserControl
    {
    }

    /// <summary>The item masters to reorder, as a dashboard.</summary>
    public class Dashboard : UserControl
    {
    }

    /// <summary>Adds an item master to containers or removes it.</summary>
    public class FormAddDeleteContainer : Form
    {
    }

    /// <summary>Adds a free-on-board term.</summary>
    public class FormAddFreeOnBoard : Form
    {
    }

    /// <summary>Adds a purchase order shipping method.</summary>
    public class FormAddPOShippingMethod : Form
    {
    }

    /// <summary>Shows a container's journal.</summary>
    public class FormContainerJournal : Form
    {
    }

    /// <summary>Copies an item master under a new code.</summary>
    public class FormCopyItemMaster : Form
    {
    }

    /// <summary>Shows an item master's cost history.</summary>
    public class FormCostHistory : Form
    {
    }

    /// <summary>Edits an item master's labor costing.</summary>
    public class FormLaborCosting : Form
    {
    }

    /// <summary>Shows an item master's linked parts.</summary>
    public class FormLinkedParts : Form
    {
    }

    /// <summary>Edits the standard costs of item masters.</summary>
    public class FormStandardCosting : Form
    {
    }

    /// <summary>Searches the parts database for a part.</summary>
    public class PartSearchForm : Form
    {
    }

    /// <summary>Shows the vendors of a part.</summary>
    public class PartToVendorsList : Form
    {
    }

    /// <summary>Picks a branch.</summary>
    public class SelectBranch : Form
    {
    }

    /// <summary>Adds or edits a vendor's part.</summary>
    public class AddEditVendorPart : Form
    {
    }

    /// <summary>The inventory transfer requests.</summary>
    public class CtrlInventoryTransferRequest : UserControl
    {
    }

    /// <summary>Adds an inventory group.</summary>
    public class FormAddInventoryGroup : Form
    {
    }

    /// <summary>Updates the inventory classification for a date range.</summary>
    public class FormUpdateInventoryClassification : Form
    {
    }

    /// <summary>A kind of item master.</summary>
    public class InventoryItemType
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
    /// <summary>An item of a check box combo box: the check box and the item it stands for.</summary>
    public class CheckBoxComboBoxItem
    {
    }

    /// <summary>The items of a check box combo box, each wrapping a list item with its display and value.</summary>
    public class ListSelectionWrapper<T>
    {
    }

    /// <summary>A list item of a check box combo box with its display and value.</summary>
    public class ObjectSelectionWrapper<T>
    {
    }

    /// <summary>How a check box combo box draws its check boxes.</summary>
    public class CheckBoxProperties
    {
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

    /// <summary>Picks a vendor shipment.</summary>
    public class FormChooseVendorShipment : Form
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

    /// <summary>Shows the result of a vendor integration.</summary>
    public class FormIntegrationDialog : Form
    {
    }

    /// <summary>Gives items (views, reports) to users.</summary>
    public class FormItemsToUser : Form
    {
    }

    /// <summary>Edits the filters of a landed cost.</summary>
    public class FormLandedCostFilters : Form
    {
    }

    /// <summary>Picks landed cost templates.</summary>
    public class FormLandedCostTemplateChooser : Form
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

    /// <summary>Searches special order parts.</summary>
    public class FormSearchSpecialPartOrder : Form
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

    /// <summary>Picks vendor discount templates.</summary>
    public class FormVendorDiscountTemplateChooser : Form
    {
    }

    /// <summary>Edits the filters of a vendor discount template.</summary>
    public class FormVendorDiscountTemplateFilters : Form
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

    /// <summary>A purchase order approval tier of a user.</summary>
    public class POApprovalTier
    {
    }

    /// <summary>What a purchase order search looks for.</summary>
    public class POSearchData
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

    /// <summary>A unit of measure of a part.</summary>
    public class UnitOfMeasureInfo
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
    /// <summary>Edits which journal entries the transaction screen shows.</summary>
    public class FormFilterJournal : Form
    {
    }

    /// <summary>Which locations the journal shows.</summary>
    public enum JournalLocationFilter
    {
    }
}
