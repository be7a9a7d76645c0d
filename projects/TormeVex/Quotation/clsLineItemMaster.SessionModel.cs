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
    }
}
