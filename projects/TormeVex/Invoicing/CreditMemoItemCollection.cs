using System.Collections.Generic;

namespace TormeVex.Invoicing
{
    /// <summary>Credit memos of an invoice or a client.</summary>
    public class CreditMemoItemCollection : List<CreditMemoItem>
    {
    }
}
