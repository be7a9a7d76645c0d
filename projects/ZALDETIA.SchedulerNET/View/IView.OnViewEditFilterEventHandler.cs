using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;

namespace ZALDETIA.View
{
    /// <summary>
    /// Raised with the views whose filter is being edited; Button is passed by reference so a
    /// handler can report back which button closed the editor.
    /// </summary>
    public delegate void OnViewEditFilterEventHandler(List<IView> viewItems, ref byte Button);
    public delegate void LoadBalanceEventHandler(List<IViewTag> viewItems);
    public delegate void ReleaseToPendingEventHandler(List<IViewTag> viewItems);
    public delegate void ReleaseToCompleteEventHandler(List<IViewTag> viewItems);
    public delegate void MarkAsBackOrderEventHandler(List<IViewTag> viewItems);
    public delegate void ViewPurchasedPartsEventHandler(List<IViewTag> viewItems);
    public delegate void OnMoveItemEventHandler(List<IViewTag> viewItems);
    public delegate void OnRemoveItemEventHandler(List<IViewTag> viewItems);
    public delegate void OnAddItemEventHandler(List<IViewTag> viewItems);
    /// <summary>
    /// One signature serves both actions: MarkAsRush true marks the tagged items as rush, false
    /// removes the rush mark.
    /// </summary>
    public delegate void MarkViewItemsAsRushOrRemoveRush( List<IViewTag> viewItems, bool MarkAsRush );
    public delegate void SetBinLocationEventHandler(List<IViewTag> viewItems);

    /// <summary>
    /// Contract for a configurable scheduling view: its field list, its items, its filter and sort
    /// settings, and its export to list view rows, CSV, report XML and serialized form.
    /// </summary>
    public interface IView
    {
        /// <summary>
        /// Gets or Sets a reference to Paging for SchedulerNET
        /// </summary>
        ZALDETIA.SchedulerNET.Paging Paging { get; set; }

        /// <summary>
        /// How much work should the lightweight loader do?
        /// </summary>
        ViewOptimizationMethod OptimizationMethod { get; set; }

        /// <summary>
        /// Set this flag to have the view skip its indexed view.
        /// </summary>
        bool IgnoreIndexedView { get; set; }

        /// <summary>
        /// Retrieve the view as a comma seperated value.
        /// </summary>
        /// <returns>a comma seperated value</returns>
        string GenerateToCSV();
        /// <summary>
        /// a collection of listview items
        /// </summary>
        /// <returns>possible empty listview item array</returns>
        ListViewItem[] GenerateToListViewItemCollection();

        /// <summary>
        /// Generate ListView item
        /// </summary>
        /// <param name="ApplyFilter"></param>
        /// <returns></returns>
        ListViewItem[] GenerateToListViewItemCollection(bool ApplyFilter);

        /// <summary>
        /// Generate ListView item
        /// </summary>
        /// <param name="ApplyFilter"></param>
        /// <param name="FontColor"></param>
        /// <returns></returns>
        ListViewItem[] GenerateToListViewItemCollection(bool ApplyFilter, int FontColor);

        /// <summary>
        /// bSortItems controls whether the generated items are sorted before they are returned.
        /// </summary>
        ListViewItem[] GenerateToListViewItemCollection(bool ApplyFilter, int FontColor, bool bSortItems);

        /// <summary>
        /// all single processes and worstation views have search filter = true; all else false
        /// </summary>
        bool SearchFilter { get; set; }

        /// <summary>
        /// Secutiry permission for this view
        /// </summary>
        string SecurityPermission { set; get; }

        /// <summary>
        /// ViewID for this view
        /// </summary>
        int ID { get; set; }

        /// <summary>
        /// User defined name for this view
        /// </summary>
        string Name { set; get; }

        /// <summary>
        /// User entered discription for this view
        /// </summary>
        string Description { set; get; }

        /// <summary>
        /// Category for this view
        /// </summary>
        string Category { set; get; }

        /// <summary>
        /// is this an application defaul view?
        /// </summary>
        bool Default { set; get; }

        /// <summary>
        /// Type of this view
        /// </summary>
        ViewTypes ViewType { set; get; }


        /// <summary>
        /// Column definitions for the view, in the order they are displayed.
        /// </summary>
        List<ViewField> Fields { get; set; }

        /// <summary>
        /// Collection of ViewItems displayed in this view
        /// </summary>
        ViewItemCollection ViewItems { set; get; }


        /// <summary>
        /// what is the FilterType for this view?
        /// </summary>
        WorkOrderViewFilterType FilterType { set; get; }

        /// <summary>
        /// what is the Data Type?  View, Data, Both?
        /// </summary>
        ViewDataType DataType { set; get; }

        /// <summary>
        /// Search criteria used to pick which work orders fill the view.
        /// </summary>
        SchedulerNET.WorkOrderReportSearch SearchCriteria { set; get; }

        /// <summary>
        /// Get or Set the server view name
        /// </summary>
        string ServerViewName { get; set; }

        /// <summary>
        /// Set whether to use the column name over the header for the ViewTag nodes in Report Xml
        /// </summary>
        bool ViewTagUseColumnName { get; set; }

