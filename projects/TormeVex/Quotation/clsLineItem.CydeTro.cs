using System;

namespace TormeVex.Quotation
{
    public partial class clsLineItem
    {
        /// <summary>The line item's ID, as a customer's programming points (CydeTro) key it.</summary>
        public Guid ID
        {
            get { return LineItemID; }
        }

        /// <summary>Puts the item and each of its sub-items in the room.</summary>
        public void SetAllRoom(string room)
        {
            Room = room;
            foreach (clsLineItem item in LineItems)
                item.SetAllRoom(room);
        }
    }
}
