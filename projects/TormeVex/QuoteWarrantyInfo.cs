using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWarrantyInfo
    {
        /// <summary>The quote's warranty header row; forQuote limits it to @QuoteID.</summary>
        public static string CommandString(bool forQuote)
        {
            return "SELECT * FROM QuoteWarrantyInfo" + (forQuote ? " WHERE QuoteID = @QuoteID" : string.Empty);
        }

        public void FillWarrantyInfoRow(ref System.Data.DataRow row)
        {
            ModelData.ToRow(this, row);
        }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void LoadWarrantyInfo(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public List<TormeVex.QuoteWarrantyLineItem> LineItems { get; set; } = new List<TormeVex.QuoteWarrantyLineItem>();

        public bool ContainsData { get; set; }

        public int ID { get; set; }

    }
}
