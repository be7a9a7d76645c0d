namespace TormeVex.Quotation
{
    /// <summary>The line item members BrataTec's delayed release (service orders) calls.</summary>
    public partial class clsLineItem
    {
        /// <summary>What the line item's extra fields hold, by index.</summary>
        public enum LineExtraFieldsIndexes
        {
            /// <summary>The deferred screen marker ("DS", "HasDSLine"), as GarvaFen and SolvaNor read ExtraFields[10].</summary>
            LineItemIsDeferred = 10
        }

        /// <summary>Locked by the server: the line's edits are not saved.</summary>
        public bool IsLocked { get; set; }
    }
}
