using System.Collections.Generic;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>The hash codes of the quote attachments the client already holds; the server sends the others.</summary>
    public class AttachmentHashCodeList : List<string>
    {
    }
}
