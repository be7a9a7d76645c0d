using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ManagedAccessory
    {
        public static string DeleteCommandString()
        {
            return "DELETE FROM QuotesAccessoryManagement WHERE QuoteID = @QuoteID";
        }

        /// <summary>The quote's accessory rows; forQuote limits them to @QuoteID.</summary>
        public static string CommandString(bool forQuote)
        {
            return "SELECT * FROM QuotesAccessoryManagement" + (forQuote ? " WHERE QuoteID = @QuoteID" : string.Empty);
        }

        public static string LoadCommandString(bool forQuote)
        {
            return CommandString(forQuote);
        }

        public void FillQuoteDataRow(ref System.Data.DataRow row)
        {
            ModelData.ToRow(this, row);
        }

        /// <summary>Takes the values of the columns named as its properties.</summary>
        public void LoadQuoteDataRow(System.Data.IDataRecord record)
        {
            ModelData.Fill(this, record);
        }

    }
}
