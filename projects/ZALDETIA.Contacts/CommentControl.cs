/*
 * Edits the contact's free comment in one multiline box. Typing raises QuoteSetDirty, and LoadData
 * suppresses it while it fills the box.
 */
namespace ZALDETIA.Contacts
{
    using System.Windows.Forms;
    using TormeVex;

    /// <summary>The contact's free comment.</summary>
    public class CommentControl : UserControl
    {
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;

        private readonly TextBox txtComment = new TextBox { Name = "txtComment", Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };
        /// <summary>
        /// Set while LoadData writes the box, so its TextChanged does not count as a user edit.
        /// </summary>
        private bool m_bLoading;

        public CommentControl()
        {
            Controls.Add(txtComment);
            txtComment.TextChanged += (s, e) => { if (!m_bLoading && QuoteSetDirty != null) QuoteSetDirty(); };
        }

        public void LoadData(ClientsStruct Contact)
        {
            m_bLoading = true;
            txtComment.Text = Contact.Comment;
            m_bLoading = false;
        }

        public void SaveData(ref ClientsStruct Contact)
        {
            Contact.Comment = txtComment.Text;
        }

        public bool HasData()
        {
            // Text that is only whitespace counts as no data.
            return txtComment.Text.Trim().Length > 0;
        }
    }
}
