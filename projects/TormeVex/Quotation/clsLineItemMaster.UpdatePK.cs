using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The line members ZALDETIA.UpdatePK's EditItemShared calls.</summary>
    public partial class clsLineItemMaster
    {
        /// <summary>Locked by the server (ordered or being processed): edits are not saved.</summary>
        public bool IsLocked { get; set; }

        /// <summary>The line's PK version is not on this machine.</summary>
        public bool MissingPK { get; set; }

        /// <summary>The configurator opens the line read-only.</summary>
        public bool ConfiguratorReadOnly { get; set; }

        public bool CreatedByInternalUser { get; set; }

        /// <summary>The first line item, or null.</summary>
        public clsLineItem FirstLineOrNull
        {
            get { return LineItems.Count > 0 ? LineItems[0] : null; }
        }

        /// <summary>A line item has a rapid-response PO line.</summary>
        public bool RapidResponse
        {
            get { return LineItems.Exists(line => line.POLineItem != null && line.POLineItem.RapidResponse); }
        }

        /// <summary>The earliest last revision date of the line items (MinValue when none is set).</summary>
        public DateTime EarliestLastRevisionDate
        {
            get
            {
                DateTime earliest = DateTime.MinValue;
                foreach (clsLineItem line in GetAllLineItems())
                {
                    if (line.LastRevisionDate != DateTime.MinValue && (earliest == DateTime.MinValue || line.LastRevisionDate < earliest))
                        earliest = line.LastRevisionDate;
                }
                return earliest;
            }
        }

        public void AddLineItem(clsLineItem line)
        {
            LineItems.Add(line);
        }

        public void SetCreatedByInternalUser(clsLineItem line, bool createdByInternalUser)
        {
            line.CreatedByInternalUser = createdByInternalUser;
            foreach (clsLineItem subLine in line.LineItems)
                SetCreatedByInternalUser(subLine, createdByInternalUser);
        }

        public int SpecialOrderLineCount()
        {
            return LineItems.FindAll(line => line.SpecialOrderUnit).Count;
        }

        public bool HasSpecialOrderUnit()
        {
            return GetAllLineItems().Exists(line => line.SpecialOrderUnit);
        }

        public bool AllLinesCanceledOrDeleted()
        {
            return LineItems.TrueForAll(line => line.Deleted || line.Canceled == CanceledStatus.Canceled);
        }

        /// <summary>The configurator a PK update runs in: the line's own.</summary>
        public Guid GetConfiguratorIDForUpdates()
        {
            return ConfiguratorID;
        }

        /// <summary>The quantities before a change: the line's under its ID, each line item's and each PO line's under theirs.</summary>
        public Dictionary<Guid, float> SaveOffQuantities()
        {
            var quantities = new Dictionary<Guid, float>();
            quantities[LineItemMasterID] = Quantity;
            foreach (clsLineItem line in GetAllLineItems())
            {
                quantities[line.LineItemID] = (float)line.Quantity;
                if (line.POLineItem != null)
                    quantities[line.POLineItem.POLineItemID] = (float)line.POLineItem.OrderQty;
            }
            return quantities;
        }

        // The product group dates of the line: its first line item's.
        public DateTime GetStartQuoteDate() { return FirstLineOrNull?.StartQuoteDate ?? DateTime.MinValue; }
        public DateTime GetStopQuoteDate() { return FirstLineOrNull?.StopQuoteDate ?? DateTime.MinValue; }
        public DateTime GetStartOrderDate() { return FirstLineOrNull?.StartOrderDate ?? DateTime.MinValue; }
        public DateTime GetStopOrderDate() { return FirstLineOrNull?.StopOrderDate ?? DateTime.MinValue; }
        public DateTime GetStartShipDate() { return FirstLineOrNull?.StartShipDate ?? DateTime.MinValue; }
        public DateTime GetStopShipDate() { return FirstLineOrNull?.StopShipDate ?? DateTime.MinValue; }
        public DateTime GetShipDate() { return FirstLineOrNull?.ShipDate ?? DateTime.MinValue; }
    }
}