        /// <summary>
        /// Imports the definition created by GetDefinition from the client side.
        /// </summary>
        /// <param name="Definition">definition to import</param>
        void SetDefinition(string Definition);

        /// <summary>
        /// Exports the definition from the server side to be imported on the client
        /// side using SetDefinition.
        /// </summary>
        /// <returns>the definition</returns>
        string GetDefinition();

        /// <summary>
        /// Retrieve a System.Collections.IComparer to sort the defined FieldIndex
        /// ascending or decending
        /// </summary>
        /// <param name="FieldIndex">fiend to sort</param>
        /// <param name="Ascending">ascending or descending</param>
        /// <returns></returns>
        IComparer GetFieldIComparer(int FieldIndex, bool Ascending);

        /// <summary>
        /// Generate a list of ListViewItems for insertion into a ListView.
        /// </summary>
        /// <param name="FontColor"></param>
        /// <returns></returns>
        List<ListViewItem> GenerateListViewItemCollection(int FontColor);

        /// <summary>
        /// Same as the FontColor overload but without a caller-supplied font color.
        /// </summary>
        List<ListViewItem> GenerateListViewItemCollection();

        /// <summary>
        /// Builds the sort keys for the view from its current sort settings.
        /// </summary>
        List<SorterStruct> GenerateSorterStructs();

        /// <summary>
        /// Adds a SorterStruct given a value and a SortOrder
        /// </summary>
        /// <param name="ColumnValue">Sorts on this value</param>
        /// <param name="Order">Either Ascending or Descending</param>
        void AddSortColumn(int ColumnValue, SortOrder Order);

        /// <summary>
        /// Adds a SorterStruct given an IComparer
        /// </summary>
        /// <param name="sorter">Sorts with an IComparer</param>
        void AddSortColumn(System.Collections.IComparer sorter);

        /// <summary>
        /// Adds ArrayList of SorterStructs to the existing ArrayList
        /// </summary>
        /// <param name="sorters"></param>
        void AddSortColumns(ArrayList sorters);             

        /// <summary>
        /// Clears the SortFields
        /// </summary>
        void ClearSortColumns();

        /// <summary>
        /// Clears the filter settings, as ClearSortColumns does for sorting.
        /// </summary>
        void ClearFilterColumns();
        
        /// <summary>
        /// Generate the XML for this ViewItem as collection of nodes
        /// </summary>
        /// <returns></returns>
        string GenerateReportXml(bool checkedItemsOnly, bool ViewTagUseColumnName);
        /// <summary>
        /// These overloads take defaults for the arguments they leave out, so each one should give
        /// the same result as the full overload.
        /// </summary>
        string GenerateReportXml();
        string GenerateReportXml(bool checkedItemsOnly);

        /// <summary>
        /// The Batch overloads build the report for the given ViewBatch.
        /// </summary>
        string GenerateReportXml(ViewBatch Batch, bool ViewTagUseColumnName);
        string GenerateReportXml(ViewBatch Batch);
        /// <summary>
        /// The checkedItemsOnly flag limits the output to items whose tag is Checked.
        /// </summary>
        string GenerateReportXml(bool checkedItemsOnly, ViewBatch Batch, bool ViewTagUseColumnName);
        
        /// <summary>
        /// Generate the XML for this ViewItem as collection of nodes
        /// </summary>
        /// <returns></returns>
        List<string> GenerateReportXmlPerViewItem(bool checkedItemsOnly);

        /// <summary>
        /// Exchanges where the items for two tags sit in the view, so rows can be reordered by
        /// hand.
        /// </summary>
        void SwapItemPosition(IViewTag Tag1, IViewTag Tag2);

        /// <summary>
        /// Returns a copy of the view, so a caller can change the copy without touching this view.
        /// </summary>
        IView CloneMe();

        /// <summary>
        /// Column headers that match Fields, for a Windows Forms ListView.
        /// </summary>
        ColumnHeader[] GetColumnHeaders();

        /// <summary>
        /// Column types handed to the list view manager, one for each column header.
        /// </summary>
        Type[] GetColumnHeadersListViewManager();

        /// <summary>
        /// The ViewItemInclude overload decides whether the item rows go into the output or only
        /// the definition does.
        /// </summary>
        string GetSerialization();
        string GetSerialization(bool ViewItemInclude);

        /// <summary>
        /// Takes XML made by GetSerialization, as a string or as a node already parsed.
        /// </summary>
        string LoadSerialization(string sXML);
        string LoadSerialization(XmlNode Node);

        /// <summary>
        /// Sorts ViewItems in place using the current sort columns.
        /// </summary>
        void SortMe();

        /// <summary>
        /// True when the sort columns set on this view replace its default sort.
        /// </summary>
        bool DefaultSortOverridden();

        /// <summary>
        /// Untyped list of the sort fields; what goes in it must match what SortMe and
        /// GenerateSorterStructs read.
        /// </summary>
        System.Collections.ArrayList ViewSortFields { get; set; }

        /// <summary>
        /// Does the given ViewItem match the ViewFilter using quickfilter and processing context?
        /// </summary>
        /// <param name="oViewItem"></param>
        /// <returns></returns>
        bool DoesViewItemMatchFilter(ViewItem oViewItem);
    }
}
