/*
 * Holds one item's stock in one container: its ID, code, type, location and quantities. The
 * Container constructor copies the container's IDs and location names once, so later changes to
 * that container do not reach these fields. Clone makes a shallow copy, and GetSerialization
 * writes part of the fields as a single XML element.
 */
using System;
using System.Text;
using System.Xml;

namespace ZALDETIA.InventoryManager
{
    /// <summary>An item (part, work order or assembly) held in a container, with its quantity there.</summary>
    public class ItemContainer : ICloneable
    {
        public ItemContainer()
        {
        }

        /// <summary>
        /// A null container is kept as ContainerObject, but ContainerID and LocationID stay 0 and
        /// the location names stay empty.
        /// </summary>
        public ItemContainer(Container container)
        {
            ContainerObject = container;
            if (container != null)
            {
                ContainerID = container.ContainerID;
                LocationID = container.LocationID;
                LocationName = container.LocationName;
                LocationBranchName = container.BranchName;
            }
        }

        public int ItemID { get; set; }
        public string Code { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public ItemTypeInventoryTransfer ItemType { get; set; }
        public int ContainerID { get; set; }
        public Container ContainerObject { get; set; }
        public int LocationID { get; set; }
        public string LocationName { get; set; } = string.Empty;
        public string LocationBranchName { get; set; } = string.Empty;
        public double QtyOnHand { get; set; }
        public double MaxQtyOnHand { get; set; }
        public double WOQuantity { get; set; }

        public object Clone()
        {
            // Shallow copy: the clone shares the same ContainerObject reference.
            return MemberwiseClone();
        }

        /// <summary>One "item" element with the item's ID, type, code, description and quantities.</summary>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            // Location fields, MaxQtyOnHand and ContainerObject are not written.
            XmlWriter writer = XmlWriter.Create(sb, TormeVex.XmlSettingHelper.GetSettings());
            writer.WriteStartElement("item");
            writer.WriteElementString("ItemID", ItemID.ToString());
            // ItemType is written as its integer value, not its name.
            writer.WriteElementString("ItemType", ((int)ItemType).ToString());
            writer.WriteElementString("Code", Code ?? string.Empty);
            writer.WriteElementString("Description", Description ?? string.Empty);
            writer.WriteElementString("ContainerID", ContainerID.ToString());
            // Invariant culture keeps the decimal separator independent of the machine's locale.
            writer.WriteElementString("QtyOnHand", QtyOnHand.ToString(System.Globalization.CultureInfo.InvariantCulture));
            writer.WriteElementString("WOQuantity", WOQuantity.ToString(System.Globalization.CultureInfo.InvariantCulture));
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }
    }
}
