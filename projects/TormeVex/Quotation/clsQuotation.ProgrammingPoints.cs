namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>The special header value of that name as stored; empty when the quote has none.</summary>
        public string GetSpecialHeaderData(string name)
        {
            string text;
            return specialHeaderData.TryGetValue(name, out text) ? text : string.Empty;
        }

        /// <summary>Takes the line out of the quote and lists it for deletion, which the server's save (ZALDETIA.ZALDETIAManager's SaveQuote) reads.</summary>
        public void DeleteLineItemMaster(clsLineItemMaster line)
        {
            if (LineItemMasters.Remove(line))
                LineItemMasterListToDelete.Add(line);
        }
    }
}
