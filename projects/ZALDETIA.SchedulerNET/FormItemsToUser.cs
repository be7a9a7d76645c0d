/*
 * A dialog that lists each manufacturer user as a checkbox, pre-checking those the passed list
 * already holds by user ID. Pressing OK rebuilds ItemsToUserList from the checked entries, and the
 * caller reads that property after the dialog closes.
 */
using System;
using System.Data;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET.ToUser;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Picks the users an item (a view, a schedule, a report) is shared with, from the manufacturer's users.</summary>
    public class FormItemsToUser : Form
    {
        private readonly CheckedListBox clbUsers = new CheckedListBox { Name = "clbUsers", Dock = DockStyle.Fill, CheckOnClick = true };
        private readonly ItemType m_eItemType;

        public ItemsToUserList ItemsToUserList { get; private set; }

        public FormItemsToUser(BaseDataAccess DataAccess, ItemType Type, ItemsToUserList Users)
        {
            m_eItemType = Type;
            // A null list is swapped for an empty one so the indexer lookup in the loop below has
            // a list to query.
            ItemsToUserList = Users ?? new ItemsToUserList();
            Text = "Users";
            Button ok = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            ok.Click += btnOK_Click;
            Controls.Add(clbUsers);
            Controls.Add(ok);
            AcceptButton = ok;
            foreach (DataRow row in DataAccess.GetManufacturerUsers().Rows)
            {
                // Each row's UserID text must parse as a Guid, or the Guid constructor throws.
                ItemsToUser user = new ItemsToUser { UserId = new Guid(row["UserID"].ToString()), UserName = row["Name"].ToString(), ItemType = (byte)Type };
                clbUsers.Items.Add(user, ItemsToUserList[user.UserId] != null);
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // A fresh list replaces the passed one, so unchecked users drop out, as does any
            // passed entry whose user GetManufacturerUsers did not return.
            ItemsToUserList = new ItemsToUserList();
            foreach (ItemsToUser user in clbUsers.CheckedItems)
                ItemsToUserList.Add(user);
        }
    }
}
