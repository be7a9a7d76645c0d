using System.Collections;

namespace TormeVex.Invoicing
{
    /// <summary>Credit memos of an invoice or a client; the indexer gives them typed.</summary>
    public class CreditMemoItemCollection : ArrayList
    {
        public new CreditMemoItem this[int index]
        {
            get { return (CreditMemoItem)base[index]; }
            set { base[index] = value; }
        }
    }
}
