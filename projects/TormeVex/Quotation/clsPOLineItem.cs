using System;

namespace TormeVex.Quotation
{
    /// <summary>The purchase order data of a line item.</summary>
    public partial class clsPOLineItem
    {
        public DateTime BookDate { get; set; }
    }
}
