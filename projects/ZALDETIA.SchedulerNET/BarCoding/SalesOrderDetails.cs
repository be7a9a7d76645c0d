using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The scanned sales order on the work order status scan, written from its callers: the quote's row
    /// (the data set's "Quote" table, as GetQuoteInfoByQuoteNumber reads it) and its line items,
    /// and the quote's ID, with which the scan completes the order's work orders.
    /// </summary>
    public class SalesOrderDetails : UserControl
    {
        private readonly PictureBox pictureSalesOrder = new PictureBox { Name = "pictureSalesOrder", Dock = DockStyle.Left, Width = 160, SizeMode = PictureBoxSizeMode.Zoom };
        private readonly Label lblSalesOrderDetails = new Label { Name = "lblSalesOrderDetails", Dock = DockStyle.Top, Height = 80 };
        private readonly DataGridView dgvLineItems = new DataGridView { Name = "dgvLineItems", Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false };
        private DataSet m_oSalesOrderData;

        public SalesOrderDetails()
        {
            Controls.Add(dgvLineItems);
            Controls.Add(lblSalesOrderDetails);
            Controls.Add(pictureSalesOrder);
        }

        public void Initialize(BaseDataAccess DataAccess)
        {
            SalesOrderData = null;
        }

        public DataSet SalesOrderData
        {
            get { return m_oSalesOrderData; }
            set
            {
                m_oSalesOrderData = value;
                DataRow quote = Quote;
                lblSalesOrderDetails.Text = quote == null ? string.Empty : "Sales Order #" + quote["QuoteNumber"] + "\r\n" + quote["ClientName"];
                dgvLineItems.DataSource = value != null && value.Tables.Contains("LineItems") ? value.Tables["LineItems"] : null;
            }
        }

        /// <summary>The quote of the sales order shown; null when none is.</summary>
        public Guid? QuoteID
        {
            get { return Quote == null ? (Guid?)null : new Guid(Quote["QuoteID"].ToString()); }
        }

        private DataRow Quote
        {
            get { return m_oSalesOrderData != null && m_oSalesOrderData.Tables.Contains("Quote") && m_oSalesOrderData.Tables["Quote"].Rows.Count > 0 ? m_oSalesOrderData.Tables["Quote"].Rows[0] : null; }
        }

        public void SetImage(Image Image)
        {
            pictureSalesOrder.Image = Image;
        }
    }
}
