// Written from its caller (formNewClient's price books button).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// The price books the client may use, as GetClientPriceBooks splits them: the books restricted
    /// by client, those linked to the client ticked, and its default among the ticked ones and the
    /// books open to all clients; OK saves the links, the default flagged
    /// (SaveClientToPriceBooks: book ID to 1 for the default, 0 else).
    /// </summary>
    public class FormClientPriceBooks : Form
    {
        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly Guid m_gClientID;
        private CheckedListBox listPriceBooks;
        private ComboBox comboDefault;
        private clsPriceBookList m_oOpenPriceBooks;

        public FormClientPriceBooks(ARemoteDataAccessSQL rda, Guid clientID, Icon icon)
        {
            m_RDA = rda;
            m_gClientID = clientID;
            InitializeComponent(icon);
            clsPriceBookList associated, restricted;
            m_RDA.GetClientPriceBooks(clientID, out associated, out restricted, out m_oOpenPriceBooks);
            associated.ForEach(book => listPriceBooks.Items.Add(book, true));
            restricted.ForEach(book => listPriceBooks.Items.Add(book, false));
            listPriceBooks_ItemCheck(this, null);
            comboDefault.SelectedItem = m_oOpenPriceBooks.Find(book => book.IsDefault) ?? associated.Find(book => book.IsDefault);
        }

        /// <summary>The default is chosen among the open and the ticked books (ItemCheck fires before the tick changes).</summary>
        private void listPriceBooks_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            object selected = comboDefault.SelectedItem;
            comboDefault.Items.Clear();
            comboDefault.Items.AddRange(m_oOpenPriceBooks.ToArray());
            for (int i = 0; i < listPriceBooks.Items.Count; i++)
            {
                if (e != null && e.Index == i ? e.NewValue == CheckState.Checked : listPriceBooks.GetItemChecked(i))
                {
                    comboDefault.Items.Add(listPriceBooks.Items[i]);
                }
            }
            comboDefault.SelectedItem = selected != null && comboDefault.Items.Contains(selected) ? selected : null;
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            Dictionary<int, int> priceBooks = new Dictionary<int, int>();
            foreach (clsPriceBook book in listPriceBooks.CheckedItems)
            {
                priceBooks[book.ID] = 0;
            }
            if (comboDefault.SelectedItem != null)
            {
                priceBooks[((clsPriceBook)comboDefault.SelectedItem).ID] = 1;
            }
            m_RDA.SaveClientToPriceBooks(m_gClientID, priceBooks);
        }

        private void InitializeComponent(Icon icon)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Price Books", icon, 420, 340, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            listPriceBooks = DialogLayout.Row(table, "Restricted price books", new CheckedListBox { Name = "listPriceBooks", CheckOnClick = true }, true);
            listPriceBooks.ItemCheck += listPriceBooks_ItemCheck;
            comboDefault = DialogLayout.Row(table, "Default", new ComboBox { Name = "comboDefault", DropDownStyle = ComboBoxStyle.DropDownList });
        }
    }
}
