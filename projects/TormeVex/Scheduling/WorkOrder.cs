/*
 * Holds one work order's data as flat public properties, copies it with CloneMe, turns its simple
 * properties into a "workorder" XML element and back, and supplies comparers for ordering work
 * orders. The constructor gives five of the bill-of-material collections empty instances, and
 * UnloadBillOfMaterials and CloneMe rely on that when they clear or copy them. The static
 * comparers are plain IComparer objects that can be passed to WorkOrderList.AddSortColumn, whose
 * SortMe tries them in order and falls back to each order's original position. Most of them come
 * from the private KeyComparer, which pulls one value from each order and compares it, with Desc
 * variants flipping the sign.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using System.Xml;
using TormeVex.Quotation;

namespace TormeVex.Scheduling
{
    /// <summary>
    /// One manufacturing work order: a released quote line (or one split piece of it) with its
    /// quote, shipping and billing data, statuses, dates, quantities and bills of materials.
    /// Sort comparers for WorkOrderList are static members (ascending and Desc).
    /// </summary>
    public class WorkOrder : BaseSerialization
    {
        /// <summary>
        /// MultiLevelBom and WorkStations are left null here; only BOM, GlassBOM, MBOM,
        /// PurchaseItems and Assemblies start as empty collections, so code that reads the other
        /// two must allow for null.
        /// </summary>
        public WorkOrder()
        {
            BOM = new BOMItemList();
            GlassBOM = new ArrayList();
            MBOM = new List<MBOMItem>();
            PurchaseItems = new PurchaseItemList();
            Assemblies = new ArrayList();
        }

        #region Identity
        public int WorkOrderID { get; set; }
        public string WorkOrderNumber { get; set; } = string.Empty;
        public int WorkOrderIndex { get; set; }
        public Guid WorkOrderGroupID { get; set; }
        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; } = string.Empty;
        public QuoteStatus QuoteStatus { get; set; }
        public Guid LineItemMasterID { get; set; }
        public Guid LineItemID { get; set; }
        public Guid UserID { get; set; }
        public string LineNumber { get; set; } = string.Empty;
        public int LineItemNumber { get; set; }
        public string ItemNumber { get; set; } = string.Empty;
        public string SalesOrderNumber { get; set; } = string.Empty;
        public string PONumber { get; set; } = string.Empty;
        public string TrackID { get; set; } = string.Empty;
        public int Position { get; set; }
        public int PKVersion { get; set; }
        public ConfiguratorTypes ConfiguratorType { get; set; }
        #endregion

        #region Description and quantities
        public string Description { get; set; } = string.Empty;
        public string Category { get; set; } = string.Empty;
        public string Series { get; set; } = string.Empty;
        public string Room { get; set; } = string.Empty;
        public string UOM { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;
        public string WorkOrderNotes { get; set; } = string.Empty;
        public string JobName { get; set; } = string.Empty;
        public string RunName { get; set; } = string.Empty;
        public string Location { get; set; } = string.Empty;
        public string Warehouse { get; set; } = string.Empty;
        public string ContainerCode { get; set; } = string.Empty;
        public double Quantity { get; set; }
        public double WorkOrderQty { get; set; }
        /// <summary>The quantity loaded on the shipment, not yet shipped.</summary>
        public double WorkOrderLoadedQty { get; set; }
        public double QuantityCompleted { get; set; }
        public double QuantityShipped { get; set; }
        public double QuantityBackOrdered { get; set; }
        /// <summary>
        /// WorkOrderGroup.TotalWindowCount, when it has not been set, reads WindowCount together
        /// with SplitFlag of each order in the group to derive the group's window count.
        /// </summary>
        public int WindowCount { get; set; }
        public int GlassCount { get; set; }
        public double TotalWeight { get; set; }
        public double CustomerPrice { get; set; }
        public double CustomerExtendedPrice { get; set; }
        public double TotalDealerDue { get; set; }
        public double TotalDealerExtended { get; set; }
        public int ManufacturerLeadtime { get; set; }
        public int ProcurementLeadtime { get; set; }
        public bool SplitFlag { get; set; }
        public bool IsReturn { get; set; }
        public string LineItemImage { get; set; } = string.Empty;
        public bool LineItemMasterImage { get; set; }
        #endregion

        #region Status
        public ScheduledStatus Status { get; set; }
        public ScheduledStatus CurrentScheduledStatus { get; set; }
        public PurchasedStatus CurrentPurchaseStatus { get; set; }
        public string IntegrationStatus { get; set; } = string.Empty;
        #endregion

        #region Dates
        public DateTime OrderDate { get; set; }
        public DateTime RequestDate { get; set; }
        public DateTime ShipDate { get; set; }
        public DateTime PlanShipDate { get; set; }
        public DateTime StartByDate { get; set; }
        public DateTime OrderByDate { get; set; }
        public DateTime CompletedDate { get; set; }
        public DateTime LoadDate { get; set; }
        public DateTime InvoicedDate { get; set; }
        public DateTime SplittedDate { get; set; }
        public DateTime WOCompletedDate { get; set; }
        public DateTime WOLoadDate { get; set; }
        /// <summary>
        /// Unlike the dates above, these three are kept as text, so they carry whatever format the
        /// source supplies, and no comparer in this class orders by them.
        /// </summary>
        public string POExpectedDate { get; set; } = string.Empty;
        public string LastReceivedDate { get; set; } = string.Empty;
        public string ActualReceivedDate { get; set; } = string.Empty;
        #endregion

        #region Quote, billing and shipping
        /// <summary>
        /// QuoteHeader, ExtraDataXML, RoutingsXml and BOMXml are held as opaque strings; nothing in
        /// this class parses them or links them to the BOM collections below.
        /// </summary>
        public string QuoteHeader { get; set; } = string.Empty;
        public string ExtraDataXML { get; set; } = string.Empty;
        public string RoutingsXml { get; set; } = string.Empty;
        public string BOMXml { get; set; } = string.Empty;
        public string OrderedBy { get; set; } = string.Empty;
        public string OrderTakenBy { get; set; } = string.Empty;
        public string ClientBillName { get; set; } = string.Empty;
        public string POVendor { get; set; } = string.Empty;
        public string PONumbers { get; set; } = string.Empty;
        /// <summary>
        /// Bill*, Ship* and Shipping* are three independent address blocks; SortByShippingState and
        /// SortByShippingIntegrationID read only the Shipping* set.
        /// </summary>
        public string BillName { get; set; } = string.Empty;
        public string BillAddress1 { get; set; } = string.Empty;
        public string BillAddress2 { get; set; } = string.Empty;
        public string BillAddress3 { get; set; } = string.Empty;
        public string BillCity { get; set; } = string.Empty;
        public string BillState { get; set; } = string.Empty;
        public string BillZip { get; set; } = string.Empty;
        public string BillPhone { get; set; } = string.Empty;
        public string BillFax { get; set; } = string.Empty;
        public string ShipName { get; set; } = string.Empty;
        public string ShipAddress1 { get; set; } = string.Empty;
        public string ShipAddress2 { get; set; } = string.Empty;
        public string ShipAddress3 { get; set; } = string.Empty;
        public string ShipCity { get; set; } = string.Empty;
        public string ShipState { get; set; } = string.Empty;
        public string ShipZip { get; set; } = string.Empty;
        public string ShipPhone { get; set; } = string.Empty;
        public string ShipFax { get; set; } = string.Empty;
        public string ShippingName { get; set; } = string.Empty;
        public string ShippingAddress1 { get; set; } = string.Empty;
        public string ShippingAddress2 { get; set; } = string.Empty;
        public string ShippingAddress3 { get; set; } = string.Empty;
        public string ShippingCity { get; set; } = string.Empty;
        public string ShippingState { get; set; } = string.Empty;
        public string ShippingZip { get; set; } = string.Empty;
        public string ShippingPhone { get; set; } = string.Empty;
        public string ShippingFax { get; set; } = string.Empty;
        public string ShippingIntegrationID { get; set; } = string.Empty;
        /// <summary>ZALDETIA.SchedulerNET.ShippingRevised's paperwork reads the ship-to integration ID under this name.</summary>
        public string ShipIntegrationID => ShippingIntegrationID;
        public string ClientIntegrationID { get; set; } = string.Empty;
        public int ShipmentNumber { get; set; }
        public string ShippingBranch { get; set; } = string.Empty;
        public string ShippingMethod { get; set; } = string.Empty;
        public string ShippingZone { get; set; } = string.Empty;
        public string ShippingMethod2 { get; set; } = string.Empty;
        public Guid ShippingMethod2ID { get; set; }
        public string ShippingZone2 { get; set; } = string.Empty;
        public Guid ShippingZone2ID { get; set; }
        public string TruckingMethod { get; set; } = string.Empty;
        public int TruckingMethodID { get; set; }
        public string WOShippingMethod { get; set; } = string.Empty;
        public string TrackingNumber { get; set; } = string.Empty;
        public int DropNumber { get; set; }
        // What ZALDETIA.SchedulerNET.ShippingRevised's shipment editor reads and sets of a work order: its client, load, packaging (one unit's weight;
        // Weight is the order's without it, TotalWeight with it), printed flags (1 printed), back order and the move.
        public Guid ClientID { get; set; }
        public bool IsLoaded { get; set; }
        public int PackagingID { get; set; }
        public string PackagingName { get; set; } = string.Empty;
        public double PackagingWeight { get; set; }
        public double Weight { get; set; }
        public int WOManifestPrinted { get; set; }
        public int WOPackingSlipPrinted { get; set; }
        public bool HasSplitAssembly { get; set; }
        /// <summary>
        /// Starts at -1 rather than 0, the same default that WorkOrderGroup documents as meaning no
        /// back order reason.
        /// </summary>
        public int BackOrderReasonID { get; set; } = -1;
        public string BackOrderComment { get; set; } = string.Empty;
        /// <summary>Set on the orders the user confirmed in the move dialog.</summary>
        [Serialization(false)]
        public bool RemoveFromShipment { get; set; }
        #endregion

        #region Bills of materials
        /// <summary>
        /// Every property in this region is marked Serialization(false), unlike the simple
        /// properties above that GetSerialization writes.
        /// </summary>
        [Serialization(false)]
        public BOMItemList BOM { get; set; }
        [Serialization(false)]
        public ArrayList GlassBOM { get; set; }
        [Serialization(false)]
        public List<MBOMItem> MBOM { get; set; }
        [Serialization(false)]
        public MultilevelBom MultiLevelBom { get; set; }
        [Serialization(false)]
        public PurchaseItemList PurchaseItems { get; set; }
        [Serialization(false)]
        public ArrayList Assemblies { get; set; }
        [Serialization(false)]
        public WorkstationList WorkStations { get; set; }

        /// <summary>Drops the bills of materials read for a report, so a large list stays small.</summary>
        public void UnloadBillOfMaterials()
        {
            // Only the three bill-of-material lists are emptied and the multilevel BOM is dropped;
            // PurchaseItems, Assemblies and WorkStations keep their contents. Clear empties the
            // list object in place, so any other holder of the same list instance sees it empty
            // too, while a CloneMe copy, which has its own lists, keeps its contents.
            BOM.Clear();
            GlassBOM.Clear();
            MBOM.Clear();
            MultiLevelBom = null;
        }
        #endregion

        /// <summary>A copy with its own bill of material lists (the items themselves are shared).</summary>
        public WorkOrder CloneMe()
        {
            // MemberwiseClone copies every field, so at this point the clone shares each
            // collection with the original, and the lines after this replace five of them.
            // MultiLevelBom and WorkStations are not replaced and stay shared, so changing their
            // contents through the clone also changes the original.
            WorkOrder clone = (WorkOrder)MemberwiseClone();
            clone.BOM = new BOMItemList();
            // AddRange copies the item references, so adding to or removing from clone.BOM leaves
            // the original list alone, but editing a BOMItem shows in both.
            clone.BOM.AddRange(BOM);
            clone.GlassBOM = new ArrayList(GlassBOM);
            clone.MBOM = new List<MBOMItem>(MBOM);
            clone.PurchaseItems = new PurchaseItemList();
            clone.PurchaseItems.AddRange(PurchaseItems);
            clone.Assemblies = new ArrayList(Assemblies);
            return clone;
        }

        #region Serialization
        /// <summary>One "workorder" element holding the simple properties.</summary>
        public string GetSerialization()
        {
            // WorkOrderGroupList.GetSerialization embeds the returned string with WriteRaw inside
            // its workorders element, and its LoadSerialization finds each order by the path
            // workorders/workorder, so the root element name here must stay "workorder".
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("workorder");
            // Must come right after WriteStartElement and before the property values, because
            // XmlWriter accepts attributes only while the start tag is still open.
            writer.WriteAttributeString("Version", Version.ToString());
            GetSerialization(writer, GetType(), this, GetType().GetProperties());
            writer.WriteEndElement();
            // Close follows Flush so that all buffered output reaches the StringBuilder before
            // ToString reads it.
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>Reads a "workorder" element written by GetSerialization.</summary>
        public void LoadSerialization(string sXml)
        {
            // Reads against the public properties of the runtime type, the same list the writer
            // uses, so a property added to the class is picked up by both sides.
            LoadSerialization(sXml, GetType(), this, GetType().GetProperties());
        }
        #endregion

        #region Sorting
        /// <summary>Compares two work orders by one value; Desc comparers reverse it.</summary>
        private class KeyComparer : IComparer
        {
            /// <summary>
            /// Value-type keys such as dates, quantities and drop numbers are boxed and never null,
            /// so only string keys can reach the null branch in Compare.
            /// </summary>
            private readonly Func<WorkOrder, IComparable> m_Key;
            /// <summary>
            /// +1 for ascending and -1 for descending, and it multiplies the raw comparison.
            /// Example: ascending "A" against "B" gives -1; descending gives 1, so "B" comes first.
            /// </summary>
            private readonly int m_iDirection;

            public KeyComparer(Func<WorkOrder, IComparable> key, bool descending)
            {
                m_Key = key;
                m_iDirection = descending ? -1 : 1;
            }

            public int Compare(object x, object y)
            {
                IComparable a = m_Key((WorkOrder)x);
                IComparable b = m_Key((WorkOrder)y);
                // A null key counts as the smallest value. Two nulls tie, and a null against a
                // value returns -m_iDirection, so nulls lead in ascending order and trail in
                // descending order.
                if (a == null)
                    return b == null ? 0 : -m_iDirection;
                // When only b is null, string, double, DateTime and int CompareTo(null) all return
                // a positive number, which keeps the same null-first rule from the other side.
                return m_iDirection * a.CompareTo(b);
            }
        }

        /// <summary>
        /// Each comparer is one shared, stateless instance. SortByLineNumber, SortByShippingState,
        /// SortByShippingIntegrationID and SortByDropNumber have no Desc field, and descending drop
        /// number is handled by the nested clsSortByDropNumberDesc class instead.
        /// </summary>
        public static readonly IComparer SortByWorkOrderNumber = new KeyComparer(o => o.WorkOrderNumber, false);
        public static readonly IComparer SortByWorkOrderNumberDesc = new KeyComparer(o => o.WorkOrderNumber, true);
        public static readonly IComparer SortByQuoteNumber = new KeyComparer(o => o.QuoteNumber, false);
        public static readonly IComparer SortByQuoteNumberDesc = new KeyComparer(o => o.QuoteNumber, true);
        public static readonly IComparer SortBySalesOrderNumber = new KeyComparer(o => o.SalesOrderNumber, false);
        public static readonly IComparer SortBySalesOrderNumberDesc = new KeyComparer(o => o.SalesOrderNumber, true);
        public static readonly IComparer SortByItemNumber = new KeyComparer(o => o.ItemNumber, false);
        public static readonly IComparer SortByItemNumberDesc = new KeyComparer(o => o.ItemNumber, true);
        /// <summary>
        /// Line numbers go through LineNumberKey, so "9.1" sorts before "10", an order that plain
        /// text comparison would reverse.
        /// </summary>
        public static readonly IComparer SortByLineNumber = new KeyComparer(o => LineNumberKey(o.LineNumber), false);
        /// <summary>
        /// An unset ShipDate is DateTime.MinValue, so such orders come first here and last under
        /// the Desc variant; the request and start-by comparers behave the same way.
        /// </summary>
        public static readonly IComparer SortByShipDate = new KeyComparer(o => o.ShipDate, false);
        public static readonly IComparer SortByShipDateDesc = new KeyComparer(o => o.ShipDate, true);
        public static readonly IComparer SortByRequestDate = new KeyComparer(o => o.RequestDate, false);
        public static readonly IComparer SortByRequestDateDesc = new KeyComparer(o => o.RequestDate, true);
        public static readonly IComparer SortByStartByDate = new KeyComparer(o => o.StartByDate, false);
        public static readonly IComparer SortByStartByDateDesc = new KeyComparer(o => o.StartByDate, true);
        public static readonly IComparer SortByQuantity = new KeyComparer(o => o.Quantity, false);
        public static readonly IComparer SortByQuantityDesc = new KeyComparer(o => o.Quantity, true);
        public static readonly IComparer SortByShippingBranch = new KeyComparer(o => o.ShippingBranch, false);
        public static readonly IComparer SortByShippingBranchDesc = new KeyComparer(o => o.ShippingBranch, true);
        public static readonly IComparer SortByShippingState = new KeyComparer(o => o.ShippingState, false);
        public static readonly IComparer SortByShippingIntegrationID = new KeyComparer(o => o.ShippingIntegrationID, false);
        public static readonly IComparer SortByDropNumber = new KeyComparer(o => o.DropNumber, false);

        /// <summary>By work order number, as SortByWorkOrderNumber (ZALDETIA.SchedulerNET's work order column comparer calls it).</summary>
        public int CompareTo(WorkOrder other)
        {
            // Delegates to the shared ascending comparer, so CompareTo and SortByWorkOrderNumber
            // always agree, including on null numbers.
            return SortByWorkOrderNumber.Compare(this, other);
        }

        /// <summary>Line numbers are text ("10", "9.1"); numeric ones compare by value.</summary>
        private static IComparable LineNumberKey(string lineNumber)
        {
            // InvariantCulture with NumberStyles.Float makes "." the only decimal separator and
            // accepts a sign, an exponent and surrounding spaces. So "9.1" becomes 9.1 on any
            // machine, while "9,1" or "10A" fails to parse and stays text.
            double value;
            return double.TryParse(lineNumber, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out value)
                ? (IComparable)value : lineNumber;
        }

        /// <summary>Orders by drop number, highest first.</summary>
        public class clsSortByDropNumberDesc : IComparer
        {
            public int Compare(object x, object y)
            {
                // Swapping x and y reverses the natural int order: drop 3 against drop 1 returns
                // -1, so 3 comes first. Equal drops tie, and WorkOrderList then uses its further
                // columns or the original position.
                return ((WorkOrder)y).DropNumber.CompareTo(((WorkOrder)x).DropNumber);
            }
        }

        /// <summary>
        /// Orders by the value of the first BOM item whose name is one of the given names (e.g.
        /// "Glass Type", "Top Glass Type", "Bottom Glass Type"); a work order without one sorts first.
        /// </summary>
        public class clsSortByBomItem : IComparer
        {
            /// <summary>
            /// Names are tested with ArrayList.Contains, which uses Equals, so for strings the
            /// match is exact and case-sensitive.
            /// </summary>
            private readonly ArrayList m_alNames;

            public clsSortByBomItem(ArrayList names)
            {
                m_alNames = names;
            }

            protected string ValueOf(WorkOrder order)
            {
                // The BOM is scanned in list order and the first item whose name is in the set
                // wins, so an order with two matching items is keyed by whichever appears earlier.
                foreach (BOMItem item in order.BOM)
                {
                    if (m_alNames.Contains(item.BOMName))
                        return item.BOMValue ?? string.Empty;
                }
                return string.Empty;
            }

            public virtual int Compare(object x, object y)
            {
                // Missing items and null values both become empty text, which compares below any
                // non-empty value, so such orders group together.
                return string.Compare(ValueOf((WorkOrder)x), ValueOf((WorkOrder)y), StringComparison.CurrentCulture);
            }
        }

        /// <summary>clsSortByBomItem, highest value first.</summary>
        public class clsSortByBomItemDesc : clsSortByBomItem
        {
            public clsSortByBomItemDesc(ArrayList names) : base(names)
            {
            }

            public override int Compare(object x, object y)
            {
                // Negates the ascending result, so the same lookup serves both directions, and
                // ties stay 0.
                return -base.Compare(x, y);
            }
        }
        #endregion
    }
}
