/*
 * A plain list of QuoteInfo entries with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QuoteInfoList : List<QuoteInfo>
    {
    }
}
