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

        /// <summary>Takes the line out of the quote, so that the quote is saved without it.</summary>
        public void DeleteLineItemMaster(clsLineItemMaster line)
        {
            LineItemMasters.Remove(line);
        }
    }
}
