using System;

namespace TormeVex.Quotation
{
    /// <summary>A file attached to a quote; its data is loaded on demand.</summary>
    public partial class QuoteAttachmentBase
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public Guid QuoteID { get; set; }
        public string Name { get; set; }
        public byte[] AttachmentData { get; set; }

        /// <summary>Changed since it was saved.</summary>
        public bool Dirty { get; set; }
    }
}
