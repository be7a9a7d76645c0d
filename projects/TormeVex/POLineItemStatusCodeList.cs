using System.Collections.Generic;

namespace TormeVex
{
    public class POLineItemStatusCodeList : List<POLineItemStatusCode>
    {
    }
}
