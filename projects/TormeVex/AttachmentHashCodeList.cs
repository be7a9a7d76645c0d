using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The hash codes of the quote attachments the client already holds; the server sends the others.</summary>
    public class AttachmentHashCodeList : List<AttachmentHashCode>
    {
    }
}
