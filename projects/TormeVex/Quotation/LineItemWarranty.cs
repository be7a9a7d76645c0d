using System.Collections.Generic;
using System;

namespace TormeVex.Quotation
{
    /// <summary>A warranty on a line item; DateTime.MinValue as expiration means it never expires.</summary>
    public partial class LineItemWarranty
    {
        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void SetData(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public DateTime ExpirationDate { get; set; }
        public string Notes { get; set; }
    }
}
