using System;

namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>How many grille and window preferences the configurator applied to the line.</summary>
        public int GrillePrefsUsed { get; set; }
        public int WindowPrefsUsed { get; set; }

        /// <summary>Puts the line and each of its items in the room.</summary>
        public void SetAllRoom(string room)
        {
            Room = room;
            foreach (clsLineItem item in LineItems)
                item.Room = room;
        }

        /// <summary>Gives every order line of the line's items a new ID, so that a copied line orders apart from its source.</summary>
        public void ResetPOID()
        {
            foreach (clsLineItem item in GetAllLineItems())
            {
                if (item.POLineItem != null)
                    item.POLineItem.POLineItemID = Guid.NewGuid();
            }
        }

        /// <summary>The session's copy of a finished line: as the server's form, the line's history kept.</summary>
        public void ResetFieldsForCopy(bool newIDs, bool clearIntegration, bool clearOrderData, bool clearDrawings, bool keepPricing)
        {
            ResetFieldsForCopy(newIDs, clearIntegration, clearOrderData, clearDrawings, keepPricing, false);
        }
    }
}
