/*
 * An attachment list whose only addition resets the Dirty flag each QuoteAttachmentBase carries.
 */
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>A quote's attachments.</summary>
    public class QuoteAttachmentList : List<QuoteAttachmentBase>
    {
        /// <summary>Marks every attachment saved.</summary>
        public void ClearDirtyBits()
        {
            // Changes only the flags; the list and each attachment's data stay as they are.
            foreach (QuoteAttachmentBase attachment in this)
            {
                attachment.Dirty = false;
            }
        }
    }
}
