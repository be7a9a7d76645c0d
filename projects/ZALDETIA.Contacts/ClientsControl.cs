/*
 * Shows the user's clients as a checked list and keeps a contact's ClientIDs in step with the
 * checks. Set AppObject first to fill the list, then LoadData checks the entries, and SaveData
 * writes the checked IDs back.
 */
namespace ZALDETIA.Contacts
{
    using System;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.NameValue;
    using WeltaRia.ProgrammingPoints;

    /// <summary>The user's clients, checked for those the contact belongs to (ClientIDs).</summary>
    public class ClientsControl : UserControl
    {
        /// <summary>
        /// The items are NameGUID objects that show their Name and are matched by ID.
        /// </summary>
        private readonly CheckedListBox lstClients = new CheckedListBox { Name = "lstClients", Dock = DockStyle.Fill, CheckOnClick = true, DisplayMember = "Name" };

        public ClientsControl()
        {
            Controls.Add(lstClients);
        }

        public AProgrammingPoints ProgrammingPoints { get; set; }

        /// <summary>Lists the clients of the application's user.</summary>
        public ZALDETIA.ApplicationObject.clsApplicationObject AppObject
        {
            // Refills the list on each set, which clears any checks. The value must not be null.
            set
            {
                lstClients.Items.Clear();
                foreach (NameGUID oClient in value.DataAccess.GetClientsForUser(value.User.UserID, value.User.Manufacturer, false))
                {
                    lstClients.Items.Add(oClient);
                }
            }
        }

        public void LoadData(ClientsStruct Contact)
        {
            // Only clients present in the list can be checked. IDs the contact holds for other
            // clients are ignored here.
            for (int i = 0; i < lstClients.Items.Count; i++)
            {
                lstClients.SetItemChecked(i, Contact.ClientIDs.Contains(((NameGUID)lstClients.Items[i]).ID));
            }
        }

        public void SaveData(ref ClientsStruct Contact)
        {
            // The contact's list is replaced rather than merged, so IDs of clients not shown in
            // the list are dropped on save.
            Contact.ClientIDs.Clear();
            foreach (NameGUID oClient in lstClients.CheckedItems)
            {
                Contact.ClientIDs.Add(oClient.ID);
            }
        }
    }
}
