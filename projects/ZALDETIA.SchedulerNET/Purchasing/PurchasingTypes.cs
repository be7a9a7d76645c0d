using System;
using System.Collections.Generic;
using System.Linq;

using TormeVex.Purchasing;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Which orders a purchase order search takes by their outstanding flag.</summary>
    public enum OutstandingType
    {
        All,
        IsOutstanding,
        NonOutstanding
    }

    /// <summary>What a purchase order search asks for; unset dates and empty texts do not filter.</summary>
    public class POSearchData
    {
        public string PONumber { get; set; } = string.Empty;
        public string SONumber { get; set; } = string.Empty;
        public string WONumber { get; set; } = string.Empty;
        public string PartNumber { get; set; } = string.Empty;
        public int VendorID { get; set; }
        public int BranchID { get; set; }
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public string VendorShipment { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;
        public string POComment { get; set; } = string.Empty;
        public string ClientName { get; set; } = string.Empty;
        public string ClientNumber { get; set; } = string.Empty;
        public PurchaseOrderType PurchaseOrderType { get; set; } = PurchaseOrderType.All;
        public PurchaseOrderStatus SearchStatus { get; set; }
        public POFaxEmailMethods POMethod { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public DateTime ExpectedStartDate { get; set; }
        public DateTime ExpectedEndDate { get; set; }
        public DateTime HoldStartDate { get; set; }
        public DateTime HoldEndDate { get; set; }
        public OutstandingType IsOutstanding { get; set; }
        public bool IsSent { get; set; }
        public bool Confirmed { get; set; }
        public bool AwaitingAcceptance { get; set; }
        public bool ExcludeNonePOMethod { get; set; }
        public bool FilterCancelled { get; set; }
        /// <summary>The receiving parent branches chosen, their IDs separated by commas.</summary>
        public string ParentBranchID { get; set; } = string.Empty;
        public string ShippingBranches { get; set; } = string.Empty;
        public string ManufacturingBranches { get; set; } = string.Empty;
    }

    /// <summary>A purchase order as a search lists it.</summary>
    public class POLimitedInfo
    {
        public int ID { get; set; }
        public string PONumber { get; set; } = string.Empty;
        public string SONumber { get; set; } = string.Empty;
        public int VendorID { get; set; }
        public string Vendor { get; set; } = string.Empty;
        public string Branch { get; set; } = string.Empty;
        public string ReceivingBranch { get; set; } = string.Empty;
        public string ShippingBranch { get; set; } = string.Empty;
        public string ManufacturingBranch { get; set; } = string.Empty;
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public string VendorShipment { get; set; } = string.Empty;
        public string ShippingMethod { get; set; } = string.Empty;
        public string FOBName { get; set; } = string.Empty;
        public double ShippingCost { get; set; }
        public bool ShippingCostIsNull { get; set; }
        public DateTime PurchaseDate { get; set; }
        public DateTime ExpectedDate { get; set; }
        public DateTime HoldDate { get; set; }
        public PurchaseOrderStatus Status { get; set; }
        public PurchaseOrderType Type { get; set; }
        public bool IsStock { get; set; }
        public bool? IsSent { get; set; }
        public POFaxEmailMethods POMethod { get; set; }
        public bool Confirmed { get; set; }
        public bool AwaitingAcceptance { get; set; }
        public string ClientName { get; set; } = string.Empty;
        public string ClientNumber { get; set; } = string.Empty;
        public string POComment { get; set; } = string.Empty;
        public string ViewComment { get; set; } = string.Empty;
    }

    public class POLimitedInfoList : List<POLimitedInfo> { }

    /// <summary>An approval level: orders up to its amount may be approved by its users.</summary>
    public class POApprovalTier
    {
        public int POApprovalTierID { get; set; }
        public string Name { get; set; } = string.Empty;
        public decimal ApprovalTierAmount { get; set; }
    }

    /// <summary>The units a line may be ordered in, with each unit's conversion factor.</summary>
    public class UnitOfMeasureInfo
    {
        /// <summary>The line's ID, or its item master's ID while the line is not saved.</summary>
        public int PPGID { get; set; }
        public Dictionary<string, double> UoMs { get; set; } = new Dictionary<string, double>();
    }

    /// <summary>A part of a purchase order line, under the names the revised purchase order screens use.</summary>
    public partial class PurchasedPart
    {
        private DateTime m_dtExpectedReceiveDate;

        public int PurchasedPartID
        {
            get { int id; return int.TryParse(ID, out id) ? id : 0; }
            set { ID = value.ToString(); }
        }

        public string QuoteNumber
        {
            get { return SONumber; }
            set { SONumber = value; }
        }

        public DateTime ActualReceiveDate
        {
            get { return ActualReceivedDate; }
            set { ActualReceivedDate = value; }
        }

        public DateTime ExpectedReceiveDate
        {
            get { return m_dtExpectedReceiveDate; }
            set { m_dtExpectedReceiveDate = value; }
        }

        public bool HasOverwrittenExpectedDate { get; set; }
        public string LineItemMasterLineNumber { get; set; } = string.Empty;
    }

    /// <summary>A receipt lot, with what the revised purchase order screens read of it.</summary>
    public partial class PurchaseLot
    {
        public int BranchID { get; set; }
        public bool ToBeDeleted { get; set; }
        public bool HasUsedPartSequence { get; set; }
        public string LastModifiedUsername { get; set; } = string.Empty;
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public decimal ReceivedServiceCost { get; set; }
        public decimal StockQuantity { get; set; }
        public decimal StockQuantityUsed { get; set; }
        public decimal StockQuantityAvailable
        {
            get { return StockQuantity - StockQuantityUsed; }
        }
        public double DisplayedReceivedQuantity { get; set; }
        public string DisplayedReceivedUnit { get; set; } = string.Empty;
        public int? DisplayedReceivedUnitID { get; set; }
        public double DisplayedReceivedUnitConversionFactor { get; set; } = 1;
    }

    /// <summary>The lots of a purchase order; the part dialog keeps a live list of one line's lots.</summary>
    public partial class PurchaseLotList
    {
        private int m_iFilterItemMasterID;
        private int m_iFilterPPGID;
        private int m_iFilterBranchID;

        /// <summary>While set, CurrentFilteredList follows the last filter asked for.</summary>
        public bool MaintainCurrentFilteredList { get; set; }
        public List<PurchaseLot> CurrentFilteredList { get; private set; } = new List<PurchaseLot>();

        /// <summary>The lots of an item on a line, at a branch (0: any branch); lots to be deleted are left out.</summary>
        public List<PurchaseLot> FilteredList(int ItemMasterID, int PurchasedPartsGroupsID, int BranchID)
        {
            m_iFilterItemMasterID = ItemMasterID;
            m_iFilterPPGID = PurchasedPartsGroupsID;
            m_iFilterBranchID = BranchID;
            List<PurchaseLot> list = this.Where(pl => pl.ItemID == ItemMasterID.ToString() && pl.PurchasedPartsGroupsID == PurchasedPartsGroupsID
                && (BranchID == 0 || pl.BranchID == BranchID) && !pl.ToBeDeleted).ToList();
            if (MaintainCurrentFilteredList)
            {
                CurrentFilteredList = list;
            }
            return list;
        }

        /// <summary>Refreshes the live list after lots were added or removed.</summary>
        public void RefreshCurrentFilteredList()
        {
            if (MaintainCurrentFilteredList)
            {
                FilteredList(m_iFilterItemMasterID, m_iFilterPPGID, m_iFilterBranchID);
            }
        }

        public PurchaseLotList Clone()
        {
            PurchaseLotList clone = new PurchaseLotList();
            clone.AddRange(this);
            return clone;
        }
    }
}
