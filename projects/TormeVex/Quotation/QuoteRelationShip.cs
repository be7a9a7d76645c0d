using System;

namespace TormeVex.Quotation
{
    /// <summary>A link between a parent quote and a quote made from it.</summary>
    public partial class QuoteRelationShip
    {
        public Guid ParentID { get; set; }
        public Guid ChildID { get; set; }
        public string ParentQuoteNumber { get; set; }
        public string ChildQuoteNumber { get; set; }
        public string Comment { get; set; }
        public ChildQuoteTypes ChildType { get; set; }
    }
}
