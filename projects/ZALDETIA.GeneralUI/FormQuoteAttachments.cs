using System.Drawing;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GeneralUI
{
    /// <summary>
    /// Lists the files attached to a quote, by name. The form only shows the quote it is handed, so
    /// it needs neither the data access nor the application object, and is read-only whatever
    /// readOnly says.
    /// </summary>
    public class FormQuoteAttachments : Form
    {
        private ListBox lstAttachments;

        public FormQuoteAttachments(Icon icon, clsQuotation quote, ZALDETIA.IDataAccess.IDataAccess dataAccess, bool readOnly, clsApplicationObject appObject)
        {
            this.lstAttachments = new ListBox();
            this.lstAttachments.Name = "lstAttachments";
            this.lstAttachments.Dock = DockStyle.Fill;
            foreach (QuoteAttachmentBase attachment in quote.QuoteAttachments)
            {
                this.lstAttachments.Items.Add(attachment.Name);
            }

            Button btnClose = new Button();
            btnClose.Text = "Close";
            btnClose.Dock = DockStyle.Bottom;
            btnClose.DialogResult = DialogResult.Cancel;

            if (icon != null)
            {
                this.Icon = icon;
            }
            this.Text = "Attachments - " + quote.QuoteNumber;
            this.ClientSize = new Size(360, 260);
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.CancelButton = btnClose;
            this.Controls.Add(this.lstAttachments);
            this.Controls.Add(btnClose);
        }
    }
}
