using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWarrantyLineItem
    {
        /// <summary>The warranty's line rows; forWarranty limits them to @QuoteWarrantyInfoID.</summary>
        public static string CommandString(bool forWarranty)
        {
            return "SELECT * FROM QuoteWarrantyLineItem" + (forWarranty ? " WHERE QuoteWarrantyInfoID = @QuoteWarrantyInfoID" : string.Empty);
        }

        public void FillWarrantyInfoLineItemRow(ref System.Data.DataRow row)
        {
            ModelData.ToRow(this, row);
        }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void LoadWarrantyInfoLineItem(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

        public int ID { get; set; }

        /// <summary>One stored line: the warranty's save finds its stored lines among the quote's by ID alone.</summary>
        public override bool Equals(object obj)
        {
            return obj is QuoteWarrantyLineItem && ((QuoteWarrantyLineItem)obj).ID == ID;
        }

        public override int GetHashCode()
        {
            return ID;
        }

    }
}
