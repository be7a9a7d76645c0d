using System;
using System.Collections.Generic;

namespace TormeVex.ProductGroups
{
    /// <summary>
    /// A product group: the quote, order and ship dates it is open between, the clients it
    /// includes (or, when IsInclude is false, excludes) and the business segments it applies to.
    /// A start or stop date of DateTime.MinValue leaves that side open.
    /// </summary>
    [Serializable]
    public partial class clsProductGroup
    {
        public clsProductGroup()
        {
            Name = string.Empty;
            ProductGroupType = ProductGroupTypes.Normal;
            ClientList = new List<Guid>();
            BusinessSegmentsThisAppliesTo = new List<string>();
        }

        public clsProductGroup(int ID, string Name, DateTime StartQuoteDate, DateTime StartOrderDate, DateTime StartShipDate,
            DateTime StopQuoteDate, DateTime StopOrderDate, DateTime StopShipDate, bool IsInclude, ProductGroupTypes ProductGroupType,
            List<Guid> ClientList, List<string> BusinessSegmentsThisAppliesTo)
        {
            this.ID = ID;
            this.Name = Name;
            this.StartQuoteDate = StartQuoteDate;
            this.StartOrderDate = StartOrderDate;
            this.StartShipDate = StartShipDate;
            this.StopQuoteDate = StopQuoteDate;
            this.StopOrderDate = StopOrderDate;
            this.StopShipDate = StopShipDate;
            this.IsInclude = IsInclude;
            this.ProductGroupType = ProductGroupType;
            this.ClientList = ClientList;
            this.BusinessSegmentsThisAppliesTo = BusinessSegmentsThisAppliesTo;
        }

        public int ID { get; set; }

        public string Name { get; set; }

        public DateTime StartQuoteDate { get; set; }

        public DateTime StartOrderDate { get; set; }

        public DateTime StartShipDate { get; set; }

        public DateTime StopQuoteDate { get; set; }

        public DateTime StopOrderDate { get; set; }

        public DateTime StopShipDate { get; set; }

        public bool IsInclude { get; set; }

        public ProductGroupTypes ProductGroupType { get; set; }

        public List<Guid> ClientList { get; set; }

        public List<string> BusinessSegmentsThisAppliesTo { get; set; }

        /// <summary>A group that names no business segment applies to all of them.</summary>
        public bool AppliesToAllBusinessSegments()
        {
            return BusinessSegmentsThisAppliesTo == null || BusinessSegmentsThisAppliesTo.Count == 0;
        }

        /// <summary>An include group affects the clients it lists; an exclude group affects every other client.</summary>
        public bool AffectsClient(Guid ClientID)
        {
            return IsInclude ^ !ClientList.Contains(ClientID);
        }

        public bool IsAvailableForQuote(DateTime SearchDate)
        {
            return IsOpen(StartQuoteDate, StopQuoteDate, SearchDate);
        }

        public bool IsAvailableForOrder(DateTime SearchDate)
        {
            return IsOpen(StartOrderDate, StopOrderDate, SearchDate);
        }

        public bool IsAvailableForShip(DateTime SearchDate)
        {
            return IsOpen(StartShipDate, StopShipDate, SearchDate);
        }

        /// <summary>Two groups match when they have the same ID.</summary>
        public bool Matches(clsProductGroup ProductGroup)
        {
            return ProductGroup != null && ProductGroup.ID == ID;
        }

        /// <summary>Both dates count as open days; only the date part is compared.</summary>
        private static bool IsOpen(DateTime Start, DateTime Stop, DateTime SearchDate)
        {
            return (Start == DateTime.MinValue || Start.Date <= SearchDate.Date)
                && (Stop == DateTime.MinValue || SearchDate.Date <= Stop.Date);
        }
    }
}
