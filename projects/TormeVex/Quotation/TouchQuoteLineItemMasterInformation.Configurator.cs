namespace TormeVex.Quotation
{
    public partial class TouchQuoteLineItemMasterInformation
    {
        /// <summary>
        /// Takes the touch quote fields the line holds outside its touch quote data, never
        /// overwriting one loaded from the touch quote XML: the model's line holds none, so
        /// nothing is taken.
        /// </summary>
        public void SetFromLineItemMaster(clsLineItemMaster lineItemMaster)
        {
        }
    }
}
